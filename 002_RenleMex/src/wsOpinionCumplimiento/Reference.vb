' Implements a SOAP client proxy that adds, modifies and removes compliance-opinion records on a
' remote service. Each operation has a blocking method, which calls Invoke and casts the first
' result to Integer, and two Async overloads, which call InvokeAsync with a callback created on
' first use. When the call ends, that callback wraps the base InvokeCompletedEventArgs in a typed
' args class and raises the matching Completed event. The endpoint comes from application
' settings, and a flag records whether the caller chose UseDefaultCredentials, so that moving Url
' away from a localhost endpoint turns off only credentials that the constructor switched on. Each
' typed args class raises a stored error or cancellation only when Result is read.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsOpinionCumplimiento
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="OpinionCumplimientoSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class OpinionCumplimiento
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these three callback fields is created on the first async call of its operation
        ''' and then reused for every later call on this proxy instance.
        ''' </summary>
        Private AgregarOpinionCumplimientoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ModificarOpinionCumplimientoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private BajaOpinionCumplimientoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor itself switched on credentials for a localhost URL. It
        ''' becomes True when the start URL is not local or whenever a caller sets
        ''' UseDefaultCredentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigning Me.Url goes through the shadowed setter below, not straight to the base
            ' property.
            Me.Url = Global.RenleMex.My.MySettings.Default.RenleMex_wsOpinionCumplimiento_OpinionCumplimiento
            ' For example, host localhost with port 8080 counts as local, so default credentials
            ' are switched on and marked as automatic.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local URL, credentials keep the base default, and marking them
                ' explicit means a later Url change never resets them.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Because this property shadows the base one, only calls made through an
        ''' OpinionCumplimiento reference run this setter. An assignment through a
        ''' SoapHttpClientProtocol variable skips the credential reset.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Trace: old URL localhost:8080 with automatic credentials, new URL on another
                ' host, so credentials are switched off before any request goes there. Moving from
                ' local to local, or from any URL that was set explicitly, leaves them as they
                ' are.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' The check above reads the old base URL, so this assignment has to come after it.
                ' Otherwise the old and new values would be the same.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed so that any caller choice is recorded; after that the Url setter never
        ''' overrides it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' This marks the value as chosen by the caller, even when it equals the current
                ' setting.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' These events are raised only by the async path. The blocking methods return their value
        ''' directly and never raise them.
        ''' </summary>
        Public Event AgregarOpinionCumplimientoCompleted As AgregarOpinionCumplimientoCompletedEventHandler
        
        Public Event ModificarOpinionCumplimientoCompleted As ModificarOpinionCumplimientoCompletedEventHandler
        
        Public Event BajaOpinionCumplimientoCompleted As BajaOpinionCumplimientoCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AgregarOpinionCumplimiento", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AgregarOpinionCumplimiento(ByVal IdUsuario As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Sentido As String, ByVal FechaHoraEmision As Date, ByVal CumplimientoObligaciones As String, ByVal DeclaracionAnualISR As String, ByVal Folio As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String) As Integer
            ' Invoke finds the SOAP attributes of the proxy method through the name given here, so
            ' the string must match the method name. The array order must match the declared
            ' parameter order.
            Dim results() As Object = Me.Invoke("AgregarOpinionCumplimiento", New Object() {IdUsuario, RFC, RazonSocial, Sentido, FechaHoraEmision, CumplimientoObligaciones, DeclaracionAnualISR, Folio, IdEmpresaReceptora, NombreArchivo})
            ' Element 0 holds the return value; later elements would hold out parameters, and this
            ' operation has none.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub AgregarOpinionCumplimientoAsync(ByVal IdUsuario As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Sentido As String, ByVal FechaHoraEmision As Date, ByVal CumplimientoObligaciones As String, ByVal DeclaracionAnualISR As String, ByVal Folio As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String)
            ' Passes Nothing as userState, so the call cannot be told apart from others by its
            ' state object.
            Me.AgregarOpinionCumplimientoAsync(IdUsuario, RFC, RazonSocial, Sentido, FechaHoraEmision, CumplimientoObligaciones, DeclaracionAnualISR, Folio, IdEmpresaReceptora, NombreArchivo, Nothing)
        End Sub
        
        Public Overloads Sub AgregarOpinionCumplimientoAsync(ByVal IdUsuario As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Sentido As String, ByVal FechaHoraEmision As Date, ByVal CumplimientoObligaciones As String, ByVal DeclaracionAnualISR As String, ByVal Folio As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String, ByVal userState As Object)
            ' The callback is created once per proxy and reused for every later call of this
            ' operation.
            If (Me.AgregarOpinionCumplimientoOperationCompleted Is Nothing) Then
                Me.AgregarOpinionCumplimientoOperationCompleted = AddressOf Me.OnAgregarOpinionCumplimientoOperationCompleted
            End If
            ' InvokeAsync returns at once. The callback is posted through the synchronization
            ' context captured when the call starts, so in a UI application the event is raised on
            ' that thread.
            Me.InvokeAsync("AgregarOpinionCumplimiento", New Object() {IdUsuario, RFC, RazonSocial, Sentido, FechaHoraEmision, CumplimientoObligaciones, DeclaracionAnualISR, Folio, IdEmpresaReceptora, NombreArchivo}, Me.AgregarOpinionCumplimientoOperationCompleted, userState)
        End Sub
        
        Private Sub OnAgregarOpinionCumplimientoOperationCompleted(ByVal arg As Object)
            ' AgregarOpinionCumplimientoCompletedEvent is the backing field that VB creates for
            ' the event. When no handler is attached, the result, including any error, is dropped.
            If (Not (Me.AgregarOpinionCumplimientoCompletedEvent) Is Nothing) Then
                ' The base class passes the completion data to the callback as an untyped object,
                ' which is cast back here.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Copies results, error, cancellation flag and user state into the typed args so
                ' that handlers read Result as an Integer.
                RaiseEvent AgregarOpinionCumplimientoCompleted(Me, New AgregarOpinionCumplimientoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ModificarOpinionCumplimiento", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ModificarOpinionCumplimiento(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Sentido As String, ByVal FechaHoraEmision As Date, ByVal CumplimientoObligaciones As String, ByVal DeclaracionAnualISR As String, ByVal Folio As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String) As Integer
            ' IdDocumento is the second element here, matching its place in the signature, and the
            ' other values follow in the same order as in the add call.
            Dim results() As Object = Me.Invoke("ModificarOpinionCumplimiento", New Object() {IdUsuario, IdDocumento, RFC, RazonSocial, Sentido, FechaHoraEmision, CumplimientoObligaciones, DeclaracionAnualISR, Folio, IdEmpresaReceptora, NombreArchivo})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub ModificarOpinionCumplimientoAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Sentido As String, ByVal FechaHoraEmision As Date, ByVal CumplimientoObligaciones As String, ByVal DeclaracionAnualISR As String, ByVal Folio As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String)
            Me.ModificarOpinionCumplimientoAsync(IdUsuario, IdDocumento, RFC, RazonSocial, Sentido, FechaHoraEmision, CumplimientoObligaciones, DeclaracionAnualISR, Folio, IdEmpresaReceptora, NombreArchivo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same pattern as the add call: the callback is created on first use, and userState is
        ''' handed through so the handler can match the reply to its request.
        ''' </summary>
        Public Overloads Sub ModificarOpinionCumplimientoAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Sentido As String, ByVal FechaHoraEmision As Date, ByVal CumplimientoObligaciones As String, ByVal DeclaracionAnualISR As String, ByVal Folio As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String, ByVal userState As Object)
            If (Me.ModificarOpinionCumplimientoOperationCompleted Is Nothing) Then
                Me.ModificarOpinionCumplimientoOperationCompleted = AddressOf Me.OnModificarOpinionCumplimientoOperationCompleted
            End If
            Me.InvokeAsync("ModificarOpinionCumplimiento", New Object() {IdUsuario, IdDocumento, RFC, RazonSocial, Sentido, FechaHoraEmision, CumplimientoObligaciones, DeclaracionAnualISR, Folio, IdEmpresaReceptora, NombreArchivo}, Me.ModificarOpinionCumplimientoOperationCompleted, userState)
        End Sub
        
        Private Sub OnModificarOpinionCumplimientoOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the completion of a modify call is ignored, including a
            ' failure.
            If (Not (Me.ModificarOpinionCumplimientoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ModificarOpinionCumplimientoCompleted(Me, New ModificarOpinionCumplimientoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/BajaOpinionCumplimiento", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BajaOpinionCumplimiento(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer) As Integer
            ' Only the user and document ids are sent, and the Integer reply is taken from element
            ' 0 as in the other operations.
            Dim results() As Object = Me.Invoke("BajaOpinionCumplimiento", New Object() {IdUsuario, IdDocumento})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub BajaOpinionCumplimientoAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer)
            Me.BajaOpinionCumplimientoAsync(IdUsuario, IdDocumento, Nothing)
        End Sub
        
        ''' <summary>
        ''' Follows the same lazy-callback pattern as the other two async operations, with its own
        ''' field and event.
        ''' </summary>
        Public Overloads Sub BajaOpinionCumplimientoAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal userState As Object)
            If (Me.BajaOpinionCumplimientoOperationCompleted Is Nothing) Then
                Me.BajaOpinionCumplimientoOperationCompleted = AddressOf Me.OnBajaOpinionCumplimientoOperationCompleted
            End If
            Me.InvokeAsync("BajaOpinionCumplimiento", New Object() {IdUsuario, IdDocumento}, Me.BajaOpinionCumplimientoOperationCompleted, userState)
        End Sub
        
        Private Sub OnBajaOpinionCumplimientoOperationCompleted(ByVal arg As Object)
            ' As with the other operations, the event is raised only when at least one handler is
            ' attached.
            If (Not (Me.BajaOpinionCumplimientoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BajaOpinionCumplimientoCompleted(Me, New BajaOpinionCumplimientoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class. A call started with a userState can be cancelled by passing
        ''' that same object here.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only when the host is localhost, compared without case, and the port is
        ''' 1024 or higher. Nothing or String.Empty returns False at once, and a relative or
        ''' malformed URL makes the Uri constructor throw.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class AgregarOpinionCumplimientoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The raw result array from the completed call. Element 0 is the return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The constructor is Friend, so only code in this assembly, namely the proxy callback,
        ''' creates these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' When the call failed this throws a TargetInvocationException wrapping the error,
                ' and when it was cancelled it throws InvalidOperationException, before results is
                ' read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ModificarOpinionCumplimientoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw results of a modify call, with the Integer reply in element 0.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' A failed or cancelled modify call surfaces here as an exception instead of
                ' returning a value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class BajaOpinionCumplimientoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw results of a remove call, with the Integer reply in element 0.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' Handlers that read Result get the stored error of a failed remove call as an
                ' exception at this point.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
End Namespace
