' EnableEnterKey, in each class: Enter in a field on the form, or inside one of its containers, acts as Tab.
Public Class EnterKeyTests
    <Fact>
    Public Sub EnterMovesToTheNextField()
        ' Each maker builds one of the three classes on the given form; Library is an Object, so
        ' EnableEnterKey is late-bound and the same check runs on each class.
        Dim Makers As Func(Of Form, Object)() = {Function(f As Form) New UDBF.MySQL(f), Function(f As Form) New UDBF.ODBC(f), Function(f As Form) New UDBF.Access(f)}
        For Each Make As Func(Of Form, Object) In Makers
            Dim Screen As New Form
            Dim First As New TextBox
            ' Second and Third sit inside a panel, so two Enter presses must carry focus from
            ' First into the panel and then on to Third.
            Dim Box As New Panel With {.Top = 40, .Height = 80}
            Dim Second As New TextBox
            Dim Third As New TextBox With {.Top = 40}
            Box.Controls.AddRange({Second, Third})
            Screen.Controls.AddRange({First, Box})
            Dim Library As Object = Make(Screen)
            Library.EnableEnterKey()

            Dim Moved As Boolean = False
            ' The timer polls every 50 ms and closes the form once Third has focus or five seconds
            ' pass, so a failure ends Application.Run instead of hanging.
            Dim Deadline As Date = Now.AddSeconds(5)
            Dim Watch As New Timer With {.Interval = 50}
            AddHandler Watch.Tick, Sub()
                                       Moved = Third.Focused
                                       If Moved OrElse Now > Deadline Then Screen.Close()
                                   End Sub
            AddHandler Screen.Shown, Sub()
                                         First.Focus()
                                         ' xdotool sends real key presses to the focused X window,
                                         ' so the form is focused first, and --sync waits until it
                                         ' is.
                                         Process.Start("xdotool", "windowfocus --sync " & Screen.Handle.ToString()).WaitForExit()
                                         Process.Start("xdotool", "key --delay 200 Return Return").WaitForExit()
                                         Watch.Start()
                                     End Sub
            Application.Run(Screen)
            Watch.Dispose()
            ' The class name as the message tells which of the three failed.
            Assert.True(Moved, Library.GetType().Name)
        Next
    End Sub
End Class
