' A small Windows Forms program that uses UDBF as its users do, on the MariaDB server that the
' settings UDBF_HOST, UDBF_DB, UDBF_USER and UDBF_PASSWORD name.
Public Class Program
    Inherits Form

    Dim Db As UDBF.MySQL
    Dim Fields As New Panel
    Dim NameBox As New TextBox
    Dim CityBox As New TextBox
    Dim People As New ComboBox
    Dim Code As New Label
    Dim Grid As New DataGridView

    Public Sub New()
        Text = "UDBF example"
        SetBounds(0, 0, 480, 360)
        Fields.Dock = DockStyle.Top
        Fields.Height = 76
        NameBox.SetBounds(10, 10, 150, 24)
        CityBox.SetBounds(170, 10, 150, 24)
        People.SetBounds(10, 42, 150, 24)
        Code.SetBounds(170, 46, 150, 24)
        Fields.Controls.AddRange({NameBox, CityBox, People, Code})
        Grid.Dock = DockStyle.Fill
        Controls.Add(Grid)
        ' Docking is laid out from the last control added to the first, so Fields takes the top
        ' strip before Grid fills the rest; the other order would let the panel cover the top of
        ' the grid.
        Controls.Add(Fields)

        Db = New UDBF.MySQL(Me, Setting("UDBF_HOST", "localhost"), Setting("UDBF_DB", "udbf_test"), Setting("UDBF_USER", "udbf"), Setting("UDBF_PASSWORD", "udbf"))
        Db.EnableEnterKey()
        ' With an id column, loadCBO fills the combo with MyList items, so the cast yields the id
        ' behind the chosen name.
        AddHandler People.SelectedIndexChanged, Sub() Code.Text = "Code: " & DirectCast(People.SelectedItem, UDBF.MyList).ItemData
    End Sub

    ''' <summary>
    ''' A variable that is missing or empty falls back to its default, so with nothing set the
    ''' example uses localhost and the udbf_test database.
    ''' </summary>
    Private Shared Function Setting(ByVal Name As String, ByVal DefaultValue As String) As String
        Dim Value As String = Environment.GetEnvironmentVariable(Name)
        Return If(String.IsNullOrEmpty(Value), DefaultValue, Value)
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Rebuilding the table on every load resets auto_increment, so the three rows always get
        ' ids 1, 2 and 3.
        Db.RunCommand("drop table if exists example_people")
        Db.RunCommand("create table example_people (id int auto_increment primary key, name varchar(40), city varchar(40))")
        Db.InsertS("example_people", {"name", "city"}, {"Asha", "Pune"}, 2)
        Db.InsertS("example_people", {"name", "city"}, {"Ravi", "Nagpur"}, 2)
        Db.InsertS("example_people", {"name", "city"}, {"Meena", "Nashik"}, 2)
        Db.loadCBO("example_people", "name", "id", People)
        Db.loadGrid("select id, name, city from example_people", Grid)
        ' Setting the index raises SelectedIndexChanged, so Code shows an id as soon as the form
        ' appears.
        People.SelectedIndex = 1
    End Sub

    Public Shared Sub Main()
        Application.Run(New Program)
    End Sub
End Class
