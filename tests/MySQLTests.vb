' UDBF.MySQL against the MariaDB server that the settings name.
Public Class MySQLTests
    ''' <summary>
    ''' Field initializers run before the constructor body, so Db is ready when New rebuilds the
    ''' table; this four-string constructor takes no form.
    ''' </summary>
    Private ReadOnly Db As New UDBF.MySQL(Host, Database, User, Password)

    Public Sub New()
        UseWorkFolder()
        ' Dropping and re-creating the table resets auto_increment, so the two rows always get ids
        ' 1 and 2, which getMaxValue and the id checks rely on.
        Db.RunCommand("drop table if exists people")
        Db.RunCommand("create table people (id int auto_increment primary key, name varchar(40), age int, born date, weight double)")
        Db.InsertS("people", {"name", "age", "born", "weight"}, {"Asha", "31", "1994-05-06", "55.5"}, 4)
        Db.InsertS("people", {"name", "age", "born", "weight"}, {"Ravi", "45", "1980-01-02", "72.25"}, 4)
    End Sub

    <Fact>
    Public Sub ConnectsFromItsProperties()
        ' Built empty and given its settings as properties; reading database() back shows that
        ' those properties reach the connection.
        Dim Other As New UDBF.MySQL()
        Other.Host = Host
        Other.Database = Database
        Other.User = User
        Other.Password = Password
        Assert.Equal(Database, Other.SelectString("select database()"))
        ' Nothing is passed for the form, and the port is given as text.
        Assert.Equal(2, New UDBF.MySQL(Nothing, Host, Database, User, Password, "3306").SelectInt("select count(*) from people"))
    End Sub

    <Fact>
    Public Sub RunsStatements()
        ' Counting the account's server connections before and after shows that none of these
        ' calls leaves a connection open.
        Dim Before As Integer = ServerConnections()
        Assert.Equal(1, Db.RunCommand("update people set age = 32 where name = 'Asha'"))
        Assert.Equal(32, Db.SelectInt("select age from people where name = 'Asha'"))
        Assert.Equal({"Updation Successful"}, Dialogs(Sub() Db.Update("update people set age = 33 where name = 'Asha'")))
        Assert.Equal(33, Db.SelectInt("select age from people where name = 'Asha'"))
        Assert.Empty(Dialogs(Sub() Db.UpdateS("update people set age = 34 where name = 'Asha'")))
        Assert.Equal(34, Db.SelectInt("select age from people where name = 'Asha'"))
        ' This overload runs the statement on the connection string it is given; its dialog is
        ' closed but not checked.
        Dialogs(Sub() Db.Update(Db.getConnString(), "update people set age = 35 where name = 'Asha'"))
        Assert.Equal(35, Db.SelectInt("select age from people where name = 'Asha'"))

        ' The table is emptied first, so ResetCounter can set auto_increment back and the next
        ' insert gets id 1.
        Db.DeleteS("delete from people")
        Db.ResetCounter("people")
        Db.InsertS("people", {"name"}, {"Meena"}, 1)
        Assert.Equal(1, Db.SelectInt("select id from people where name = 'Meena'"))
        Assert.Equal(Before, ServerConnections())
    End Sub

    <Fact>
    Public Sub InsertsFromFieldsAndValues()
        Assert.Equal({"Record Added Successfully"}, Dialogs(Sub() Assert.Equal(1, Db.Insert("people", {"name", "age"}, {"O'Neil", "50"}, 2))))
        Assert.Equal(50, Db.SelectInt("select age from people where name = 'O''Neil'"))
        ' This overload takes the server, user, password and database before the table, so it
        ' builds its own connection.
        Dialogs(Sub() Assert.Equal(1, Db.Insert(Host, User, Password, Database, "people", {"name", "age"}, {"Kiran", "27"}, 2)))
        Assert.Equal(27, Db.SelectInt("select age from people where name = 'Kiran'"))
        Assert.Equal(1, Db.InsertS("people", {"id", "name"}, {"9", "Nila"}, 2))
        ' Inserting id 9 a second time breaks the primary key, so InsertS returns 0, and Dialogs
        ' closes whatever dialog the failure opens.
        Dialogs(Sub() Assert.Equal(0, Db.InsertS("people", {"id", "name"}, {"9", "Nila"}, 2)))
    End Sub

    <Fact>
    Public Sub UpdatesFromFieldsAndValues()
        ' The condition limits the change to one row, so the other keeps age 31.
        Db.UpdateS("people", {"age", "weight"}, {"40", "60.5"}, "name = 'Ravi'", 2)
        Assert.Equal(40, Db.SelectInt("select age from people where name = 'Ravi'"))
        Assert.Equal(31, Db.SelectInt("select age from people where name = 'Asha'"))
        ' With no condition both rows get weight 70, so the count is 2.
        Db.UpdateS("people", {"weight"}, {"70"}, 1)
        Assert.Equal(2, Db.SelectInt("select count(*) from people where weight = 70"))
    End Sub

    <Fact>
    Public Sub Deletes()
        Db.InsertS("people", {"name"}, {"Kiran"}, 1)
        Db.InsertS("people", {"name"}, {"Meena"}, 1)
        Dim Before As Integer = ServerConnections()
        Assert.Equal({"Delete Successful"}, Dialogs(Sub() Db.Delete("delete from people where name = 'Asha'")))
        ' DeleteS gives 0 here though a row goes, while a failed DeleteS below gives -1, so its
        ' result marks success, not a row count.
        Assert.Equal(0, Db.DeleteS("delete from people where name = 'Ravi'"))
        Dialogs(Sub() Db.Delete(Db.getConnString(), "delete from people where name = 'Kiran'"))
        Db.DeleteS(Db.getConnString(), "delete from people where name = 'Meena'")
        Assert.Equal(0, Db.SelectInt("select count(*) from people"))
        Assert.Equal(Before, ServerConnections())
    End Sub

    <Fact>
    Public Sub ReadsOneValue()
        Assert.Equal("Ravi", Db.SelectString("select name from people where age = 45"))
        ' The ages 31 + 45 give 76.
        Assert.Equal(76, Db.SelectInt("select sum(age) from people"))
        ' A value beyond Integer range checks that SelectLong keeps all 64 bits.
        Assert.Equal(-5000000000L, Db.SelectLong("select -5000000000"))
        ' 55.5 and 72.25 are exact in binary, so equality holds for both Single and Double.
        Assert.Equal(55.5!, Db.SelectSingle("select weight from people where name = 'Asha'"))
        Assert.Equal(72.25, Db.SelectDouble("select weight from people where name = 'Ravi'"))
        Assert.Equal(#1/2/1980#, Db.SelectDate("select born from people where name = 'Ravi'"))
        ' getMaxValue returns text: the highest id, "2", or "1" under the condition; on an empty
        ' table the test below expects "0".
        Assert.Equal("2", Db.getMaxValue("people", "id"))
        Assert.Equal("1", Db.getMaxValue("people", "id", "name = 'Asha'"))
    End Sub

    <Fact>
    Public Sub ReadsNullAsZeroOrEmpty()
        Assert.Equal("", Db.SelectString("select null"))
        Assert.Equal(0, Db.SelectInt("select null"))
        Assert.Equal(0L, Db.SelectLong("select null"))
        Assert.Equal(0.0!, Db.SelectSingle("select null"))
        Assert.Equal(0.0, Db.SelectDouble("select null"))
        ' A union that yields only a null row gives Date.MinValue, and a query with no rows at
        ' all, on the next line, gives the same without opening a dialog.
        Assert.Equal(Date.MinValue, Db.SelectDate("select born from people where born is null union select null"))
        Assert.Empty(Dialogs(Sub() Assert.Equal(Date.MinValue, Db.SelectDate("select born from people where id = 0"))))
        Db.DeleteS("delete from people")
        Assert.Equal("0", Db.getMaxValue("people", "id"))
    End Sub

    <Fact>
    Public Sub ReadsAWholeResult()
        Assert.Equal(2, Db.SelectQ("select * from people").Rows.Count)
        Assert.Equal("Asha", Db.SelectQ(Db.getConnString(), "select name from people order by id").Rows(0)(0))
        ' Elsewhere is connected to information_schema, where people does not exist, so its rows
        ' can only come through the connection details passed per call; LogNotify off keeps any
        ' error out of a dialog.
        Dim Elsewhere As New UDBF.MySQL(Host, "information_schema", User, Password) With {.LogNotify = False}
        Assert.Equal(1, Elsewhere.SelectQ(Host, User, Password, Database, "select name from people where age > 40").Rows.Count)
        Dim Grid As New DataGridView
        Db.loadGrid("select name, age from people", Grid)
        Assert.Equal(2, DirectCast(Grid.DataSource, DataTable).Rows.Count)
        Dim Table As DataTable = Elsewhere.loadGrid(Host, User, Password, Database, "select name from people where age > 40", Grid)
        ' The overload returns the same DataTable it sets as the grid's source.
        Assert.Same(Table, Grid.DataSource)
        Assert.Equal("Ravi", Table.Rows(0)(0))
    End Sub

    <Fact>
    Public Sub FillsComboAndListBoxes()
        Dim Combo As New ComboBox
        ' Without an id column each call replaces the items: two names, then one.
        Db.loadCBO("people", "name", Combo)
        Assert.Equal({"Asha", "Ravi"}, Shown(Combo.Items))
        Db.loadCBO("people", "name", Combo, " where age > 40")
        Assert.Equal({"Ravi"}, Shown(Combo.Items))
        Combo.Items.Clear()
        ' With an id column the calls append, so after Clear it is 2 + 1 = 3 items, the third a
        ' MyList with id 2.
        Db.loadCBO("people", "name", "id", Combo)
        Db.loadCBO("people", "name", "id", Combo, " where age > 40")
        Assert.Equal({"Asha", "Ravi", "Ravi"}, Shown(Combo.Items))
        Assert.Equal(2, DirectCast(Combo.Items(2), UDBF.MyList).ItemData)

        ' Only the second row gets ccode 7; the first keeps a null ccode.
        Db.RunCommand("alter table people add ccode int")
        Db.RunCommand("update people set ccode = 7 where name = 'Ravi'")
        Combo.Items.Clear()
        ' With the condition and 7, only the row whose ccode is 7 appears, though both rows pass
        ' age > 20.
        Db.loadCBO("people", "name", "age > 20", Combo, 7)
        Assert.Equal({"Ravi"}, Shown(Combo.Items))

        Dim List As New ListBox
        Db.loadListbox("people", "name", List)
        Db.loadListbox("people", "name", "age > 20", List, 7)
        Db.loadListbox("people", "name", List, 1)
        ' ListBox calls append: two rows, one for ccode 7, then both rows again with the trailing
        ' 1, five in all.
        Assert.Equal({"Asha", "Ravi", "Ravi", "Asha", "Ravi"}, Shown(List.Items))
        List.Items.Clear()
        Db.loadListbox("people", "name", "id", List)
        Db.loadListbox("people", "name", "id", List, "age > 40")
        ' loadCBO also fills a ListBox and appends to it; item 3 comes from this call, the only
        ' row under age 40, id 1.
        Db.loadCBO("people", "name", "id", List, " where age < 40")
        Assert.Equal({"Asha", "Ravi", "Ravi", "Asha"}, Shown(List.Items))
        Assert.Equal(1, DirectCast(List.Items(3), UDBF.MyList).ItemData)
    End Sub

    <Fact>
    Public Sub ExportsAQueryToXml()
        ' ReadXml would infer every column as a string, so age reading back as Integer means
        ' writeXML put a schema in the file.
        Db.writeXML("people.xml", "select name, age from people order by id")
        Dim Data As New DataSet
        Data.ReadXml("people.xml")
        Assert.Equal(GetType(Integer), Data.Tables(0).Columns("age").DataType)
        Assert.Equal("Ravi", Data.Tables(0).Rows(1)("name"))

        ' On Linux a backslash is an ordinary character, so c:\conf.xml is a file of that name in
        ' the work folder; deleting it first means the check reads this call's output.
        File.Delete("c:\conf.xml")
        Assert.Equal({"success"}, Dialogs(Sub() Db.writeXML()))
        Assert.Contains("<Address>2374 Ash St.</Address>", File.ReadAllText("c:\conf.xml"))
    End Sub

    <Fact>
    Public Sub ReportsAFailedStatement()
        ' Taking the log length before the call lets Substring keep only what this failure
        ' appends.
        Dim Before As Integer = TodaysLog().Length
        ' A failed RunCommand returns 0 and opens one dialog holding the server's error text.
        Dim Said As List(Of String) = Dialogs(Sub() Assert.Equal(0, Db.RunCommand("update nosuchtable set a = 1")))
        Assert.Contains("nosuchtable", Said.Single())
        Dim Logged As String = TodaysLog().Substring(Before)
        Assert.Contains("Error :", Logged)
        Assert.Contains("RunCommand", Logged)
        Assert.Contains("Details :" & Said.Single(), Logged)
        Assert.Contains("Query String :update nosuchtable set a = 1", Logged)

        ' With LogNotify off, a failure opens no dialog but is still logged, and DeleteS returns
        ' -1.
        Db.LogNotify = False
        Assert.Empty(Dialogs(Sub() Assert.Equal(-1, Db.DeleteS("delete from nosuchtable"))))
        Assert.Contains("Query String :delete from nosuchtable", TodaysLog().Substring(Before))
    End Sub

    <Fact>
    Public Sub LoadsTheSession()
        Db.RunCommand("drop table if exists master")
        Db.RunCommand("create table master (session varchar(10))")
        Db.InsertS("master", {"session"}, {"2026-27"}, 1)
        Assert.Equal("2026-27", Db.loadSession())
    End Sub

    <Fact>
    Public Sub WritesRupeesInWords()
        ' 1234567.89 splits into 12 lakh (100000 each), 34 thousand, 5 hundreds and 67, with 89
        ' paisa after "and".
        Assert.Equal("Rupees Twelve Lakh Thirty Four Thousand Five Hundreds Sixty Seven and Eighty Nine Paisa Only", Db.RupeesToWord(1234567.89))
        Assert.Equal("Rupees One Hundreds Five Only", Db.RupeesToWord(105))
        ' 50200300 is 5 crore (10000000 each), 2 lakh, no thousands and 3 hundreds; the empty
        ' thousands group is left out.
        Assert.Equal("Rupees Five Crore Two Lakh Three Hundreds Only", Db.RupeesToWord(50200300))
        Assert.Equal("Rupees Forty Two Only", Db.RupeesToWord(42))
    End Sub

    <Fact>
    Public Sub HelpsWithText()
        ' convertDate drops the zero in front of a one-digit day.
        Assert.Equal("2026-12-5", Db.convertDate("2026-12-05"))
        ' Unlike String.Trim, this removes every space, inside the text as well.
        Assert.Equal("abc", Db.Trim(" a b  c "))
    End Sub
End Class
