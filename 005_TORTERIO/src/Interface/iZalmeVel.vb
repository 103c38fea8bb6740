Namespace TORTERIO.AdobeRemoteService.Interface

    ''' <summary>
    ''' WCF contract of the AdobeRemoteService. ServiceHost needs at least one operation to open.
    ''' </summary>
    <ServiceContract()>
    Public Interface iZalmeVel

        ''' <summary>
        ''' Name the service is published under.
        ''' </summary>
        <OperationContract()>
        Function getServiceName() As String

    End Interface

    ''' <summary>
    ''' Service class hosted by F_Main.
    ''' </summary>
    Public Class ZalmeVel
        Implements iZalmeVel

        Public Function getServiceName() As String Implements iZalmeVel.getServiceName
            Dim RetVal As String = sharedFunctions.getServiceName()
            Return RetVal
        End Function

    End Class

End Namespace
