' Provides a SOAP client for a registration web service and the types it sends and receives. Reg
' exposes seven operations. Each can be called synchronously through Invoke, which blocks and
' returns element 0 of the results array cast to the expected type. Each can also be called
' asynchronously through InvokeAsync, whose completion callback is turned into a typed event whose
' argument class holds the raw results and releases them through Result only after an error or
' cancellation check. ApplicationInfo and SplashInfo are property bags filled by XML
' deserialization of responses. Url and UseDefaultCredentials share one flag, so that moving from
' a local endpoint to a remote one drops default credentials unless a caller set them on purpose.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebRegister
    
    ''' <summary>
    ''' Client proxy whose binding name and namespace tie every operation below to one SOAP binding;
    ''' all calls go through the base class Invoke and InvokeAsync.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="RegSoap", [Namespace]:="http://www.regservice.example/register/")>  _
    Public Class Reg
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback fields, one per operation. Each is created on the first asynchronous
        ''' call of its operation and reused for later ones, so only one delegate per operation is
        ''' ever allocated.
        ''' </summary>
        Private RegisterProductOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AppStartOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AppStartAcadOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FunctionStartOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAppsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetSplashScreenOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLayerFiltersOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True when the credentials choice counts as the caller's. It is false only when the
        ''' constructor itself turned on default credentials for a local endpoint, and the Url
        ''' setter uses that to decide whether it may undo them.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigns through the shadowed Url setter. MyBase.Url is still unset here, so the
            ' setter's local check on the old value returns false and leaves credentials
            ' untouched.
            Me.Url = My.MySettings.Default.CalvoRio_WebRegister_Reg
            ' For example, a host of localhost on port 8080 counts as local, so default
            ' credentials are switched on; any other host leaves them at the base default.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must come after the previous line, because assigning through the shadowed
                ' UseDefaultCredentials setter sets the flag to true, and this resets it to mark
                ' the choice as automatic.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Remote endpoint: the flag is set so that later Url changes never alter
                ' credentials on their own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are cleared only when all three hold. For example, a client
                ' built against localhost port 8080 with the flag still false that is then pointed
                ' at a remote host loses default credentials, while a caller who set
                ' UseDefaultCredentials keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base URL is written last because the check above has to read the old value.
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Every assignment, even of the current value, marks the choice as explicit, so
                ' the Url setter stops clearing it.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Completion events, raised from the callbacks below once an asynchronous call ends.
        ''' Events of operations with no return value carry plain AsyncCompletedEventArgs.
        ''' </summary>
        Public Event RegisterProductCompleted As RegisterProductCompletedEventHandler
        
        Public Event AppStartCompleted As AppStartCompletedEventHandler
        
        Public Event AppStartAcadCompleted As AppStartAcadCompletedEventHandler
        
        Public Event FunctionStartCompleted As FunctionStartCompletedEventHandler
        
        Public Event GetAppsCompleted As GetAppsCompletedEventHandler
        
        Public Event GetSplashScreenCompleted As GetSplashScreenCompletedEventHandler
        
        Public Event GetLayerFiltersCompleted As GetLayerFiltersCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal wrapped style: the SOAP action and the request and response element
        ''' namespaces come from this attribute, and each parameter name becomes an XML element
        ''' name, so renaming a parameter changes the message on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.regservice.example/register/RegisterProduct", RequestNamespace:="http://www.regservice.example/register/", ResponseNamespace:="http://www.regservice.example/register/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RegisterProduct(ByVal AppID As String, ByVal AppName As String, ByVal AppVersion As String, ByVal Customername As String, ByVal MS_ID As String, ByVal HDNum As String, ByVal Anwendername As String, ByVal otherInfos As String, ByVal UserName As String, ByVal Computername As String) As String()
            ' Arguments are packed in declaration order to match the wrapped request element.
            ' Invoke blocks until the response arrives and throws if the call fails, so no error
            ' value is ever returned.
            Dim results() As Object = Me.Invoke("RegisterProduct", New Object() {AppID, AppName, AppVersion, Customername, MS_ID, HDNum, Anwendername, otherInfos, UserName, Computername})
            ' Element 0 of the results array holds the response's return value; if the response
            ' carries none, this cast yields Nothing.
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub RegisterProductAsync(ByVal AppID As String, ByVal AppName As String, ByVal AppVersion As String, ByVal Customername As String, ByVal MS_ID As String, ByVal HDNum As String, ByVal Anwendername As String, ByVal otherInfos As String, ByVal UserName As String, ByVal Computername As String)
            ' Forwards with a Nothing user state, so these calls cannot be told apart from one
            ' another by CancelAsync or by the event's UserState.
            Me.RegisterProductAsync(AppID, AppName, AppVersion, Customername, MS_ID, HDNum, Anwendername, otherInfos, UserName, Computername, Nothing)
        End Sub
        
        Public Overloads Sub RegisterProductAsync(ByVal AppID As String, ByVal AppName As String, ByVal AppVersion As String, ByVal Customername As String, ByVal MS_ID As String, ByVal HDNum As String, ByVal Anwendername As String, ByVal otherInfos As String, ByVal UserName As String, ByVal Computername As String, ByVal userState As Object)
            ' The callback is created on first use only; later calls reuse the stored delegate.
            If (Me.RegisterProductOperationCompleted Is Nothing) Then
                Me.RegisterProductOperationCompleted = AddressOf Me.OnRegisterProductOperationCompleted
            End If
            ' Returns at once. The base class later runs the stored callback with an
            ' InvokeCompletedEventArgs holding the results, error, cancellation flag and user
            ' state.
            Me.InvokeAsync("RegisterProduct", New Object() {AppID, AppName, AppVersion, Customername, MS_ID, HDNum, Anwendername, otherInfos, UserName, Computername}, Me.RegisterProductOperationCompleted, userState)
        End Sub
        
        Private Sub OnRegisterProductOperationCompleted(ByVal arg As Object)
            ' Reads the hidden backing field of the RegisterProductCompleted event, so no argument
            ' object is built when nothing has subscribed.
            If (Not (Me.RegisterProductCompletedEvent) Is Nothing) Then
                ' The callback registered by RegisterProductAsync always receives
                ' InvokeCompletedEventArgs, so this cast matches.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' An error from the call is passed along in the argument object rather than thrown
                ' here; it surfaces only when a handler reads Result.
                RaiseEvent RegisterProductCompleted(Me, New RegisterProductCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.regservice.example/register/AppStart", RequestNamespace:="http://www.regservice.example/register/", ResponseNamespace:="http://www.regservice.example/register/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub AppStart(ByVal AppID As String, ByVal AppName As String, ByVal AppVersion As String, ByVal Customername As String, ByVal Anwendername As String, ByVal username As String, ByVal Computername As String, ByVal FileDate As String, ByVal isVmWare As Integer)
            ' No return value: Invoke's results are discarded, but a failed call still throws to
            ' the caller.
            Me.Invoke("AppStart", New Object() {AppID, AppName, AppVersion, Customername, Anwendername, username, Computername, FileDate, isVmWare})
        End Sub
        
        Public Overloads Sub AppStartAsync(ByVal AppID As String, ByVal AppName As String, ByVal AppVersion As String, ByVal Customername As String, ByVal Anwendername As String, ByVal username As String, ByVal Computername As String, ByVal FileDate As String, ByVal isVmWare As Integer)
            Me.AppStartAsync(AppID, AppName, AppVersion, Customername, Anwendername, username, Computername, FileDate, isVmWare, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy callback pattern as RegisterProductAsync, with the nine arguments in the order
        ''' of AppStart.
        ''' </summary>
        Public Overloads Sub AppStartAsync(ByVal AppID As String, ByVal AppName As String, ByVal AppVersion As String, ByVal Customername As String, ByVal Anwendername As String, ByVal username As String, ByVal Computername As String, ByVal FileDate As String, ByVal isVmWare As Integer, ByVal userState As Object)
            If (Me.AppStartOperationCompleted Is Nothing) Then
                Me.AppStartOperationCompleted = AddressOf Me.OnAppStartOperationCompleted
            End If
            Me.InvokeAsync("AppStart", New Object() {AppID, AppName, AppVersion, Customername, Anwendername, username, Computername, FileDate, isVmWare}, Me.AppStartOperationCompleted, userState)
        End Sub
        
        Private Sub OnAppStartOperationCompleted(ByVal arg As Object)
            If (Not (Me.AppStartCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Uses plain AsyncCompletedEventArgs because AppStart returns nothing, so handlers
                ' can only inspect Error, Cancelled and UserState.
                RaiseEvent AppStartCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.regservice.example/register/AppStartAcad", RequestNamespace:="http://www.regservice.example/register/", ResponseNamespace:="http://www.regservice.example/register/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub AppStartAcad(ByVal AppID As String, ByVal AppName As String, ByVal AppVersion As String, ByVal Customername As String, ByVal Anwendername As String, ByVal username As String, ByVal Computername As String, ByVal FileDate As String, ByVal isVmWare As Integer, ByVal AcadVers As String)
            ' Same request as AppStart with one extra trailing argument, AcadVers, sent under its
            ' own SOAP action.
            Me.Invoke("AppStartAcad", New Object() {AppID, AppName, AppVersion, Customername, Anwendername, username, Computername, FileDate, isVmWare, AcadVers})
        End Sub
        
        Public Overloads Sub AppStartAcadAsync(ByVal AppID As String, ByVal AppName As String, ByVal AppVersion As String, ByVal Customername As String, ByVal Anwendername As String, ByVal username As String, ByVal Computername As String, ByVal FileDate As String, ByVal isVmWare As Integer, ByVal AcadVers As String)
            Me.AppStartAcadAsync(AppID, AppName, AppVersion, Customername, Anwendername, username, Computername, FileDate, isVmWare, AcadVers, Nothing)
        End Sub
        
        Public Overloads Sub AppStartAcadAsync(ByVal AppID As String, ByVal AppName As String, ByVal AppVersion As String, ByVal Customername As String, ByVal Anwendername As String, ByVal username As String, ByVal Computername As String, ByVal FileDate As String, ByVal isVmWare As Integer, ByVal AcadVers As String, ByVal userState As Object)
            If (Me.AppStartAcadOperationCompleted Is Nothing) Then
                Me.AppStartAcadOperationCompleted = AddressOf Me.OnAppStartAcadOperationCompleted
            End If
            ' Arguments must stay in the same ten-element order as in AppStartAcad.
            Me.InvokeAsync("AppStartAcad", New Object() {AppID, AppName, AppVersion, Customername, Anwendername, username, Computername, FileDate, isVmWare, AcadVers}, Me.AppStartAcadOperationCompleted, userState)
        End Sub
        
        Private Sub OnAppStartAcadOperationCompleted(ByVal arg As Object)
            If (Not (Me.AppStartAcadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Like AppStart, no result is forwarded to handlers.
                RaiseEvent AppStartAcadCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.regservice.example/register/FunctionStart", RequestNamespace:="http://www.regservice.example/register/", ResponseNamespace:="http://www.regservice.example/register/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub FunctionStart(ByVal AppID As String, ByVal AppVersion As String, ByVal Customername As String, ByVal Functionname As String)
            ' Four arguments, no return value; failures throw from Invoke.
            Me.Invoke("FunctionStart", New Object() {AppID, AppVersion, Customername, Functionname})
        End Sub
        
        Public Overloads Sub FunctionStartAsync(ByVal AppID As String, ByVal AppVersion As String, ByVal Customername As String, ByVal Functionname As String)
            Me.FunctionStartAsync(AppID, AppVersion, Customername, Functionname, Nothing)
        End Sub
        
        Public Overloads Sub FunctionStartAsync(ByVal AppID As String, ByVal AppVersion As String, ByVal Customername As String, ByVal Functionname As String, ByVal userState As Object)
            If (Me.FunctionStartOperationCompleted Is Nothing) Then
                Me.FunctionStartOperationCompleted = AddressOf Me.OnFunctionStartOperationCompleted
            End If
            ' Completion is reported through FunctionStartCompleted with no result.
            Me.InvokeAsync("FunctionStart", New Object() {AppID, AppVersion, Customername, Functionname}, Me.FunctionStartOperationCompleted, userState)
        End Sub
        
        Private Sub OnFunctionStartOperationCompleted(ByVal arg As Object)
            If (Not (Me.FunctionStartCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FunctionStartCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.regservice.example/register/GetApps", RequestNamespace:="http://www.regservice.example/register/", ResponseNamespace:="http://www.regservice.example/register/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetApps(ByVal Customername As String) As ApplicationInfo()
            ' The response's array of ApplicationInfo elements is deserialized into results(0).
            Dim results() As Object = Me.Invoke("GetApps", New Object() {Customername})
            ' Casts to an ApplicationInfo array; it is Nothing when the response carries no array.
            Return CType(results(0),ApplicationInfo())
        End Function
        
        Public Overloads Sub GetAppsAsync(ByVal Customername As String)
            Me.GetAppsAsync(Customername, Nothing)
        End Sub
        
        Public Overloads Sub GetAppsAsync(ByVal Customername As String, ByVal userState As Object)
            If (Me.GetAppsOperationCompleted Is Nothing) Then
                Me.GetAppsOperationCompleted = AddressOf Me.OnGetAppsOperationCompleted
            End If
            ' A single-element argument array, since GetApps takes only Customername.
            Me.InvokeAsync("GetApps", New Object() {Customername}, Me.GetAppsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAppsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAppsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers get the array through GetAppsCompletedEventArgs.Result.
                RaiseEvent GetAppsCompleted(Me, New GetAppsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.regservice.example/register/GetSplashScreen", RequestNamespace:="http://www.regservice.example/register/", ResponseNamespace:="http://www.regservice.example/register/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSplashScreen(ByVal AppID As String, ByVal Customername As String, ByVal MS_Num As String, ByVal HDNum As String) As SplashInfo
            ' The four arguments are sent in the order of the signature; results(0) holds one
            ' deserialized SplashInfo.
            Dim results() As Object = Me.Invoke("GetSplashScreen", New Object() {AppID, Customername, MS_Num, HDNum})
            Return CType(results(0),SplashInfo)
        End Function
        
        Public Overloads Sub GetSplashScreenAsync(ByVal AppID As String, ByVal Customername As String, ByVal MS_Num As String, ByVal HDNum As String)
            Me.GetSplashScreenAsync(AppID, Customername, MS_Num, HDNum, Nothing)
        End Sub
        
        Public Overloads Sub GetSplashScreenAsync(ByVal AppID As String, ByVal Customername As String, ByVal MS_Num As String, ByVal HDNum As String, ByVal userState As Object)
            If (Me.GetSplashScreenOperationCompleted Is Nothing) Then
                Me.GetSplashScreenOperationCompleted = AddressOf Me.OnGetSplashScreenOperationCompleted
            End If
            ' Completion is delivered as GetSplashScreenCompletedEventArgs.
            Me.InvokeAsync("GetSplashScreen", New Object() {AppID, Customername, MS_Num, HDNum}, Me.GetSplashScreenOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetSplashScreenOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetSplashScreenCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A failure is not thrown here; reading Result in a handler throws it.
                RaiseEvent GetSplashScreenCompleted(Me, New GetSplashScreenCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.regservice.example/register/GetLayerFilters", RequestNamespace:="http://www.regservice.example/register/", ResponseNamespace:="http://www.regservice.example/register/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLayerFilters() As String()
            ' New Object(-1) {} is an array with no elements, because its upper bound is -1; the
            ' request wrapper therefore has no child elements.
            Dim results() As Object = Me.Invoke("GetLayerFilters", New Object(-1) {})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub GetLayerFiltersAsync()
            Me.GetLayerFiltersAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetLayerFiltersAsync(ByVal userState As Object)
            If (Me.GetLayerFiltersOperationCompleted Is Nothing) Then
                Me.GetLayerFiltersOperationCompleted = AddressOf Me.OnGetLayerFiltersOperationCompleted
            End If
            ' Same empty argument array as the synchronous call.
            Me.InvokeAsync("GetLayerFilters", New Object(-1) {}, Me.GetLayerFiltersOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLayerFiltersOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLayerFiltersCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers read the returned string array through Result.
                RaiseEvent GetLayerFiltersCompleted(Me, New GetLayerFiltersCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base method and forwards to it unchanged; it cancels the pending call whose
        ''' user state matches, so calls started through the overloads without a state pass Nothing
        ''' here.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns true only for a URL whose host is localhost, compared case-insensitively, and
        ''' whose port is 1024 or higher.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing URL counts as not local, which is what the constructor relies on when
            ' MyBase.Url is still unset.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw, and that exception
            ' reaches the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' One entry of the GetApps response. The XML serializer fills each public property from a
    ''' child element of the same name in the service namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.regservice.example/register/")>  _
    Public Class ApplicationInfo
        
        Private appNameField As String
        
        Private appIdField As String
        
        ''' <summary>
        ''' Stays 0 when the response has no matching element, since the serializer leaves fields it
        ''' does not find at their defaults.
        ''' </summary>
        Private licenseCountField As Integer
        
        Private appVersionField As String
        
        Private wwwField As String
        
        ''' <summary>
        ''' Stays False when the response has no matching element.
        ''' </summary>
        Private hideFromUpdateField As Boolean
        
        Private appFoldersField As String
        
        Public Property AppName() As String
            Get
                Return Me.appNameField
            End Get
            Set
                Me.appNameField = value
            End Set
        End Property
        
        Public Property AppId() As String
            Get
                Return Me.appIdField
            End Get
            Set
                Me.appIdField = value
            End Set
        End Property
        
        Public Property LicenseCount() As Integer
            Get
                Return Me.licenseCountField
            End Get
            Set
                Me.licenseCountField = value
            End Set
        End Property
        
        Public Property AppVersion() As String
            Get
                Return Me.appVersionField
            End Get
            Set
                Me.appVersionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Its XML element name is www, taken from the property name as it stands.
        ''' </summary>
        Public Property www() As String
            Get
                Return Me.wwwField
            End Get
            Set
                Me.wwwField = value
            End Set
        End Property
        
        Public Property HideFromUpdate() As Boolean
            Get
                Return Me.hideFromUpdateField
            End Get
            Set
                Me.hideFromUpdateField = value
            End Set
        End Property
        
        Public Property AppFolders() As String
            Get
                Return Me.appFoldersField
            End Get
            Set
                Me.appFoldersField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Response of GetSplashScreen, deserialized the same way as ApplicationInfo.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.regservice.example/register/")>  _
    Public Class SplashInfo
        
        Private imageLinkField As String
        
        Private infoLinkField As String
        
        ''' <summary>
        ''' Stays 0 when the response has no matching element.
        ''' </summary>
        Private minShowtimeField As Integer
        
        Public Property ImageLink() As String
            Get
                Return Me.imageLinkField
            End Get
            Set
                Me.imageLinkField = value
            End Set
        End Property
        
        Public Property InfoLink() As String
            Get
                Return Me.infoLinkField
            End Get
            Set
                Me.infoLinkField = value
            End Set
        End Property
        
        Public Property MinShowtime() As Integer
            Get
                Return Me.minShowtimeField
            End Get
            Set
                Me.minShowtimeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Event data for RegisterProductAsync. It keeps the raw results array from InvokeAsync and
    ''' exposes the typed value through Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RegisterProductCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The raw results array from the completed call; element 0 is the return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, here the completion callback of Reg, builds these
        ''' objects.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String()
            Get
                ' Throws if the call failed or was cancelled, so Result is only readable after a
                ' successful call.
                Me.RaiseExceptionIfNecessary
                ' Same cast as the synchronous RegisterProduct, giving Nothing when the response
                ' has no value.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAppsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ApplicationInfo()
            Get
                ' Throws first on a failed or cancelled call.
                Me.RaiseExceptionIfNecessary
                ' Casts element 0 to an ApplicationInfo array.
                Return CType(Me.results(0),ApplicationInfo())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetSplashScreenCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As SplashInfo
            Get
                ' Throws on failure or cancellation before the cast below.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),SplashInfo)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler type for GetAppsCompleted; sender is the Reg instance that raised it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub GetAppsCompletedEventHandler(ByVal sender As Object, ByVal e As GetAppsCompletedEventArgs)
    
    ''' <summary>
    ''' Handler type for GetLayerFiltersCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub GetLayerFiltersCompletedEventHandler(ByVal sender As Object, ByVal e As GetLayerFiltersCompletedEventArgs)
    
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetLayerFiltersCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String()
            Get
                ' Throws first on a failed or cancelled call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler type for RegisterProductCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub RegisterProductCompletedEventHandler(ByVal sender As Object, ByVal e As RegisterProductCompletedEventArgs)
    
    ''' <summary>
    ''' Handler type for GetSplashScreenCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub GetSplashScreenCompletedEventHandler(ByVal sender As Object, ByVal e As GetSplashScreenCompletedEventArgs)
    
    ''' <summary>
    ''' The AppStart, AppStartAcad and FunctionStart handlers take the base argument type because
    ''' those operations return no value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub AppStartCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub AppStartAcadCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub FunctionStartCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
End Namespace
