Imports System.Windows.Forms
Imports System.Data.OleDb

''' <summary>
''' Wraps one Access database file reached through the Jet OLE DB provider. Each data method builds
''' a fresh connection from getConnstring, runs a single statement, and releases the connection in
''' its Finally block. Failures are caught and shown in message boxes, usually followed by the query
''' text, and the method returns a default value instead of throwing. The form passed to a
''' constructor is used only by EnableEnterKey.
''' </summary>
Public Class Access

#Region "Variables"
    Dim connString As String
    Public path As String
    ''' <summary>
    ''' Becomes the Data Source of the connection string. It must hold the database file path before
    ''' any query method is called, because the one-argument constructor leaves it unset.
    ''' </summary>
    Public FileName As String
    ''' <summary>
    ''' Appended after "Jet OLEDB:Database Password=" in the connection string. When it is left as
    ''' Nothing, the concatenation yields an empty password.
    ''' </summary>
    Public Password As String
    ''' <summary>
    ''' The form whose controls receive the Enter-to-Tab handler in EnterkeyHandler. No other method
    ''' reads it.
    ''' </summary>
    Dim mForm As Form
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Sets only the form. FileName and Password are public fields and must be assigned afterwards,
    ''' before any database call.
    ''' </summary>
    Public Sub New(ByVal frmMe As Form)
        mForm = frmMe
    End Sub

    ''' <summary>
    ''' Password stays Nothing here, so the connection string ends with an empty password value.
    ''' </summary>
    Public Sub New(ByVal frmMe As Form, ByVal DB As String)
        mForm = frmMe
        Me.FileName = DB
    End Sub

    Public Sub New(ByVal frmMe As Form, ByVal DB As String, ByVal Password As String)
        mForm = frmMe
        Me.FileName = DB
        Me.Password = Password
    End Sub
#End Region

#Region "Functions & Subs"
    ''' <summary>
    ''' Reads cashac from the first row of master through SelectDouble. The Double result is
    ''' converted to Integer on return, so any fractional part is rounded. If master has no rows,
    ''' SelectDouble reports the error and this returns 0.
    ''' </summary>
    Public Function getCashAC() As Integer
        Return SelectDouble("select cashac from master")
    End Function

    ''' <summary>
    ''' This Subroutine is used to implement tab function by pressing enter key
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EnableEnterKey()
        EnterkeyHandler()
    End Sub

    ''' <summary>
    ''' Attaches Enter_KeyDown to each control placed directly on the form and to each of their
    ''' direct children. Controls nested two or more containers deep get no handler. Calling
    ''' EnableEnterKey a second time attaches the handler again, so one Enter press then sends two
    ''' Tab keystrokes.
    ''' </summary>
    Private Sub EnterkeyHandler()
        For Each c As Control In mForm.Controls
            AddHandler c.KeyDown, AddressOf Me.Enter_KeyDown
            For Each inner As Control In c.Controls
                AddHandler inner.KeyDown, AddressOf Me.Enter_KeyDown
            Next
        Next
    End Sub

    ''' <summary>
    ''' Turns an Enter press into a simulated Tab keystroke, which moves focus to the next control
    ''' in tab order. The original key event is not marked handled, so the focused control still
    ''' receives the Enter key.
    ''' </summary>
    Private Sub Enter_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            If e.KeyCode = Keys.Enter Then
                SendKeys.Send("{TAB}")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads ccode from the first row of master, with the same rounding and zero-on-error behaviour
    ''' as getCashAC.
    ''' </summary>
    Public Function getCompCode() As Integer
        Return Me.SelectDouble("select ccode from master")
    End Function

    ''' <summary>
    ''' Computes an account's net balance for the current session as credits minus debits. The
    ''' opening balance is added to the credit side when acheadbal.dc is "C", and to the debit side
    ''' otherwise, including when dc is empty. Example: opbal 500 with dc "D", credit postings 1200
    ''' and debit postings 300 give dr = 800 and a result of 400. A positive result means a net
    ''' credit.
    ''' </summary>
    Public Function getACBalance(ByVal aCode As Integer, ByVal cCode As Integer) As Double
        Dim bal As Double
        Dim isCredit As String
        Dim opbal, dr As Double
        ' The session text comes from master and filters every query below. If master has no
        ' sessions value, it is an empty string and all the filters match nothing.
        Dim years As String = Me.loadSession
        opbal = ToDouble(Me.SelectValue("select opbal from acheadbal where sessions=? and ccode=? and acode=?", years, cCode, aCode))
        isCredit = Convert.ToString(Me.SelectValue("select dc from acheadbal where sessions=? and ccode=? and acode=?", years, cCode, aCode))
        bal = ToDouble(Me.SelectValue("select sum(amount) from partyledger where ccode=? and acode=? and sessions=? and dc=""C""", cCode, aCode, years))
        dr = ToDouble(Me.SelectValue("select sum(amount) from partyledger where ccode=? and acode=? and sessions=? and dc=""D""", cCode, aCode, years))
        ' Only an exact, case-sensitive "C" counts as credit. Any other dc value puts the opening
        ' balance on the debit side.
        If isCredit = "C" Then
            bal = bal + opbal
        Else
            dr = dr + opbal
        End If
        Return bal - dr
    End Function

    Private Function SelectValue(ByVal Query As String, ByVal ParamArray Args() As Object) As Object
        Dim Result As New DataTable
        Dim conn As New OleDbConnection(getConnstring)
        Dim cmd As New OleDbCommand
        Try
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = Query
            For p As Integer = 0 To Args.Length - 1
                cmd.Parameters.AddWithValue("@p" & p, Args(p))
            Next
            Dim da As New OleDbDataAdapter(cmd)
            da.Fill(Result)
            ' Rows(0) throws when the query returns no rows, which sends control to the Catch
            ' block.
            Return Result.Rows(0).Item(0)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK)
            MsgBox(Query)
        Finally
            ' The Finally block runs after the Return in the Try block as well, so the connection
            ' is released on success too.
            conn.Dispose()
            conn.Close()
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps both failure results of SelectValue to 0: Nothing after an error, and DBNull from SUM
    ''' over no rows or a null column. Any other value goes through CDbl, which throws on text that
    ''' is not numeric.
    ''' </summary>
    Private Function ToDouble(ByVal Value As Object) As Double
        If Value Is Nothing OrElse IsDBNull(Value) Then
            Return 0.0
        End If
        Return CDbl(Value)
    End Function

    ''' <summary>
    ''' Rebuilt on every call, so a change to FileName or Password takes effect on the next query.
    ''' Every data method in the class gets its connection through this string.
    ''' </summary>
    Public Function getConnstring() As String
        Dim con As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Me.FileName & ";Jet OLEDB:Database Password=" & Me.Password
        Return con
    End Function

    ''' <summary>
    ''' Builds "Update T set f0=?, f1=?, … where &lt;Where&gt;" from the first Count entries of
    ''' Fields. Count arrives as text and is converted to a number for the comparison. Example:
    ''' Count "3" runs the loop for i = 0 and 1, then appends f2 with the where clause, and binds
    ''' Values(0) to Values(2). Count "1" or less produces a single field. Where is inserted as raw
    ''' SQL and is not parameterised.
    ''' </summary>
    Public Sub updateS(ByVal Table As String, ByVal Fields() As String, ByVal Values() As String, ByVal Where As String, ByVal Count As String)
        Dim Query As String = "Update " & Table & " set "
        Dim i As Integer = 0
        While i < Count - 1
            Query = Query & Fields(i) & "=?, "
            i += 1
        End While
        Query = Query & Fields(i) & "=? where " & Where

        Dim conn As New OleDbConnection()
        Dim cmd As New OleDbCommand
        conn.ConnectionString = Me.getConnstring
        Try
            conn.Open()
            cmd.CommandText = Query
            cmd.Connection = conn
            ' The loop ends at i, the index of the last field written, so the number of bound
            ' values equals the number of placeholders. A Nothing entry in Values is sent as an
            ' empty string.
            For p As Integer = 0 To i
                cmd.Parameters.AddWithValue("@p" & p, If(Values(p), ""))
            Next
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox(ex.Message)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Same construction as the overload above, but with no where clause, so the statement updates
    ''' every row of the table.
    ''' </summary>
    Public Sub updateS(ByVal Table As String, ByVal Fields() As String, ByVal Values() As String, ByVal Count As String)
        Dim Query As String = "Update " & Table & " set "
        Dim i As Integer = 0
        While i < Count - 1
            Query = Query & Fields(i) & "=?,"
            i += 1
        End While
        Query = Query & Fields(i) & "=? "

        Dim conn As New OleDbConnection()
        Dim cmd As New OleDbCommand
        conn.ConnectionString = Me.getConnstring
        Try
            conn.Open()
            cmd.CommandText = Query
            cmd.Connection = conn
            For p As Integer = 0 To i
                cmd.Parameters.AddWithValue("@p" & p, If(Values(p), ""))
            Next
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox(ex.Message)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Inserts one row through getInsertQuery and binds the first Count entries of Values in order.
    ''' It shows a success box when the insert works. It returns 0 whether or not the insert
    ''' succeeded.
    ''' </summary>
    Public Function Insert(ByVal Table As String, ByVal Fields() As String, ByVal Values() As String, ByVal Count As Integer)
        Dim str As String = Me.getConnstring
        Dim conn As New OleDbConnection(str)
        Dim Query As String = ""
        Try
            conn.Open()
            ' The command is created while Query is still empty. Its text is replaced a few
            ' statements later, once getInsertQuery has built the statement.
            Dim cmd As New OleDbCommand(Query)
            Query = Me.getInsertQuery(Table, Fields, Values, Count)
            cmd.Connection = conn
            cmd.CommandText = Query
            ' Math.Max keeps at least Values(0) bound when Count is 0 or less. This matches
            ' getInsertQuery, which always emits at least one column and one placeholder.
            For p As Integer = 0 To Math.Max(Count - 1, 0)
                cmd.Parameters.AddWithValue("@p" & p, If(Values(p), ""))
            Next
            cmd.ExecuteNonQuery()
            MessageBox.Show("Record inserted successfully into " & Table & " Table", "Insert Record", MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Silent form of Insert. It returns 1 when the statement executes, and 0 after an error has
    ''' been shown, so callers can branch on the result.
    ''' </summary>
    Public Function InsertS(ByVal Table As String, ByVal Fields() As String, ByVal Values() As String, ByVal Count As Integer) As Integer
        Dim str As String = Me.getConnstring
        Dim conn As New OleDbConnection(str)
        Dim Query As String = ""
        Try
            conn.Open()
            Dim cmd As New OleDbCommand(Query)
            Query = Me.getInsertQuery(Table, Fields, Values, Count)
            cmd.Connection = conn
            cmd.CommandText = Query
            For p As Integer = 0 To Math.Max(Count - 1, 0)
                cmd.Parameters.AddWithValue("@p" & p, If(Values(p), ""))
            Next
            cmd.ExecuteNonQuery()
            Return 1
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Clears the list box, then adds one item per row, built from the first two selected columns.
    ''' Where is appended directly after the table name with no separating space, so it must begin
    ''' with a space, for example " where x=1", or be empty.
    ''' </summary>
    Public Function loadListBox(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ListBox, ByVal Where As String) As Integer
        Combo.Items.Clear()
        Dim conn As New OleDbConnection
        Dim cmd As New OleDbCommand

        conn.ConnectionString = Me.getConnstring
        cmd.CommandText = "select " & strField & "," & intField & " from " & Table & Where
        Dim Query As String = cmd.CommandText

        Try
            conn.Open()
            cmd.Connection = conn
            Dim rd As OleDbDataReader

            rd = cmd.ExecuteReader
            While rd.Read
                Combo.Items.Add(New MyList(rd.GetValue(0), rd.GetValue(1)))
            End While


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Same as the overload above but reads the whole table. The items are again built from the two
    ''' columns.
    ''' </summary>
    Public Function loadListBox(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ListBox) As Integer
        Combo.Items.Clear()
        Dim conn As New OleDbConnection
        Dim cmd As New OleDbCommand

        conn.ConnectionString = Me.getConnstring
        cmd.CommandText = "select " & strField & "," & intField & " from " & Table
        Dim Query As String = cmd.CommandText

        Try
            conn.Open()
            cmd.Connection = conn
            Dim rd As OleDbDataReader

            rd = cmd.ExecuteReader
            While rd.Read
                Combo.Items.Add(New MyList(rd.GetValue(0), rd.GetValue(1)))
            End While


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            conn.Dispose()
            MsgBox(Query)
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Appends the first column of matching rows without clearing the list, so repeated calls
    ''' accumulate items. cCode is written into the SQL text inside single quotes rather than bound
    ''' as a parameter.
    ''' </summary>
    Public Function loadListBox(ByVal Table As String, ByVal Field As String, ByVal List As ListBox, ByVal cCode As Integer) As Integer
        Dim conn As New OleDbConnection
        Dim cmd As New OleDbCommand

        conn.ConnectionString = Me.getConnstring
        cmd.CommandText = "select " & Field & " from " & Table & " where ccode='" & cCode & "'"
        Dim Query As String = cmd.CommandText

        Try
            conn.Open()
            cmd.Connection = conn
            Dim rd As OleDbDataReader

            rd = cmd.ExecuteReader
            While rd.Read
                List.Items.Add(rd.GetValue(0))
            End While


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            conn.Dispose()
            MsgBox(Query)
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()

        End Try
        Return 0

    End Function

    ''' <summary>
    ''' Executes any statement text as given, with no parameters. It shows a success box and returns
    ''' 0 whatever the outcome.
    ''' </summary>
    Public Function Update(ByVal Query As String) As Integer
        Dim str As String = Me.getConnstring
        Dim conn As New OleDbConnection(str)
        Try
            conn.Open()
            Dim cmd As New OleDbCommand(Query)
            cmd.Connection = conn
            cmd.CommandText = Query
            cmd.ExecuteNonQuery()
            MessageBox.Show("Record Updated successfully")

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Silent form of Update. It differs from Update only by not showing the success box.
    ''' </summary>
    Public Function updateS(ByVal Query As String) As Integer
        Dim str As String = Me.getConnstring
        Dim conn As New OleDbConnection(str)
        Try
            conn.Open()
            Dim cmd As New OleDbCommand(Query)
            cmd.Connection = conn
            cmd.CommandText = Query
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Executes the given statement and shows "Record Deleted successfully" whenever no exception
    ''' occurs, even if no rows matched.
    ''' </summary>
    Public Function Delete(ByVal Query As String) As Integer
        Dim str As String = Me.getConnstring
        Dim conn As New OleDbConnection(str)
        Try
            conn.Open()
            Dim cmd As New OleDbCommand(Query)
            cmd.Connection = conn
            cmd.CommandText = Query
            cmd.ExecuteNonQuery()
            MessageBox.Show("Record Deleted successfully")

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Silent form of Delete. It always returns 0.
    ''' </summary>
    Public Function DeleteS(ByVal Query As String) As Integer
        Dim str As String = Me.getConnstring
        Dim conn As New OleDbConnection(str)
        Try
            conn.Open()
            Dim cmd As New OleDbCommand(Query)
            cmd.Connection = conn
            cmd.CommandText = Query
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Produces the INSERT text with one "?" per field. Example: Count 3 with Fields a, b, c gives
    ''' "insert into T(a,b,c) values(?,?,?) ". When Count is 0 or less the loops do not run, i stays
    ''' 0, and the statement still names Fields(0) with one placeholder. Values is not read here;
    ''' the callers bind the values.
    ''' </summary>
    Private Function getInsertQuery(ByVal Table As String, ByVal Fields() As String, ByVal Values() As String, ByVal Count As Integer) As String
        Dim Query As String = "insert into " & Table & "("
        Dim i As Integer

        For i = 0 To Count - 2
            Query = Query & Fields(i) & ","
        Next
        Query = Query & Fields(i) & ") values("

        For i = 0 To Count - 2
            Query = Query & "?,"
        Next
        Query = Query & "?) "
        Return Query
    End Function
#End Region

#Region "Select Functions"
    ''' <summary>
    ''' Returns the filled DataTable. After an error it returns the table as it stands, normally
    ''' empty, so callers should check Rows.Count before reading rows.
    ''' </summary>
    Public Function SelectQ(ByVal Query As String) As DataTable
        Dim Result As New DataTable
        Dim conn As OleDbConnection
        Dim da As OleDbDataAdapter
        conn = New OleDbConnection(getConnstring)
        Dim cmd As New OleDbCommand
        Try
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = Query
            da = New OleDbDataAdapter(cmd)
            da.Fill(Result)
            Return Result

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' A DBNull first cell is returned as Date.MinValue. An error, including a result with no rows,
    ''' reaches the end of the function without a Return, which yields the default Date, also equal
    ''' to Date.MinValue.
    ''' </summary>
    Public Function SelectDate(ByVal Query As String) As Date
        Dim Result As New DataTable
        Dim conn As OleDbConnection
        Dim da As OleDbDataAdapter
        conn = New OleDbConnection(getConnstring)
        Dim cmd As New OleDbCommand
        Try
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = Query
            da = New OleDbDataAdapter(cmd)
            da.Fill(Result)
            If IsDBNull(Result.Rows(0).Item(0)) Then
                Return Date.MinValue
            End If
            Return Result.Rows(0).Item(0)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' DBNull gives 0, and any other value is converted to Integer on return. After an error the
    ''' function returns the default Integer, 0.
    ''' </summary>
    Public Function SelectInt(ByVal Query As String) As Integer
        Dim Result As New DataTable
        Dim conn As OleDbConnection
        Dim da As OleDbDataAdapter
        conn = New OleDbConnection(getConnstring)
        Dim cmd As New OleDbCommand
        Try
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = Query
            da = New OleDbDataAdapter(cmd)
            da.Fill(Result)
            If IsDBNull(Result.Rows(0).Item(0)) Then
                Return 0
            End If
            Return Result.Rows(0).Item(0)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' The first cell is converted to Boolean with no DBNull check. A failed conversion is caught
    ''' like any other error, and the function then returns the default, False.
    ''' </summary>
    Public Function SelectBool(ByVal Query As String) As Boolean
        Dim Result As New DataTable
        Dim conn As OleDbConnection
        Dim da As OleDbDataAdapter
        conn = New OleDbConnection(getConnstring)
        Dim cmd As New OleDbCommand
        Try
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = Query
            da = New OleDbDataAdapter(cmd)
            da.Fill(Result)
            Return Result.Rows(0).Item(0)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' A DBNull cell and any error both give an empty string, so callers cannot tell a null value
    ''' from a failed query.
    ''' </summary>
    Public Function SelectString(ByVal Query As String) As String
        Dim Result As New DataTable
        Dim conn As OleDbConnection
        Dim da As OleDbDataAdapter
        conn = New OleDbConnection(getConnstring)
        Dim cmd As New OleDbCommand
        Try
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = Query
            da = New OleDbDataAdapter(cmd)
            da.Fill(Result)
            If IsDBNull(Result.Rows(0).Item(0)) Then
                Return ""
            End If
            Return Result.Rows(0).Item(0)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' A DBNull cell and any error both give 0.0. getCashAC and getCompCode read master through
    ''' this method.
    ''' </summary>
    Public Function SelectDouble(ByVal Query As String) As Double
        Dim Result As New DataTable
        Dim conn As OleDbConnection
        Dim da As OleDbDataAdapter
        conn = New OleDbConnection(getConnstring)
        Dim cmd As New OleDbCommand
        Try
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = Query
            da = New OleDbDataAdapter(cmd)
            da.Fill(Result)
            If IsDBNull(Result.Rows(0).Item(0)) Then
                Return 0.0
            End If
            Return Result.Rows(0).Item(0)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0.0
    End Function

    ''' <summary>
    ''' Binds the grid to a freshly filled DataTable. The adapter copies the rows into memory, so
    ''' the grid keeps its data after the connection is released. It returns 1 even when the query
    ''' fails.
    ''' </summary>
    Public Function loadGrid(ByVal Query As String, ByVal Grid As DataGridView) As Integer
        Dim Result As New DataTable
        Dim conn As OleDbConnection
        Dim adapt As OleDbDataAdapter
        conn = New OleDbConnection(getConnstring)
        adapt = New OleDbDataAdapter
        Dim cmd As New OleDbCommand
        Try
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = Query
            adapt.SelectCommand = cmd
            adapt.Fill(Result)
            Grid.DataSource = Result
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Appends the first column of every row without clearing the combo box first, so calling it
    ''' twice duplicates the items.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal Field As String, ByVal Combo As ComboBox) As Integer
        Dim Result As New DataTable
        Dim conn As OleDbConnection
        Dim cmd As New OleDbCommand
        Dim da As OleDbDataAdapter
        conn = New OleDbConnection(getConnstring)
        Dim Query As String = Nothing
        Try
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = "select " & Field & " from " & Table & " "
            Query = cmd.CommandText
            da = New OleDbDataAdapter(cmd)
            da.Fill(Result)

            Dim i As Integer
            For i = 0 To Result.Rows.Count - 1
                Combo.Items.Add(Result.Rows(i).Item(0))
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Where is appended after a space, so it may be a full clause such as "where x=1" or an empty
    ''' string. Existing items are kept, and new ones are added after them.
    ''' </summary>
    Public Function loadList(ByVal Table As String, ByVal Field As String, ByVal List As ListBox, ByVal Where As String) As Integer
        Dim Result As New DataTable
        Dim conn As OleDbConnection
        Dim cmd As New OleDbCommand
        Dim da As OleDbDataAdapter
        conn = New OleDbConnection(getConnstring)
        Dim Query As String
        cmd.CommandText = "select " & Field & " from " & Table & " " & Where
        Query = cmd.CommandText
        Try
            conn.Open()

            cmd.Connection = conn
            da = New OleDbDataAdapter(cmd)
            da.Fill(Result)

            Dim i As Integer
            For i = 0 To Result.Rows.Count - 1
                List.Items.Add(Result.Rows(i).Item(0))
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Runs an arbitrary query and appends its first column to the list. The list is not cleared
    ''' first.
    ''' </summary>
    Public Function loadList(ByVal Query As String, ByVal List As ListBox) As Integer
        Dim Result As New DataTable
        Dim conn As OleDbConnection
        Dim cmd As New OleDbCommand
        Dim da As OleDbDataAdapter
        conn = New OleDbConnection(getConnstring)
        cmd.CommandText = Query
        Try
            conn.Open()

            cmd.Connection = conn
            da = New OleDbDataAdapter(cmd)
            da.Fill(Result)

            Dim i As Integer
            For i = 0 To Result.Rows.Count - 1
                List.Items.Add(Result.Rows(i).Item(0))
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(Query)
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Reads the whole table into the list without clearing it. On error the command text itself is
    ''' shown, since no separate query variable is kept here.
    ''' </summary>
    Public Function loadList(ByVal Table As String, ByVal Field As String, ByVal List As ListBox) As Integer
        Dim Result As New DataTable
        Dim conn As OleDbConnection
        Dim cmd As New OleDbCommand
        Dim da As OleDbDataAdapter
        conn = New OleDbConnection(getConnstring)
        Try
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = "select " & Field & " from " & Table & " "

            da = New OleDbDataAdapter(cmd)
            da.Fill(Result)

            Dim i As Integer
            For i = 0 To Result.Rows.Count - 1
                List.Items.Add(Result.Rows(i).Item(0))
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            MsgBox(cmd.CommandText)
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function
#End Region

#Region "combom box loading"
    ''' <summary>
    ''' Clears the combo box, then streams the first column through a data reader. As with the
    ''' list-box overloads, Where follows the table name with no space, so it must start with one.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal Field As String, ByVal Combo As ComboBox, ByVal Where As String) As Integer
        Combo.Items.Clear()
        Dim conn As New OleDbConnection
        Dim cmd As New OleDbCommand

        conn.ConnectionString = Me.getConnstring
        cmd.CommandText = "select " & Field & " from " & Table & Where
        Dim Query As String = cmd.CommandText

        Try
            conn.Open()
            cmd.Connection = conn
            Dim rd As OleDbDataReader

            rd = cmd.ExecuteReader
            While rd.Read
                Combo.Items.Add(rd.GetValue(0))
            End While


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            conn.Dispose()
            MsgBox(Query)
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Each row becomes one MyList item, built from the first two selected columns, strField and
    ''' then intField. The Where text follows the table name directly.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ComboBox, ByVal Where As String) As Integer
        Combo.Items.Clear()
        Dim conn As New OleDbConnection
        Dim cmd As New OleDbCommand

        conn.ConnectionString = Me.getConnstring
        Dim Query As String = "select " & strField & "," & intField & " from " & Table & Where
        cmd.CommandText = Query

        Try
            conn.Open()
            cmd.Connection = conn
            Dim rd As OleDbDataReader

            rd = cmd.ExecuteReader
            While rd.Read
                Combo.Items.Add(New MyList(rd.GetValue(0), rd.GetValue(1)))
            End While


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MsgBox(Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Whole-table version of the overload above. The combo box is cleared first.
    ''' </summary>
    Public Function loadCBO(ByVal Table As String, ByVal strField As String, ByVal intField As String, ByVal Combo As ComboBox) As Integer
        Combo.Items.Clear()
        Dim conn As New OleDbConnection
        Dim cmd As New OleDbCommand

        conn.ConnectionString = Me.getConnstring
        cmd.CommandText = "select " & strField & "," & intField & " from " & Table
        Dim Query As String = cmd.CommandText

        Try
            conn.Open()
            cmd.Connection = conn
            Dim rd As OleDbDataReader

            rd = cmd.ExecuteReader
            While rd.Read
                Combo.Items.Add(New MyList(rd.GetValue(0), rd.GetValue(1)))
            End While


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            conn.Dispose()
            MsgBox(Query)
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Returns master.sessions, or an empty string when the value is null or the query fails.
    ''' getACBalance uses this text to filter its balance queries.
    ''' </summary>
    Public Function loadSession() As String
        Dim Session As String = SelectString("select sessions from master")
        Return Session
    End Function
#End Region

#Region "Log Files"
    ''' <summary>
    ''' Appends Message to a daily file named "log" followed by the day, month and four-digit year,
    ''' plus ".txt". The path is relative, so the file is created in the process's current
    ''' directory. A write failure is shown to the user, not rethrown.
    ''' </summary>
    Public Sub Log(ByVal Message As String)
        Try
            Dim fl As String = "log" & Date.Now.Date.ToString("ddMMyyyy") & ".txt"
            Dim writer As New System.IO.StreamWriter(fl, True)
            writer.WriteLine(Message)
            writer.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the query into a DataSet and writes it to Path as XML with the schema embedded, so
    ''' column types survive a later ReadXml. Failures are shown and also logged, with the stack
    ''' trace and the query, through Log.
    ''' </summary>
    Public Sub writeXML(ByVal Path As String, ByVal Query As String)
        Dim conn As New OleDbConnection
        Dim cmd As New OleDbCommand
        Dim ds As New DataSet
        Dim da As New OleDbDataAdapter

        Try

            ' CommandTimeout is measured in seconds, so long export queries are allowed a very
            ' long time before they are abandoned.
            cmd.CommandTimeout = 10000
            conn.ConnectionString = Me.getConnstring
            conn.Open()
            cmd.Connection = conn
            cmd.CommandText = Query
            da.SelectCommand = cmd
            da.Fill(ds)
            ds.WriteXml(Path, System.Data.XmlWriteMode.WriteSchema)

        Catch ex As Exception
            MsgBox(ex.Message)
            Log(vbCrLf & "Error :" & ex.StackTrace & vbCrLf & "Details :" & ex.Message & vbCrLf & "Query String :" & Query)
            conn.Dispose()
            conn.Close()
        Finally
            conn.Dispose()
            conn.Close()
        End Try
    End Sub
#End Region

End Class
