' Client proxy that calls three SOAP operations of a remote service, AgregarBuzonSAT,
' ModificarBuzonSAT and BajaBuzonSAT, each returning an Integer. Each operation has a blocking
' method built on Invoke, and a pair of Async overloads built on InvokeAsync. The Async path runs
' through a cached callback that raises a Completed event, and that event carries a typed
' EventArgs whose Result rethrows any failure. ENotificacionBuzonSAT is the XML-serialized record
' sent as an array by AgregarBuzonSAT. The shadowed Url and UseDefaultCredentials share a flag, so
' credentials switched on automatically for a localhost endpoint are switched off again when the
' URL moves elsewhere, unless the caller set them.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsBuzonSAT
    
    ''' <summary>
    ''' The endpoint comes from application settings at construction and can be replaced through Url
    ''' before any call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="BuzonSATSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class BuzonSAT
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these three callbacks is created on the first Async call of its operation and
        ''' reused afterwards, so repeated calls allocate no new delegate.
        ''' </summary>
        Private AgregarBuzonSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ModificarBuzonSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private BajaBuzonSATOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor itself turned on default credentials for a local URL.
        ''' Any explicit assignment, or a non-local starting URL, sets it True.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url runs the shadowing setter below. The flag is still False at
            ' this point, so the setter only touches credentials if the base URL was already
            ' local.
            Me.Url = Global.RenleMex.My.MySettings.Default.RenleMex_wsBuzonSAT_BuzonSAT
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Marking the credentials as explicit means a later Url change will never clear
                ' them.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are cleared only when all three hold: the current URL is local, the
                ' credentials were set automatically, and the new URL is not local. Going from
                ' localhost:8080 to a remote host clears them. Going between two local ports keeps
                ' them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writing MyBase directly bypasses the shadowed setter, so the flag stays
                    ' False here.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, even False or the current value, marks the setting as explicit. The Url
        ''' setter then leaves it alone from that point on.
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
        
        Public Event AgregarBuzonSATCompleted As AgregarBuzonSATCompletedEventHandler
        
        Public Event ModificarBuzonSATCompleted As ModificarBuzonSATCompletedEventHandler
        
        Public Event BajaBuzonSATCompleted As BajaBuzonSATCompletedEventHandler
        
        ''' <summary>
        ''' Arguments travel in the order of the Object array, wrapped in a literal document
        ''' element. Failures from the call surface as exceptions from Invoke. results(0) is the
        ''' service's Integer return, converted with CType.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AgregarBuzonSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AgregarBuzonSAT(ByVal IdUsuario As Integer, ByVal Notificacion() As ENotificacionBuzonSAT) As Integer
            Dim results() As Object = Me.Invoke("AgregarBuzonSAT", New Object() {IdUsuario, Notificacion})
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState, so the operation cannot be told apart from others in
        ''' CancelAsync or in the event.
        ''' </summary>
        Public Overloads Sub AgregarBuzonSATAsync(ByVal IdUsuario As Integer, ByVal Notificacion() As ENotificacionBuzonSAT)
            Me.AgregarBuzonSATAsync(IdUsuario, Notificacion, Nothing)
        End Sub
        
        Public Overloads Sub AgregarBuzonSATAsync(ByVal IdUsuario As Integer, ByVal Notificacion() As ENotificacionBuzonSAT, ByVal userState As Object)
            ' The delegate is created lazily once and then shared by every AgregarBuzonSAT Async
            ' call on this instance.
            If (Me.AgregarBuzonSATOperationCompleted Is Nothing) Then
                Me.AgregarBuzonSATOperationCompleted = AddressOf Me.OnAgregarBuzonSATOperationCompleted
            End If
            ' Returns at once. The callback below runs when the call finishes, and userState is
            ' handed back to it unchanged.
            Me.InvokeAsync("AgregarBuzonSAT", New Object() {IdUsuario, Notificacion}, Me.AgregarBuzonSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnAgregarBuzonSATOperationCompleted(ByVal arg As Object)
            ' AgregarBuzonSATCompletedEvent is the backing field for the event. When no handler is
            ' attached, the result is dropped without building event args.
            If (Not (Me.AgregarBuzonSATCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands the callback an InvokeCompletedEventArgs holding the raw
                ' results, any error, the cancel flag and the userState.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results may be empty when Error is set or the call was cancelled. The event
                ' args' Result guards against this by throwing first.
                RaiseEvent AgregarBuzonSATCompleted(Me, New AgregarBuzonSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the same values as one ENotificacionBuzonSAT record, but as ten separate scalars
        ''' for an existing IdDocumento. Their position in the Object array fixes their order in the
        ''' request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ModificarBuzonSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ModificarBuzonSAT(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal Folio As String, ByVal AutoridadEmisora As String, ByVal ActoAdministrativo As String, ByVal FechaHoraAviso As Date, ByVal Tipo As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String) As Integer
            Dim results() As Object = Me.Invoke("ModificarBuzonSAT", New Object() {IdUsuario, IdDocumento, RFC, Folio, AutoridadEmisora, ActoAdministrativo, FechaHoraAviso, Tipo, IdEmpresaReceptora, NombreArchivo})
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Forwards with a userState of Nothing.
        ''' </summary>
        Public Overloads Sub ModificarBuzonSATAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal Folio As String, ByVal AutoridadEmisora As String, ByVal ActoAdministrativo As String, ByVal FechaHoraAviso As Date, ByVal Tipo As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String)
            Me.ModificarBuzonSATAsync(IdUsuario, IdDocumento, RFC, Folio, AutoridadEmisora, ActoAdministrativo, FechaHoraAviso, Tipo, IdEmpresaReceptora, NombreArchivo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Follows the same lazy-callback pattern as AgregarBuzonSATAsync, with its own cached
        ''' delegate.
        ''' </summary>
        Public Overloads Sub ModificarBuzonSATAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal Folio As String, ByVal AutoridadEmisora As String, ByVal ActoAdministrativo As String, ByVal FechaHoraAviso As Date, ByVal Tipo As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String, ByVal userState As Object)
            If (Me.ModificarBuzonSATOperationCompleted Is Nothing) Then
                Me.ModificarBuzonSATOperationCompleted = AddressOf Me.OnModificarBuzonSATOperationCompleted
            End If
            Me.InvokeAsync("ModificarBuzonSAT", New Object() {IdUsuario, IdDocumento, RFC, Folio, AutoridadEmisora, ActoAdministrativo, FechaHoraAviso, Tipo, IdEmpresaReceptora, NombreArchivo}, Me.ModificarBuzonSATOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ModificarBuzonSATCompleted only when a handler is attached, wrapping the raw
        ''' results for typed access.
        ''' </summary>
        Private Sub OnModificarBuzonSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.ModificarBuzonSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ModificarBuzonSATCompleted(Me, New ModificarBuzonSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends only the user and document identifiers and returns the service's Integer result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/BajaBuzonSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BajaBuzonSAT(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer) As Integer
            Dim results() As Object = Me.Invoke("BajaBuzonSAT", New Object() {IdUsuario, IdDocumento})
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Forwards with a userState of Nothing.
        ''' </summary>
        Public Overloads Sub BajaBuzonSATAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer)
            Me.BajaBuzonSATAsync(IdUsuario, IdDocumento, Nothing)
        End Sub
        
        ''' <summary>
        ''' Uses its own cached delegate, so completions of different operations never share a
        ''' callback.
        ''' </summary>
        Public Overloads Sub BajaBuzonSATAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal userState As Object)
            If (Me.BajaBuzonSATOperationCompleted Is Nothing) Then
                Me.BajaBuzonSATOperationCompleted = AddressOf Me.OnBajaBuzonSATOperationCompleted
            End If
            Me.InvokeAsync("BajaBuzonSAT", New Object() {IdUsuario, IdDocumento}, Me.BajaBuzonSATOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises BajaBuzonSATCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnBajaBuzonSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.BajaBuzonSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BajaBuzonSATCompleted(Me, New BajaBuzonSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending Async call started with this userState. Its Completed event then
        ''' reports Cancelled, and reading Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal serviceUrl As String) As Boolean
            If ((serviceUrl Is Nothing)  _
                        OrElse (serviceUrl Is String.Empty)) Then
                Return false
            End If
            ' System.Uri requires an absolute URL here, and the constructor throws on a string it
            ' cannot parse.
            Dim wsUri As System.Uri = New System.Uri(serviceUrl)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Serialized as an XML type in the service namespace, with each public property written as an
    ''' element. Instances are sent as the Notificacion array of AgregarBuzonSAT.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9340.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ENotificacionBuzonSAT
        
        Private rFCField As String
        
        Private folioField As String
        
        Private autoridadEmisoraField As String
        
        Private actoAdministrativoField As String
        
        ''' <summary>
        ''' Date is a value type, so an unset FechaHoraAviso is still serialized, as Date.MinValue.
        ''' </summary>
        Private fechaHoraAvisoField As Date
        
        Private tipoField As String
        
        ''' <summary>
        ''' Defaults to 0 when never assigned and is always serialized.
        ''' </summary>
        Private idEmpresaReceptoraField As Integer
        
        Private nombreArchivoField As String
        
        Public Property RFC() As String
            Get
                Return Me.rFCField
            End Get
            Set
                Me.rFCField = value
            End Set
        End Property
        
        Public Property Folio() As String
            Get
                Return Me.folioField
            End Get
            Set
                Me.folioField = value
            End Set
        End Property
        
        Public Property AutoridadEmisora() As String
            Get
                Return Me.autoridadEmisoraField
            End Get
            Set
                Me.autoridadEmisoraField = value
            End Set
        End Property
        
        Public Property ActoAdministrativo() As String
            Get
                Return Me.actoAdministrativoField
            End Get
            Set
                Me.actoAdministrativoField = value
            End Set
        End Property
        
        Public Property FechaHoraAviso() As Date
            Get
                Return Me.fechaHoraAvisoField
            End Get
            Set
                Me.fechaHoraAvisoField = value
            End Set
        End Property
        
        Public Property Tipo() As String
            Get
                Return Me.tipoField
            End Get
            Set
                Me.tipoField = value
            End Set
        End Property
        
        Public Property IdEmpresaReceptora() As Integer
            Get
                Return Me.idEmpresaReceptoraField
            End Get
            Set
                Me.idEmpresaReceptoraField = value
            End Set
        End Property
        
        Public Property NombreArchivo() As String
            Get
                Return Me.nombreArchivoField
            End Get
            Set
                Me.nombreArchivoField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the raw result array of an AgregarBuzonSAT Async call. Result first calls
    ''' RaiseExceptionIfNecessary, which throws if the call failed or was cancelled, and only then
    ''' unboxes results(0) as Integer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AgregarBuzonSATCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only the proxy creates these, from the InvokeCompletedEventArgs it receives.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal isCancelled As Boolean, ByVal state As Object)
            MyBase.New(exception, isCancelled, state)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Gives typed access to the Integer returned by ModificarBuzonSAT, with the same
    ''' throw-before-read rule for failed or cancelled calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ModificarBuzonSATCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal isCancelled As Boolean, ByVal state As Object)
            MyBase.New(exception, isCancelled, state)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Gives typed access to the Integer returned by BajaBuzonSAT. Reading Result after an error or
    ''' cancellation throws instead of indexing an empty array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class BajaBuzonSATCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal isCancelled As Boolean, ByVal state As Object)
            MyBase.New(exception, isCancelled, state)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
End Namespace
