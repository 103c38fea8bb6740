''' <summary>
''' Example of 007 RegUpdate: the licence check of a made-up application, not silent, with the
''' refusing registration service stand-in (stubs/RegService) started here on 127.0.0.1.
''' The registration dialog opens; online activation is refused (with the retry question), a typed
''' 47-character code is refused as not OK, and the check returns False.
''' </summary>
Module Program
    Sub Main()
        Dim service As New RegService.RegServiceHost
        Dim started As Boolean = False
        Try
            service.Start()
            started = True
        Catch ex As Exception
            Console.WriteLine("Registrierungsdienst läuft schon oder ist nicht startbar: " & ex.Message)
        End Try
        Dim isregistered As Boolean = TORTERIO.RegUpdate.Registration.Registration.TORTERIO_isregistered("RegUpdateBeispiel", "4711", "1", "", False, False, "Beispiel GmbH")
        Console.WriteLine("TORTERIO_isregistered: " & isregistered)
        If started Then service.Stop()
    End Sub
End Module
