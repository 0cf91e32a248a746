' UDBF.Access on an SQLite file, through the OleDb stand-in in stubs/.
Public Class AccessTests
    ''' <summary>
    ''' Path.GetFullPath runs after UseWorkFolder, so this is the file's absolute path in the work
    ''' folder, the exact text that OpenHandles searches for.
    ''' </summary>
    Private ReadOnly FilePath As String
    Private ReadOnly Db As UDBF.Access

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from a fresh file holding
    ''' the same two party rows, acode 1 and 2.
    ''' </summary>
    Public Sub New()
        UseWorkFolder()
        FilePath = Path.GetFullPath("accounts.db")
        ' File.Delete does nothing when the file is absent, so the first run needs no setup, and
        ' rows left by one test never reach the next.
        File.Delete(FilePath)
        Db = New UDBF.Access(New Form, FilePath)
        ' The one-argument updateS runs a raw statement without a dialog, so the schema can be
        ' made here, where nothing answers dialogs.
        Db.updateS("create table party (acode integer primary key, name text, ccode integer, joined date, active integer, limitamt double)")
        Db.InsertS("party", {"acode", "name", "ccode", "joined", "active", "limitamt"}, {"1", "Asha", "7", "2026-04-01", "1", "1500.5"}, 6)
        Db.InsertS("party", {"acode", "name", "ccode", "joined", "active", "limitamt"}, {"2", "Ravi", "8", "2025-04-01", "0", "250"}, 6)
    End Sub

    ' How many handles this process holds open on the file: one for each connection left open.
    Private Function OpenHandles() As Integer
        ' Runs find over /proc/<pid>/fd, whose entries are symbolic links to whatever each
        ' descriptor has open, and prints one line per link naming FilePath; /proc makes this
        ' Linux only.
        Dim Lister As Process = Process.Start(New ProcessStartInfo("find", "/proc/" & Process.GetCurrentProcess().Id & "/fd -lname " & FilePath) With {.RedirectStandardOutput = True, .UseShellExecute = False})
        Dim Found As String = Lister.StandardOutput.ReadToEnd()
        Lister.WaitForExit()
        ' RemoveEmptyEntries drops the blank after the last newline, so empty output counts as 0.
        Return Found.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length
    End Function

    <Fact>
    Public Sub ConnectsToAFile()
        Dim Other As New UDBF.Access(New Form)
        Other.FileName = FilePath
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FilePath & ";Jet OLEDB:Database Password=", Other.getConnstring())
        Assert.Equal(2, Other.SelectInt("select count(*) from party"))
        ' The password changes only the string; the SQLite file has none, so both objects read the
        ' same two rows.
        Dim Guarded As New UDBF.Access(New Form, FilePath, "secret")
        Assert.EndsWith(";Jet OLEDB:Database Password=secret", Guarded.getConnstring())
        Assert.Equal(2, Guarded.SelectInt("select count(*) from party"))
    End Sub

    <Fact>
    Public Sub RunsStatements()
        ' Update answers with a dialog and updateS with none; Dialogs closes each one and returns
        ' its text.
        Assert.Equal({"Record Updated successfully"}, Dialogs(Sub() Db.Update("update party set name = 'Asha K' where acode = 1")))
        Assert.Equal("Asha K", Db.SelectString("select name from party where acode = 1"))
        Assert.Empty(Dialogs(Sub() Db.updateS("update party set name = 'Asha M' where acode = 1")))
        Assert.Equal("Asha M", Db.SelectString("select name from party where acode = 1"))
        ' No handle left on the file shows that each call above closed its connection.
        Assert.Equal(0, OpenHandles())
    End Sub

    <Fact>
    Public Sub InsertsFromFieldsAndValues()
        ' The test expects a value containing an apostrophe to be stored as given, so Insert has
        ' to quote it in the SQL it builds; its dialog names the table.
        Assert.Equal({"Record inserted successfully into party Table"}, Dialogs(Sub() Db.Insert("party", {"acode", "name"}, {"3", "O'Neil"}, 2)))
        Assert.Equal("O'Neil", Db.SelectString("select name from party where acode = 3"))
        Assert.Equal(1, Db.InsertS("party", {"acode", "name"}, {"4", "Kiran"}, 2))
        Assert.Equal("Kiran", Db.SelectString("select name from party where acode = 4"))
    End Sub

    <Fact>
    Public Sub UpdatesFromFieldsAndValues()
        ' The condition comes without the where keyword, and the trailing number equals the count
        ' of fields passed.
        Db.updateS("party", {"name", "ccode"}, {"Ravi S", "9"}, "acode = 2", 2)
        Assert.Equal("Ravi S", Db.SelectString("select name from party where ccode = 9"))
        Assert.Equal("Asha", Db.SelectString("select name from party where acode = 1"))
        ' With no condition every row changes: acode 1 was already 1 and acode 2 goes from 0 to 1,
        ' so the sum is 2.
        Db.updateS("party", {"active"}, {"1"}, 1)
        Assert.Equal(2, Db.SelectInt("select sum(active) from party"))
    End Sub

    <Fact>
    Public Sub Deletes()
        ' Delete opens a dialog and DeleteS opens none; between them both rows go, leaving a count
        ' of 0.
        Assert.Equal({"Record Deleted successfully"}, Dialogs(Sub() Db.Delete("delete from party where acode = 1")))
        Assert.Empty(Dialogs(Sub() Db.DeleteS("delete from party where acode = 2")))
        Assert.Equal(0, Db.SelectInt("select count(*) from party"))
    End Sub

    <Fact>
    Public Sub ReadsOneValue()
        Assert.Equal("Ravi", Db.SelectString("select name from party where ccode = 8"))
        ' ccode 7 + 8 gives 15, and limitamt 1500.5 + 250 gives 1750.5; both values are exact in
        ' binary, so Double equality holds.
        Assert.Equal(15, Db.SelectInt("select sum(ccode) from party"))
        Assert.Equal(1750.5, Db.SelectDouble("select sum(limitamt) from party"))
        Assert.Equal(#4/1/2026#, Db.SelectDate("select joined from party where acode = 1"))
        ' active 1 reads as True and 0 as False.
        Assert.True(Db.SelectBool("select active from party where acode = 1"))
        Assert.False(Db.SelectBool("select active from party where acode = 2"))
        ' A null result becomes the empty string, Date.MinValue, 0 or 0.0 according to the method,
        ' and the date case opens no dialog.
        Assert.Equal("", Db.SelectString("select null"))
        Assert.Empty(Dialogs(Sub() Assert.Equal(Date.MinValue, Db.SelectDate("select null"))))
        Assert.Equal(0, Db.SelectInt("select null"))
        Assert.Equal(0.0, Db.SelectDouble("select null"))
    End Sub

    <Fact>
    Public Sub ReadsAWholeResult()
        ' After ordering by acode, Rows(1) is the second row, acode 2.
        Assert.Equal("Ravi", Db.SelectQ("select name from party order by acode").Rows(1)(0))
        Dim Grid As New DataGridView
        Db.loadGrid("select name, ccode from party", Grid)
        Assert.Equal(2, DirectCast(Grid.DataSource, DataTable).Rows.Count)
        Assert.Equal(0, OpenHandles())
    End Sub

    <Fact>
    Public Sub FillsComboAndListBoxes()
        Dim Combo As New ComboBox
        ' In this class each loadCBO call replaces what the combo held, so two calls still leave
        ' two items; the call with acode stores MyList items, and item 1 carries acode 2.
        Db.loadCBO("party", "name", Combo)
        Db.loadCBO("party", "name", "acode", Combo)
        Assert.Equal({"Asha", "Ravi"}, Shown(Combo.Items))
        Assert.Equal(2, DirectCast(Combo.Items(1), UDBF.MyList).ItemData)
        ' The filter text starts with a space and the where keyword, and only acode 1 has ccode 7.
        Db.loadCBO("party", "name", "acode", Combo, " where ccode = 7")
        Assert.Equal(1, DirectCast(Combo.Items.Cast(Of Object).Single(), UDBF.MyList).ItemData)
        Db.loadCBO("party", "name", Combo, " where ccode = 8")
        Assert.Equal({"Ravi"}, Shown(Combo.Items))

        Dim List As New ListBox
        ' The second call replaces the list with the ccode 8 row, and the rest append: 1 + 1 + 2 +
        ' 1 + 1 gives six items, the first still a MyList with acode 2.
        Db.loadListBox("party", "name", "acode", List)
        Db.loadListBox("party", "name", "acode", List, " where ccode = 8")
        Db.loadListBox("party", "name", List, 7)
        Db.loadList("party", "name", List)
        ' loadList takes its condition with the where keyword and no leading space, while the next
        ' call passes a whole query.
        Db.loadList("party", "name", List, "where ccode = 8")
        Db.loadList("select name from party where ccode = 7", List)
        Assert.Equal({"Ravi", "Asha", "Asha", "Ravi", "Ravi", "Asha"}, Shown(List.Items))
        Assert.Equal(2, DirectCast(List.Items(0), UDBF.MyList).ItemData)
        Assert.Equal(0, OpenHandles())
    End Sub

    <Fact>
    Public Sub ExportsAQueryToXml()
        ' ReadXml would infer every column as a string, so limitamt reading back as Double means
        ' writeXML put a schema in the file.
        Db.writeXML("party.xml", "select name, limitamt from party order by acode")
        Dim Data As New DataSet
        Data.ReadXml("party.xml")
        Assert.Equal(GetType(Double), Data.Tables(0).Columns("limitamt").DataType)
        Assert.Equal("Ravi", Data.Tables(0).Rows(1)("name"))
    End Sub

    <Fact>
    Public Sub ReportsAFailedStatement()
        ' A failed updateS opens two dialogs: the error text first, then the statement.
        Dim Said As List(Of String) = Dialogs(Sub() Db.updateS("update nosuchtable set a = 1"))
        Assert.Contains("nosuchtable", Said(0))
        Assert.Equal("update nosuchtable set a = 1", Said(1))

        ' Taking the log length before the call lets Substring keep only what this failure
        ' appends.
        Dim Before As Integer = TodaysLog().Length
        Said = Dialogs(Sub() Db.writeXML("bad.xml", "select * from nosuchtable"))
        Dim Logged As String = TodaysLog().Substring(Before)
        ' The entry holds the dialog text after "Details :", the method name, and the statement
        ' after "Query String :".
        Assert.Contains("Details :" & Said.Single(), Logged)
        Assert.Contains("writeXML", Logged)
        Assert.Contains("Query String :select * from nosuchtable", Logged)
    End Sub

    <Fact>
    Public Sub ReadsTheAccounts()
        Db.updateS("create table master (ccode integer, cashac integer, sessions text)")
        Db.updateS("create table acheadbal (acode integer, ccode integer, sessions text, opbal double, dc text)")
        Db.updateS("create table partyledger (acode integer, ccode integer, sessions text, amount double, dc text)")
        Db.InsertS("master", {"ccode", "cashac", "sessions"}, {"7", "101", "2026-27"}, 3)
        Db.InsertS("acheadbal", {"acode", "ccode", "sessions", "opbal", "dc"}, {"1", "7", "2026-27", "1000", "C"}, 5)
        Db.InsertS("acheadbal", {"acode", "ccode", "sessions", "opbal", "dc"}, {"2", "7", "2026-27", "200", "D"}, 5)
        ' Of the five ledger rows, the third (another session) and the fourth (ccode 8) must be
        ' left out of acode 1's balance.
        For Each Row As String() In {({"1", "7", "2026-27", "300", "C"}), ({"1", "7", "2026-27", "450", "D"}), ({"1", "7", "2025-26", "999", "C"}), ({"1", "8", "2026-27", "999", "D"}), ({"2", "7", "2026-27", "50", "C"})}
            Db.InsertS("partyledger", {"acode", "ccode", "sessions", "amount", "dc"}, Row, 5)
        Next
        ' getCompCode and getCashAC return the ccode and cashac of master's one row, and
        ' loadSession returns its sessions text.
        Assert.Equal(7, Db.getCompCode())
        Assert.Equal(101, Db.getCashAC())
        Assert.Equal("2026-27", Db.loadSession())
        ' For acode 1, credits 1000 + 300 = 1300 less the 450 debit give 850; for acode 2, the 50
        ' credit less the 200 debit gives -150, so C counts positive and D negative.
        Assert.Equal(850.0, Db.getACBalance(1, 7))
        Assert.Equal(-150.0, Db.getACBalance(2, 7))
    End Sub
End Class
