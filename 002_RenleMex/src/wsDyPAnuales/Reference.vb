' Exposes three SOAP operations, AgregarAnual, ModificarAnual and EliminarAnual, both as blocking
' calls and as event-based asynchronous calls on the DyPAnuales client. A blocking call packs its
' arguments into an object array in the order the service expects, sends it through Invoke and
' returns the first element of the reply. An async call sends the same array through InvokeAsync
' with a callback for that operation. The callback wraps the outcome in an event-args class whose
' Result rethrows any failure or cancellation before handing back the reply value. The endpoint
' comes from application settings, and the Url and UseDefaultCredentials wrappers share one flag,
' so default credentials switched on for a localhost service are turned off when the URL moves to
' another host, unless the caller set them explicitly.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsDyPAnuales
    
    ''' <summary>
    ''' Client for the DyPAnualesSoap binding; every request goes through the base protocol's Invoke
    ''' or InvokeAsync, using the Url held by the base class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DyPAnualesSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class DyPAnuales
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion delegates, one per operation, created on the first async call of that
        ''' operation and reused by later calls.
        ''' </summary>
        Private AgregarAnualOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ModificarAnualOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EliminarAnualOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once a caller assigns UseDefaultCredentials; while it stays false, the Url setter
        ''' may switch default credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Goes through the shadowed Url setter below, so the local-service check runs on the
            ' first assignment as well.
            Me.Url = My.MySettings.Default.RenleMex_wsDyPAnuales_DyPAnuales
            ' A localhost endpoint on port 1024 or above gets default credentials automatically;
            ' any other endpoint leaves the base default in place.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must come after the previous line, because the UseDefaultCredentials setter has
                ' just set this flag to true; resetting it marks the credentials as automatic
                ' rather than chosen by the caller.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing the endpoint can undo the automatic credential
        ''' choice made in the constructor.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Example: the old URL is localhost:8080 with automatic credentials, and the new
                ' URL is on another host, so credentials are turned off; moving from
                ' localhost:8080 to localhost:9000 leaves them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes to MyBase directly so that the explicit-choice flag is not set as a
                    ' side effect.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment by a caller is recorded as explicit.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event AgregarAnualCompleted As AgregarAnualCompletedEventHandler
        
        '''<remarks/>
        Public Event ModificarAnualCompleted As ModificarAnualCompletedEventHandler
        
        '''<remarks/>
        Public Event EliminarAnualCompleted As EliminarAnualCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AgregarAnual", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AgregarAnual(ByVal RFC As String, ByVal IdEmpresa As Integer, ByVal RazonSocial As String, ByVal Ejercicio As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal, ByVal listaConceptos() As String, ByVal nombrearchivo As String) As Object
            ' The array order must match the parameter order of the SOAP message; Invoke maps the
            ' elements to parameters by position and throws on a SOAP fault or a transport error.
            Dim results() As Object = Me.Invoke("AgregarAnual", New Object() {RFC, IdEmpresa, RazonSocial, Ejercicio, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar, listaConceptos, nombrearchivo})
            ' The reply array holds the single return value at index zero.
            Return CType(results(0),Object)
        End Function
        
        '''<remarks/>
        Public Overloads Sub AgregarAnualAsync(ByVal RFC As String, ByVal IdEmpresa As Integer, ByVal RazonSocial As String, ByVal Ejercicio As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal, ByVal listaConceptos() As String, ByVal nombrearchivo As String)
            ' Passes Nothing as userState; an outstanding call started this way can be cancelled
            ' only by passing Nothing to CancelAsync.
            Me.AgregarAnualAsync(RFC, IdEmpresa, RazonSocial, Ejercicio, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar, listaConceptos, nombrearchivo, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub AgregarAnualAsync(ByVal RFC As String, ByVal IdEmpresa As Integer, ByVal RazonSocial As String, ByVal Ejercicio As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal, ByVal listaConceptos() As String, ByVal nombrearchivo As String, ByVal userState As Object)
            ' Creating the delegate once lets every later AgregarAnual async call reuse it instead
            ' of allocating a new callback.
            If (Me.AgregarAnualOperationCompleted Is Nothing) Then
                Me.AgregarAnualOperationCompleted = AddressOf Me.OnAgregarAnualOperationCompleted
            End If
            ' Returns at once; the base class later calls the delegate with an
            ' InvokeCompletedEventArgs that carries results, error, cancellation and userState.
            Me.InvokeAsync("AgregarAnual", New Object() {RFC, IdEmpresa, RazonSocial, Ejercicio, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar, listaConceptos, nombrearchivo}, Me.AgregarAnualOperationCompleted, userState)
        End Sub
        
        Private Sub OnAgregarAnualOperationCompleted(ByVal arg As Object)
            ' AgregarAnualCompletedEvent is the backing field of the event; when nobody has
            ' subscribed, the outcome, including any error, is silently discarded.
            If (Not (Me.AgregarAnualCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Hands over the raw results array; reading Result on the new args checks for an
                ' error first.
                RaiseEvent AgregarAnualCompleted(Me, New AgregarAnualCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ModificarAnual", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ModificarAnual(ByVal idAnual As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Ejercicio As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal) As Object
            ' idAnual goes first, and unlike AgregarAnual there is no IdEmpresa, listaConceptos or
            ' nombrearchivo, so the array has twelve elements.
            Dim results() As Object = Me.Invoke("ModificarAnual", New Object() {idAnual, RFC, RazonSocial, Ejercicio, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar})
            Return CType(results(0),Object)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ModificarAnualAsync(ByVal idAnual As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Ejercicio As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal)
            ' Same Nothing userState convention as AgregarAnualAsync.
            Me.ModificarAnualAsync(idAnual, RFC, RazonSocial, Ejercicio, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ModificarAnualAsync(ByVal idAnual As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Ejercicio As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal, ByVal userState As Object)
            ' Lazily builds the ModificarAnual completion delegate once per client instance.
            If (Me.ModificarAnualOperationCompleted Is Nothing) Then
                Me.ModificarAnualOperationCompleted = AddressOf Me.OnModificarAnualOperationCompleted
            End If
            Me.InvokeAsync("ModificarAnual", New Object() {idAnual, RFC, RazonSocial, Ejercicio, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar}, Me.ModificarAnualOperationCompleted, userState)
        End Sub
        
        Private Sub OnModificarAnualOperationCompleted(ByVal arg As Object)
            ' Raises ModificarAnualCompleted only when at least one handler is attached.
            If (Not (Me.ModificarAnualCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ModificarAnualCompleted(Me, New ModificarAnualCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EliminarAnual", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EliminarAnual(ByVal idAnual As Integer) As Object
            ' EliminarAnual sends only the record id; the reply value is again read from index
            ' zero.
            Dim results() As Object = Me.Invoke("EliminarAnual", New Object() {idAnual})
            Return CType(results(0),Object)
        End Function
        
        '''<remarks/>
        Public Overloads Sub EliminarAnualAsync(ByVal idAnual As Integer)
            ' Delegates to the overload that takes userState, passing Nothing.
            Me.EliminarAnualAsync(idAnual, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub EliminarAnualAsync(ByVal idAnual As Integer, ByVal userState As Object)
            ' Lazily builds the EliminarAnual completion delegate once per client instance.
            If (Me.EliminarAnualOperationCompleted Is Nothing) Then
                Me.EliminarAnualOperationCompleted = AddressOf Me.OnEliminarAnualOperationCompleted
            End If
            Me.InvokeAsync("EliminarAnual", New Object() {idAnual}, Me.EliminarAnualOperationCompleted, userState)
        End Sub
        
        Private Sub OnEliminarAnualOperationCompleted(ByVal arg As Object)
            ' Without subscribers the completion is ignored, just as for the other two operations.
            If (Not (Me.EliminarAnualCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EliminarAnualCompleted(Me, New EliminarAnualCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending async call started with the same userState; the matching
            ' Completed event then reports Cancelled.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns true only for an absolute URL whose host is localhost, in any letter case, and
        ''' whose port is 1024 or above.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Null input returns false before the URL is parsed.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Throws UriFormatException for a string that is not an absolute URI, so a malformed
            ' URL in settings fails in the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AgregarAnualCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The reply array of the finished call, kept as received; it is Nothing when the call
        ''' failed.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only the client's completion handler builds these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                ' Throws if the call failed or was cancelled, so callers must check Error or
                ' Cancelled before reading Result, or be ready to catch.
                Me.RaiseExceptionIfNecessary
                ' Reached only on success, when the array holds the service's return value at
                ' index zero.
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ModificarAnualCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array for ModificarAnual, stored exactly as the completion handler received it.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                ' Rethrows a failure or cancellation before indexing the results array.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EliminarAnualCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array for EliminarAnual, stored exactly as the completion handler received it.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                ' Same guard as the other args classes: a failed or cancelled call throws here
                ' instead of returning a value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
End Namespace
