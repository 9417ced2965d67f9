' A SOAP client that sends three operations, AgregarBuzonIMSS, ModificarBuzonIMSS and
' BajaBuzonIMSS, to a web service whose endpoint URL is read from application settings. Each
' operation has a blocking form, which calls Invoke and casts the first returned element to
' Integer. It also has an asynchronous form, which calls InvokeAsync with a cached callback that
' raises a matching Completed event carrying a typed event-args object. The client records whether
' UseDefaultCredentials was set by a caller, so that moving the URL off a localhost endpoint can
' turn off credentials the constructor turned on by itself. ENotificacionBuzonIMSS is the
' serializable record sent as an array to AgregarBuzonIMSS.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsBuzonIMSS
    
    ''' <summary>
    ''' Serialization, HTTP transport and async tracking come from SoapHttpClientProtocol. The
    ''' action strings and namespace in each method attribute must match what the service expects,
    ''' or the server will not recognise the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="BuzonIMSSSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class BuzonIMSS
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Holds one completion delegate per operation. It is created on the first async call and
        ''' reused after that; each one points at the matching On...OperationCompleted method.
        ''' </summary>
        Private AgregarBuzonIMSSOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ModificarBuzonIMSSOperationCompleted As System.Threading.SendOrPostCallback
        
        Private BajaBuzonIMSSOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while credentials were switched on by the constructor for a localhost URL.
        ''' Any assignment through the UseDefaultCredentials property below sets it to True, and
        ''' nothing in this class sets it back.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.RenleMex_wsBuzonIMSS_BuzonIMSS
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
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
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Because this Shadows rather than overrides, a set made through a
        ''' SoapHttpClientProtocol-typed reference goes straight to the base and does not record the
        ''' explicit choice.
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
        
        ''' <summary>
        ''' Raised from the completion callbacks only when at least one handler is attached.
        ''' </summary>
        Public Event AgregarBuzonIMSSCompleted As AgregarBuzonIMSSCompletedEventHandler
        
        Public Event ModificarBuzonIMSSCompleted As ModificarBuzonIMSSCompletedEventHandler
        
        Public Event BajaBuzonIMSSCompleted As BajaBuzonIMSSCompletedEventHandler
        
        ''' <summary>
        ''' Wrapped literal style sends IdUsuario and Notificacion as child elements of one request
        ''' element. The service's integer reply comes back as element 0 of the results array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AgregarBuzonIMSS", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AgregarBuzonIMSS(ByVal IdUsuario As Integer, ByVal Notificacion() As ENotificacionBuzonIMSS) As Integer
            ' Invoke matches the array by position to this method's parameters, so the order here
            ' must follow the signature. It blocks until the response arrives, and a SOAP fault
            ' surfaces as an exception rather than a return value.
            Dim results() As Object = Me.Invoke("AgregarBuzonIMSS", New Object() {IdUsuario, Notificacion})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub AgregarBuzonIMSSAsync(ByVal IdUsuario As Integer, ByVal Notificacion() As ENotificacionBuzonIMSS)
            Me.AgregarBuzonIMSSAsync(IdUsuario, Notificacion, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState is handed back in the Completed event and is the key CancelAsync uses to find
        ''' this call.
        ''' </summary>
        Public Overloads Sub AgregarBuzonIMSSAsync(ByVal IdUsuario As Integer, ByVal Notificacion() As ENotificacionBuzonIMSS, ByVal userState As Object)
            ' Creates the delegate once so repeated async calls share the same callback instance.
            If (Me.AgregarBuzonIMSSOperationCompleted Is Nothing) Then
                Me.AgregarBuzonIMSSOperationCompleted = AddressOf Me.OnAgregarBuzonIMSSOperationCompleted
            End If
            Me.InvokeAsync("AgregarBuzonIMSS", New Object() {IdUsuario, Notificacion}, Me.AgregarBuzonIMSSOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives InvokeCompletedEventArgs through the SendOrPostCallback, so it runs on the
        ''' synchronization context that was current when InvokeAsync started.
        ''' </summary>
        Private Sub OnAgregarBuzonIMSSOperationCompleted(ByVal arg As Object)
            ' AgregarBuzonIMSSCompletedEvent is the backing delegate Visual Basic creates for the
            ' event. With no handler attached, the result and any error of the call are not
            ' surfaced anywhere.
            If (Not (Me.AgregarBuzonIMSSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AgregarBuzonIMSSCompleted(Me, New AgregarBuzonIMSSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the fields of one record as ten separate parameters, unlike AgregarBuzonIMSS,
        ''' which takes an array of ENotificacionBuzonIMSS.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ModificarBuzonIMSS", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ModificarBuzonIMSS(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal Folio As String, ByVal AutoridadEmisora As String, ByVal ActoAdministrativo As String, ByVal FechaHoraAviso As Date, ByVal Tipo As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String) As Integer
            ' The array order must match the parameter order in the signature, since Invoke
            ' serializes by position.
            Dim results() As Object = Me.Invoke("ModificarBuzonIMSS", New Object() {IdUsuario, IdDocumento, RFC, Folio, AutoridadEmisora, ActoAdministrativo, FechaHoraAviso, Tipo, IdEmpresaReceptora, NombreArchivo})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub ModificarBuzonIMSSAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal Folio As String, ByVal AutoridadEmisora As String, ByVal ActoAdministrativo As String, ByVal FechaHoraAviso As Date, ByVal Tipo As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String)
            Me.ModificarBuzonIMSSAsync(IdUsuario, IdDocumento, RFC, Folio, AutoridadEmisora, ActoAdministrativo, FechaHoraAviso, Tipo, IdEmpresaReceptora, NombreArchivo, Nothing)
        End Sub
        
        Public Overloads Sub ModificarBuzonIMSSAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal Folio As String, ByVal AutoridadEmisora As String, ByVal ActoAdministrativo As String, ByVal FechaHoraAviso As Date, ByVal Tipo As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String, ByVal userState As Object)
            If (Me.ModificarBuzonIMSSOperationCompleted Is Nothing) Then
                Me.ModificarBuzonIMSSOperationCompleted = AddressOf Me.OnModificarBuzonIMSSOperationCompleted
            End If
            ' The same ten values go in the same order as the blocking call, followed by the
            ' shared callback and userState.
            Me.InvokeAsync("ModificarBuzonIMSS", New Object() {IdUsuario, IdDocumento, RFC, Folio, AutoridadEmisora, ActoAdministrativo, FechaHoraAviso, Tipo, IdEmpresaReceptora, NombreArchivo}, Me.ModificarBuzonIMSSOperationCompleted, userState)
        End Sub
        
        Private Sub OnModificarBuzonIMSSOperationCompleted(ByVal arg As Object)
            ' Same guard as the Agregar callback: nothing is raised, and nothing is reported, when
            ' no handler is attached.
            If (Not (Me.ModificarBuzonIMSSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ModificarBuzonIMSSCompleted(Me, New ModificarBuzonIMSSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends only the two integer identifiers and returns the service's integer reply from
        ''' element 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/BajaBuzonIMSS", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BajaBuzonIMSS(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer) As Integer
            Dim results() As Object = Me.Invoke("BajaBuzonIMSS", New Object() {IdUsuario, IdDocumento})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub BajaBuzonIMSSAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer)
            Me.BajaBuzonIMSSAsync(IdUsuario, IdDocumento, Nothing)
        End Sub
        
        Public Overloads Sub BajaBuzonIMSSAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal userState As Object)
            ' Lazy creation of the delegate, as for the other two operations.
            If (Me.BajaBuzonIMSSOperationCompleted Is Nothing) Then
                Me.BajaBuzonIMSSOperationCompleted = AddressOf Me.OnBajaBuzonIMSSOperationCompleted
            End If
            Me.InvokeAsync("BajaBuzonIMSS", New Object() {IdUsuario, IdDocumento}, Me.BajaBuzonIMSSOperationCompleted, userState)
        End Sub
        
        Private Sub OnBajaBuzonIMSSOperationCompleted(ByVal arg As Object)
            ' Builds BajaBuzonIMSSCompletedEventArgs from the base arguments, so a handler reads
            ' the reply through its Result property.
            If (Not (Me.BajaBuzonIMSSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BajaBuzonIMSSCompleted(Me, New BajaBuzonIMSSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending call started with this userState; its Completed event then reports
        ''' Cancelled as True.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A null or empty URL returns False before parsing, since the Uri constructor would
            ' throw on it.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL throws UriFormatException here, which propagates out of
            ' the Url setter or the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' XmlSerializer maps each public property to an element in the declared namespace. The
    ''' properties only store values and do no validation.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9340.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ENotificacionBuzonIMSS
        
        Private rFCField As String
        
        Private folioField As String
        
        Private autoridadEmisoraField As String
        
        Private actoAdministrativoField As String
        
        ''' <summary>
        ''' Date is a value type, so it is always serialized; if never assigned it is sent as
        ''' DateTime.MinValue.
        ''' </summary>
        Private fechaHoraAvisoField As Date
        
        Private tipoField As String
        
        ''' <summary>
        ''' An unset Integer is sent as 0, which the receiver cannot tell apart from an explicit 0.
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
    ''' Wraps the outcome of an async AgregarBuzonIMSS call. Handlers should check Error and
    ''' Cancelled before reading Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AgregarBuzonIMSSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw response array from the base class; element 0 carries the integer reply.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the completion callback, constructs it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' RaiseExceptionIfNecessary throws if the call failed or was cancelled, so Result
                ' never returns a value from a failed call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern for ModificarBuzonIMSS: the integer reply is exposed through Result, which
    ''' throws on error or cancellation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ModificarBuzonIMSSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws before indexing, so element 0 is read only after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern for BajaBuzonIMSS, constructed by OnBajaBuzonIMSSOperationCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class BajaBuzonIMSSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' On cancellation this throws instead of returning, so handlers must check
                ' Cancelled first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
End Namespace
