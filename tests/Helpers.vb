' What the tests share: the settings that name the test server, the dialogs the library opens, its log file.
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Helpers
    Public ReadOnly Host As String = Setting("UDBF_HOST", "localhost")
    Public ReadOnly Database As String = Setting("UDBF_DB", "udbf_test")
    Public ReadOnly User As String = Setting("UDBF_USER", "udbf")
    Public ReadOnly Password As String = Setting("UDBF_PASSWORD", "udbf")
    Public ReadOnly OdbcConnString As String = "Driver={MariaDB Unicode};Server=" & Host & ";Database=" & Database & ";Uid=" & User & ";Pwd=" & Password & ";"

    Private Function Setting(ByVal Name As String, ByVal DefaultValue As String) As String
        Dim Value As String = Environment.GetEnvironmentVariable(Name)
        Return If(String.IsNullOrEmpty(Value), DefaultValue, Value)
    End Function

    ' The library writes its log and conf.xml in the working folder: give the run a folder of its own.
    Public Sub UseWorkFolder()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "udbf-tests")
        Directory.CreateDirectory(Folder)
        Directory.SetCurrentDirectory(Folder)
    End Sub

    ' Runs a call, answering each dialog it opens; gives back the text of each dialog, in order.
    Public Function Dialogs(ByVal Work As Action) As List(Of String)
        Dim Said As New List(Of String)
        Dim Closer As New Timer With {.Interval = 50}
        AddHandler Closer.Tick, Sub()
                                    For Each Open As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If Open.Modal Then
                                            Dim TextField As FieldInfo = Open.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                            Said.Add(If(TextField Is Nothing, Open.Text, CStr(TextField.GetValue(Open))))
                                            Open.Close()
                                        End If
                                    Next
                                End Sub
        Closer.Start()
        Try
            Work()
        Finally
            Closer.Stop()
            Closer.Dispose()
        End Try
        Return Said
    End Function

    ' The text that a ComboBox or ListBox shows for each of its items.
    Public Function Shown(ByVal Items As IEnumerable) As String()
        Return Items.Cast(Of Object)().Select(Function(Item) Item.ToString()).ToArray()
    End Function

    ' How many connections the test account holds on the server: it sees only its own. A connection
    ' that ODBC closes takes a moment to leave the list.
    Public Function ServerConnections() As Integer
        Threading.Thread.Sleep(300)
        Return New UDBF.MySQL(Host, Database, User, Password).SelectInt("select count(*) from information_schema.processlist")
    End Function

    Public Function TodaysLog() As String
        Dim Name As String = "log" & Date.Now.ToString("ddMMyyyy") & ".txt"
        Return If(File.Exists(Name), File.ReadAllText(Name), "")
    End Function
End Module
