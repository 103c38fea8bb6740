' Stand-in for SQL Server: listens for TDS clients on 127.0.0.1 and runs their T-SQL on a SQLite file.
''' <summary>
''' Start: SqlServerStandIn.exe [-port:14330] [-db:file.sqlite] [-schema:schema.sql].
''' A new database file is created from the T-SQL schema file.
''' </summary>
Public Module Program

    Public Sub Main(ByVal Args As String())
        Dim tPort As Integer = 14330
        Dim tDbPath As String = "SqlServerStandIn.sqlite"
        Dim tSchema As String = ""
        For Each tArg As String In Args
            If tArg.ToLower.StartsWith("-port:") Then tPort = CInt(tArg.Substring(6))
            If tArg.ToLower.StartsWith("-db:") Then tDbPath = tArg.Substring(4)
            If tArg.ToLower.StartsWith("-schema:") Then tSchema = tArg.Substring(8)
        Next
        tDbPath = Path.GetFullPath(tDbPath)
        Try
            If Not File.Exists(tDbPath) Then
                Dim tRunner As New SqlRunner(tDbPath)
                Try
                    If tSchema <> "" Then tRunner.RunScript(File.ReadAllText(tSchema))
                Finally
                    tRunner.Close()
                End Try
            End If
            Dim tListener As New TcpListener(IPAddress.Loopback, tPort)
            tListener.Start()
            Console.WriteLine("SqlServerStandIn listening on 127.0.0.1:" & tPort & ", database " & tDbPath)
            Do
                Dim tClient As TcpClient = tListener.AcceptTcpClient()
                Dim tSession As New TdsSession(tClient, tDbPath)
                Dim tThread As New Threading.Thread(AddressOf tSession.Run) With {.IsBackground = True}
                tThread.Start()
            Loop
        Catch ex As Exception
            ' A database whose schema failed is not kept, so the next start reads the schema again.
            If tSchema <> "" AndAlso File.Exists(tDbPath) AndAlso New FileInfo(tDbPath).Length = 0 Then File.Delete(tDbPath)
            TORTERIOMessaging.MessageAdd("SqlServerStandIn stopped", "Program.Main", ex, TORTERIOMessaging.MsgTypes.Err)
            Console.Error.WriteLine("SqlServerStandIn: " & ex.ToString)
            Environment.Exit(1)
        End Try
    End Sub

End Module
