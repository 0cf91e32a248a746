' UDBF.ODBC through unixODBC and the MariaDB Unicode driver, on the server that the settings name.
Public Class ODBCTests
    ''' <summary>
    ''' Connects with the MariaDB Unicode string from Helpers; xUnit builds a new instance for each
    ''' test, so the constructor runs before every test.
    ''' </summary>
    Private ReadOnly Db As New UDBF.ODBC(OdbcConnString)

    Public Sub New()
        UseWorkFolder()
        ' UpdateS also runs raw DDL, and the rebuild resets auto_increment, so the rows get ids 1
        ' and 2.
        Db.UpdateS("drop table if exists stock")
        ' instock is tinyint(1), MariaDB's boolean form, which SelectBool reads as True or False.
        Db.UpdateS("create table stock (id int auto_increment primary key, name varchar(40), qty int, price double, instock tinyint(1), ccode int)")
        Db.InsertS("stock", {"name", "qty", "price", "instock", "ccode"}, {"Pen", "10", "2.5", "1", "7"}, 5)
        Db.InsertS("stock", {"name", "qty", "price", "instock", "ccode"}, {"Ink", "4", "12.75", "0", "8"}, 5)
    End Sub

    <Fact>
    Public Sub ConnectsFromAConnectionString()
        Dim Other As New UDBF.ODBC()
        Other.ConnString = OdbcConnString
        Assert.Equal(Database, Other.SelectString("select database()"))
        ' This constructor takes the connection string first and the form second.
        Assert.Equal(2, New UDBF.ODBC(OdbcConnString, New Form).SelectInt("select count(*) from stock"))
    End Sub

    <Fact>
    Public Sub RunsStatements()
        Dim Before As Integer = ServerConnections()
        Assert.Equal({"Updation Successful"}, Dialogs(Sub() Db.Update("update stock set qty = 11 where name = 'Pen'")))
        Assert.Equal(11, Db.SelectInt("select qty from stock where name = 'Pen'"))
        ' UpdateS opens no dialog and returns 0 on success; a failed UpdateS further down returns
        ' -1.
        Assert.Empty(Dialogs(Sub() Assert.Equal(0, Db.UpdateS("update stock set qty = 12 where name = 'Pen'"))))
        Assert.Equal(12, Db.SelectInt("select qty from stock where name = 'Pen'"))
        Dialogs(Sub() Db.Update(OdbcConnString, "update stock set qty = 13 where name = 'Pen'"))
        Assert.Equal(13, Db.SelectInt("select qty from stock where name = 'Pen'"))
        Assert.Equal(Before, ServerConnections())
    End Sub

    <Fact>
    Public Sub InsertsFromFieldsAndValues()
        Assert.Equal({"Record Added Successfully"}, Dialogs(Sub() Assert.Equal(1, Db.Insert("stock", {"name", "qty"}, {"O'Neil's", "3"}, 2))))
        ' The doubled quotes in the query match both apostrophes that Insert stored.
        Assert.Equal(3, Db.SelectInt("select qty from stock where name = 'O''Neil''s'"))
        Assert.Empty(Dialogs(Sub() Assert.Equal(1, Db.InsertS("stock", {"name"}, {"Nib"}, 1))))
        ' Ids 1 and 2 come from the constructor and 3 from the insert above, so this row gets 4.
        Assert.Equal("Nib", Db.SelectString("select name from stock where id = 4"))
        Dialogs(Sub() Assert.Equal(1, Db.Insert(Host, User, Password, Database, "stock", {"name", "qty"}, {"Cap", "27"}, 2)))
        Assert.Equal(27, Db.SelectInt("select qty from stock where name = 'Cap'"))
        ' Id 4 is already taken, so Insert fails and returns 0 instead of 1.
        Dialogs(Sub() Assert.Equal(0, Db.Insert("stock", {"id", "name"}, {"4", "Nib"}, 2)))
    End Sub

    <Fact>
    Public Sub UpdatesFromFieldsAndValues()
        ' The condition limits the change to the qty 10 row, so the other keeps qty 4.
        Db.UpdateS("stock", {"qty", "price"}, {"20", "3.5"}, "name = 'Pen'", 2)
        Assert.Equal(3.5, Db.SelectDouble("select price from stock where name = 'Pen'"))
        Assert.Equal(4, Db.SelectInt("select qty from stock where name = 'Ink'"))
        ' With no condition every row gets qty 0, so the sum is 0.
        Db.UpdateS("stock", {"qty"}, {"0"}, 1)
        Assert.Equal(0, Db.SelectInt("select sum(qty) from stock"))
    End Sub

    <Fact>
    Public Sub Deletes()
        Db.InsertS("stock", {"name"}, {"Nib"}, 1)
        Db.InsertS("stock", {"name"}, {"Cap"}, 1)
        Dim Before As Integer = ServerConnections()
        Assert.Equal({"Delete Successful"}, Dialogs(Sub() Db.Delete("delete from stock where name = 'Pen'")))
        ' DeleteS returns 0 though a row goes, as UpdateS does on success.
        Assert.Equal(0, Db.DeleteS("delete from stock where name = 'Ink'"))
        Dialogs(Sub() Db.Delete(OdbcConnString, "delete from stock where name = 'Nib'"))
        Db.DeleteS(OdbcConnString, "delete from stock where name = 'Cap'")
        Assert.Equal(0, Db.SelectInt("select count(*) from stock"))
        Assert.Equal(Before, ServerConnections())
    End Sub

    <Fact>
    Public Sub ReadsOneValue()
        Assert.Equal("Ink", Db.SelectString("select name from stock where qty = 4"))
        Assert.Equal(14, Db.SelectInt("select sum(qty) from stock"))
        Assert.Equal(-5000000000L, Db.SelectLong("select -5000000000"))
        ' SUM over an int column is a DECIMAL in MariaDB, so SelectLong must convert from that
        ' type to give 14; running inside Dialogs keeps any dialog from blocking the call.
        Dialogs(Sub() Assert.Equal(14L, Db.SelectLong("select sum(qty) from stock")))
        ' 2.5 and 12.75 are exact in binary, so equality holds for both Single and Double.
        Assert.Equal(2.5!, Db.SelectSingle("select price from stock where name = 'Pen'"))
        Assert.Equal(12.75, Db.SelectDouble("select price from stock where name = 'Ink'"))
        Assert.True(Db.SelectBool("select instock from stock where name = 'Pen'"))
        Assert.False(Db.SelectBool("select instock from stock where name = 'Ink'"))
        Assert.Equal("2", Db.getMaxValue("stock", "id"))
        Assert.Equal("1", Db.getMaxValue("stock", "id", "name = 'Pen'"))
    End Sub

    <Fact>
    Public Sub ReadsNullAsZeroOrEmpty()
        Assert.Equal("", Db.SelectString("select null"))
        Assert.Equal(0, Db.SelectInt("select null"))
        Assert.Equal(0L, Db.SelectLong("select null"))
        Assert.Equal(0.0!, Db.SelectSingle("select null"))
        Assert.Equal(0.0, Db.SelectDouble("select null"))
        Db.DeleteS("delete from stock")
        ' On an empty table getMaxValue gives "0" rather than an empty string.
        Assert.Equal("0", Db.getMaxValue("stock", "id"))
    End Sub

    <Fact>
    Public Sub ReadsAWholeResult()
        Assert.Equal(2, Db.SelectQ("select * from stock").Rows.Count)
        Assert.Equal("Pen", Db.SelectQ(OdbcConnString, "select name from stock order by id").Rows(0)(0))
        ' Elsewhere points at information_schema, where stock does not exist, so results can only
        ' come through the per-call connection details; LogMode off keeps errors out of dialogs.
        Dim Elsewhere As New UDBF.ODBC(OdbcConnString.Replace("Database=" & Database, "Database=information_schema")) With {.LogMode = False}
        Assert.Equal(1, Elsewhere.SelectQ(Host, User, Password, Database, "select name from stock where qty < 5").Rows.Count)
        Dim Grid As New DataGridView
        Db.loadGrid("select name, qty from stock", Grid)
        Assert.Equal(2, DirectCast(Grid.DataSource, DataTable).Rows.Count)
        Dim Table As DataTable = Elsewhere.loadGrid(Host, User, Password, Database, "select name from stock where qty < 5", Grid)
        Assert.Same(Table, Grid.DataSource)
        Assert.Equal("Ink", Table.Rows(0)(0))
    End Sub

    <Fact>
    Public Sub FillsComboAndListBoxes()
        Dim Combo As New ComboBox
        Db.loadCBO("stock", "name", Combo)
        Assert.Equal({"Pen", "Ink"}, Shown(Combo.Items))
        ' Without an id column the items are replaced: two names, then the one with qty under 5.
        Db.loadCBO("stock", "name", Combo, " where qty < 5")
        Assert.Equal({"Ink"}, Shown(Combo.Items))
        Db.loadCBO("stock", "name", "qty > 0", Combo, 7)
        Assert.Equal({"Ink", "Pen"}, Shown(Combo.Items))
        Db.loadCBO("stock", "name", "id", Combo)
        Assert.Equal(2, DirectCast(Combo.Items(1), UDBF.MyList).ItemData)
        ' The id overload also replaces the items: only the qty 10 row remains, with id 1.
        Db.loadCBO("stock", "name", "id", Combo, " where qty > 5")
        Assert.Equal({"Pen"}, Shown(Combo.Items))
        Assert.Equal(1, DirectCast(Combo.Items(0), UDBF.MyList).ItemData)

        Dim List As New ListBox
        Db.loadListbox("stock", "name", List)
        Db.loadListbox("stock", "name", List, 8)
        Db.loadListbox("stock", "name", "qty > 5", List, 7)
        Db.loadListbox("stock", "name", "id", List)
        Db.loadListbox("stock", "name", "id", List, "qty < 5")
        ' ListBox calls append: 2 + 1 + 1 + 2 + 1 gives seven items, and the last, from the qty <
        ' 5 call, carries id 2.
        Assert.Equal({"Pen", "Ink", "Ink", "Pen", "Pen", "Ink", "Ink"}, Shown(List.Items))
        Assert.Equal(2, DirectCast(List.Items(6), UDBF.MyList).ItemData)
    End Sub

    <Fact>
    Public Sub ExportsAQueryToXml()
        ' ReadXml would infer every column as a string, so price reading back as Double means
        ' writeXML put a schema in the file.
        Db.writeXML("stock.xml", "select name, price from stock order by id")
        Dim Data As New DataSet
        Data.ReadXml("stock.xml")
        Assert.Equal(GetType(Double), Data.Tables(0).Columns("price").DataType)
        Assert.Equal("Ink", Data.Tables(0).Rows(1)("name"))

        ' On Linux c:\conf.xml is a file of that name in the work folder; deleting it first means
        ' the check reads this call's output.
        File.Delete("c:\conf.xml")
        Assert.Equal({"success"}, Dialogs(Sub() Db.writeXML()))
        Assert.Contains("<birthday>1999-12-12</birthday>", File.ReadAllText("c:\conf.xml"))
    End Sub

    <Fact>
    Public Sub ReportsAFailedStatement()
        Dim Before As Integer = TodaysLog().Length
        ' A failed UpdateS returns -1 and opens one dialog; the log gets the method name, the
        ' dialog text after "Details :" and the statement after "Query String :".
        Dim Said As List(Of String) = Dialogs(Sub() Assert.Equal(-1, Db.UpdateS("update nosuchtable set a = 1")))
        Assert.Contains("nosuchtable", Said.Single())
        Dim Logged As String = TodaysLog().Substring(Before)
        Assert.Contains("Error :", Logged)
        Assert.Contains("UpdateS", Logged)
        Assert.Contains("Details :" & Said.Single(), Logged)
        Assert.Contains("Query String :update nosuchtable set a = 1", Logged)

        ' With LogMode off a failure opens no dialog, but its statement is still logged.
        Db.LogMode = False
        Assert.Empty(Dialogs(Sub() Db.SelectQ("select * from nosuchtable")))
        Assert.Contains("Query String :select * from nosuchtable", TodaysLog().Substring(Before))
    End Sub

    <Fact>
    Public Sub ReadsTheAccountsMaster()
        Db.UpdateS("drop table if exists master")
        Db.UpdateS("create table master (ccode int, cashac int, sessions varchar(10))")
        Db.InsertS("master", {"ccode", "cashac", "sessions"}, {"7", "101", "2026-27"}, 3)
        ' getCompCode, getCashAC and LoadSession each read one column of master's only row.
        Assert.Equal(7, Db.getCompCode())
        Assert.Equal(101, Db.getCashAC())
        Assert.Equal("2026-27", Db.LoadSession())
    End Sub

    <Fact>
    Public Sub DropsEverySpace()
        ' Every space goes, inside the text as well as at its ends.
        Assert.Equal("abc", Db.Trim(" a b  c "))
    End Sub
End Class
