''' <summary>
''' Starts the SQL Server stand-in on a free port with a fresh database made from 003's Schema.sql,
''' points SellaRio's connection string at it and stops it after the tests.
''' </summary>
Public Class StandInFixture
    Implements IDisposable

    Private pProcess As Process
    Private pDbFile As String = Path.Combine(Path.GetTempPath, "SellaRio_" & Guid.NewGuid.ToString("N") & ".sqlite")

    Public Sub New()
        ' Port 0 lets the system choose a free port. The port is read and the listener released so
        ' that the child process can bind it.
        Dim tListener As New TcpListener(IPAddress.Loopback, 0)
        tListener.Start()
        Dim tPort = CType(tListener.LocalEndpoint, IPEndPoint).Port
        tListener.Stop()
        Dim tBin = AppDomain.CurrentDomain.BaseDirectory
        ' Standard output is redirected because BeginOutputReadLine needs it, and UseShellExecute
        ' must be False for that.
        pProcess = New Process With {.StartInfo = New ProcessStartInfo("mono", String.Format("""{0}"" -port:{1} -db:""{2}"" -schema:""{3}""",
            Path.Combine(tBin, "SqlServerStandIn.exe"), tPort, pDbFile, Path.Combine(tBin, "Schema.sql"))) With {.UseShellExecute = False, .RedirectStandardOutput = True}}
        Dim tReady As New Threading.ManualResetEventSlim
        ' The event is set on the first output line containing "listening"; e.Data is Nothing when
        ' the stream closes.
        AddHandler pProcess.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing AndAlso e.Data.Contains("listening") Then tReady.Set()
        pProcess.Start()
        pProcess.BeginOutputReadLine()
        ' Start-up may take up to 60 seconds before the fixture gives up with an exception.
        If Not tReady.Wait(60000) Then Throw New InvalidOperationException("SqlServerStandIn did not start")
        ' The setting is changed in memory to the chosen port before LogHandler.Init is called.
        Global.SellaRio.My.MySettings.Default("ConnectionString") = String.Format("Initial Catalog=LicenseReport;Data Source=127.0.0.1,{0};User ID=sellario;Password=sellario;Encrypt=false", tPort)
        LogHandler.Init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The connection is closed first, and the database file is deleted only after the process
        ' has exited.
        DbLayer.DataSource.CloseConnection()
        pProcess.Kill()
        pProcess.WaitForExit()
        File.Delete(pDbFile)
    End Sub

End Class
