' Stand-in for the Jet OLE DB provider, which Mono and Linux lack (Mono's OleDb classes only throw).
' Built into UDBF.dll off Windows alone, it holds the OleDb members that Access.vb calls and hands
' their work to System.Data.Odbc and the SQLite3 ODBC driver: the file that Data Source names is an
' SQLite database, and ? parameters bind by position, as in OLE DB.
Imports System.Data.Common
Imports System.Data.Odbc

Namespace Global.System.Data.OleDb

    Friend Class OleDbConnection
        Friend ReadOnly Connection As New OdbcConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        ''' <summary>
        ''' This is write-only here, whereas OleDbConnection.ConnectionString can also be read back.
        ''' </summary>
        Public WriteOnly Property ConnectionString As String
            Set(ByVal value As String)
                Dim Builder As New DbConnectionStringBuilder
                Builder.ConnectionString = value
                ' Only Data Source is kept, and the Provider and Jet OLEDB:Database Password parts
                ' are dropped, so no password is checked; OleDbConnection hands the whole string
                ' to the provider it names.
                Connection.ConnectionString = "Driver=SQLite3;Database=" & Builder("Data Source") & ";"
            End Set
        End Property

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub

        Public Sub Dispose()
            Connection.Dispose()
        End Sub
    End Class

    Friend Class OleDbCommand
        Friend ReadOnly Command As New OdbcCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal Query As String)
            Command.CommandText = Query
        End Sub

        Public WriteOnly Property Connection As OleDbConnection
            Set(ByVal value As OleDbConnection)
                Command.Connection = value.Connection
            End Set
        End Property

        Public Property CommandText As String
            Get
                Return Command.CommandText
            End Get
            Set(ByVal value As String)
                Command.CommandText = value
            End Set
        End Property

        Public WriteOnly Property CommandTimeout As Integer
            Set(ByVal value As Integer)
                Command.CommandTimeout = value
            End Set
        End Property

        Public ReadOnly Property Parameters As OdbcParameterCollection
            Get
                Return Command.Parameters
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return Command.ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Command.ExecuteReader())
        End Function
    End Class

    Friend Class OleDbDataReader
        Dim mReader As OdbcDataReader

        Public Sub New(ByVal Reader As OdbcDataReader)
            mReader = Reader
        End Sub

        Public Function Read() As Boolean
            Return mReader.Read()
        End Function

        Public Function GetValue(ByVal i As Integer) As Object
            Return mReader.GetValue(i)
        End Function
    End Class

    Friend Class OleDbDataAdapter
        Dim mAdapter As New OdbcDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(ByVal Command As OleDbCommand)
            SelectCommand = Command
        End Sub

        Public WriteOnly Property SelectCommand As OleDbCommand
            Set(ByVal value As OleDbCommand)
                mAdapter.SelectCommand = value.Command
            End Set
        End Property

        Public Function Fill(ByVal Table As DataTable) As Integer
            Return mAdapter.Fill(Table)
        End Function

        Public Function Fill(ByVal Data As DataSet) As Integer
            Return mAdapter.Fill(Data)
        End Function
    End Class

End Namespace
