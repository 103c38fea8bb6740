' Stand-in for SQL Server: runs T-SQL statements on SQLite, rewriting only what SQLite can't read.
''' <summary>
''' One result of a statement: columns with their TDS type codes and rows, or only a row count.
''' </summary>
Public Class ResultSet
    Public Names As New List(Of String)
    ''' <summary>"I4", "I8", "BIT", "F8", "DT" or "NV".</summary>
    Public Types As New List(Of String)
    Public Rows As New List(Of Object())
    Public Count As Long = -1
    Public IsQuery As Boolean
End Class

''' <summary>
''' A SQLite connection for one client. Keeps the T-SQL transaction count, since SQLite can't
''' nest BEGIN TRANSACTION.
''' </summary>
Public Class SqlRunner
    Private pConn As SQLiteConnection
    Private pTranCount As Integer
    Private Shared ReadOnly pDateRx As New Regex("^\d{4}-\d\d-\d\d[ T]\d\d:\d\d:\d\d(\.\d+)?$")
    Private Const DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss.fff"

    Public Sub New(ByVal DbPath As String)
        pConn = New SQLiteConnection("Data Source=" & DbPath & ";Version=3;")
        pConn.Open()
        Using tCmd As New SQLiteCommand("PRAGMA busy_timeout=30000", pConn)
            tCmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Close()
        pConn.Close()
    End Sub

    ''' <summary>
    ''' Whether a transaction begun by the client is still open.
    ''' </summary>
    Public ReadOnly Property InTransaction As Boolean
        Get
            Return pTranCount > 0
        End Get
    End Property

    ''' <summary>
    ''' Runs a schema script: parts split at GO lines, USE and SET lines skipped, in one transaction.
    ''' </summary>
    Public Sub RunScript(ByVal Script As String)
        Script = Regex.Replace(Script, "(?im)^\s*(USE|SET)\b.*$", "")
        Execute("BEGIN TRANSACTION", Nothing)
        For Each tPart As String In Regex.Split(Script, "(?im)^\s*GO\s*$")
            If tPart.Trim <> "" Then Execute(tPart, Nothing)
        Next
        Execute("COMMIT", Nothing)
    End Sub

    ''' <summary>
    ''' [db].[schema].[table] and [schema].[table] become [table]; in CREATE TABLE, bracketed type
    ''' names lose their brackets, "int IDENTITY(n,m) PRIMARY KEY" becomes an autoincrement key,
    ''' (max) is dropped and text columns compare case-insensitively as under SQL Server's default collation.
    ''' </summary>
    Public Shared Function Rewrite(ByVal Sql As String) As String
        Dim RetVal As String = Regex.Replace(Sql, "(?:\[[^\]]+\]\s*\.\s*){1,2}(\[[^\]]+\])", "$1")
        If Regex.IsMatch(RetVal, "(?i)\bCREATE\s+TABLE\b") Then
            RetVal = Regex.Replace(RetVal, "(?i)\[(int|bigint|smallint|tinyint|bit|datetime2?|date|float|real|decimal|numeric|money|n?varchar|n?char|n?text)\]", "$1")
            RetVal = Regex.Replace(RetVal, "(?i)\bint\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(\s+NOT\s+NULL)?\s+PRIMARY\s+KEY(\s+(NON)?CLUSTERED)?", "INTEGER PRIMARY KEY AUTOINCREMENT")
            RetVal = Regex.Replace(RetVal, "(?i)\s*\(\s*max\s*\)", "")
            RetVal = Regex.Replace(RetVal, "(?i)\b(n?varchar|n?char|n?text)\b(\s*\(\s*\d+\s*\))?", "$0 COLLATE NOCASE")
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Runs a batch; Params maps "@name" to a value. SQLite errors reach the caller.
    ''' </summary>
    Public Function Execute(ByVal Sql As String, ByVal Params As Dictionary(Of String, Object)) As List(Of ResultSet)
        Dim RetVal As New List(Of ResultSet)
        Dim tTran As Match = Regex.Match(Sql, "(?i)^\s*(BEGIN\s+TRAN|COMMIT|ROLLBACK)(SACTION)?(\s+TRAN(SACTION)?)?(\s+WORK)?\s*;?\s*$")
        If tTran.Success Then
            Select Case tTran.Groups(1).Value.ToUpper.Substring(0, 1)
                Case "B"
                    If pTranCount = 0 Then RunPlain("BEGIN TRANSACTION")
                    pTranCount += 1
                Case "C"
                    If pTranCount = 1 Then RunPlain("COMMIT")
                    If pTranCount = 0 Then Throw New ApplicationException("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                    pTranCount -= 1
                Case Else
                    If pTranCount = 0 Then Throw New ApplicationException("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                    pTranCount = 0
                    RunPlain("ROLLBACK")
            End Select
            RetVal.Add(New ResultSet)
        Else
            Using tCmd As New SQLiteCommand(Rewrite(Sql), pConn)
                If Params IsNot Nothing Then
                    For Each tKV As KeyValuePair(Of String, Object) In Params
                        tCmd.Parameters.Add(New SQLiteParameter(tKV.Key, ToSQLite(tKV.Value)))
                    Next
                End If
                Using tReader As SQLiteDataReader = tCmd.ExecuteReader()
                    Do
                        If tReader.FieldCount > 0 Then RetVal.Add(ReadRows(tReader))
                    Loop While tReader.NextResult()
                    tReader.Close()
                    If RetVal.Count = 0 Then RetVal.Add(New ResultSet With {.Count = tReader.RecordsAffected})
                End Using
            End Using
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Rolls back an open transaction, as SQL Server does when a pooled connection is reset.
    ''' </summary>
    Public Sub ResetConnection()
        If pTranCount > 0 Then
            pTranCount = 0
            RunPlain("ROLLBACK")
        End If
    End Sub

    Private Sub RunPlain(ByVal Sql As String)
        Using tCmd As New SQLiteCommand(Sql, pConn)
            tCmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Dates are stored as sortable text, booleans as 0/1.
    ''' </summary>
    Private Shared Function ToSQLite(ByVal Value As Object) As Object
        Dim RetVal As Object = Value
        If Value Is Nothing Then
            RetVal = DBNull.Value
        ElseIf TypeOf Value Is Date Then
            RetVal = CDate(Value).ToString(DATE_FORMAT, Globalization.CultureInfo.InvariantCulture)
        ElseIf TypeOf Value Is Boolean Then
            RetVal = If(CBool(Value), 1L, 0L)
        ElseIf TypeOf Value Is Decimal Then
            RetVal = CDbl(Value)
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Reads all rows and picks each column's type from its declared type, else from its values.
    ''' </summary>
    Private Shared Function ReadRows(ByVal Reader As SQLiteDataReader) As ResultSet
        Dim RetVal As New ResultSet With {.IsQuery = True}
        Dim tN As Integer = Reader.FieldCount
        Dim tDecl(tN - 1) As String
        For i As Integer = 0 To tN - 1
            RetVal.Names.Add(Reader.GetName(i))
            tDecl(i) = If(Reader.GetDataTypeName(i), "").ToUpper
        Next
        While Reader.Read()
            Dim tRow(tN - 1) As Object
            For i As Integer = 0 To tN - 1
                Dim tValue As Object
                Try
                    tValue = Reader.GetValue(i)
                Catch ex As Exception
                    tValue = Reader.GetString(i)
                End Try
                If TypeOf tValue Is String AndAlso (tDecl(i) = "" OrElse tDecl(i).Contains("DATE")) AndAlso pDateRx.IsMatch(CStr(tValue)) Then
                    tValue = Date.Parse(CStr(tValue), Globalization.CultureInfo.InvariantCulture)
                End If
                tRow(i) = tValue
            Next
            RetVal.Rows.Add(tRow)
        End While
        RetVal.Count = RetVal.Rows.Count
        For i As Integer = 0 To tN - 1
            Dim tType As String = ""
            If tDecl(i).Contains("BIT") Then
                tType = "BIT"
            ElseIf tDecl(i).Contains("DATE") OrElse tDecl(i).Contains("TIME") Then
                tType = "DT"
            ElseIf tDecl(i).Contains("INT") Then
                tType = If(tDecl(i).Contains("BIGINT"), "I8", "I4")
            ElseIf tDecl(i).Contains("FLOAT") OrElse tDecl(i).Contains("REAL") OrElse tDecl(i).Contains("DOUBLE") OrElse tDecl(i).Contains("DEC") OrElse tDecl(i).Contains("NUMERIC") OrElse tDecl(i).Contains("MONEY") Then
                tType = "F8"
            ElseIf tDecl(i).Contains("CHAR") OrElse tDecl(i).Contains("TEXT") Then
                tType = "NV"
            End If
            For Each tRow As Object() In RetVal.Rows
                Dim tValue As Object = tRow(i)
                If tValue Is DBNull.Value OrElse tType = "NV" Then Continue For
                If tType = "" Then
                    If TypeOf tValue Is Boolean Then
                        tType = "BIT"
                    ElseIf TypeOf tValue Is Date Then
                        tType = "DT"
                    ElseIf TypeOf tValue Is Long OrElse TypeOf tValue Is Integer OrElse TypeOf tValue Is Short OrElse TypeOf tValue Is Byte Then
                        tType = "I4"
                    ElseIf TypeOf tValue Is Double OrElse TypeOf tValue Is Single OrElse TypeOf tValue Is Decimal Then
                        tType = "F8"
                    Else
                        tType = "NV"
                    End If
                End If
                ' A value outside Int32 widens the column to bigint.
                If tType = "I4" AndAlso IsNumeric(tValue) AndAlso (CDbl(tValue) > Integer.MaxValue OrElse CDbl(tValue) < Integer.MinValue) Then tType = "I8"
            Next
            If tType = "" Then tType = "NV"
            RetVal.Types.Add(tType)
            For Each tRow As Object() In RetVal.Rows
                If tRow(i) Is DBNull.Value Then Continue For
                Select Case tType
                    Case "BIT" : tRow(i) = Convert.ToBoolean(tRow(i))
                    Case "DT" : tRow(i) = If(TypeOf tRow(i) Is Date, tRow(i), Date.Parse(CStr(tRow(i)), Globalization.CultureInfo.InvariantCulture))
                    Case "I4" : tRow(i) = Convert.ToInt32(tRow(i))
                    Case "I8" : tRow(i) = Convert.ToInt64(tRow(i))
                    Case "F8" : tRow(i) = Convert.ToDouble(tRow(i))
                    Case Else : tRow(i) = If(TypeOf tRow(i) Is Date, CDate(tRow(i)).ToString(DATE_FORMAT), Convert.ToString(tRow(i), Globalization.CultureInfo.InvariantCulture))
                End Select
            Next
        Next
        Return RetVal
    End Function

End Class
