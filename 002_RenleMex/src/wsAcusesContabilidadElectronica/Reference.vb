' Client proxy for a SOAP web service with three operations, AgregarAcuse, ModificarAcuse and
' BajaAcuse, each returning an Integer. Each operation has a blocking form that calls Invoke and
' casts the first result. Each also has an asynchronous pair that queues the call with InvokeAsync
' and later raises a matching Completed event, carrying one of the three event-argument classes
' below. The constructor reads the endpoint from application settings. The Url and
' UseDefaultCredentials properties share one private flag, so default credentials switched on
' automatically for a local endpoint are switched off again if the URL later moves to a remote
' host.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsAcusesContabilidadElectronica
    
    ''' <summary>
    ''' WebServiceBinding names the SOAP binding that the SoapDocumentMethod attributes on the
    ''' operations belong to, while transport, serialization and async bookkeeping all come from
    ''' SoapHttpClientProtocol.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="AcusesContabilidadElectronicaSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class AcusesContabilidadElectronica
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for AgregarAcuseAsync, created on the first async call and reused
        ''' afterwards; InvokeAsync posts to it when the response arrives.
        ''' </summary>
        Private AgregarAcuseOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Same role as the field above, for ModificarAcuseAsync.
        ''' </summary>
        Private ModificarAcuseOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Same role again, for BajaAcuseAsync.
        ''' </summary>
        Private BajaAcuseOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has chosen credentials, or when the constructor saw a non-local
        ''' URL; False only while default credentials are on solely because the starting URL was
        ''' local. The Url setter reads it to decide whether to undo that automatic choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigned through the shadowed Url setter; the base Url is still unset here, so the
            ' local check on the old value is False and credentials are left alone.
            Me.Url = My.MySettings.Default.RenleMex_wsAcusesContabilidadElectronica_AcusesContabilidadElectronica
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Goes through the shadowed setter, which sets the flag to True; the next line
                ' must come after it to put the flag back to False, marking the credentials as
                ' automatic rather than chosen.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A remote starting URL leaves credentials at the base default, and the True flag
                ' means later URL changes never alter them.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base property so that changing the endpoint can also revoke automatically
        ''' enabled credentials.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Example: the settings URL has host localhost on port 8080 and nothing assigned
                ' credentials, so they were turned on automatically; assigning a URL on another
                ' host turns them off. If the caller had assigned UseDefaultCredentials, or the
                ' new URL is also local, they stay as they are.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the caller made an explicit choice, which
        ''' the Url setter then respects.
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
        Public Event AgregarAcuseCompleted As AgregarAcuseCompletedEventHandler
        
        '''<remarks/>
        Public Event ModificarAcuseCompleted As ModificarAcuseCompletedEventHandler
        
        '''<remarks/>
        Public Event BajaAcuseCompleted As BajaAcuseCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AgregarAcuse", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AgregarAcuse(ByVal TipoAcuse As String, ByVal Folio As String, ByVal FechaHoraAceptacion As Date, ByVal FechaHoraRecepcion As Date, ByVal RFCContribuyente As String, ByVal PeriodoInicioVigencia As String, ByVal Periodo As String, ByVal NombreArchivo As String, ByVal TipoArchivo As String, ByVal IdEmpresa As Integer, ByVal TipoEnvio As String, ByVal Motivo As String, ByVal Estatus As String, ByVal NoSerieCertificadoSAT As String, ByVal FechaHoraCertificacion As Date, ByVal CadenaOriginalCertificacionDigitalSAT As String, ByVal SelloSAT As String, ByVal IdUsuario As Integer, ByVal NombreArchivoPDF As String) As Integer
            ' Arguments are passed by position, so their order must match this method's parameter
            ' list, from which the request element names are taken. Invoke finds this method by
            ' the name string, so renaming the method without changing the string breaks the call.
            Dim results() As Object = Me.Invoke("AgregarAcuse", New Object() {TipoAcuse, Folio, FechaHoraAceptacion, FechaHoraRecepcion, RFCContribuyente, PeriodoInicioVigencia, Periodo, NombreArchivo, TipoArchivo, IdEmpresa, TipoEnvio, Motivo, Estatus, NoSerieCertificadoSAT, FechaHoraCertificacion, CadenaOriginalCertificacionDigitalSAT, SelloSAT, IdUsuario, NombreArchivoPDF})
            ' Element 0 holds the service's Integer return value; a SOAP fault surfaces from
            ' Invoke as an exception before this line.
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub AgregarAcuseAsync(ByVal TipoAcuse As String, ByVal Folio As String, ByVal FechaHoraAceptacion As Date, ByVal FechaHoraRecepcion As Date, ByVal RFCContribuyente As String, ByVal PeriodoInicioVigencia As String, ByVal Periodo As String, ByVal NombreArchivo As String, ByVal TipoArchivo As String, ByVal IdEmpresa As Integer, ByVal TipoEnvio As String, ByVal Motivo As String, ByVal Estatus As String, ByVal NoSerieCertificadoSAT As String, ByVal FechaHoraCertificacion As Date, ByVal CadenaOriginalCertificacionDigitalSAT As String, ByVal SelloSAT As String, ByVal IdUsuario As Integer, ByVal NombreArchivoPDF As String)
            ' Delegates with Nothing as userState, so the completion event carries Nothing in
            ' UserState.
            Me.AgregarAcuseAsync(TipoAcuse, Folio, FechaHoraAceptacion, FechaHoraRecepcion, RFCContribuyente, PeriodoInicioVigencia, Periodo, NombreArchivo, TipoArchivo, IdEmpresa, TipoEnvio, Motivo, Estatus, NoSerieCertificadoSAT, FechaHoraCertificacion, CadenaOriginalCertificacionDigitalSAT, SelloSAT, IdUsuario, NombreArchivoPDF, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub AgregarAcuseAsync(ByVal TipoAcuse As String, ByVal Folio As String, ByVal FechaHoraAceptacion As Date, ByVal FechaHoraRecepcion As Date, ByVal RFCContribuyente As String, ByVal PeriodoInicioVigencia As String, ByVal Periodo As String, ByVal NombreArchivo As String, ByVal TipoArchivo As String, ByVal IdEmpresa As Integer, ByVal TipoEnvio As String, ByVal Motivo As String, ByVal Estatus As String, ByVal NoSerieCertificadoSAT As String, ByVal FechaHoraCertificacion As Date, ByVal CadenaOriginalCertificacionDigitalSAT As String, ByVal SelloSAT As String, ByVal IdUsuario As Integer, ByVal NombreArchivoPDF As String, ByVal userState As Object)
            ' Created lazily, once per proxy instance, so repeated async calls share one delegate.
            If (Me.AgregarAcuseOperationCompleted Is Nothing) Then
                Me.AgregarAcuseOperationCompleted = AddressOf Me.OnAgregarAcuseOperationCompleted
            End If
            ' Returns at once. The callback is posted through the async operation captured for
            ' this call, which typically runs it on the caller's synchronization context, such as
            ' a UI thread.
            Me.InvokeAsync("AgregarAcuse", New Object() {TipoAcuse, Folio, FechaHoraAceptacion, FechaHoraRecepcion, RFCContribuyente, PeriodoInicioVigencia, Periodo, NombreArchivo, TipoArchivo, IdEmpresa, TipoEnvio, Motivo, Estatus, NoSerieCertificadoSAT, FechaHoraCertificacion, CadenaOriginalCertificacionDigitalSAT, SelloSAT, IdUsuario, NombreArchivoPDF}, Me.AgregarAcuseOperationCompleted, userState)
        End Sub
        
        Private Sub OnAgregarAcuseOperationCompleted(ByVal arg As Object)
            ' AgregarAcuseCompletedEvent is the hidden delegate field behind the event. It is
            ' Nothing when no handler is attached, and in that case the result, any error and any
            ' cancellation are dropped without notice.
            If (Not (Me.AgregarAcuseCompletedEvent) Is Nothing) Then
                ' InvokeAsync passes InvokeCompletedEventArgs to this callback, which is why the
                ' cast is needed to reach Results, Error, Cancelled and UserState.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AgregarAcuseCompleted(Me, New AgregarAcuseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ModificarAcuse", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ModificarAcuse(ByVal IdAcuse As Integer, ByVal TipoAcuse As String, ByVal Folio As String, ByVal FechaHoraAceptacion As Date, ByVal FechaHoraRecepcion As Date, ByVal RFCContribuyente As String, ByVal PeriodoInicioVigencia As String, ByVal Periodo As String, ByVal NombreArchivo As String, ByVal IdTipoArchivo As Integer, ByVal IdEmpresa As Integer, ByVal TipoEnvio As String, ByVal Motivo As String, ByVal Estatus As String, ByVal NoSerieCertificadoSAT As String, ByVal FechaHoraCertificacion As Date, ByVal CadenaOriginalCertificacionDigitalSAT As String, ByVal SelloSAT As String, ByVal IdUsuario As Integer, ByVal NombreArchivoPDF As String) As Integer
            ' Same shape as AgregarAcuse, but with IdAcuse first and IdTipoArchivo as an Integer
            ' where AgregarAcuse sends TipoArchivo as a String. Moving any argument shifts every
            ' later element.
            Dim results() As Object = Me.Invoke("ModificarAcuse", New Object() {IdAcuse, TipoAcuse, Folio, FechaHoraAceptacion, FechaHoraRecepcion, RFCContribuyente, PeriodoInicioVigencia, Periodo, NombreArchivo, IdTipoArchivo, IdEmpresa, TipoEnvio, Motivo, Estatus, NoSerieCertificadoSAT, FechaHoraCertificacion, CadenaOriginalCertificacionDigitalSAT, SelloSAT, IdUsuario, NombreArchivoPDF})
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ModificarAcuseAsync(ByVal IdAcuse As Integer, ByVal TipoAcuse As String, ByVal Folio As String, ByVal FechaHoraAceptacion As Date, ByVal FechaHoraRecepcion As Date, ByVal RFCContribuyente As String, ByVal PeriodoInicioVigencia As String, ByVal Periodo As String, ByVal NombreArchivo As String, ByVal IdTipoArchivo As Integer, ByVal IdEmpresa As Integer, ByVal TipoEnvio As String, ByVal Motivo As String, ByVal Estatus As String, ByVal NoSerieCertificadoSAT As String, ByVal FechaHoraCertificacion As Date, ByVal CadenaOriginalCertificacionDigitalSAT As String, ByVal SelloSAT As String, ByVal IdUsuario As Integer, ByVal NombreArchivoPDF As String)
            ' Delegates with Nothing as userState.
            Me.ModificarAcuseAsync(IdAcuse, TipoAcuse, Folio, FechaHoraAceptacion, FechaHoraRecepcion, RFCContribuyente, PeriodoInicioVigencia, Periodo, NombreArchivo, IdTipoArchivo, IdEmpresa, TipoEnvio, Motivo, Estatus, NoSerieCertificadoSAT, FechaHoraCertificacion, CadenaOriginalCertificacionDigitalSAT, SelloSAT, IdUsuario, NombreArchivoPDF, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ModificarAcuseAsync(ByVal IdAcuse As Integer, ByVal TipoAcuse As String, ByVal Folio As String, ByVal FechaHoraAceptacion As Date, ByVal FechaHoraRecepcion As Date, ByVal RFCContribuyente As String, ByVal PeriodoInicioVigencia As String, ByVal Periodo As String, ByVal NombreArchivo As String, ByVal IdTipoArchivo As Integer, ByVal IdEmpresa As Integer, ByVal TipoEnvio As String, ByVal Motivo As String, ByVal Estatus As String, ByVal NoSerieCertificadoSAT As String, ByVal FechaHoraCertificacion As Date, ByVal CadenaOriginalCertificacionDigitalSAT As String, ByVal SelloSAT As String, ByVal IdUsuario As Integer, ByVal NombreArchivoPDF As String, ByVal userState As Object)
            ' Lazy, one-time creation of the shared completion delegate, as in AgregarAcuseAsync.
            If (Me.ModificarAcuseOperationCompleted Is Nothing) Then
                Me.ModificarAcuseOperationCompleted = AddressOf Me.OnModificarAcuseOperationCompleted
            End If
            ' Argument order must match the synchronous ModificarAcuse exactly.
            Me.InvokeAsync("ModificarAcuse", New Object() {IdAcuse, TipoAcuse, Folio, FechaHoraAceptacion, FechaHoraRecepcion, RFCContribuyente, PeriodoInicioVigencia, Periodo, NombreArchivo, IdTipoArchivo, IdEmpresa, TipoEnvio, Motivo, Estatus, NoSerieCertificadoSAT, FechaHoraCertificacion, CadenaOriginalCertificacionDigitalSAT, SelloSAT, IdUsuario, NombreArchivoPDF}, Me.ModificarAcuseOperationCompleted, userState)
        End Sub
        
        Private Sub OnModificarAcuseOperationCompleted(ByVal arg As Object)
            ' Skips building event arguments when no handler is attached.
            If (Not (Me.ModificarAcuseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ModificarAcuseCompleted(Me, New ModificarAcuseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/BajaAcuse", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BajaAcuse(ByVal IdUsuario As Integer, ByVal IdAcuse As Integer) As Integer
            ' Only two arguments, with IdUsuario before IdAcuse. This is the reverse of
            ' ModificarAcuse, where IdAcuse comes first and IdUsuario near the end, so swapping
            ' them compiles but sends the wrong values.
            Dim results() As Object = Me.Invoke("BajaAcuse", New Object() {IdUsuario, IdAcuse})
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub BajaAcuseAsync(ByVal IdUsuario As Integer, ByVal IdAcuse As Integer)
            ' Delegates with Nothing as userState.
            Me.BajaAcuseAsync(IdUsuario, IdAcuse, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub BajaAcuseAsync(ByVal IdUsuario As Integer, ByVal IdAcuse As Integer, ByVal userState As Object)
            ' Lazy, one-time creation of the shared completion delegate.
            If (Me.BajaAcuseOperationCompleted Is Nothing) Then
                Me.BajaAcuseOperationCompleted = AddressOf Me.OnBajaAcuseOperationCompleted
            End If
            ' Same two-element order as the synchronous BajaAcuse.
            Me.InvokeAsync("BajaAcuse", New Object() {IdUsuario, IdAcuse}, Me.BajaAcuseOperationCompleted, userState)
        End Sub
        
        Private Sub OnBajaAcuseOperationCompleted(ByVal arg As Object)
            ' As in the other handlers, nothing is raised when no handler is attached.
            If (Not (Me.BajaAcuseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BajaAcuseCompleted(Me, New BajaAcuseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base to abort a pending async call started with the same userState.
            ' The cancelled call's Completed event then reports Cancelled, and reading Result
            ' throws.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats a URL as local when its host is localhost in any letter case and its port is 1024
        ''' or above. Example: localhost on port 8080 gives True; localhost on port 80, or any other
        ''' host on 8080, gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Nothing returns False here, before the Uri constructor is reached.
                Return false
            End If
            ' A relative or malformed string makes this throw UriFormatException, which propagates
            ' out of the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AgregarAcuseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw out values from the completed call; element 0 is the Integer return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the proxy's completion handler, can build
        ''' it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws if the call failed or was cancelled, so Result can only be read after a
                ' successful call. Check Error and Cancelled first to avoid the exception.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ModificarAcuseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw out values; element 0 is ModificarAcuse's Integer return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the proxy's completion handler, can build
        ''' it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws on a failed or cancelled call before the results array is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class BajaAcuseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw out values; element 0 is BajaAcuse's Integer return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the proxy's completion handler, can build
        ''' it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws on a failed or cancelled call; otherwise the cast returns the service's
                ' Integer.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
End Namespace
