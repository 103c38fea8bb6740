' Wraps one database connection that is either OLE DB or SQLite, chosen once from the connection
' string, and runs SQL through the matching command, adapter and parameter types. createConn
' builds the connection lazily and, when asked to check, opens it, probes it with a SELECT on LANG
' through RunQuery, then closes it again. The query methods open the connection on demand through
' OpenConnection and leave it open until CloseConnection is called. Most failures come back as
' Nothing, -1 or 0 instead of exceptions, and parameters should come from createParamList so their
' provider type matches the connection.
Imports System.Data.SQLite
Imports System.Data.OleDb
Imports System.Data.Common

Public Class ISHDB
    Private pConnectionOLEDB As OleDbConnection = Nothing
    Private pConnectionSQLITE As SQLiteConnection = Nothing
    ''' <summary>
    ''' Only one of the two provider fields is set, and pConnectionBase points at that same object
    ''' so state checks and Open/Close work without knowing the provider.
    ''' </summary>
    Private pConnectionBase As DbConnection = Nothing
    Private pConnstr As String


    ''' <summary>
    ''' A failed probe throws here, so every constructed instance has passed the LANG query once;
    ''' the probe leaves the connection closed.
    ''' </summary>
    Public Sub New(Connstr As String)
        pConnstr = Connstr
        If Not createConn(True) Then
            Throw (New Exception("Error connecting to database '" & Connstr & "'"))
        End If
    End Sub

    ''' <summary>
    ''' Each read runs the full probe again, which opens and then closes the connection, so it also
    ''' closes a connection that a query method left open.
    ''' </summary>
    Public ReadOnly Property isValidConnection As Boolean
        Get
            Return createConn(True)
        End Get
    End Property

    Private Function createConn(checkOpen As Boolean) As Boolean
        Dim success As Boolean = False
        Try
            If pConnectionBase Is Nothing Then
                ' Any connection string containing "oledb" in any letter case selects OLE DB;
                ' every other string goes to SQLite. The object is built only on the first call
                ' and reused after that.
                If pConnstr.ToUpper.Contains("OLEDB") Then
                    pConnectionOLEDB = New OleDbConnection(pConnstr)
                    pConnectionBase = pConnectionOLEDB
                Else
                    pConnectionSQLITE = New SQLiteConnection(pConnstr)
                    pConnectionBase = pConnectionSQLITE
                End If
            End If

            If checkOpen Then
                If pConnectionBase.State <> ConnectionState.Open Then pConnectionBase.Open()

                ' ExecuteNonQuery gives -1 for a SELECT even when it succeeds, so the probe reads the
                ' table: RunQuery gives Nothing on failure, which counts as -1.
                Dim queryresult As Integer = If(RunQuery("SELECT * FROM LANG") Is Nothing, -1, 0)
                If queryresult >= 0 Then ' Success
                    success = True
                End If

                ' The probe ends closed even if the connection was open before the call, which is
                ' why OpenConnection opens it again afterwards.
                If pConnectionBase.State <> ConnectionState.Closed Then pConnectionBase.Close()

            Else
                success = (pConnectionBase IsNot Nothing)

            End If


        Catch ex As Exception
            ' An invalid connection string or a failing Open ends up here, and the method reports
            ' False instead of throwing.
            Debug.Print("Error in 'createConn'." & vbNewLine & ex.Message)
            success = False
        End Try

        Return success
    End Function


    ''' <summary>
    ''' Returns a filled table, or Nothing for blank SQL, a connection that cannot be opened, or any
    ''' exception, so callers cannot tell these cases apart. The connection stays open afterwards.
    ''' </summary>
    Public Function RunQuery(SQL As String) As DataTable
        Try

            If Not pConnectionBase.State = ConnectionState.Open Then
                Dim connectionSuccess As Boolean = OpenConnection()

                If Not connectionSuccess Then
                    Return Nothing
                End If
            End If

            If SQL.Trim.Length > 0 Then


                Dim command As System.Data.Common.DbCommand = Nothing
                If Not pConnectionOLEDB Is Nothing Then
                    command = New OleDbCommand(SQL, pConnectionOLEDB)
                ElseIf Not pConnectionSQLITE Is Nothing Then
                    ' SQLite has no LEN function, so " len(", " Len(" and " LEN(" become "
                    ' length("; for example "SELECT len(Name) FROM T" turns into "SELECT
                    ' length(Name) FROM T". Other spellings, or a call not preceded by a space,
                    ' are passed through unchanged.
                    Dim convertedSQL As String = SQL
                    If convertedSQL.Contains(" len(") Then
                        convertedSQL = Replace(convertedSQL, " len(", " length(")
                    End If
                    If convertedSQL.Contains(" Len(") Then
                        convertedSQL = Replace(convertedSQL, " Len(", " length(")
                    End If
                    If convertedSQL.Contains(" LEN(") Then
                        convertedSQL = Replace(convertedSQL, " LEN(", " length(")
                    End If
                    command = New SQLiteCommand(convertedSQL, pConnectionSQLITE)

                End If

                Dim adapter As System.Data.Common.DbDataAdapter = Nothing
                If Not pConnectionOLEDB Is Nothing Then
                    adapter = New OleDbDataAdapter(command)
                ElseIf Not pConnectionSQLITE Is Nothing Then
                    adapter = New SQLiteDataAdapter(command)
                End If

                Dim result As New DataTable()
                adapter.Fill(result)
                command.Dispose()

                Return result
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Same flow as the overload above, but without the LEN rewrite. A Nothing params list raises
    ''' an exception in the loop, which is caught and returns Nothing.
    ''' </summary>
    Public Function RunQuery(SQL As String, params As List(Of DbParameter)) As DataTable
        Try

            If Not pConnectionBase.State = ConnectionState.Open Then
                Dim connectionSuccess As Boolean = OpenConnection()
                If Not connectionSuccess Then
                    Return Nothing
                End If
            End If

            If SQL.Trim.Length > 0 Then


                Dim command As System.Data.Common.DbCommand = Nothing
                If Not pConnectionOLEDB Is Nothing Then
                    command = New OleDbCommand(SQL, pConnectionOLEDB)
                ElseIf Not pConnectionSQLITE Is Nothing Then
                    command = New SQLiteCommand(SQL, pConnectionSQLITE)
                End If

                For Each p As DbParameter In params
                    command.Parameters.Add(p)
                Next

                Dim adapter As System.Data.Common.DbDataAdapter = Nothing
                If Not pConnectionOLEDB Is Nothing Then
                    adapter = New OleDbDataAdapter(command)
                ElseIf Not pConnectionSQLITE Is Nothing Then
                    adapter = New SQLiteDataAdapter(command)
                End If

                Dim result As New DataTable()
                adapter.Fill(result)
                command.Dispose()

                Return result
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row: Nothing when there are no rows, for blank SQL, or
    ''' on any failure (logged with Debug.Print), and DBNull.Value when that column is null.
    ''' </summary>
    Public Function RunQuery_ExecuteScalar(SQL As String) As Object

        Dim val As Object = Nothing

        If SQL.Trim.Length > 0 Then

            Try

                ' OrElse calls OpenConnection only when the connection is not already open.
                If pConnectionBase.State = ConnectionState.Open OrElse OpenConnection() Then

                    Dim command As System.Data.Common.DbCommand = Nothing
                    If Not pConnectionOLEDB Is Nothing Then
                        command = New OleDbCommand(SQL, pConnectionOLEDB)
                    ElseIf Not pConnectionSQLITE Is Nothing Then
                        command = New SQLiteCommand(SQL, pConnectionSQLITE)
                    End If

                    val = command.ExecuteScalar()
                    command.Dispose()

                Else
                    val = Nothing
                    Debug.Print("Error opening connection to db.")
                End If
            Catch ex As Exception
                Debug.Print("Error executing SQL:" & vbNewLine & SQL & vbNewLine & ex.Message)
            End Try
        End If

        Return val
    End Function

    ''' <summary>
    ''' Returns the affected row count, -1 for blank SQL or an exception, but 0 when the connection
    ''' cannot be opened, which matches a statement that changed no rows. params may be Nothing.
    ''' </summary>
    Public Function RunQuery_ExecuteNonQuery(SQL As String, params As List(Of DbParameter)) As Integer

        Dim val As Integer = -1

        If SQL.Trim.Length > 0 Then

            Try

                If pConnectionBase.State = ConnectionState.Open OrElse OpenConnection() Then

                    Dim command As System.Data.Common.DbCommand = Nothing
                    If Not pConnectionOLEDB Is Nothing Then
                        command = New OleDbCommand(SQL, pConnectionOLEDB)
                    ElseIf Not pConnectionSQLITE Is Nothing Then
                        command = New SQLiteCommand(SQL, pConnectionSQLITE)
                    End If

                    If Not params Is Nothing Then
                        For Each p As DbParameter In params
                            command.Parameters.Add(p)
                        Next
                    End If

                    val = command.ExecuteNonQuery()
                    command.Dispose()

                Else
                    Return 0
                End If
            Catch ex As Exception
                Debug.Print("Error executing SQL:" & vbNewLine & SQL & vbNewLine & ex.Message)
                val = -1
            End Try
        End If

        Return val
    End Function


    ''' <summary>
    ''' createConn(True) opens, probes and closes; its result is not checked here, so the method
    ''' reopens the connection and returns True whenever Open succeeds. It returns False only if an
    ''' exception escapes, for example from Open.
    ''' </summary>
    Public Function OpenConnection() As Boolean
        Try
            createConn(True)

            If pConnectionBase.State <> ConnectionState.Open Then
                pConnectionBase.Open()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An empty string means the probe succeeded; otherwise the string holds the error text.
    ''' </summary>
    Public Function TestConnection() As String
        Try
            If Not createConn(True) Then Return "Error connecting to database '" & pConnstr & "'"
            Return ""
        Catch ex As Exception
            Return ex.ToString
        End Try
    End Function


    ''' <summary>
    ''' Closes only an open connection; errors during Close are only logged.
    ''' </summary>
    Public Sub CloseConnection()
        Try
            If pConnectionBase.State = ConnectionState.Open Then
                pConnectionBase.Close()
            End If
        Catch ex As Exception
            Debug.Print("Error closing Database Connection.")
        End Try
    End Sub

    ''' <summary>
    ''' This method has no error handling: if OpenConnection fails, its False result is ignored and
    ''' ExecuteNonQuery throws to the caller. params must not be Nothing.
    ''' </summary>
    Public Sub RunNonQuery(sql As String, params As List(Of DbParameter))
        If Not pConnectionBase.State = ConnectionState.Open Then
            OpenConnection()
        End If

        Dim command As System.Data.Common.DbCommand = Nothing
        If Not pConnectionOLEDB Is Nothing Then
            command = New OleDbCommand(sql, pConnectionOLEDB)
        ElseIf Not pConnectionSQLITE Is Nothing Then
            command = New SQLiteCommand(sql, pConnectionSQLITE)
        End If

        For Each p As DbParameter In params
            command.Parameters.Add(p)
        Next

        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a one-element list whose parameter type matches the active provider. OLE DB binds
    ''' parameters by their position in the list, so the name only affects SQLite.
    ''' </summary>
    Public Function createParamList(Name As String, Value As Object) As List(Of DbParameter)

        Dim params As New List(Of DbParameter)

        If Not pConnectionOLEDB Is Nothing Then
            Dim param As New OleDbParameter(Name, Value)
            params.Add(param)
        ElseIf Not pConnectionSQLITE Is Nothing Then
            Dim param As New SQLiteParameter(Name, Value)
            params.Add(param)
        End If

        Return params

    End Function

End Class
