''' <summary>
''' F_Main as the program starts it: showing the form opens the WCF host on the address of the
''' settings (127.0.0.1, port 8000, metadata on 8001). Needs a display (xvfb-run).
''' </summary>
Public Class F_MainTests

    Private Const pWsdlUrl As String = "http://127.0.0.1:8001/AdobeRemoteService?wsdl"

    ''' <summary>
    ''' Aborts the host the form opened, so the ports are free for the next test.
    ''' </summary>
    Private Shared Sub CloseForm(ByVal Frm As Form)
        Dim Host As ServiceHost = CType(Frm.GetType().GetProperty("pHost", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Frm), ServiceHost)
        If Host IsNot Nothing Then Host.Abort()
        Frm.Close()
    End Sub

    ''' <summary>the WSDL, fetched while the form's messages are handled</summary>
    Private Shared Function Wsdl() As String
        Dim Download As Threading.Tasks.Task(Of String) = New WebClient().DownloadStringTaskAsync(pWsdlUrl)
        Dim Until As Date = Now.AddSeconds(20)
        While Not Download.IsCompleted AndAlso Now < Until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return Download.Result
    End Function

    <Fact>
    Public Sub Start_OpensHost_AndServesWsdl()
        Dim Frm As New TORTERIO.F_Main
        Try
            Frm.Show()
            Dim Result As String = Wsdl()

            Assert.Equal("ServiceHost opening" & vbNewLine & "ServiceHost opened" & vbNewLine, Frm.Controls("TXT_Comm").Text)
            Assert.Equal("127.0.0.1", Frm.Controls("TXT_LocalIP").Text)
            Assert.Equal("8000", Frm.Controls("TXT_LocalPort").Text)
            Assert.Contains("iZalmeVel", Result)

            ' Start pressed while the host runs: that host is closed and a new one opened
            CType(Frm.Controls("CMD_StartService"), Button).PerformClick()
            Assert.Contains("iZalmeVel", Wsdl())
            Assert.EndsWith("ServiceHost closed" & vbNewLine & "ServiceHost opening" & vbNewLine & "ServiceHost opened" & vbNewLine, Frm.Controls("TXT_Comm").Text)
        Finally
            CloseForm(Frm)
        End Try
    End Sub

    <Fact>
    Public Sub Start_PortInUse_ShowsFailureLine()
        Dim Blocker As New TcpListener(IPAddress.Loopback, 8000)
        Blocker.Start()
        Dim Frm As New TORTERIO.F_Main
        Try
            Frm.Show()

            Assert.Contains("ServiceHost open failed with exception: ", Frm.Controls("TXT_Comm").Text)
            Assert.DoesNotContain("ServiceHost opened", Frm.Controls("TXT_Comm").Text)
        Finally
            CloseForm(Frm)
            Blocker.Stop()
        End Try
    End Sub

End Class
