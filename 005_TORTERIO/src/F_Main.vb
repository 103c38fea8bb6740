' Hosts a WCF service over net.tcp from a Windows form and logs the host's lifecycle to TXT_Comm.
' Loading the form calls the start handler, so the service starts without a click, and each later
' click rebuilds the host on the address read from sharedFunctions. The pHost field is shared by
' the start handler and the four event handlers.
Imports TORTERIO.TORTERIO.AdobeRemoteService.Interface
Imports System.ServiceModel
Imports System.ServiceModel.Description

Partial Public Class F_Main
    ''' <summary>
    ''' Declared WithEvents, so a newly assigned host gets the handlers below, while the old host
    ''' still logs Closing and Closed because it is closed before reassignment.
    ''' </summary>
    Dim WithEvents pHost As ServiceHost = Nothing
    Private pUrlMeta As String

    Private Sub F_Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call CMD_StartService_Click(Nothing, Nothing)
    End Sub

    Private Sub CMD_StartService_Click(sender As Object, e As EventArgs) Handles CMD_StartService.Click

        Try

            Dim sLocalIP As String = sharedFunctions.getLocalHostAdr()
            Dim sLocalPort As String = sharedFunctions.getPort()
            Dim sServiceName As String = sharedFunctions.getServiceName()

            TXT_LocalIP.Text = sLocalIP
            TXT_LocalPort.Text = sLocalPort
            Dim sUrl As String = "net.tcp://" & sLocalIP & ":" & sLocalPort & "/" & sServiceName

            ' A host started before, by the load or an earlier click, is closed first, so its port is free.
            If pHost IsNot Nothing Then pHost.Close()
            pHost = New ServiceHost(GetType(Global.TORTERIO.TORTERIO.AdobeRemoteService.Interface.ZalmeVel))

            Dim tcpBind = New NetTcpBinding()

            tcpBind.TransactionFlow = False
            ' Transport security with Windows credentials makes clients authenticate with a
            ' Windows account, and traffic is encrypted and signed.
            tcpBind.Security.Transport.ProtectionLevel = Net.Security.ProtectionLevel.EncryptAndSign
            tcpBind.Security.Transport.ClientCredentialType = TcpClientCredentialType.Windows
            tcpBind.Security.Mode = SecurityMode.Transport

            pHost.AddServiceEndpoint(GetType(Global.TORTERIO.TORTERIO.AdobeRemoteService.Interface.iZalmeVel),
                                     tcpBind,
                                     sUrl)
            Dim metaBehaviour As ServiceMetadataBehavior = pHost.Description.Behaviors.Find(Of ServiceMetadataBehavior)()
            ' Only when no metadata behavior exists is one added and pUrlMeta set; otherwise
            ' pUrlMeta keeps its earlier value.
            If metaBehaviour Is Nothing Then
                metaBehaviour = New ServiceMetadataBehavior()

                ' Metadata is served over HTTP GET on the next port, so port 8000 puts it on 8001;
                ' Val turns a non-numeric port into 0, giving port 1.
                Dim httpGetUrl As New Uri("http://" & sLocalIP & ":" & (Val(sLocalPort) + 1).ToString() & "/" & sServiceName)

                metaBehaviour.HttpGetUrl = httpGetUrl
                metaBehaviour.HttpGetEnabled = True
                metaBehaviour.ToString()

                pHost.Description.Behaviors.Add(metaBehaviour)

                pUrlMeta = metaBehaviour.HttpGetUrl.ToString()

            End If

            ' Open raises Opening then Opened, logged below.
            pHost.Open()

        Catch ex As Exception
            ' A failed lookup, setup or Open is logged, the host aborted, and the window stays open.
            TXT_Comm.AppendText("ServiceHost open failed with exception: " + ex.Message & vbNewLine)
            If pHost IsNot Nothing Then pHost.Abort()
        End Try

    End Sub
    Private Sub pHost_Closed(sender As Object, e As EventArgs) Handles pHost.Closed
        TXT_Comm.AppendText("ServiceHost closed" & vbNewLine)
    End Sub
    Private Sub pHost_Closing(sender As Object, e As EventArgs) Handles pHost.Closing
        TXT_Comm.AppendText("ServiceHost closing" & vbNewLine)
    End Sub

    Private Sub pHost_Opened(sender As Object, e As EventArgs) Handles pHost.Opened
        TXT_Comm.AppendText("ServiceHost opened" & vbNewLine)
    End Sub

    Private Sub pHost_Opening(sender As Object, e As EventArgs) Handles pHost.Opening
        TXT_Comm.AppendText("ServiceHost opening" & vbNewLine)
    End Sub


End Class
