' Client proxy for a SOAP web service with three operations, each taking scalar arguments and
' returning one Integer. Each operation has a blocking form and an event-based async pair. The
' blocking form passes its arguments to Invoke in declared order and casts the first reply
' element. The async pair registers a per-operation callback once, starts InvokeAsync, and on
' completion raises a typed event whose args class rethrows any error when Result is read. The Url
' and UseDefaultCredentials shadows share a flag, so default credentials switched on automatically
' for a local endpoint are switched off again when the endpoint moves to another host.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsConstanciaFiscalSAT
    
    ''' <summary>
    ''' Bound to the SOAP binding named in the attribute. Message building, XML serialization, HTTP
    ''' transport and async bookkeeping come from SoapHttpClientProtocol, so this class only maps
    ''' its method arguments onto operation calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ConstanciaFiscalSATSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class ConstanciaFiscalSAT
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The callback delegates start as Nothing and are created on the first async call of their
        ''' operation, then reused for every later call of that operation.
        ''' </summary>
        Private AgregarConstanciaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ModificarConstanciaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private BajaAcuseOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on by the constructor for a local
        ''' endpoint. Any explicit assignment of UseDefaultCredentials, or a non-local starting
        ''' endpoint, makes it True, and then Url changes never touch credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint from application settings and decides whether default credentials
        ''' start on.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Goes through the shadowed Url setter. At this point the base Url is still Nothing,
            ' so the setter's local-endpoint test is False and it only stores the value.
            Me.Url = My.MySettings.Default.RenleMex_wsConstanciaFiscalSAT_ConstanciaFiscalSAT
            ' For example, a settings value with host localhost and port 8080 takes this branch.
            ' Host localhost on port 80, or any other host, goes to Else.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This assignment runs the shadow setter, which sets the flag to True. The next
                ' line must therefore come after it to mark the credentials as automatic rather
                ' than explicit.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current endpoint is local, its credentials
                ' were enabled automatically, and the new endpoint is not local. Moving from
                ' localhost:8080 to a remote host turns credentials off, while moving to
                ' localhost:9000 keeps them on. Because of AndAlso, the new value is parsed as a
                ' Uri only when the first two tests pass. In that case a malformed value throws
                ' before the Url is stored.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays False. A later move back
                    ' to a local endpoint does not turn credentials on again.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Any caller assignment, even True, marks the setting as explicit so that Url
                ' changes stop adjusting it.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' The completion events are raised only through the async methods and only when at least
        ''' one handler is attached.
        ''' </summary>
        Public Event AgregarConstanciaCompleted As AgregarConstanciaCompletedEventHandler
        
        Public Event ModificarConstanciaCompleted As ModificarConstanciaCompletedEventHandler
        
        Public Event BajaAcuseCompleted As BajaAcuseCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal, wrapped style: the arguments are serialized as child elements of one
        ''' wrapper element named after the operation, and the reply is unwrapped the same way.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AgregarConstancia", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AgregarConstancia(ByVal LugarFechaEmision As String, ByVal RFC As String, ByVal CURP As String, ByVal Nombres As String, ByVal PrimerApellido As String, ByVal SegundoApellido As String, ByVal RazonSocial As String, ByVal RegimenCapital As String, ByVal NombreComercial As String, ByVal FechaInicioOperaciones As String, ByVal EstatusPadron As String, ByVal FechaUltimoCambioEstado As String, ByVal CodigoPostal As String, ByVal TipoVialidad As String, ByVal NombreVialidad As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal NombreColonia As String, ByVal NombreLocalidad As String, ByVal MunicipioDemarcacion As String, ByVal EntidadFederativa As String, ByVal EntreCalle As String, ByVal YCalle As String, ByVal ActividadesEconomicas As String, ByVal RegimenesFiscales As String, ByVal IdEmpresa As Integer, ByVal IdUsuarioAlta As Integer) As Integer
            ' The array must list the arguments in exactly this method's parameter order, because
            ' Invoke matches them to the parameters positionally. A SOAP fault from the service
            ' surfaces here as a SoapException.
            Dim results() As Object = Me.Invoke("AgregarConstancia", New Object() {LugarFechaEmision, RFC, CURP, Nombres, PrimerApellido, SegundoApellido, RazonSocial, RegimenCapital, NombreComercial, FechaInicioOperaciones, EstatusPadron, FechaUltimoCambioEstado, CodigoPostal, TipoVialidad, NombreVialidad, NumeroExterior, NumeroInterior, NombreColonia, NombreLocalidad, MunicipioDemarcacion, EntidadFederativa, EntreCalle, YCalle, ActividadesEconomicas, RegimenesFiscales, IdEmpresa, IdUsuarioAlta})
            ' results(0) holds the operation's return value. The cast fails if the reply does not
            ' deserialize to an Integer.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Same as the overload below with userState Nothing.
        ''' </summary>
        Public Overloads Sub AgregarConstanciaAsync(ByVal LugarFechaEmision As String, ByVal RFC As String, ByVal CURP As String, ByVal Nombres As String, ByVal PrimerApellido As String, ByVal SegundoApellido As String, ByVal RazonSocial As String, ByVal RegimenCapital As String, ByVal NombreComercial As String, ByVal FechaInicioOperaciones As String, ByVal EstatusPadron As String, ByVal FechaUltimoCambioEstado As String, ByVal CodigoPostal As String, ByVal TipoVialidad As String, ByVal NombreVialidad As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal NombreColonia As String, ByVal NombreLocalidad As String, ByVal MunicipioDemarcacion As String, ByVal EntidadFederativa As String, ByVal EntreCalle As String, ByVal YCalle As String, ByVal ActividadesEconomicas As String, ByVal RegimenesFiscales As String, ByVal IdEmpresa As Integer, ByVal IdUsuarioAlta As Integer)
            Me.AgregarConstanciaAsync(LugarFechaEmision, RFC, CURP, Nombres, PrimerApellido, SegundoApellido, RazonSocial, RegimenCapital, NombreComercial, FechaInicioOperaciones, EstatusPadron, FechaUltimoCambioEstado, CodigoPostal, TipoVialidad, NombreVialidad, NumeroExterior, NumeroInterior, NombreColonia, NombreLocalidad, MunicipioDemarcacion, EntidadFederativa, EntreCalle, YCalle, ActividadesEconomicas, RegimenesFiscales, IdEmpresa, IdUsuarioAlta, Nothing)
        End Sub
        
        Public Overloads Sub AgregarConstanciaAsync(ByVal LugarFechaEmision As String, ByVal RFC As String, ByVal CURP As String, ByVal Nombres As String, ByVal PrimerApellido As String, ByVal SegundoApellido As String, ByVal RazonSocial As String, ByVal RegimenCapital As String, ByVal NombreComercial As String, ByVal FechaInicioOperaciones As String, ByVal EstatusPadron As String, ByVal FechaUltimoCambioEstado As String, ByVal CodigoPostal As String, ByVal TipoVialidad As String, ByVal NombreVialidad As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal NombreColonia As String, ByVal NombreLocalidad As String, ByVal MunicipioDemarcacion As String, ByVal EntidadFederativa As String, ByVal EntreCalle As String, ByVal YCalle As String, ByVal ActividadesEconomicas As String, ByVal RegimenesFiscales As String, ByVal IdEmpresa As Integer, ByVal IdUsuarioAlta As Integer, ByVal userState As Object)
            ' Lazy creation, so the same delegate instance is reused across calls.
            If (Me.AgregarConstanciaOperationCompleted Is Nothing) Then
                Me.AgregarConstanciaOperationCompleted = AddressOf Me.OnAgregarConstanciaOperationCompleted
            End If
            ' Returns without waiting. userState comes back unchanged in the event args and can
            ' also be passed to CancelAsync to cancel this particular call.
            Me.InvokeAsync("AgregarConstancia", New Object() {LugarFechaEmision, RFC, CURP, Nombres, PrimerApellido, SegundoApellido, RazonSocial, RegimenCapital, NombreComercial, FechaInicioOperaciones, EstatusPadron, FechaUltimoCambioEstado, CodigoPostal, TipoVialidad, NombreVialidad, NumeroExterior, NumeroInterior, NombreColonia, NombreLocalidad, MunicipioDemarcacion, EntidadFederativa, EntreCalle, YCalle, ActividadesEconomicas, RegimenesFiscales, IdEmpresa, IdUsuarioAlta}, Me.AgregarConstanciaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback passed to InvokeAsync. It converts the generic
        ''' InvokeCompletedEventArgs into the operation's typed args and raises the public event.
        ''' </summary>
        Private Sub OnAgregarConstanciaOperationCompleted(ByVal arg As Object)
            ' AgregarConstanciaCompletedEvent is the backing delegate field that Visual Basic
            ' declares for the event. Nothing means no handler is attached, so the cast and
            ' allocation are skipped.
            If (Not (Me.AgregarConstanciaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are handed over as-is. Reading Result
                ' later decides whether an error is thrown.
                RaiseEvent AgregarConstanciaCompleted(Me, New AgregarConstanciaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same message style as AgregarConstancia. The record id comes first, and IdUsuarioCambio
        ''' replaces the trailing IdEmpresa and IdUsuarioAlta pair.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ModificarConstancia", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ModificarConstancia(ByVal IdConstancia As Integer, ByVal LugarFechaEmision As String, ByVal RFC As String, ByVal CURP As String, ByVal Nombres As String, ByVal PrimerApellido As String, ByVal SegundoApellido As String, ByVal RazonSocial As String, ByVal RegimenCapital As String, ByVal NombreComercial As String, ByVal FechaInicioOperaciones As String, ByVal EstatusPadron As String, ByVal FechaUltimoCambioEstado As String, ByVal CodigoPostal As String, ByVal TipoVialidad As String, ByVal NombreVialidad As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal NombreColonia As String, ByVal NombreLocalidad As String, ByVal MunicipioDemarcacion As String, ByVal EntidadFederativa As String, ByVal EntreCalle As String, ByVal YCalle As String, ByVal ActividadesEconomicas As String, ByVal RegimenesFiscales As String, ByVal IdUsuarioCambio As Integer) As Integer
            ' IdConstancia must stay at index 0 of the array, ahead of the shared text fields, to
            ' match the parameter order.
            Dim results() As Object = Me.Invoke("ModificarConstancia", New Object() {IdConstancia, LugarFechaEmision, RFC, CURP, Nombres, PrimerApellido, SegundoApellido, RazonSocial, RegimenCapital, NombreComercial, FechaInicioOperaciones, EstatusPadron, FechaUltimoCambioEstado, CodigoPostal, TipoVialidad, NombreVialidad, NumeroExterior, NumeroInterior, NombreColonia, NombreLocalidad, MunicipioDemarcacion, EntidadFederativa, EntreCalle, YCalle, ActividadesEconomicas, RegimenesFiscales, IdUsuarioCambio})
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Delegates with userState Nothing.
        ''' </summary>
        Public Overloads Sub ModificarConstanciaAsync(ByVal IdConstancia As Integer, ByVal LugarFechaEmision As String, ByVal RFC As String, ByVal CURP As String, ByVal Nombres As String, ByVal PrimerApellido As String, ByVal SegundoApellido As String, ByVal RazonSocial As String, ByVal RegimenCapital As String, ByVal NombreComercial As String, ByVal FechaInicioOperaciones As String, ByVal EstatusPadron As String, ByVal FechaUltimoCambioEstado As String, ByVal CodigoPostal As String, ByVal TipoVialidad As String, ByVal NombreVialidad As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal NombreColonia As String, ByVal NombreLocalidad As String, ByVal MunicipioDemarcacion As String, ByVal EntidadFederativa As String, ByVal EntreCalle As String, ByVal YCalle As String, ByVal ActividadesEconomicas As String, ByVal RegimenesFiscales As String, ByVal IdUsuarioCambio As Integer)
            Me.ModificarConstanciaAsync(IdConstancia, LugarFechaEmision, RFC, CURP, Nombres, PrimerApellido, SegundoApellido, RazonSocial, RegimenCapital, NombreComercial, FechaInicioOperaciones, EstatusPadron, FechaUltimoCambioEstado, CodigoPostal, TipoVialidad, NombreVialidad, NumeroExterior, NumeroInterior, NombreColonia, NombreLocalidad, MunicipioDemarcacion, EntidadFederativa, EntreCalle, YCalle, ActividadesEconomicas, RegimenesFiscales, IdUsuarioCambio, Nothing)
        End Sub
        
        ''' <summary>
        ''' Uses the same lazy-callback pattern as AgregarConstanciaAsync, with its own delegate
        ''' field, so completions of different operations never share a handler.
        ''' </summary>
        Public Overloads Sub ModificarConstanciaAsync(ByVal IdConstancia As Integer, ByVal LugarFechaEmision As String, ByVal RFC As String, ByVal CURP As String, ByVal Nombres As String, ByVal PrimerApellido As String, ByVal SegundoApellido As String, ByVal RazonSocial As String, ByVal RegimenCapital As String, ByVal NombreComercial As String, ByVal FechaInicioOperaciones As String, ByVal EstatusPadron As String, ByVal FechaUltimoCambioEstado As String, ByVal CodigoPostal As String, ByVal TipoVialidad As String, ByVal NombreVialidad As String, ByVal NumeroExterior As String, ByVal NumeroInterior As String, ByVal NombreColonia As String, ByVal NombreLocalidad As String, ByVal MunicipioDemarcacion As String, ByVal EntidadFederativa As String, ByVal EntreCalle As String, ByVal YCalle As String, ByVal ActividadesEconomicas As String, ByVal RegimenesFiscales As String, ByVal IdUsuarioCambio As Integer, ByVal userState As Object)
            If (Me.ModificarConstanciaOperationCompleted Is Nothing) Then
                Me.ModificarConstanciaOperationCompleted = AddressOf Me.OnModificarConstanciaOperationCompleted
            End If
            Me.InvokeAsync("ModificarConstancia", New Object() {IdConstancia, LugarFechaEmision, RFC, CURP, Nombres, PrimerApellido, SegundoApellido, RazonSocial, RegimenCapital, NombreComercial, FechaInicioOperaciones, EstatusPadron, FechaUltimoCambioEstado, CodigoPostal, TipoVialidad, NombreVialidad, NumeroExterior, NumeroInterior, NombreColonia, NombreLocalidad, MunicipioDemarcacion, EntidadFederativa, EntreCalle, YCalle, ActividadesEconomicas, RegimenesFiscales, IdUsuarioCambio}, Me.ModificarConstanciaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ModificarConstanciaCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnModificarConstanciaOperationCompleted(ByVal arg As Object)
            If (Not (Me.ModificarConstanciaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ModificarConstanciaCompleted(Me, New ModificarConstanciaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes two Integer arguments and returns an Integer.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/BajaAcuse", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BajaAcuse(ByVal IdUsuario As Integer, ByVal IdConstancia As Integer) As Integer
            ' Both arguments are Integer, so swapping IdUsuario and IdConstancia at a call site
            ' compiles silently. The order here must match the parameter list.
            Dim results() As Object = Me.Invoke("BajaAcuse", New Object() {IdUsuario, IdConstancia})
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Delegates with userState Nothing.
        ''' </summary>
        Public Overloads Sub BajaAcuseAsync(ByVal IdUsuario As Integer, ByVal IdConstancia As Integer)
            Me.BajaAcuseAsync(IdUsuario, IdConstancia, Nothing)
        End Sub
        
        ''' <summary>
        ''' The callback is created on first use and then reused, as in the other operations.
        ''' </summary>
        Public Overloads Sub BajaAcuseAsync(ByVal IdUsuario As Integer, ByVal IdConstancia As Integer, ByVal userState As Object)
            If (Me.BajaAcuseOperationCompleted Is Nothing) Then
                Me.BajaAcuseOperationCompleted = AddressOf Me.OnBajaAcuseOperationCompleted
            End If
            Me.InvokeAsync("BajaAcuse", New Object() {IdUsuario, IdConstancia}, Me.BajaAcuseOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for BajaAcuse, following the same cast-and-raise steps as the other
        ''' two.
        ''' </summary>
        Private Sub OnBajaAcuseOperationCompleted(ByVal arg As Object)
            If (Not (Me.BajaAcuseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BajaAcuseCompleted(Me, New BajaAcuseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class. It cancels the pending async call started with the same
        ''' userState, and that call's completion event then reports Cancelled as True.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL points to a local development server: host localhost on a port of
        ''' 1024 or higher.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Nothing and String.Empty return False without attempting to parse.
                Return false
            End If
            ' A relative or malformed string makes the Uri constructor throw UriFormatException,
            ' which reaches the caller.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Typed completion args for AgregarConstanciaAsync. They carry the raw results array beside
    ''' the error, cancellation and userState held by AsyncCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AgregarConstanciaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the array exactly as InvokeAsync delivered it. Element 0 is the operation's return
        ''' value and may be absent when the call failed.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the array reference without copying it.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws a TargetInvocationException wrapping Error if the call failed, or an
                ' InvalidOperationException if it was cancelled. Handlers should check Error and
                ' Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                ' Reached only for a successful call, so results(0) is expected to hold the
                ' Integer reply.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed completion args for ModificarConstanciaAsync, with the same structure and error rules
    ''' as the AgregarConstancia args.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ModificarConstanciaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Same rethrow rule as the other args classes: the Integer is returned only if the
                ' call neither failed nor was cancelled.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed completion args for BajaAcuseAsync, exposing the Integer reply through Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class BajaAcuseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' RaiseExceptionIfNecessary runs first, so a failed or cancelled call throws here
                ' instead of returning a value.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
End Namespace
