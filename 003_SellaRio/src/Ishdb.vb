' Wraps one SqlConnection, built from the connection string given to the constructor; query
' methods open it on demand and leave it open, so later calls reuse it until CloseConnection. Both
' RunQuery overloads turn empty SQL and any failure into Nothing, while RunNonQuery and
' RunQuerySkalar let exceptions reach the caller. Parameter overloads attach the caller's
' SqlParameter objects to the command.
Imports System.Data.SqlClient

Public Class ishdb

#Region "Properties"

#Region "private"
#Disable Warning IDE0044 ' Modifizierer "readonly" hinzufügen
    ''' <summary>
    ''' Created in New, so methods that read its State assume it is not Nothing.
    ''' </summary>
    Private pConnection As SqlConnection
#Enable Warning IDE0044 ' Modifizierer "readonly" hinzufügen
    Private pConnstr As String

#End Region


#End Region

#Region "Methoden"

    Public Function RunQuery(SQL As String) As DataTable
        Try
            ' OpenConnection runs only when the connection is not already open.
            If pConnection.State = ConnectionState.Open OrElse OpenConnection() Then
                ' Whitespace-only SQL returns Nothing without running; Nothing as SQL throws on
                ' Trim, which is caught and also gives Nothing.
                If SQL.Trim.Length > 0 Then
                    Dim cmd As New SqlCommand(SQL, pConnection)
                    Dim tbl As New DataTable
                    Dim adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(tbl)
                    Return tbl
                Else
                    Return Nothing
                End If
            Else
                Return Nothing

            End If
        Catch ex As Exception
            Return Nothing
        Finally
        End Try
    End Function

    Public Function RunQuery(SQL As String, params As List(Of SqlParameter)) As DataTable
        Try
            If pConnection.State = ConnectionState.Open OrElse OpenConnection() Then
                If SQL.Trim.Length > 0 Then
                    Dim cmd As New SqlCommand(SQL, pConnection)
                    ' ADO.NET rejects a parameter that already belongs to another command, so each
                    ' call needs fresh SqlParameter objects.
                    For Each parameter In params
                        cmd.Parameters.Add(parameter)
                    Next
                    Dim tbl As New DataTable
                    Dim adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(tbl)
                    Return tbl
                Else
                    Return Nothing
                End If
            Else
                Return Nothing

            End If
        Catch ex As Exception
            Return Nothing
        Finally
        End Try
    End Function
    Public Function OpenConnection() As Boolean
        Try
            LogHandler.LogInfo(GetType(LogToDB), "Connecting to DB.")
            If pConnection Is Nothing Then pConnection = New SqlConnection(pConnstr)
            If pConnection.State <> ConnectionState.Open Then pConnection.Open()
            Return True
        Catch ex As Exception
            ' Rethrows, so callers get either True or an exception; RunQuery catches it, while
            ' RunNonQuery and RunQuerySkalar pass it on.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an empty string on success, or the exception text followed by the connection string;
    ''' it leaves the connection closed, so the next query reopens it.
    ''' </summary>
    Public Function TestConnection() As String
        Try
            If pConnection Is Nothing Then pConnection = New SqlConnection(pConnstr)
            If pConnection.State <> ConnectionState.Open Then pConnection.Open()
            pConnection.Close()
            Return ""
        Catch ex As Exception
            Return ex.ToString & vbCrLf & pConnstr
        End Try
    End Function
    ''' <summary>
    ''' Any error while closing is swallowed.
    ''' </summary>
    Public Sub CloseConnection()
        Try
            If pConnection.State = ConnectionState.Open Then
                pConnection.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub RunNonQuery(ByVal sql As String)
        ' Any exception from opening or executing reaches the caller.
        If pConnection.State <> ConnectionState.Open Then OpenConnection()
        Dim Cmd As New SqlCommand(sql, pConnection)
        Cmd.ExecuteNonQuery()
    End Sub
    Public Sub RunNonQuery(ByVal sql As String, params As List(Of SqlParameter))
        If pConnection.State <> ConnectionState.Open Then OpenConnection()
        Dim Cmd As New SqlCommand(sql, pConnection)
        For Each parameter In params
            Cmd.Parameters.Add(parameter)
        Next
        Cmd.ExecuteNonQuery()
    End Sub
    Public Function RunQuerySkalar(ByVal sql As String) As Object
        If pConnection.State <> ConnectionState.Open Then OpenConnection()
        Dim Cmd As New SqlCommand(sql, pConnection)
        ' ExecuteScalar gives the first column of the first row, Nothing for an empty result and
        ' DBNull for a SQL NULL.
        Dim obj As Object = Cmd.ExecuteScalar()
        Return obj
    End Function

    ''' <summary>
    ''' Only stores the string; no connection is opened until a query or OpenConnection runs.
    ''' </summary>
    Public Sub New(Connstr As String)
        pConnstr = Connstr
        pConnection = New SqlConnection
        pConnection.ConnectionString = pConnstr
    End Sub


#End Region

End Class
