Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Xml
Imports System.IO

Public Class MySQL

    Public mForm As Form
    ''' <summary>
    ''' Connection settings are kept as text and concatenated unchanged into the string that
    ''' getConnString returns. These defaults apply to any instance whose constructor or properties
    ''' leave them unset.
    ''' </summary>
    Dim mUser As String = "root"
    Dim mDB As String = ""
    Dim mPassword As String = ""
    Dim mHost As String = "localhost"
    Dim mPort As String = "3306"
    ''' <summary>
    ''' Seconds to wait for a connection to open; it is emitted as Connection Timeout.
    ''' </summary>
    Dim mTimeOut As String = "1200"
    ''' <summary>
    ''' Seconds a command may run; it is emitted as default command timeout.
    ''' </summary>
    Dim mCommandTimeOut As String = "1200"
    Dim mProtocol As String = "socket"
    Dim mCharSet As String = "UTF8"
    Dim mEncryption As String = "false"
    Dim mIgnorePrepare As String = "false"
    ''' <summary>
    ''' When True, each caught database error is also shown in a message box. The log file entry is
    ''' written either way.
    ''' </summary>
    Dim mNotify As Boolean = True

    ''' <summary>
    ''' Switches the error message boxes on or off. The success boxes of Insert, Update and Delete
    ''' appear whatever this is set to.
    ''' </summary>
    Public Property LogNotify As Boolean
        Get
            Return mNotify
        End Get
        Set(value As Boolean)
            mNotify = value
        End Set
    End Property

    Public Property User As String
        Get
            Return mUser
        End Get
        Set(value As String)
            mUser = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return mPassword
        End Get
        Set(value As String)
            mPassword = value
        End Set
    End Property

    Public Property Database As String
        Get
            Return mDB
        End Get
        Set(value As String)
            mDB = value
        End Set
    End Property

    Public Property Host As String
        Get
            Return mHost
        End Get
        Set(value As String)
            mHost = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text because it is only ever concatenated into the connection string.
    ''' </summary>
    Public Property Port As String
        Get
            Return mPort
        End Get
        Set(value As String)
            mPort = value
        End Set
    End Property

    Public Property ConnectionTimeout As String
        Get
            Return mTimeOut
        End Get
        Set(value As String)
            mTimeOut = value
        End Set
    End Property

    Public Property DefaultCommandTimeout As String
        Get
            Return mCommandTimeOut
        End Get
        Set(value As String)
            mCommandTimeOut = value
        End Set
    End Property

    Public Property Encryption As String
        Get
            Return mEncryption
        End Get
        Set(value As String)
            mEncryption = value
        End Set
    End Property

    Public Property Charset As String
        Get
            Return mCharSet
        End Get
        Set(value As String)
            mCharSet = value
        End Set
    End Property

    Public Property Protocol As String
        Get
            Return mProtocol
        End Get
        Set(value As String)
            mProtocol = value
        End Set
    End Property

    Public Property IgnorePrepared As String
        Get
            Return mIgnorePrepare
        End Get
        Set(value As String)
            mIgnorePrepare = value
        End Set
    End Property


    ''' <summary>
    ''' Leaves every setting at its field default and mForm Nothing.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Keeps the form for EnableEnterKey, while the connection settings keep their defaults.
    ''' </summary>
    Public Sub New(ByVal mF As Form)
        mForm = mF
    End Sub

    ''' <summary>
    ''' Only the database name changes; host, user, password and port keep their defaults.
    ''' </summary>
    Public Sub New(ByVal Database As String)
        mDB = Database
    End Sub

    ''' <summary>
    ''' Sets the port to 3306 explicitly, the same value as the field default.
    ''' </summary>
    Public Sub New(ByVal mF As Form, ByVal Host As String, ByVal Database As String, ByVal User As String, ByVal Password As String)
        mForm = mF
        Me.User = User
        Me.Database = Database
        Me.Host = Host
        Me.Password = Password
        Me.Port = "3306"
    End Sub

    ''' <summary>
    ''' Without a form, EnableEnterKey cannot be used on an instance built this way.
    ''' </summary>
    Public Sub New(ByVal Host As String, ByVal Database As String, ByVal User As String, ByVal Password As String)
        mHost = Host
        mDB = Database
        mPassword = Password
        Me.User = User
    End Sub

    Public Sub New(ByVal mF As Form, ByVal Host As String, ByVal Database As String, ByVal User As String, ByVal Password As String, ByVal Port As String)
        mForm = mF
        Me.User = User
        Me.Database = Database
        Me.Host = Host
        Me.Password = Password
        Me.Port = Port
    End Sub

    Public Sub New(ByVal Host As String, ByVal Database As String, ByVal User As String, ByVal Password As String, ByVal Port As String)
        mHost = Host
        mDB = Database
        mPassword = Password
        Me.User = User
        Me.Port = Port
    End Sub

    ''' <summary>
    ''' Builds the connection string for every method that does not receive its own server details
    ''' or connection string. A new connection is created from it on each call.
    ''' </summary>
    Public Function getConnString() As String
        Dim MySQLServerDetails As String

        MySQLServerDetails = "host=" + mHost + ";database=" & mDB & ";User Id=" & mUser & ";password=" & mPassword & ";Connection Timeout=" + mTimeOut + ";Port=" + mPort + ";Encryption=" + mEncryption + ";default command timeout=" + mCommandTimeOut + ";Connection Timeout=" + mTimeOut + ";Protocol=" + mProtocol + ";CharSet=" + mCharSet + ";Ignore Prepare=" + mIgnorePrepare + ";"
        MySQLServerDetails = "host=" + mHost + ";database=" & mDB & ";User Id=" & mUser & ";password=" & mPassword & ";Connection Timeout=" + mTimeOut + ";Port=" + mPort + ";Protocol=" + mProtocol + ";Ignore Prepare=" + mIgnorePrepare + ";"
        ' The returned string carries host, database, User Id, password, Connection Timeout, Port,
        ' default command timeout, Protocol and CharSet, in that order. With the defaults and a
        ' database named shop it begins "host=localhost;database=shop;User Id=root;" and ends
        ' ";Protocol=socket;CharSet=UTF8;".
        MySQLServerDetails = "host=" + mHost + ";database=" & mDB & ";User Id=" & mUser & ";password=" & mPassword & ";Connection Timeout=" + mTimeOut + ";Port=" & mPort & ";default command timeout=" + mCommandTimeOut + ";Protocol=" + mProtocol + ";CharSet=" + mCharSet + ";"
        Return MySQLServerDetails
    End Function

    ''' <summary>
    ''' Minimal connection string for the overloads that take server details as arguments. Only
    ''' host, user id, password and database are set, so port, timeouts, protocol and charset fall
    ''' back to the connector's own defaults rather than this instance's fields.
    ''' </summary>
    Private Function getConnString(ByVal Host As String, ByVal User As String, ByVal Password As String, ByVal Database As String) As String
        Return "host=" + Host + ";user id=" + User + ";password=" + Password + ";database=" + Database + ";"
    End Function
    ''' <summary>
    ''' Parses rawDate with Visual Basic's implicit String-to-Date conversion, which follows the
    ''' current culture, and rebuilds it as year-month-day. Month and day are not zero-padded, so a
    ''' single-digit part gives one digit. Text that does not parse throws to the caller, since
    ''' nothing here catches it.
    ''' </summary>
    Public Function convertDate(ByVal rawDate As String) As String
        Dim dtOut As String

        Dim dt As Date

        dt = rawDate

        dtOut = dt.Year.ToString() + "-" + dt.Month.ToString() + "-" + dt.Day.ToString()

        Return dtOut

    End Function

    ''' <summary>
    ''' Executes a statement that returns no rows on a new connection built from getConnString. It
    ''' returns 1 on success and 0 on failure. Update, UpdateS, Delete and DeleteS use a different
    ''' convention: 0 for success and -1 for failure.
    ''' </summary>
    Public Function RunCommand(ByVal Query As String) As Integer

        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand

        Try
            MySQLConnection.ConnectionString = getConnString()
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = Query
            MySQLCommand.ExecuteNonQuery()
            MySQLConnection.Close()
            MySQLConnection.Dispose()

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            ' Each log entry starts with a blank line, then "Error :" with the stack trace,
            ' "Details :" with the message and "Query String :" with the text that was run, each
            ' on its own line.
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            MySQLConnection.Close()
            MySQLConnection.Dispose()

            Return 0
        Finally
            MySQLConnection.Close()
            MySQLConnection.Dispose()
        End Try
        MySQLConnection.Close()
        MySQLConnection.Dispose()
        Return 1
    End Function

    ''' <summary>
    ''' Fills a new DataTable from the query and binds it to the grid. Fill opens and closes the
    ''' still-closed connection itself, so no explicit Open is needed. The method returns 1 whether
    ''' or not the fill succeeded, so errors surface only through the message box and the log. On
    ''' failure the grid keeps its previous data source.
    ''' </summary>
    Public Function loadGrid(ByVal Query As String, ByVal Grid As DataGridView) As Integer

        Dim dtTable As New DataTable

        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim SqlDataAdapter As New MySqlClient.MySqlDataAdapter
        Dim MySQLCommand As New MySqlClient.MySqlCommand

        Try
            MySQLConnection.ConnectionString = getConnString()
            MySQLCommand.CommandText = Query
            SqlDataAdapter.SelectCommand = MySQLCommand
            SqlDataAdapter.SelectCommand.Connection = MySQLConnection
            SqlDataAdapter.Fill(dtTable)
            Grid.DataSource = dtTable

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)

        Finally
            MySQLConnection.Close()
            MySQLConnection.Dispose()
        End Try

        Return 1
    End Function

    ''' <summary>
    ''' Table is concatenated into the statement, so it must be a valid table name as written. The
    ''' method returns 1 when the ALTER ran and 0 when it failed and was reported.
    ''' </summary>
    Public Function ResetCounter(ByVal Table As String) As Integer

        Dim Query As String

        ' For Table "orders" the statement is "ALTER TABLE orders AUTO_INCREMENT = 1;".
        Query = "ALTER TABLE " & Table & " AUTO_INCREMENT = 1;"

        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand

        Try
            MySQLConnection.ConnectionString = getConnString()
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = Query
            MySQLCommand.ExecuteNonQuery()

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)

            Return 0
        Finally
            MySQLConnection.Close()
            MySQLConnection.Dispose()
        End Try

        Return 1
    End Function

    ''' <summary>
    ''' Returns the session column of the first row of master as text through SelectString. An empty
    ''' table, a NULL value and a failed query all give an empty string.
    ''' </summary>
    Public Function loadSession() As String

        Dim Session As String
        Session = SelectString("select session from master")
        Return Session
    End Function

    Public Function Insert(ByVal Host As String, ByVal User As String, ByVal Password As String, ByVal Database As String, ByVal Table As String, ByVal Fields As String(), ByVal Values As String(), ByVal Count As Integer) As Integer

        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim strSql As String
        Dim i As Integer

        MySQLConnection.ConnectionString = getConnString(Host, User, Password, Database)
        strSql = "insert into " + Table + "("
        ' After this loop i equals Count - 1, the index of the last column. A Count of 0 or 1
        ' leaves i at 0, so one column is written in either case.
        For i = 0 To (Count - 2)
            strSql = strSql + Fields(i) + ","
        Next
        ' With Count 3 and fields a, b, c, the text so far is "insert into T(a,b,c) values(". The
        ' next steps add "@v0,@v1,@v2) ".
        strSql = strSql + Fields(i) + ") values("
        For i = 0 To (Count - 2)
            strSql = strSql + "@v" & i & ","
            ' Each value is bound under the same name that appears in the text, so placeholder i
            ' matches Values(i). The values are bound as strings.
            MySQLCommand.Parameters.AddWithValue("@v" & i, Values(i))
        Next
        strSql = strSql + "@v" & i & ") "
        MySQLCommand.Parameters.AddWithValue("@v" & i, Values(i))

        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = strSql
            MySQLCommand.ExecuteNonQuery()
            ' This confirmation appears after every successful insert, independent of LogNotify.
            ' InsertS is the variant without it.
            MsgBox("Record Added Successfully")
            Return 1

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + strSql)

        Finally
            MySQLConnection.Close()
            MySQLConnection.Dispose()
        End Try


    End Function
    ''' <summary>
    ''' Uses the same statement building as the overload above but connects with getConnString, so
    ''' all of this instance's settings apply. It returns 1 on success and falls through to 0 on
    ''' failure.
    ''' </summary>
    Public Function Insert(ByVal Table As String, ByVal Fields As String(), ByVal Values As String(), ByVal Count As Integer) As Integer

        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim strSql As String
        Dim i As Integer

        MySQLConnection.ConnectionString = getConnString()
        strSql = "insert into " + Table + "("
        For i = 0 To (Count - 2)
            strSql = strSql + Fields(i) + ","
        Next
        strSql = strSql + Fields(i) + ") values("
        For i = 0 To (Count - 2)
            strSql = strSql + "@v" & i & ","
            MySQLCommand.Parameters.AddWithValue("@v" & i, Values(i))
        Next
        strSql = strSql + "@v" & i & ") "
        MySQLCommand.Parameters.AddWithValue("@v" & i, Values(i))

        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = strSql
            MySQLCommand.ExecuteNonQuery()
            MsgBox("Record Added Successfully")
            Return 1

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + strSql)

            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally

            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try


    End Function
    ''' <summary>
    ''' Counterpart of Insert with no confirmation box on success. Errors are still shown when
    ''' LogNotify is set and are logged in every case. It returns 1 on success and 0 by falling
    ''' through End Function on failure.
    ''' </summary>
    Public Function InsertS(ByVal Table As String, ByVal Fields As String(), ByVal Values As String(), ByVal Count As Integer) As Integer

        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim strSql As String
        Dim i As Integer

        MySQLConnection.ConnectionString = getConnString()
        strSql = "insert into " + Table + "("
        For i = 0 To (Count - 2)
            strSql = strSql + Fields(i) + ","
        Next
        strSql = strSql + Fields(i) + ") values("
        For i = 0 To (Count - 2)
            strSql = strSql + "@v" & i & ","
            MySQLCommand.Parameters.AddWithValue("@v" & i, Values(i))
        Next
        strSql = strSql + "@v" & i & ") "
        MySQLCommand.Parameters.AddWithValue("@v" & i, Values(i))

        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = strSql
            MySQLCommand.ExecuteNonQuery()
            Return 1
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + strSql)

            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally

            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try


    End Function

    ''' <summary>
    ''' Runs a query against a server given by the arguments and returns its rows. On failure the
    ''' same DataTable is returned, holding whatever Fill had loaded, possibly nothing. The return
    ''' value alone therefore does not tell an error from an empty result.
    ''' </summary>
    Public Function SelectQ(ByVal Host As String, ByVal User As String, ByVal Password As String, ByVal Database As String, ByVal Query As String) As DataTable
        Dim dtTable As New DataTable
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim SqlDataAdapter As New MySqlClient.MySqlDataAdapter
        Dim MySQLCommand As New MySqlClient.MySqlCommand

        Try
            MySQLConnection.ConnectionString = getConnString(Host, User, Password, Database)
            MySQLCommand.CommandText = Query
            SqlDataAdapter.SelectCommand = MySQLCommand
            SqlDataAdapter.SelectCommand.Connection = MySQLConnection
            SqlDataAdapter.Fill(dtTable)
            ' Returning inside Try still runs Finally, so the connection is closed on this path
            ' too.
            Return dtTable

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            MySQLConnection.Close()
            MySQLConnection.Dispose()

        Finally
            MySQLConnection.Close()
            MySQLConnection.Dispose()
        End Try
        MySQLConnection.Close()
        MySQLConnection.Dispose()
        Return dtTable
    End Function

    ''' <summary>
    ''' Reads the first column of the first row as text. No row gives an empty string. A NULL column
    ''' also becomes empty, because DBNull converts to an empty string. An error gives an empty
    ''' string after being reported.
    ''' </summary>
    Public Function SelectString(ByVal Query As String) As String

        Dim MySQLConnection As New MySqlClient.MySqlConnection

        Dim MySQLCommand As New MySqlClient.MySqlCommand


        Dim reader As MySqlDataReader

        Try
            MySQLConnection.ConnectionString = getConnString()
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = Query
            reader = MySQLCommand.ExecuteReader
            If (reader.Read) Then
                Return (reader.GetValue(0).ToString())
            Else
                Return ""
            End If
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)

            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Same as the server-argument overload, but takes a complete connection string, so any
    ''' connector option can be passed.
    ''' </summary>
    Public Function SelectQ(ByVal ConnString As String, ByVal Query As String) As DataTable
        Dim dtTable As New DataTable
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim SqlDataAdapter As New MySqlClient.MySqlDataAdapter
        Dim MySQLCommand As New MySqlClient.MySqlCommand

        Try
            MySQLConnection.ConnectionString = ConnString
            MySQLCommand.CommandText = Query
            SqlDataAdapter.SelectCommand = MySQLCommand
            SqlDataAdapter.SelectCommand.Connection = MySQLConnection
            SqlDataAdapter.Fill(dtTable)
            Return dtTable

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)

            MySQLConnection.Close()
            MySQLConnection.Dispose()
            Return dtTable
        Finally
            MySQLConnection.Close()
            MySQLConnection.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Uses this instance's settings. On failure it returns the table as Fill left it.
    ''' </summary>
    Public Function SelectQ(ByVal Query As String) As DataTable
        Dim dtTable As New DataTable
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim SqlDataAdapter As New MySqlClient.MySqlDataAdapter
        Dim MySQLCommand As New MySqlClient.MySqlCommand

        Try
            MySQLConnection.ConnectionString = getConnString()
            MySQLCommand.CommandText = Query
            SqlDataAdapter.SelectCommand = MySQLCommand
            SqlDataAdapter.SelectCommand.Connection = MySQLConnection
            SqlDataAdapter.Fill(dtTable)
            Return dtTable

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)

            MySQLConnection.Dispose()
            MySQLConnection.Close()
            Return dtTable
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Returns the first column of the first row as a Long. It gives 0 when the value is NULL, when
    ''' no row comes back (execution reaches End Function) or when the query fails. A 0 result is
    ''' therefore ambiguous: a count over an empty table and a failed query both give 0.
    ''' </summary>
    Public Function SelectLong(ByVal Query As String) As Long

        Dim MySQLConnection As New MySqlClient.MySqlConnection

        Dim MySQLCommand As New MySqlClient.MySqlCommand


        Dim reader As MySqlDataReader
        Dim value As Long

        Try

            MySQLConnection.ConnectionString = getConnString()
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = Query
            reader = MySQLCommand.ExecuteReader
            If (reader.Read) Then
                If IsDBNull(reader.GetValue(0)) Then
                    Return 0
                Else
                    value = reader.GetInt64(0)
                End If
                MySQLConnection.Close()
                MySQLConnection.Dispose()
                Return value
            End If

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
            Return 0
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

    End Function
    ''' <summary>
    ''' Integer counterpart of SelectLong. NULL, no row (the final Return 0) and any error all give
    ''' 0.
    ''' </summary>
    Public Function SelectInt(ByVal Query As String) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim value As Integer

        Try
            MySQLConnection.ConnectionString = getConnString()
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = Query
            reader = MySQLCommand.ExecuteReader
            If (reader.Read) Then
                If IsDBNull(reader.GetValue(0)) Then
                    Return 0
                Else
                    ' The Object is converted to Integer implicitly, so a decimal result is
                    ' rounded to the nearest even integer (12.5 becomes 12, 13.5 becomes 14). A
                    ' value beyond the Integer range throws, is reported, and yields 0.
                    value = reader.GetValue(0)

                End If
                MySQLConnection.Close()
                MySQLConnection.Dispose()
                Return value
            End If
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try
        MySQLConnection.Dispose()
        Return 0

    End Function

    ''' <summary>
    ''' Returns the first column as a Single through implicit conversion from Object. NULL, an
    ''' error, or no row (falling through End Function) all give 0. The narrowing keeps about seven
    ''' significant digits, so 0.1234567891 comes back as roughly 0.1234568.
    ''' </summary>
    Public Function SelectSingle(ByVal Query As String) As Single

        Dim MySQLConnection As New MySqlClient.MySqlConnection

        Dim MySQLCommand As New MySqlClient.MySqlCommand


        Dim reader As MySqlDataReader

        Try

            MySQLConnection.ConnectionString = getConnString()
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = Query
            reader = MySQLCommand.ExecuteReader
            If (reader.Read) Then
                If IsDBNull(reader.GetValue(0)) Then
                    Return 0
                Else
                    Return reader.GetValue(0)
                End If

            End If


        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
            Return 0
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Double counterpart, with the same rules: NULL, no row and errors all give 0.
    ''' </summary>
    Public Function SelectDouble(ByVal Query As String) As Double

        Dim MySQLConnection As New MySqlClient.MySqlConnection

        Dim MySQLCommand As New MySqlClient.MySqlCommand


        Dim reader As MySqlDataReader
        Dim value As Double

        Try
            MySQLConnection.ConnectionString = getConnString()
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = Query
            reader = MySQLCommand.ExecuteReader
            If (reader.Read) Then
                If IsDBNull(reader.GetValue(0)) Then
                    Return 0
                Else
                    value = reader.GetValue(0)
                End If
                MySQLConnection.Close()
                MySQLConnection.Dispose()
                Return value
            End If
            MySQLConnection.Close()
            MySQLConnection.Dispose()

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Opens the connection explicitly before Fill, binds the table to the grid, and also returns
    ''' it so the caller can read the same rows. On failure the grid is untouched and the returned
    ''' table is as Fill left it.
    ''' </summary>
    Public Function loadGrid(ByVal Host As String, ByVal User As String, ByVal Password As String, ByVal Database As String, ByVal Query As String, ByVal Grid As DataGridView) As DataTable
        Dim dtTable As New DataTable
        Dim MySQLConnection As New MySqlConnection(getConnString(Host, User, Password, Database))
        Dim SqlDataAdapter As New MySqlClient.MySqlDataAdapter
        Dim MySQLCommand As New MySqlClient.MySqlCommand

        Try

            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = Query
            SqlDataAdapter.SelectCommand = MySQLCommand
            SqlDataAdapter.Fill(dtTable)
            Grid.DataSource = dtTable


        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try
        Return dtTable

    End Function

    ''' <summary>
    ''' Writes a fixed demonstration document to a fixed file at the root of the C: drive, then
    ''' shows a message box. The document holds one member element with constant attribute and child
    ''' values. The method reads nothing from the database or the fields, and an I/O failure is not
    ''' caught here.
    ''' </summary>
    Public Sub writeXML()
        ' Create and open an XmlTextWriter
        Dim xtw As New XmlTextWriter("c:\conf.xml", Nothing)

        ' Make the resulting Xml more readable  
        xtw.Formatting = Formatting.Indented
        xtw.Indentation = 3

        ' Start by writing the definition of the xml document
        xtw.WriteStartDocument()
        ' The comment holds the current local date and time in the default string form.
        xtw.WriteComment("Created on" & Now())
        Dim pos As String = "regular"
        Dim years As Integer = 4
        Dim personAddress As String = "2374 Ash St."
        Dim birthday As Date = #3/5/2000#
        Dim contribute As Integer = 23443
        Dim isLocal As Boolean = True

        ' Create a member node, add a position attribute and a years attribute
        xtw.WriteStartElement("members")
        xtw.WriteStartElement("member")
        xtw.WriteAttributeString("position", pos)
        ' "G" is the general numeric format, so the integer is written without grouping
        ' separators.
        xtw.WriteAttributeString("years", years.ToString("G"))

        ' Add nodes for address, birthday, contributions and a local boolean
        xtw.WriteElementString("Address", personAddress)
        xtw.WriteElementString("birthday", birthday.ToString("yyyy-MM-dd"))
        xtw.WriteElementString("contributions", contribute.ToString("G"))
        xtw.WriteElementString("local", isLocal.ToString())

        ' The two end calls close member and then members, the reverse of the order they were
        ' started, which keeps the document well formed.
        xtw.WriteEndElement()
        xtw.WriteEndElement()


        ' Done Creating, flush and close the resulting file
        xtw.Flush()
        xtw.Close()
        MsgBox("success")
    End Sub

    ''' <summary>
    ''' Executes a non-query on a caller-supplied connection string and shows a confirmation box on
    ''' success, whatever LogNotify says. It returns 0 on success and -1 on failure, unlike the 1
    ''' and 0 of RunCommand.
    ''' </summary>
    Public Function Update(ByVal ConnString As String, ByVal Query As String) As Integer
        Dim conn As New MySqlConnection

        Dim cmd As New MySqlCommand
        conn.ConnectionString = ConnString
        Try
            conn.Open()

            cmd.CommandText = Query
            cmd.Connection = conn
            cmd.ExecuteNonQuery()

            MessageBox.Show("Updation Successful", "Update Record", MessageBoxButtons.OK)
            Return 0
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            conn.Close()
            conn.Dispose()
            Return -1
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Same as above, using this instance's settings.
    ''' </summary>
    Public Function Update(ByVal Query As String) As Integer
        Dim conn As New MySqlConnection

        Dim cmd As New MySqlCommand
        conn.ConnectionString = getConnString()
        Try
            conn.Open()

            cmd.CommandText = Query
            cmd.Connection = conn
            cmd.ExecuteNonQuery()

            MessageBox.Show("Updation Successful", "Update Record", MessageBoxButtons.OK)
            Return 0
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            Return -1
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Replaces the combo box items with the first column of each row. Where is appended right
    ''' after the table name, so it must start with a space and include the keyword. For example,
    ''' Field "name", Table "city" and Where " where state=3" give "select name from city where
    ''' state=3".
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal Field As String, ByVal Combo As ComboBox, ByVal Where As String) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim Sql As String = "select " + Field + " from " + Table + Where
        MySQLConnection.ConnectionString = getConnString()
        MySQLCommand.CommandText = "select " + Field + " from " + Table + Where

        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            reader = MySQLCommand.ExecuteReader
            ' The list is cleared only after the reader has opened, so a query that fails earlier
            ' leaves the old items in place. A failure while reading leaves the rows added so far.
            Combo.Items.Clear()
            Do While reader.Read
                Combo.Items.Add(reader.GetValue(0))
            Loop

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Sql)
            MySQLConnection.Dispose()
            MySQLConnection.Close()

        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

        Return 0
    End Function
    ''' <summary>
    ''' Whole-table variant: it clears the combo box and adds column Field from every row.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal Field As String, ByVal Combo As ComboBox) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim Sql As String = "select " + Field + " from " + Table

        MySQLConnection.ConnectionString = getConnString()
        MySQLCommand.CommandText = "select " + Field + " from " + Table


        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            reader = MySQLCommand.ExecuteReader
            Combo.Items.Clear()
            Do While reader.Read
                Combo.Items.Add(reader.GetValue(0))
            Loop


        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Sql)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

        Return 0
    End Function


    ''' <summary>
    ''' Adds one MyList per row, built from the first column as text and the second converted with
    ''' CInt. The items are appended to what the combo box already holds, since nothing clears it.
    ''' Where follows the table name directly, as in the first overload. A NULL in either column
    ''' makes CStr or CInt throw; the error is reported and rows read before it stay in the list.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ComboBox, ByVal Where As String) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim Sql As String = "select " + strField + "," + intField + " from " + Table + Where

        MySQLConnection.ConnectionString = getConnString()
        MySQLCommand.CommandText = "select " + strField + "," + intField + " from " + Table + Where

        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            reader = MySQLCommand.ExecuteReader

            Do While reader.Read
                Combo.Items.Add(New MyList(CStr(reader.GetValue(0)), CInt(reader.GetValue(1))))
            Loop

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Sql)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

        Return 0
    End Function
    ''' <summary>
    ''' Same pairs as above over the whole table, also without clearing existing items.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ComboBox) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim Sql As String = "select " + strField + "," + intField + " from " + Table

        MySQLConnection.ConnectionString = getConnString()
        MySQLCommand.CommandText = "select " + strField + "," + intField + " from " + Table

        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            reader = MySQLCommand.ExecuteReader

            Do While reader.Read
                Combo.Items.Add(New MyList(CStr(reader.GetValue(0)), CInt(reader.GetValue(1))))
            Loop

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Sql)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

        Return 0
    End Function
    ''' <summary>
    ''' This overload writes the where clause itself and adds cCode quoted as text. Field "name",
    ''' Table "item", Condition "active=1" and cCode 7 give "select name from item where active=1
    ''' and ccode='7'". Items are appended, not replaced.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal Field As String, ByVal Condition As String, ByVal Combo As ComboBox, ByVal cCode As Integer) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim Sql As String = "select " + Field + " from " + Table + " where " + Condition + " and ccode='" & cCode & "'"
        MySQLConnection.ConnectionString = getConnString()
        MySQLCommand.CommandText = "select " + Field + " from " + Table + " where " + Condition + " and ccode='" & cCode & "'"

        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            reader = MySQLCommand.ExecuteReader

            Do While reader.Read
                Combo.Items.Add(reader.GetValue(0))
            Loop

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Sql)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' ListBox version of the text-and-number overload. Where again needs its own leading space and
    ''' keyword, and existing items are kept.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ListBox, ByVal Where As String) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim Sql As String = "select " + strField + "," + intField + " from " + Table + Where

        MySQLConnection.ConnectionString = getConnString()
        MySQLCommand.CommandText = "select " + strField + "," + intField + " from " + Table + Where
        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            reader = MySQLCommand.ExecuteReader


            Do While reader.Read
                Combo.Items.Add(New MyList(CStr(reader.GetValue(0)), CInt(reader.GetValue(1))))
            Loop

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Sql)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

        Return 0
    End Function
    ''' <summary>
    ''' Unlike loadCBO, this overload inserts " where " itself, so Condition carries only the
    ''' expression, for example "dept=4".
    ''' </summary>
    Public Function loadListbox(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ListBox, ByVal Condition As String) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim Sql As String = "select " + strField + "," + intField + " from " + Table + " where " + Condition

        MySQLConnection.ConnectionString = getConnString()
        MySQLCommand.CommandText = Sql
        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            reader = MySQLCommand.ExecuteReader


            Do While reader.Read
                Combo.Items.Add(New MyList(CStr(reader.GetValue(0)), CInt(reader.GetValue(1))))
            Loop

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Sql)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Whole-table version that adds MyList pairs to the list box without clearing it.
    ''' </summary>
    Public Function loadListbox(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ListBox) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim Sql As String = "select " + strField + "," + intField + " from " + Table

        MySQLConnection.ConnectionString = getConnString()
        MySQLCommand.CommandText = "select " + strField + "," + intField + " from " + Table
        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            reader = MySQLCommand.ExecuteReader


            Do While reader.Read
                Combo.Items.Add(New MyList(CStr(reader.GetValue(0)), CInt(reader.GetValue(1))))
            Loop

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Sql)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' The integer Condition becomes the entire where clause, and MySQL treats it as a truth value:
    ''' any nonzero value returns every row and 0 returns none.
    ''' </summary>
    Public Function loadListbox(ByVal Table As String, ByVal Field As String, ByVal List As ListBox, ByVal Condition As Integer) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim Sql As String = "select " + Field + " from " + Table + " where " & Condition

        MySQLConnection.ConnectionString = getConnString()
        MySQLCommand.CommandText = "select " + Field + " from " + Table + " where " & Condition
        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            reader = MySQLCommand.ExecuteReader

            Do While reader.Read
                List.Items.Add(reader.GetValue(0))
            Loop


        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Sql)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

        Return 0
    End Function


    ''' <summary>
    ''' Adds the first column of every row of Table to the list box, after any items already there.
    ''' </summary>
    Public Function loadListbox(ByVal Table As String, ByVal Field As String, ByVal List As ListBox) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim Sql As String = "select " + Field + " from " + Table + " "

        MySQLConnection.ConnectionString = getConnString()
        MySQLCommand.CommandText = "select " + Field + " from " + Table + " "
        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            reader = MySQLCommand.ExecuteReader

            Do While reader.Read
                List.Items.Add(reader.GetValue(0))
            Loop


        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Sql)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' ListBox counterpart of the cCode overload of loadCBO, building the same "where Condition and
    ''' ccode='n'" text.
    ''' </summary>
    Public Function loadListbox(ByVal Table As String, ByVal Field As String, ByVal Condition As String, ByVal List As ListBox, ByVal cCode As Integer) As Integer
        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Dim reader As MySqlDataReader
        Dim Sql As String = "select " + Field + " from " + Table + " where " + Condition + " and ccode='" & cCode & "'"
        MySQLConnection.ConnectionString = getConnString()
        MySQLCommand.CommandText = "select " + Field + " from " + Table + " where " + Condition + " and ccode='" & cCode & "'"

        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            reader = MySQLCommand.ExecuteReader

            Do While reader.Read
                List.Items.Add(reader.GetValue(0))
            Loop

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Sql)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

        Return 0
    End Function


    ''' <summary>
    ''' Form of Update with no confirmation box; it returns 0 on success and -1 on failure.
    ''' </summary>
    Public Function UpdateS(ByVal Query As String) As Integer
        Dim conn As New MySqlConnection

        Dim cmd As New MySqlCommand
        conn.ConnectionString = getConnString()
        Try
            conn.Open()

            cmd.CommandText = Query
            cmd.Connection = conn
            cmd.ExecuteNonQuery()

            Return 0
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            conn.Dispose()
            conn.Close()
            Return -1

        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Turns Enter into Tab for the form given at construction. It throws if no form was given,
    ''' because mForm is then Nothing. Each call adds another set of handlers, so after two calls
    ''' one Enter press sends two Tab keys.
    ''' </summary>
    Public Sub EnableEnterKey()
        EnterkeyHandler()
    End Sub
    Private Sub EnterkeyHandler()
        ' Only top-level controls and their direct children are wired, so controls nested deeper
        ' keep the normal Enter behaviour. Controls added after this runs get no handler.
        For Each control As Control In mForm.Controls
            AddHandler control.KeyDown, AddressOf Enter_KeyDown
            For Each innerControl As Control In control.Controls
                AddHandler innerControl.KeyDown, AddressOf Enter_KeyDown
            Next
        Next
    End Sub
    ''' <summary>
    ''' SendKeys sends a Tab keystroke to the active window, so focus moves to the next control in
    ''' tab order as if the user had pressed Tab.
    ''' </summary>
    Private Sub Enter_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            If e.KeyCode = Keys.Enter Then
                SendKeys.Send("{TAB}")
            End If
        End If
    End Sub
    Public Sub UpdateS(ByVal Table As String, ByVal Fields As String(), ByVal Values As String(), ByVal Where As String, ByVal Count As String)
        Dim strsql As String
        Dim i As Integer
        Dim conn As New MySqlConnection


        Dim cmd As New MySqlCommand
        strsql = "Update " + Table + " set "
        i = 0
        ' Count - 1 is computed from the string, so Count "3" gives 2. The loop writes the first
        ' two pairs with commas and leaves i at 2 for the final pair, which has no comma.
        While i < Count - 1
            strsql += Fields(i) + "=@v" & i & ","
            cmd.Parameters.AddWithValue("@v" & i, Values(i))
            i = i + 1
        End While
        strsql += Fields(i) + "=@v" & i & " where " + Where
        cmd.Parameters.AddWithValue("@v" & i, Values(i))

        conn.ConnectionString = getConnString()
        Try
            conn.Open()
            cmd.CommandText = strsql
            cmd.Connection = conn
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + strsql)
            conn.Dispose()
            conn.Close()

        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' With no where clause, the UPDATE applies the same values to every row of the table.
    ''' </summary>
    Public Sub UpdateS(ByVal Table As String, ByVal Fields As String(), ByVal Values As String(), ByVal Count As String)
        Dim strsql As String
        Dim i As Integer
        Dim conn As New MySqlConnection


        Dim cmd As New MySqlCommand
        strsql = "Update " + Table + " set "
        i = 0
        While i < Count - 1
            strsql += Fields(i) + "=@v" & i & ","
            cmd.Parameters.AddWithValue("@v" & i, Values(i))
            i = i + 1
        End While
        strsql += Fields(i) + "=@v" & i & " "
        cmd.Parameters.AddWithValue("@v" & i, Values(i))

        conn.ConnectionString = getConnString()
        Try
            conn.Open()
            cmd.CommandText = strsql
            cmd.Connection = conn
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + strsql)
            conn.Dispose()
            conn.Close()

        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Runs a delete, or any non-query, on a caller-supplied connection string. It shows a
    ''' confirmation box on success whatever LogNotify says, and returns 0 on success or -1 on
    ''' failure.
    ''' </summary>
    Public Function Delete(ByVal ConnString As String, ByVal Query As String) As Integer
        Dim conn As New MySqlConnection
        Dim cmd As New MySqlCommand
        conn.ConnectionString = ConnString
        Try
            conn.Open()


            cmd.CommandText = Query
            cmd.Connection = conn
            cmd.ExecuteNonQuery()

            MessageBox.Show("Delete Successful", "Delete Record", MessageBoxButtons.OK)
            Return (0)
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            Return (-1)
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Same as above, using this instance's settings.
    ''' </summary>
    Public Function Delete(ByVal Query As String) As Integer
        Dim conn As New MySqlConnection
        Dim cmd As New MySqlCommand
        conn.ConnectionString = getConnString()
        Try
            conn.Open()
            cmd.CommandText = Query
            cmd.Connection = conn
            cmd.ExecuteNonQuery()

            MessageBox.Show("Delete Successful", "Delete Record", MessageBoxButtons.OK)
            Return (0)
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            Return (-1)
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Delete on a given connection string without the confirmation box; it returns 0 or -1 as
    ''' Delete does.
    ''' </summary>
    Public Function DeleteS(ByVal ConnString As String, ByVal Query As String) As Integer
        Dim conn As New MySqlConnection
        Dim cmd As New MySqlCommand
        conn.ConnectionString = ConnString
        Try
            conn.Open()

            cmd.CommandText = Query
            cmd.Connection = conn
            cmd.ExecuteNonQuery()

            Return (0)
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            Return (-1)
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Delete with this instance's settings and no confirmation box; it returns 0 or -1.
    ''' </summary>
    Public Function DeleteS(ByVal Query As String) As Integer
        Dim conn As New MySqlConnection
        Dim cmd As New MySqlCommand
        conn.ConnectionString = getConnString()
        Try
            conn.Open()

            cmd.CommandText = Query
            cmd.Connection = conn
            cmd.ExecuteNonQuery()

            Return (0)
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            Return (-1)
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as a Date, or Date.MinValue when there is no row
    ''' or the value is NULL. An error here shows two message boxes, the error and then the query
    ''' text, regardless of LogNotify, and is not logged. Execution then reaches End Function, whose
    ''' default Date is also Date.MinValue, so callers need test for only that one value.
    ''' </summary>
    Public Function SelectDate(ByVal Query As String) As Date
        Dim dtTable As New DataTable
        Dim MySQLConnection As New MySqlConnection(getConnString())
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        Try
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = Query
            Dim Adapter As New MySqlDataAdapter(MySQLCommand)

            Adapter.Fill(dtTable)
            If dtTable.Rows.Count = 0 OrElse IsDBNull(dtTable.Rows(0)(0)) Then
                Return Date.MinValue
            End If
            ' The cell is converted from Object to Date implicitly. A value that cannot convert
            ' throws and takes the error path below.
            Return dtTable.Rows(0)(0)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try

    End Function
    ''' <summary>
    ''' Exports a query's rows to an XML file at Path, writing the schema first so the file can be
    ''' loaded back into a DataSet with its column types. Failures are reported and logged, and
    ''' nothing tells the caller whether the file was written.
    ''' </summary>
    Public Sub writeXML(ByVal Path As String, ByVal Query As String)
        Dim ds As New DataSet

        Dim MySQLConnection As New MySqlClient.MySqlConnection
        Dim SqlDataAdapter As New MySqlClient.MySqlDataAdapter
        Dim MySQLCommand As New MySqlClient.MySqlCommand
        ' 10000 seconds is nearly three hours, far above the 1200 of the default setting, so long
        ' exports are not cut off.
        MySQLCommand.CommandTimeout = 10000

        Try
            MySQLConnection.ConnectionString = getConnString()
            MySQLConnection.Open()
            MySQLCommand.Connection = MySQLConnection
            MySQLCommand.CommandText = Query
            SqlDataAdapter.SelectCommand = MySQLCommand
            ' Filling a DataSet creates one table per result set, named Table, Table1 and so on.
            ' These names become the element names in the file.
            SqlDataAdapter.Fill(ds)


            ds.WriteXml(Path, XmlWriteMode.WriteSchema)
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine + "Error :" + ex.StackTrace + vbNewLine + "Details :" + ex.Message + vbNewLine + "Query String :" + Query)
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        Finally
            MySQLConnection.Dispose()
            MySQLConnection.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Removes every space character, not only leading and trailing ones, so " 12 34 " becomes
    ''' "1234". Tabs and other whitespace are kept. Unqualified Trim calls inside this class resolve
    ''' to this method, while ConvertHundreds names Strings.Trim explicitly to strip only the ends.
    ''' </summary>
    Public Function Trim(ByVal Exp As String) As String
        Dim i As Integer = 0
        Dim stLen As Integer
        stLen = Len(Exp)
        ' Walking from the last character to the first keeps the positions still to be checked
        ' unchanged when a space is cut out to their right.
        For i = stLen - 1 To 0 Step -1
            If Mid(Exp, i + 1, 1) = " " Then
                ' Left keeps the i characters before the space, and Right keeps the Len - i - 1
                ' characters after it.
                Exp = Left(Exp, i) & Right(Exp, Len(Exp) - i - 1)
            End If
        Next i
        Return Exp
    End Function

    ''' <summary>
    ''' Returns the largest value of Field in Table as text, read through SelectInt. An empty table,
    ''' whose MAX is NULL, and a failed query both give "0", and a decimal maximum is rounded to an
    ''' Integer first.
    ''' </summary>
    Public Function getMaxValue(ByVal Table As String, ByVal Field As String) As String
        Dim Q As String
        Dim strResult As String = ""
        Q = "select max(" + Field + ") from " + Table
        strResult = SelectInt(Q)
        Return strResult


    End Function


    ''' <summary>
    ''' Where is appended after " where ", so it carries only the condition.
    ''' </summary>
    Public Function getMaxValue(ByVal Table As String, ByVal Field As String, ByVal Where As String) As String
        Dim Q As String
        Dim strResult As String = ""
        Q = "select max(" + Field + ") from " + Table + " where " + Where
        strResult = SelectInt(Q)

        Return strResult


    End Function

    ''' <summary>
    ''' Spells an amount in words using Indian grouping. The last three integer digits become
    ''' hundreds, then pairs become Thousand, Lakh, Crore, Arab and Kharab, plus up to two paisa
    ''' digits. For example, 1234 gives "Rupees One Thousand Two Hundreds Thirty Four Only".
    ''' MyNumber and most locals are untyped Objects.
    ''' </summary>
    Public Function RupeesToWord(ByVal MyNumber)
        Dim Temp
        Dim Paisa
        Dim DecimalPlace, iCount
        Dim Hundreds As String
        ' Only even indexes are filled, because iCount advances by 2 per group: 0 Thousand, 2
        ' Lakh, 4 Crore, 6 Arab, 8 Kharab.
        Dim place(9) As String
        place(0) = " Thousand "
        place(2) = " Lakh "
        place(4) = " Crore "
        place(6) = " Arab "
        place(8) = " Kharab "
        ' From here, a runtime error continues at the next statement instead of reaching the
        ' caller. The Trim below is this class's own, which also strips the leading space that Str
        ' puts before a positive number.
        On Error Resume Next
        ' String representation of amount.
        MyNumber = Trim(Str(MyNumber))
        ' Position of decimal place 0 if none.
        DecimalPlace = InStr(MyNumber, ".")
        ' Convert Paisa
        If DecimalPlace > 0 Then
            ' Takes the first two fractional digits, padding with zeros, so 12.5 gives "50" and
            ' 12.345 gives "34". Further digits are dropped, not rounded.
            Paisa = Left(Mid(MyNumber, DecimalPlace + 1) & "00", 2)
            Paisa = " and " & ConvertTens(Paisa) & " Paisa"
            MyNumber = Trim(Left(MyNumber, DecimalPlace - 1))
        End If

        Dim test As String = Right(MyNumber, 2)
        Dim t As String
        ' One- or two-digit integer parts are spelled directly: 7 gives "Rupees Seven Only" and 45
        ' gives "Rupees Forty Five Only". 0 produces no number word, since ConvertDigit has none
        ' for zero.
        If (Len(MyNumber) > 0) And (Len(MyNumber) <= 2) Then
            If Len(test) = 1 Then
                t = ConvertDigit(test)
                Temp = "Rupees " + t + Paisa + " Only"
                Return Temp

            ElseIf Len(test) = 2 Then
                t = ConvertTens(test)
                Temp = "Rupees " + t + Paisa + " Only"
                Return Temp
            End If
        End If

        ' The last three digits become the hundreds words and are cut off. The rest is consumed
        ' from the right two digits at a time, or one digit when only one remains.
        Hundreds = ConvertHundreds(Right(MyNumber, 3))
        MyNumber = Left(MyNumber, Len(MyNumber) - 3)
        iCount = 0
        ' t is built from right to left, with each new group prefixed to it. Tracing 1234: after
        ' the hundreds, "1" remains, the single-digit branch gives "One Thousand ", and the loop
        ' ends.
        Do While MyNumber <> ""
            Temp = Right(MyNumber, 2)

            If Len(MyNumber) = 1 Then
                ' When t is only a bare scale word, meaning every lower group was zero, the new
                ' group replaces it instead of being prefixed, so empty scale words drop out.
                ' 10000000 passes through " Thousand " and " Lakh " and ends as "Rupees One Crore
                ' Only". The comparison uses this class's Trim, which strips all spaces.
                If Trim(t) = "Thousand" Or Trim(t) = "Lakh  Thousand" Or Trim(t) = "Lakh" Or Trim(t) = "Crore" Or Trim(t) = "Crore  Lakh  Thousand" _
                 Or Trim(t) = "Arab  Crore  Lakh  Thousand" Or Trim(t) = "Arab" Or Trim(t) = "Kharab  Arab  Crore  Lakh  Thousand" _
                 Or Trim(t) = "Kharab" Then
                    t = ConvertDigit(Temp) & place(iCount)
                    MyNumber = Left(MyNumber, Len(MyNumber) - 1)
                Else
                    t = ConvertDigit(Temp) & place(iCount) & t
                    MyNumber = Left(MyNumber, Len(MyNumber) - 1)
                End If

            Else
                If Trim(t) = "Thousand" Or Trim(t) = "Lakh  Thousand" Or Trim(t) = "Lakh" Or Trim(t) = "Crore" Or Trim(t) = "Crore  Lakh  Thousand" _
                 Or Trim(t) = "Arab  Crore  Lakh  Thousand" Or Trim(t) = "Arab" Then
                    t = ConvertTens(Temp) & place(iCount)
                    MyNumber = Left(MyNumber, Len(MyNumber) - 2)
                Else
                    ' When t already holds words, a zero pair that would add only Lakh, Crore or
                    ' Arab is skipped. For example, 10001000 keeps "One Thousand " across the zero
                    ' Lakh pair and gives "Rupees One Crore One Thousand  Only".
                    If Trim(ConvertTens(Temp) & place(iCount)) = "Lakh" Or Trim(ConvertTens(Temp) & place(iCount)) = "Crore" Or Trim(ConvertTens(Temp) & place(iCount)) = "Arab" Then
                        MyNumber = Left(MyNumber, Len(MyNumber) - 2)
                    Else
                        t = ConvertTens(Temp) & place(iCount) & t
                        MyNumber = Left(MyNumber, Len(MyNumber) - 2)
                    End If
                End If

            End If
            iCount = iCount + 2
        Loop
        ' Joins the scale groups, hundreds and paisa. Empty pieces leave doubled spaces, as in the
        ' crore examples.
        Temp = "Rupees " + t + Hundreds + Paisa + " Only"
        Return Temp

    End Function

    ''' <summary>
    ''' Spells a number of up to three digits, left-padded with zeros, and returns Nothing for a
    ''' value of zero. "234" gives "Two Hundreds Thirty Four". "105" gives "One Hundreds Five",
    ''' because a zero middle digit sends only the last digit to ConvertDigit.
    ''' </summary>
    Private Function ConvertHundreds(ByVal MyNumber)
        Dim Result As String
        Dim Temp As String
        ' Exit if there is nothing to convert.
        If Val(MyNumber) = 0 Then
            Exit Function
        End If
        ' Append leading zeros to number.
        MyNumber = Right("000" & MyNumber, 3)
        If Left(MyNumber, 1) <> "0" Then
            Temp = ConvertDigit(Left(MyNumber, 1)) & " Hundreds "
        End If

        If Mid(MyNumber, 2, 1) <> "0" Then
            ' Mid from position 2 passes the last two digits together, so teens such as "12" are
            ' spelled as one word.
            Temp = Temp & ConvertTens(Mid(MyNumber, 2))
        Else
            Temp = Temp + ConvertDigit(Mid(MyNumber, 3))
        End If
        Result = Strings.Trim(Temp)
        Return Result
    End Function
    ''' <summary>
    ''' Spells a two-character pair. A leading 1 selects the teen word by the whole value; otherwise
    ''' the tens word, with a trailing space, is followed by the unit word. A leading 0 gives only
    ''' the unit word, so "07" is "Seven" and "00" gives an empty result.
    ''' </summary>
    Private Function ConvertTens(ByVal MyTens)
        Dim Result As String
        If Val(Left(MyTens, 1)) = 1 Then
            Select Case Val(MyTens)
                Case 10
                    Result = "Ten"
                Case 11
                    Result = "Eleven"
                Case 12
                    Result = "Twelve"
                Case 13
                    Result = "Thirteen"
                Case 14
                    Result = "Fourteen"
                Case 15
                    Result = "Fifteen"
                Case 16
                    Result = "Sixteen"
                Case 17
                    Result = "Seventeen"
                Case 18
                    Result = "Eighteen"
                Case 19
                    Result = "Nineteen"
                Case Else
                    'Do nothing with it
            End Select
        Else
            'Converts All other values
            Select Case Val(Left(MyTens, 1))
                Case 2
                    Result = "Twenty "
                Case 3
                    Result = "Thirty "
                Case 4
                    Result = "Forty "
                Case 5
                    Result = "Fifty "
                Case 6
                    Result = "Sixty "
                Case 7
                    Result = "Seventy "
                Case 8
                    Result = "Eighty "
                Case 9
                    Result = "Ninety "
                Case Else
                    'Do nothing with it
            End Select
            Result = Result & ConvertDigit(Right(MyTens, 1))
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Val reads the leading number of the text, so "0" and non-digit text both give "", and only 1
    ''' to 9 have words.
    ''' </summary>
    Private Function ConvertDigit(ByVal MyDigit)
        Select Case Val(MyDigit)
            Case 1
                Return "One"
            Case 2
                Return "Two"
            Case 3
                Return "Three"
            Case 4
                Return "Four"
            Case 5
                Return "Five"
            Case 6
                Return "Six"
            Case 7
                Return "Seven"
            Case 8
                Return "Eight"
            Case 9
                Return "Nine"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Appends Message as one line to a per-day text file named "log", then the day, month and
    ''' four-digit year as eight digits, then ".txt". The name has no folder, so the file is placed
    ''' in the process's current directory. StreamWriter in append mode creates the file on first
    ''' use. If writing fails, the error is shown in a box and not rethrown, so the caller's own
    ''' error handling carries on.
    ''' </summary>
    Public Sub Log(ByVal Message As String)
        Dim logFile As String = "log" + DateTime.Now.Date.ToString("ddMMyyyy") + ".txt"
        Try

            Dim outputFile As StreamWriter = New StreamWriter(logFile, True)
            outputFile.WriteLine(Message)
            outputFile.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
