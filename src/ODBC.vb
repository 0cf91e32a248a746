Imports System.Data
Imports System.Data.Odbc
Imports System.Xml
Imports System.Windows.Forms
Imports System.IO

''' <summary>
''' Wraps ODBC access for a Windows Forms application. Every database method opens its own
''' OdbcConnection, runs one statement and closes it again, so no connection is held between calls.
''' The connection string comes from the stored ConnString, from one built out of host, user,
''' password and database, or from one passed in. Results come back as DataTables or as scalars
''' converted to a requested type, or are pushed straight into grids, combo boxes and list boxes.
''' Insert and field-list updates bind values as positional ? parameters, while the other methods
''' run SQL text built by concatenation. Most methods catch their own failures, show them while
''' mNotify is True, and append them to a daily file through Log.
''' </summary>
Public Class ODBC
    ''' <summary>
    ''' Form whose controls EnableEnterKey wires up. It stays Nothing unless a constructor taking a
    ''' Form is used, so EnableEnterKey needs such a constructor first.
    ''' </summary>
    Private mForm As Form
    ''' <summary>
    ''' Shared by LogMode and LogNotify. It only decides whether error messages pop up, because the
    ''' log file is written on failure either way. Success boxes from Insert, Update and Delete do
    ''' not depend on it.
    ''' </summary>
    Private mNotify As Boolean = True
    ''' <summary>
    ''' Base connection string for every overload that takes no connection string or host. The
    ''' default empty string means ConnString must be set before those methods can connect.
    ''' </summary>
    Private mConnString As String = ""
    ''' <summary>
    ''' Leaves both the form and the connection string empty, so set ConnString before querying.
    ''' </summary>
    Sub New()

    End Sub
    ''' <summary>
    ''' Supplies the connection string only, so EnableEnterKey cannot be used on this instance.
    ''' </summary>
    Sub New(ByVal ConnString As String)
        mConnString = ConnString
    End Sub
    ''' <summary>
    ''' Supplies only the form, so database calls need ConnString assigned afterwards.
    ''' </summary>
    Sub New(ByVal mF As Form)
        mForm = mF
    End Sub

    ''' <summary>
    ''' Supplies both the connection string and the form, which every feature of the class needs.
    ''' </summary>
    Sub New(ByVal connStr As String, ByVal mF As Form)
        mForm = mF
        mConnString = connStr
    End Sub

    ''' <summary>
    ''' Same backing field as LogNotify, so setting either one changes both.
    ''' </summary>
    Public Property LogMode() As Boolean
        Get
            Return mNotify
        End Get
        Set(ByVal value As Boolean)
            mNotify = value
        End Set
    End Property

    ''' <summary>
    ''' A change affects later calls only, because no connection is kept open between calls.
    ''' </summary>
    Public Property ConnString() As String
        Get
            Return mConnString
        End Get
        Set(ByVal value As String)
            mConnString = value
        End Set
    End Property

    ' The driver or DSN of ConnString, with the server, database and account that a caller names.
    Private Function getConnString(ByVal Host As String, ByVal User As String, ByVal Password As String, ByVal Database As String) As String
        ' Assigning through the builder replaces any Server, Database, Uid or Pwd already present
        ' in ConnString, since builder keys match without regard to case. When ConnString is
        ' empty, the result holds only these four keys.
        Dim Builder As New OdbcConnectionStringBuilder(mConnString)
        Builder("Server") = Host
        Builder("Database") = Database
        Builder("Uid") = User
        Builder("Pwd") = Password
        Return Builder.ConnectionString
    End Function

    ''' <summary>
    ''' SelectDouble returns a Double that is narrowed to Integer on return, rounding .5 to the
    ''' nearest even number (2.5 gives 2). A missing row, a NULL or a failed query yields 0.
    ''' </summary>
    Public Function getCompCode() As Integer
        Return SelectDouble("select ccode from master")
    End Function
    ''' <summary>
    ''' Same conversion path as getCompCode, reading a different column of the master table.
    ''' </summary>
    Public Function getCashAC() As Integer
        Return SelectDouble("select cashac from master")
    End Function
    ''' <summary>
    ''' Alias of LogMode over the same field.
    ''' </summary>
    Public Property LogNotify() As Boolean
        Get
            Return mNotify
        End Get
        Set(ByVal value As Boolean)
            mNotify = value
        End Set
    End Property

    ''' <summary>
    ''' Fills a table from Query over ConnString and binds it to Grid. The adapter is handed a
    ''' closed connection, so it opens and closes it itself. The return is 1 whether or not the
    ''' query succeeded, so it carries no status. On failure the grid keeps its previous data
    ''' source.
    ''' </summary>
    Public Function loadGrid(ByVal Query As String, ByVal Grid As DataGridView) As Integer
        Dim dt As New DataTable
        Dim con As New OdbcConnection
        Dim da As New OdbcDataAdapter
        Dim cmd As New OdbcCommand

        Try
            con.ConnectionString = mConnString
            cmd.CommandText = Query

            da.SelectCommand = cmd
            da.SelectCommand.Connection = con
            da.Fill(dt)

            Grid.DataSource = dt

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            ' Each failure entry starts with a blank line so that consecutive errors in the daily
            ' file stay apart. The entry carries the stack trace, the exception message and the
            ' query text that failed.
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
        End Try
        Return 1
    End Function
    ''' <summary>
    ''' Appends Message as one line to a file named after today's date, so every error of one day
    ''' lands in the same file. The relative name resolves against the process's current directory,
    ''' not a fixed folder.
    ''' </summary>
    Public Sub Log(ByVal Message As String)
        Dim fName As String
        Dim m_Stream As StreamWriter
        Try
            ' The date is formatted as a two-digit day, a two-digit month and a four-digit year,
            ' which gives one file per calendar day.
            fName = "log" & System.DateTime.Now.Date.ToString("ddMMyyyy") & ".txt"
            ' True opens the file in append mode and creates it on the first write of the day.
            m_Stream = New StreamWriter(fName, True)
            m_Stream.WriteLine(Message)
            m_Stream.Close()
        Catch ex As Exception
            ' A failure to write the log is always shown, regardless of mNotify, and is not
            ' retried or logged.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one row into Table on a connection built by getConnString, binding Values as
    ''' positional parameters. It returns 1 after a success message box. On failure nothing is
    ''' returned explicitly, so the function yields the Integer default 0.
    ''' </summary>
    Public Function Insert(ByVal Host As String, ByVal User As String, ByVal Password As String, ByVal Database As String, ByVal Table As String, ByVal Fields() As String, ByVal Values() As String, ByVal Count As Integer) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim ins As String
        Dim i As Integer

        con.ConnectionString = getConnString(Host, User, Password, Database)
        ins = "insert into " & Table & "("
        ' After this loop the counter is left at Count - 1, which is the index of the last field
        ' appended below. Example: Count 3 with fields a, b, c runs i = 0 and 1, leaves i = 2, and
        ' builds insert into T(a,b,c) values(?,?,?). Count 1 skips the loop and leaves i = 0.
        For i = 0 To Count - 2
            ins = ins & Fields(i) & ","
        Next
        ins = ins & Fields(i) & ") values("
        For i = 0 To Count - 2
            ins = ins & "?,"
        Next
        ins = ins & "?) "
        ' ODBC binds ? markers by position, so the @p names are only labels and parameter j must
        ' match Fields(j). Nothing values become empty strings, not database NULL. Values needs at
        ' least Count entries.
        For j As Integer = 0 To i
            cmd.Parameters.AddWithValue("@p" & j, If(Values(j), ""))
        Next
        Try
            con.Open()
            cmd.Connection = con
            cmd.CommandText = ins
            cmd.ExecuteNonQuery()
            ' Shown on every success, independent of mNotify.
            MsgBox("Record Added Successfully")
            Return 1
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & ins)
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function
    ''' <summary>
    ''' Same as the host-based Insert but connects with ConnString. The field and placeholder
    ''' construction and the 1/0 return work the same way.
    ''' </summary>
    Public Function Insert(ByVal Table As String, ByVal Fields() As String, ByVal Values() As String, ByVal Count As Integer) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim ins As String
        Dim i As Integer

        con.ConnectionString = mConnString
        ins = "insert into " & Table & "("
        For i = 0 To Count - 2
            ins = ins & Fields(i) & ","
        Next
        ins = ins & Fields(i) & ") values("
        For i = 0 To Count - 2
            ins = ins & "?,"
        Next
        ins = ins & "?) "
        For j As Integer = 0 To i
            cmd.Parameters.AddWithValue("@p" & j, If(Values(j), ""))
        Next
        Try
            con.Open()
            cmd.Connection = con
            cmd.CommandText = ins
            cmd.ExecuteNonQuery()
            MsgBox("Record Added Successfully")
            Return 1
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & ins)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row converted to Boolean. An empty result or any error
    ''' shows the error text and then the query in message boxes, regardless of mNotify. It writes
    ''' nothing to the log and returns False.
    ''' </summary>
    Public Function SelectBool(ByVal Query As String) As Boolean
        Dim dt As New DataTable
        Dim con As New OdbcConnection(mConnString)
        Dim cmd As New OdbcCommand
        Dim da As OdbcDataAdapter

        Try
            con.Open()
            cmd.Connection = con
            cmd.CommandText = Query
            da = New OdbcDataAdapter(cmd)
            da.Fill(dt)
            ' Rows(0) throws when the query returns no rows, which sends control to the Catch. A
            ' DBNull cell also fails the Boolean conversion there.
            Return dt.Rows(0)(0)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Silent variant of Insert with no success box. It returns 1 on success and 0 on failure, so
    ''' callers can test the result.
    ''' </summary>
    Public Function InsertS(ByVal Table As String, ByVal Fields() As String, ByVal Values() As String, ByVal Count As Integer) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim ins As String
        Dim i As Integer

        con.ConnectionString = mConnString
        ins = "insert into " & Table & "("
        For i = 0 To Count - 2
            ins = ins & Fields(i) & ","
        Next
        ins = ins & Fields(i) & ") values("
        For i = 0 To Count - 2
            ins = ins & "?,"
        Next
        ins = ins & "?) "
        For j As Integer = 0 To i
            cmd.Parameters.AddWithValue("@p" & j, If(Values(j), ""))
        Next
        Try
            con.Open()
            cmd.Connection = con
            cmd.CommandText = ins
            cmd.ExecuteNonQuery()
            Return 1
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & ins)
            con.Dispose()
            con.Close()
            Return 0
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns the sessions column of the master table as text. It returns an empty string when
    ''' there is no row or the query fails.
    ''' </summary>
    Public Function LoadSession() As String
        Return SelectString("select sessions from master")
    End Function

    ''' <summary>
    ''' Runs Query on a connection built from the given server, database and account and returns the
    ''' filled table. On failure it returns the same table instance, left empty or partly filled, so
    ''' callers cannot tell an error from an empty result.
    ''' </summary>
    Public Function SelectQ(ByVal Host As String, ByVal User As String, ByVal Password As String, ByVal Database As String, ByVal Query As String) As DataTable
        Dim dt As New DataTable
        Dim con As New OdbcConnection
        Dim da As New OdbcDataAdapter
        Dim cmd As New OdbcCommand

        Try
            con.ConnectionString = getConnString(Host, User, Password, Database)
            cmd.CommandText = Query

            da.SelectCommand = cmd
            da.SelectCommand.Connection = con
            da.Fill(dt)
            Return dt


        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Close()
            con.Dispose()
        End Try
        con.Close()
        con.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Reads only the first column of the first row as text. No row, a NULL cell (DBNull.ToString
    ''' is empty) and a failed query all return an empty string, so an empty return does not
    ''' identify the case. The Finally block still closes the connection after the Return inside
    ''' Try.
    ''' </summary>
    Public Function SelectString(ByVal Query As String) As String
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Try
            con.ConnectionString = mConnString
            con.Open()
            cmd.Connection = con
            cmd.CommandText = Query
            dr = cmd.ExecuteReader
            If dr.Read() Then
                Return dr.GetValue(0).ToString
            Else
                Return ""
            End If
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Same as the host-based SelectQ but uses the caller's full connection string instead of
    ''' ConnString.
    ''' </summary>
    Public Function SelectQ(ByVal ConnString As String, ByVal Query As String) As DataTable
        Dim dt As New DataTable
        Dim con As New OdbcConnection
        Dim da As New OdbcDataAdapter
        Dim cmd As New OdbcCommand

        Try
            con.ConnectionString = ConnString
            cmd.CommandText = Query

            da.SelectCommand = cmd
            da.SelectCommand.Connection = con
            da.Fill(dt)
            Return dt


        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Close()
            con.Dispose()
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Runs Query over ConnString and returns the table, which is empty on failure after the error
    ''' has been reported.
    ''' </summary>
    Public Function SelectQ(ByVal Query As String) As DataTable
        Dim dt As New DataTable
        Dim con As New OdbcConnection
        Dim da As New OdbcDataAdapter
        Dim cmd As New OdbcCommand

        Try
            con.ConnectionString = mConnString
            cmd.CommandText = Query

            da.SelectCommand = cmd
            da.SelectCommand.Connection = con
            da.Fill(dt)
            Return dt


        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Dispose()
            con.Close()
            Return dt
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as Long. A NULL cell, no row or a failure all give
    ''' 0. The no-row path falls off the end and returns the Long default.
    ''' </summary>
    Public Function SelectLong(ByVal Query As String) As Long
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Try
            con.ConnectionString = mConnString
            con.Open()
            cmd.Connection = con
            cmd.CommandText = Query
            dr = cmd.ExecuteReader
            If dr.Read Then
                If IsDBNull(dr.GetValue(0)) Then
                    Return 0
                End If
                ' The Object value is converted by late binding, so a decimal or a numeric string
                ' is accepted. A fractional value is rounded, for example 7.5 becomes 8.
                Dim value As Long = dr.GetValue(0)
                con.Close()
                con.Dispose()
                Return value
            End If

        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Dispose()
            con.Close()
            Return 0
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Same rules as SelectLong, but for Integer: NULL, no row and errors give 0. A value outside
    ''' the Integer range fails the conversion, is reported like a query error, and also gives 0.
    ''' </summary>
    Public Function SelectInt(ByVal Query As String) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Try
            con.ConnectionString = mConnString
            con.Open()
            cmd.Connection = con
            cmd.CommandText = Query
            dr = cmd.ExecuteReader
            If dr.Read Then
                If IsDBNull(dr.GetValue(0)) Then
                    Return 0
                End If
                Dim value As Integer
                value = dr.GetValue(0)
                con.Close()
                con.Dispose()
                Return value
            End If


        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        con.Dispose()
    End Function

    ''' <summary>
    ''' Single-precision variant in which NULL, no row and errors give 0.0. Single keeps about seven
    ''' significant digits, so large values lose precision.
    ''' </summary>
    Public Function SelectSingle(ByVal Query As String) As Single
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Try
            con.ConnectionString = mConnString
            con.Open()
            cmd.Connection = con
            cmd.CommandText = Query
            dr = cmd.ExecuteReader
            If dr.Read Then
                If IsDBNull(dr.GetValue(0)) Then
                    Return 0.0
                End If
                Dim value As Single
                value = dr.GetValue(0)
                Return value
            End If
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Dispose()
            con.Close()
            Return 0.0
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Double variant used by getCompCode and getCashAC, where NULL, no row and errors give 0. When
    ''' the reader has no row, the connection is closed explicitly and the function falls off the
    ''' end with the default 0.
    ''' </summary>
    Public Function SelectDouble(ByVal Query As String) As Double
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Try
            con.ConnectionString = mConnString
            con.Open()
            cmd.Connection = con
            cmd.CommandText = Query
            dr = cmd.ExecuteReader
            If dr.Read Then
                If IsDBNull(dr.GetValue(0)) Then
                    Return 0.0
                End If
                Dim value As Double
                value = dr.GetValue(0)
                con.Close()
                con.Dispose()
                Return value
            End If
            con.Close()
            con.Dispose()
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Opens the connection before filling, so the adapter leaves it open and the Finally block
    ''' closes it. It binds the table to Grid and also returns it, empty if the query failed.
    ''' </summary>
    Public Function loadGrid(ByVal Host As String, ByVal User As String, ByVal Password As String, ByVal Database As String, ByVal Query As String, ByVal Grid As DataGridView) As DataTable
        Dim dt As New DataTable
        Dim con As New OdbcConnection(getConnString(Host, User, Password, Database))
        Dim da As New OdbcDataAdapter
        Dim cmd As New OdbcCommand

        Try
            con.Open()
            cmd.Connection = con

            cmd.CommandText = Query

            da.SelectCommand = cmd
            da.Fill(dt)

            Grid.DataSource = dt
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Writes a fixed members document with hard-coded attribute and element values to a file on
    ''' the C drive, replacing any existing one, then shows a box. It reads nothing from the
    ''' database and uses none of this object's state. Errors here are not caught, so they reach the
    ''' caller.
    ''' </summary>
    Public Sub writeXML()
        Dim xmlw As New XmlTextWriter("c:\conf.xml", Nothing)
        xmlw.Formatting = Formatting.Indented
        xmlw.Indentation = 3
        xmlw.WriteStartDocument()
        xmlw.WriteComment("Created on" & Now())
        xmlw.WriteStartElement("members")
        xmlw.WriteStartElement("member")
        xmlw.WriteAttributeString("position", "regular")
        Dim years As Integer = 4
        xmlw.WriteAttributeString("years", years.ToString("G"))
        xmlw.WriteElementString("Address", "2374 Ash St.")
        Dim birthday As Date = #12/12/1999#
        xmlw.WriteElementString("birthday", birthday.ToString("yyyy-MM-dd"))
        Dim contribute As Integer = 23443
        xmlw.WriteElementString("contributions", contribute.ToString("G"))
        Dim isLocal As Boolean = True
        xmlw.WriteElementString("local", isLocal.ToString)
        xmlw.WriteEndElement()
        xmlw.WriteEndElement()
        xmlw.Flush()
        xmlw.Close()
        MsgBox("success")
    End Sub

    ''' <summary>
    ''' Runs one non-query statement over the given connection string. It returns 0 after a
    ''' confirmation box and -1 on failure. The text is run as given, so any values must already be
    ''' written into it by the caller.
    ''' </summary>
    Public Function Update(ByVal ConnString As String, ByVal Query As String) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        con.ConnectionString = ConnString
        Try
            con.Open()
            cmd.CommandText = Query

            cmd.Connection = con
            cmd.ExecuteNonQuery()
            MessageBox.Show("Updation Successful", "Update Record", MessageBoxButtons.OK)
            Return 0
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Close()
            con.Dispose()
            Return (-1)
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Same as the other Update, but over ConnString.
    ''' </summary>
    Public Function Update(ByVal Query As String) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand

        con.ConnectionString = mConnString
        Try
            con.Open()
            cmd.CommandText = Query

            cmd.Connection = con
            cmd.ExecuteNonQuery()
            MessageBox.Show("Updation Successful", "Update Record", MessageBoxButtons.OK)
            Return 0
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            Return (-1)
        Finally
            con.Dispose()
            con.Close()
        End Try

    End Function

    ''' <summary>
    ''' Fills Combo with the first column of a query built as select Field from Table followed
    ''' directly by Where. No space or where keyword is added, so Where must supply both, for
    ''' example ' where active=1'. An empty Where selects every row. Items are cleared only once the
    ''' reader has opened, so a failed connection leaves the old items in place.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal Field As String, ByVal Combo As ComboBox, ByVal Where As String) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        ' Kept apart from CommandText so the log entry records the same SQL that was run.
        Dim str As String = "select " & Field & " from " & Table & Where
        con.ConnectionString = mConnString
        cmd.CommandText = "select " & Field & " from " & Table & Where
        Try
            con.Open()
            cmd.Connection = con
            dr = cmd.ExecuteReader()
            Combo.Items.Clear()
            While dr.Read
                Combo.Items.Add(dr.GetValue(0))
            End While
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & str)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Unfiltered form of loadCBO that clears Combo and then adds the first column of every row of
    ''' Table.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal Field As String, ByVal Combo As ComboBox) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Dim str As String = "select " & Field & " from " & Table
        con.ConnectionString = mConnString
        cmd.CommandText = "select " & Field & " from " & Table
        Try
            con.Open()
            cmd.Connection = con
            dr = cmd.ExecuteReader()
            Combo.Items.Clear()
            While dr.Read
                Combo.Items.Add(dr.GetValue(0))
            End While
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & str)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Loads text and integer pairs: column strField becomes the MyList text through CStr, and
    ''' intField becomes its number through CInt. The list is cleared before connecting, so a
    ''' failure leaves it empty. Where is appended with no added keyword, as in the single-column
    ''' overload. A NULL in either column fails its conversion, which stops loading at that row
    ''' while keeping the items already added.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ComboBox, ByVal Where As String) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Combo.Items.Clear()
        Dim str As String = "select " & strField & "," & intField & " from " & Table & Where
        con.ConnectionString = mConnString
        cmd.CommandText = "select " & strField & "," & intField & " from " & Table & Where
        Try
            con.Open()
            cmd.Connection = con
            dr = cmd.ExecuteReader()
            While dr.Read
                Combo.Items.Add(New MyList(CStr(dr.GetValue(0)), CInt(dr.GetValue(1))))
            End While
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & str)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Unfiltered form of the pair loader, which clears Combo and adds a MyList for every row.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ComboBox) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Combo.Items.Clear()
        Dim str As String = "select " & strField & "," & intField & " from " & Table
        con.ConnectionString = mConnString
        cmd.CommandText = "select " & strField & "," & intField & " from " & Table
        Try
            con.Open()
            cmd.Connection = con
            dr = cmd.ExecuteReader()
            While dr.Read
                Combo.Items.Add(New MyList(CStr(dr.GetValue(0)), CInt(dr.GetValue(1))))
            End While
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & str)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Appends matching values to Combo without clearing it first, so repeated calls accumulate
    ''' items. Example: Condition 'type=1' and cCode 5 give select Field from Table where type=1 and
    ''' ccode='5'.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal Field As String, ByVal Condition As String, ByVal Combo As ComboBox, ByVal cCode As Integer) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Dim str As String = "select " & Field & " from " & Table & " where " & Condition & " and ccode='" & cCode & "'"
        con.ConnectionString = mConnString
        cmd.CommandText = "select " & Field & " from " & Table & " where " & Condition & " and ccode='" & cCode & "'"
        Try
            con.Open()
            cmd.Connection = con
            dr = cmd.ExecuteReader()
            While dr.Read
                Combo.Items.Add(dr.GetValue(0))
            End While
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & str)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' ListBox counterpart of the pair loader. It does not clear the list box, so items are added
    ''' to whatever it already holds.
    ''' </summary>
    Public Function loadListbox(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ListBox) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Dim str As String = "select " & strField & "," & intField & " from " & Table
        con.ConnectionString = mConnString
        cmd.CommandText = "select " & strField & "," & intField & " from " & Table
        Try
            con.Open()
            cmd.Connection = con
            dr = cmd.ExecuteReader()
            While dr.Read
                Combo.Items.Add(New MyList(CStr(dr.GetValue(0)), CInt(dr.GetValue(1))))
            End While
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & str)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Unlike loadCBO, this overload inserts the where keyword itself, so Where holds only the
    ''' condition, such as 'active=1'. Items are appended without clearing.
    ''' </summary>
    Public Function loadListbox(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ListBox, ByVal Where As String) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Dim str As String = "select " & strField & "," & intField & " from " & Table & " where " & Where
        con.ConnectionString = mConnString
        cmd.CommandText = "select " & strField & "," & intField & " from " & Table & " where " & Where
        Try
            con.Open()
            cmd.Connection = con
            dr = cmd.ExecuteReader()
            While dr.Read
                Combo.Items.Add(New MyList(CStr(dr.GetValue(0)), CInt(dr.GetValue(1))))
            End While
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & str)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Adds the Field values for one company code, quoted as text in the filter (cCode 5 becomes
    ''' ccode='5'). Existing items are kept.
    ''' </summary>
    Public Function loadListbox(ByVal Table As String, ByVal Field As String, ByVal List As ListBox, ByVal cCode As Integer) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Dim str As String = "select " & Field & " from " & Table & " where ccode='" & cCode & "'"
        con.ConnectionString = mConnString
        cmd.CommandText = "select " & Field & " from " & Table & " where ccode='" & cCode & "'"
        Try
            con.Open()
            cmd.Connection = con
            dr = cmd.ExecuteReader()
            While dr.Read
                List.Items.Add(dr.GetValue(0))
            End While
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & str)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Adds the Field value of every row of Table to List without clearing it first.
    ''' </summary>
    Public Function loadListbox(ByVal Table As String, ByVal Field As String, ByVal List As ListBox) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Dim str As String = "select " & Field & " from " & Table & " "
        con.ConnectionString = mConnString
        cmd.CommandText = "select " & Field & " from " & Table & " "
        Try
            con.Open()
            cmd.Connection = con
            dr = cmd.ExecuteReader()
            While dr.Read
                List.Items.Add(dr.GetValue(0))
            End While
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & str)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Same as the company-filtered overload, with an extra Condition joined by and. Condition must
    ''' be non-empty so that the clause reads where Condition and ccode.
    ''' </summary>
    Public Function loadListbox(ByVal Table As String, ByVal Field As String, ByVal Condition As String, ByVal List As ListBox, ByVal cCode As Integer) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        Dim dr As OdbcDataReader
        Dim str As String = "select " & Field & " from " & Table & " where " & Condition & " and ccode='" & cCode & "'"
        con.ConnectionString = mConnString
        cmd.CommandText = "select " & Field & " from " & Table & " where " & Condition & " and ccode='" & cCode & "'"
        Try
            con.Open()
            cmd.Connection = con
            dr = cmd.ExecuteReader()
            While dr.Read
                List.Items.Add(dr.GetValue(0))
            End While
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & str)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
        Return 0
    End Function


    ''' <summary>
    ''' Silent update that runs Query over ConnString and returns 0 on success or -1 on failure,
    ''' without a success box.
    ''' </summary>
    Public Function UpdateS(ByVal Query As String) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand

        con.ConnectionString = mConnString
        Try
            con.Open()
            cmd.CommandText = Query

            cmd.Connection = con
            cmd.ExecuteNonQuery()
            Return (0)
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Dispose()
            con.Close()
            Return (-1)
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Hooks every control of the form passed to the constructor, so mForm must be set. Each call
    ''' adds the handlers again, so calling it twice makes one Enter press send two Tabs.
    ''' </summary>
    Public Sub EnableEnterKey()
        EnterkeyHandler()
    End Sub

    ''' <summary>
    ''' Only top-level controls and their direct children are hooked. Controls nested deeper, such
    ''' as a text box in a panel inside a group box, or controls added later, keep their normal
    ''' Enter behaviour.
    ''' </summary>
    Private Sub EnterkeyHandler()
        Dim Contr As Control
        Dim InnerContr As Control
        For Each Contr In mForm.Controls
            AddHandler Contr.KeyDown, AddressOf Enter_KeyDown
            For Each InnerContr In Contr.Controls
                AddHandler InnerContr.KeyDown, AddressOf Enter_KeyDown
            Next
        Next
    End Sub

    ''' <summary>
    ''' Turns Enter into a Tab keystroke, which moves focus to the next control in tab order. The
    ''' event is not marked handled, so the control still receives Enter as well.
    ''' </summary>
    Private Sub Enter_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Builds Update Table set f1=?,f2=? where Where and binds Values by position. Count is a
    ''' String converted to a number in the comparison. Example: Count '2', fields a and b and Where
    ''' 'id=7' give Update T set a=?,b=? where id=7 with two parameters. Where is joined as text and
    ''' must hold no ? markers, because only field values are bound.
    ''' </summary>
    Public Sub UpdateS(ByVal Table As String, ByVal Fields() As String, ByVal Values() As String, ByVal Where As String, ByVal Count As String)
        Dim i As Integer
        Dim upd As String = "Update " & Table & " set "
        i = 0
        ' Leaves i at Count - 1, the index of the last field written after the loop. With Count
        ' '1' the loop does not run and i stays 0.
        While i < Count - 1
            upd = upd & Fields(i) & "=?,"
            i += 1
        End While
        upd = upd & Fields(i) & "=? where " & Where
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        For j As Integer = 0 To i
            cmd.Parameters.AddWithValue("@p" & j, If(Values(j), ""))
        Next

        con.ConnectionString = mConnString
        Try
            con.Open()
            cmd.CommandText = upd

            cmd.Connection = con
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & upd)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Same as the filtered UpdateS but with no where clause, so the statement sets the listed
    ''' fields on every row of Table.
    ''' </summary>
    Public Sub UpdateS(ByVal Table As String, ByVal Fields() As String, ByVal Values() As String, ByVal Count As String)
        Dim i As Integer
        Dim upd As String = "Update " & Table & " set "
        i = 0
        While i < Count - 1
            upd = upd & Fields(i) & "=?,"
            i += 1
        End While
        upd = upd & Fields(i) & "=? "

        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        For j As Integer = 0 To i
            cmd.Parameters.AddWithValue("@p" & j, If(Values(j), ""))
        Next

        con.ConnectionString = mConnString
        Try
            con.Open()
            cmd.CommandText = upd

            cmd.Connection = con
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & upd)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Runs a delete statement over the given connection string. It returns 0 after a confirmation
    ''' box or -1 on failure.
    ''' </summary>
    Public Function Delete(ByVal ConnString As String, ByVal Query As String) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        con.ConnectionString = ConnString
        Try
            con.Open()
            cmd.CommandText = Query

            cmd.Connection = con
            cmd.ExecuteNonQuery()
            MessageBox.Show("Delete Successful", "Delete Record", MessageBoxButtons.OK)
            Return 0
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            Return (-1)
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' ConnString form of Delete, with the same box and return codes.
    ''' </summary>
    Public Function Delete(ByVal Query As String) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand

        con.ConnectionString = mConnString
        Try
            con.Open()
            cmd.CommandText = Query

            cmd.Connection = con
            cmd.ExecuteNonQuery()
            MessageBox.Show("Delete Successful", "Delete Record", MessageBoxButtons.OK)
            Return 0
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            Return (-1)
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Silent delete over the given connection string that returns 0 on success and -1 on failure,
    ''' with no confirmation box.
    ''' </summary>
    Public Function DeleteS(ByVal ConnString As String, ByVal Query As String) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        con.ConnectionString = ConnString
        Try
            con.Open()
            cmd.CommandText = Query

            cmd.Connection = con
            cmd.ExecuteNonQuery()
            Return 0
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            Return (-1)
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Silent delete over ConnString with the same return codes.
    ''' </summary>
    Public Function DeleteS(ByVal Query As String) As Integer
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand

        con.ConnectionString = mConnString
        Try
            con.Open()
            cmd.CommandText = Query

            cmd.Connection = con
            cmd.ExecuteNonQuery()
            Return 0
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            Return (-1)
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Exports the result of Query to an XML file at Path, replacing it. XmlWriteMode.WriteSchema
    ''' embeds the table schema in the file, so a DataSet can later read it back with its column
    ''' types intact.
    ''' </summary>
    Public Sub writeXML(ByVal Path As String, ByVal Query As String)
        Dim ds As New DataSet
        Dim con As New OdbcConnection
        Dim cmd As New OdbcCommand
        ' CommandTimeout is in seconds, so long exports can run well past the 30-second default.
        cmd.CommandTimeout = 10000
        Dim da As New OdbcDataAdapter
        Try
            con.ConnectionString = mConnString
            con.Open()
            cmd.Connection = con
            cmd.CommandText = Query
            da.SelectCommand = cmd
            da.Fill(ds)
            ds.WriteXml(Path, XmlWriteMode.WriteSchema)
        Catch ex As Exception
            If mNotify Then
                MsgBox(ex.Message)
            End If
            Log(vbNewLine & "Error :" & ex.StackTrace & vbNewLine & "Details :" & ex.Message & vbNewLine & "Query String :" & Query)
            con.Dispose()
            con.Close()
        Finally
            con.Dispose()
            con.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Removes every space from Exp, inner ones included, not only leading and trailing ones; tabs
    ''' and other whitespace are kept. Example: ' a b ' becomes 'ab'.
    ''' </summary>
    Public Function Trim(ByVal Exp As String) As String
        Dim i As Integer
        ' Scanning from the end means a removal only shifts characters already checked, so no
        ' space is skipped. Mid is 1-based, hence i + 1 for the 0-based position i.
        For i = Len(Exp) - 1 To 0 Step -1
            If Mid(Exp, i + 1, 1) = " " Then
                ' Joins the i characters before position i with those after it, dropping the space
                ' at i. Example: in 'a b' at i = 1, Left gives 'a' and Right gives 'b'.
                Exp = Left(Exp, i) & Right(Exp, Len(Exp) - i - 1)
            End If
        Next
        Return Exp
    End Function

    ''' <summary>
    ''' Returns the highest Field value in Table as text through SelectInt. An empty table gives
    ''' NULL and therefore '0', as do errors; values 3, 7 and 41 give '41'. The column must hold
    ''' values that convert to Integer.
    ''' </summary>
    Public Function getMaxValue(ByVal Table As String, ByVal Field As String) As String
        Dim val As String = ""
        Dim sql As String
        sql = "select max(" & Field & ") from " & Table
        val = Me.SelectInt(sql)
        Return (val)
    End Function

    ''' <summary>
    ''' Filtered form in which the where keyword is added here, so Where holds only the condition.
    ''' </summary>
    Public Function getMaxValue(ByVal Table As String, ByVal Field As String, ByVal Where As String) As String
        Dim val As String = ""
        Dim sql As String
        sql = "select max(" & Field & ") from " & Table & " where " & Where
        val = Me.SelectInt(sql)
        Return (val)
    End Function
End Class
