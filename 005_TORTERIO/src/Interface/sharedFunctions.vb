Namespace TORTERIO.AdobeRemoteService.Interface

    ''' <summary>
    ''' Address, port and name of the service, read from the settings of the program (app.config).
    ''' </summary>
    Public Class sharedFunctions

        ''' <summary>
        ''' IP address the service listens on.
        ''' </summary>
        Public Shared Function getLocalHostAdr() As String
            Dim RetVal As String = My.Settings.LocalHostAdr
            Return RetVal
        End Function

        ''' <summary>
        ''' TCP port of the service; the metadata are served on the port plus one.
        ''' </summary>
        Public Shared Function getPort() As String
            Dim RetVal As String = My.Settings.Port
            Return RetVal
        End Function

        ''' <summary>
        ''' Name of the service, the last part of its address.
        ''' </summary>
        Public Shared Function getServiceName() As String
            Dim RetVal As String = My.Settings.ServiceName
            Return RetVal
        End Function

    End Class

End Namespace
