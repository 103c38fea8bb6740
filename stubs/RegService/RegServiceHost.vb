' Stand-in for the registration web service (SOAP 1.1, binding RegSoap, namespace
' http://www.regservice.example/register/) that 007 RegUpdate's WebRegister.Reg calls. The real
' service is a licence server that can't be had here, so this one answers every RegisterProduct
' call with a refusal: status "REFUSED", no code, and the cause, built from the request. Any other
' operation gets a SOAP fault. It listens on 127.0.0.1 only (RegUpdate's My.Settings
' CalvoRio_WebRegister_Reg points at it).

''' <summary>
''' HttpListener answering the RegSoap calls. Start/Stop for tests and examples, Main for a run of its own.
''' </summary>
Public Class RegServiceHost
    Public Const DefaultPrefix As String = "http://127.0.0.1:18007/RegService/"
    Private Const pNs As String = "http://www.regservice.example/register/"
    Private Const pSoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private pListener As HttpListener
    Private pThread As Threading.Thread

    ''' <summary>
    ''' Starts listening on prefix (default: DefaultPrefix) in a background thread.
    ''' </summary>
    Public Sub Start(Optional ByVal prefix As String = DefaultPrefix)
        pListener = New HttpListener
        pListener.Prefixes.Add(prefix)
        pListener.Start()
        pThread = New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        pThread.Start()
    End Sub

    Public Sub [Stop]()
        If pListener IsNot Nothing Then pListener.Close()
        pListener = Nothing
    End Sub

    Private Sub Serve()
        Dim listener As HttpListener = pListener
        Do While listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = listener.GetContext()
            Catch ex As Exception
                Exit Do
            End Try
            Try
                Dim request As String
                Using reader As New StreamReader(ctx.Request.InputStream, Text.Encoding.UTF8)
                    request = reader.ReadToEnd()
                End Using
                Dim status As Integer = 200
                Dim answerXml As String = Answer(request, status)
                Dim body() As Byte = Text.Encoding.UTF8.GetBytes(answerXml)
                ctx.Response.StatusCode = status
                ctx.Response.ContentType = "text/xml; charset=utf-8"
                ctx.Response.ContentLength64 = body.Length
                ctx.Response.OutputStream.Write(body, 0, body.Length)
                ctx.Response.Close()
            Catch ex As Exception
                Console.Error.WriteLine("RegService: " & ex.Message)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' SOAP answer to one request: a refusal for RegisterProduct, a fault (status 500) otherwise.
    ''' </summary>
    Public Shared Function Answer(ByVal requestXml As String, ByRef status As Integer) As String
        Dim RetVal As String
        Dim call1 As XElement = Nothing
        Try
            call1 = XDocument.Parse(requestXml).Descendants(XName.Get("Body", pSoapNs)).Elements().FirstOrDefault()
        Catch ex As Exception
        End Try
        If call1 IsNot Nothing AndAlso call1.Name = XName.Get("RegisterProduct", pNs) Then
            Dim arg = Function(n As String) CStr(call1.Element(XName.Get(n, pNs)))
            Dim cause As String = "Für " & arg("AppName") & " (" & arg("AppID") & ", Version " & arg("AppVersion") & ") und Firma '" &
                arg("Customername") & "' ist keine Lizenz frei; der Registrierungsdienst vergibt hier keinen Code."
            Dim result As New XElement(XName.Get("RegisterProductResult", pNs),
                New XElement(XName.Get("string", pNs), "REFUSED"), New XElement(XName.Get("string", pNs), ""), New XElement(XName.Get("string", pNs), cause))
            RetVal = Envelope(New XElement(XName.Get("RegisterProductResponse", pNs), result))
            status = 200
        Else
            Dim op As String = If(call1 Is Nothing, "(keine)", call1.Name.LocalName)
            RetVal = Envelope(New XElement(XName.Get("Fault", pSoapNs), New XElement("faultcode", "soap:Client"),
                New XElement("faultstring", "Operation " & op & " wird von diesem Registrierungsdienst nicht angeboten.")))
            status = 500
        End If
        Return RetVal
    End Function

    Private Shared Function Envelope(ByVal content As XElement) As String
        Dim env As New XElement(XName.Get("Envelope", pSoapNs), New XAttribute(XNamespace.Xmlns + "soap", pSoapNs),
            New XElement(XName.Get("Body", pSoapNs), content))
        Return "<?xml version=""1.0"" encoding=""utf-8""?>" & env.ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>
    ''' mono RegService.exe [prefix]: serves until the process is stopped (Ctrl+C or kill).
    ''' </summary>
    Public Shared Sub Main(ByVal args() As String)
        Dim host As New RegServiceHost
        host.Start(If(args.Length > 0, args(0), DefaultPrefix))
        Console.WriteLine("RegService stand-in listening on " & If(args.Length > 0, args(0), DefaultPrefix))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Class
