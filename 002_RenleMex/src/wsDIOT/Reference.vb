' Client proxy that calls a SOAP web service's three operations (AgregarDIOT, ModificarDIOT and
' BajaDIOT), each in a blocking form and an event-based asynchronous form. A blocking call passes
' its arguments through Invoke in a fixed order and casts the first returned value to Integer. An
' asynchronous call hands the same arguments to InvokeAsync with a completion delegate that is
' cached per operation. That delegate wraps the framework's completion data in a typed args class
' and raises the matching event, whose Result property rethrows any failure. Url and
' UseDefaultCredentials are shadowed to share one flag, so that default credentials switched on
' for a localhost endpoint are switched off again when the endpoint moves elsewhere.
Namespace wsDIOT
    
    ''' <summary>
    ''' Proxy class bound to the DIOTSoap binding; every public operation goes through the inherited
    ''' SoapHttpClientProtocol Invoke or InvokeAsync, so endpoint, credentials and timeouts are the
    ''' base class settings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DIOTSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class DIOT
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion delegate for AgregarDIOTAsync, created on the first asynchronous call and
        ''' reused by every later one; the next two fields do the same for the other operations.
        ''' </summary>
        Private AgregarDIOTOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ModificarDIOTOperationCompleted As System.Threading.SendOrPostCallback
        
        Private BajaDIOTOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once a caller has set UseDefaultCredentials, or when the endpoint was not local at
        ''' construction; while it is False, the Url setter may turn default credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' The endpoint comes from the application settings, and this assignment already runs
            ' through the shadowed Url setter below.
            Me.Url = My.MySettings.Default.RenleMex_wsDIOT_DIOT
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint the credential setting is treated as fixed, so later Url
                ' changes never clear it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are cleared only when all three conditions hold: the old URL
                ' is local, the credentials were not set by a caller, and the new URL is not
                ' local. For example, starting at localhost on port 8080 and then moving to a
                ' remote host turns UseDefaultCredentials off.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' MyBase is written directly so the explicit flag stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base URL is replaced only after the check, because the check reads the old
                ' value from MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment by a caller, True or False, counts as explicit, and from then on
                ' the Url setter leaves the credentials alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only from OnAgregarDIOTOperationCompleted. Handlers should read Error or
        ''' Cancelled, or read Result, which throws on failure.
        ''' </summary>
        Public Event AgregarDIOTCompleted As AgregarDIOTCompletedEventHandler
        
        Public Event ModificarDIOTCompleted As ModificarDIOTCompletedEventHandler
        
        Public Event BajaDIOTCompleted As BajaDIOTCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AgregarDIOT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AgregarDIOT(ByVal IdUsuario As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal TipoDeclaracion As String, ByVal Periodicidad As String, ByVal Ejercicio As String, ByVal PeriodoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal NumeroOperacion As String, ByVal TipoComplementaria As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String) As Integer
            ' The array order must match the service operation's parameter order, because Invoke
            ' serializes the values by position against this method's parameters. Element 0 is the
            ' operation's Integer return.
            Dim results() As Object = Me.Invoke("AgregarDIOT", New Object() {IdUsuario, RFC, RazonSocial, TipoDeclaracion, Periodicidad, Ejercicio, PeriodoDeclaracion, FechaHoraPresentacion, NumeroOperacion, TipoComplementaria, IdEmpresaReceptora, NombreArchivo})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub AgregarDIOTAsync(ByVal IdUsuario As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal TipoDeclaracion As String, ByVal Periodicidad As String, ByVal Ejercicio As String, ByVal PeriodoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal NumeroOperacion As String, ByVal TipoComplementaria As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String)
            ' Passes Nothing as userState, so the completed event carries no caller token and
            ' CancelAsync can reach this call only with Nothing.
            Me.AgregarDIOTAsync(IdUsuario, RFC, RazonSocial, TipoDeclaracion, Periodicidad, Ejercicio, PeriodoDeclaracion, FechaHoraPresentacion, NumeroOperacion, TipoComplementaria, IdEmpresaReceptora, NombreArchivo, Nothing)
        End Sub
        
        Public Overloads Sub AgregarDIOTAsync(ByVal IdUsuario As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal TipoDeclaracion As String, ByVal Periodicidad As String, ByVal Ejercicio As String, ByVal PeriodoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal NumeroOperacion As String, ByVal TipoComplementaria As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String, ByVal userState As Object)
            ' The delegate is built once and kept in the field, so repeated calls do not create a
            ' new delegate each time.
            If (Me.AgregarDIOTOperationCompleted Is Nothing) Then
                Me.AgregarDIOTOperationCompleted = AddressOf Me.OnAgregarDIOTOperationCompleted
            End If
            ' The userState given here comes back in the event args and is the key that
            ' CancelAsync uses to find this call.
            Me.InvokeAsync("AgregarDIOT", New Object() {IdUsuario, RFC, RazonSocial, TipoDeclaracion, Periodicidad, Ejercicio, PeriodoDeclaracion, FechaHoraPresentacion, NumeroOperacion, TipoComplementaria, IdEmpresaReceptora, NombreArchivo}, Me.AgregarDIOTOperationCompleted, userState)
        End Sub
        
        Private Sub OnAgregarDIOTOperationCompleted(ByVal arg As Object)
            ' AgregarDIOTCompletedEvent is the backing field Visual Basic creates for the event;
            ' when no handler is attached the result is simply dropped.
            If (Not (Me.AgregarDIOTCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are copied unchanged into the typed
                ' args, so a failed call arrives here with Error set rather than as a thrown
                ' exception.
                RaiseEvent AgregarDIOTCompleted(Me, New AgregarDIOTCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ModificarDIOT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ModificarDIOT(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal TipoDeclaracion As String, ByVal Periodicidad As String, ByVal Ejercicio As String, ByVal PeriodoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal NumeroOperacion As String, ByVal TipoComplementaria As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String) As Integer
            ' Same pattern as AgregarDIOT, with IdDocumento in second position; swapping argument
            ' order would send values to the wrong SOAP elements.
            Dim results() As Object = Me.Invoke("ModificarDIOT", New Object() {IdUsuario, IdDocumento, RFC, RazonSocial, TipoDeclaracion, Periodicidad, Ejercicio, PeriodoDeclaracion, FechaHoraPresentacion, NumeroOperacion, TipoComplementaria, IdEmpresaReceptora, NombreArchivo})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub ModificarDIOTAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal TipoDeclaracion As String, ByVal Periodicidad As String, ByVal Ejercicio As String, ByVal PeriodoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal NumeroOperacion As String, ByVal TipoComplementaria As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String)
            Me.ModificarDIOTAsync(IdUsuario, IdDocumento, RFC, RazonSocial, TipoDeclaracion, Periodicidad, Ejercicio, PeriodoDeclaracion, FechaHoraPresentacion, NumeroOperacion, TipoComplementaria, IdEmpresaReceptora, NombreArchivo, Nothing)
        End Sub
        
        Public Overloads Sub ModificarDIOTAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal TipoDeclaracion As String, ByVal Periodicidad As String, ByVal Ejercicio As String, ByVal PeriodoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal NumeroOperacion As String, ByVal TipoComplementaria As String, ByVal IdEmpresaReceptora As Integer, ByVal NombreArchivo As String, ByVal userState As Object)
            If (Me.ModificarDIOTOperationCompleted Is Nothing) Then
                Me.ModificarDIOTOperationCompleted = AddressOf Me.OnModificarDIOTOperationCompleted
            End If
            ' The array mirrors the one in ModificarDIOT and must be kept in step with it.
            Me.InvokeAsync("ModificarDIOT", New Object() {IdUsuario, IdDocumento, RFC, RazonSocial, TipoDeclaracion, Periodicidad, Ejercicio, PeriodoDeclaracion, FechaHoraPresentacion, NumeroOperacion, TipoComplementaria, IdEmpresaReceptora, NombreArchivo}, Me.ModificarDIOTOperationCompleted, userState)
        End Sub
        
        Private Sub OnModificarDIOTOperationCompleted(ByVal arg As Object)
            If (Not (Me.ModificarDIOTCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ModificarDIOTCompleted(Me, New ModificarDIOTCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/BajaDIOT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BajaDIOT(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer) As Integer
            ' Takes only the user and document identifiers; the Integer reply is element 0 as in
            ' the other operations.
            Dim results() As Object = Me.Invoke("BajaDIOT", New Object() {IdUsuario, IdDocumento})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub BajaDIOTAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer)
            Me.BajaDIOTAsync(IdUsuario, IdDocumento, Nothing)
        End Sub
        
        Public Overloads Sub BajaDIOTAsync(ByVal IdUsuario As Integer, ByVal IdDocumento As Integer, ByVal userState As Object)
            If (Me.BajaDIOTOperationCompleted Is Nothing) Then
                Me.BajaDIOTOperationCompleted = AddressOf Me.OnBajaDIOTOperationCompleted
            End If
            ' The same pattern as the other asynchronous calls, with the cached BajaDIOT delegate.
            Me.InvokeAsync("BajaDIOT", New Object() {IdUsuario, IdDocumento}, Me.BajaDIOTOperationCompleted, userState)
        End Sub
        
        Private Sub OnBajaDIOTOperationCompleted(ByVal arg As Object)
            If (Not (Me.BajaDIOTCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BajaDIOTCompleted(Me, New BajaDIOTCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending call started with this userState; its completed event then reports
        ''' Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only when the host is localhost, compared case-insensitively, and the port
        ''' is 1024 or above. For example, localhost on port 80 gives False and on port 8080 gives
        ''' True.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or an empty string returns False before any parsing.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' New Uri throws UriFormatException for a relative or malformed string, so such a Url
            ' value fails here before the base URL changes.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Event data for AgregarDIOTCompleted; it keeps the raw results array that came back from
    ''' InvokeAsync.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AgregarDIOTCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, namely the proxy's completion callback, builds
        ''' these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' AsyncCompletedEventArgs throws InvalidOperationException if the call was
                ' cancelled, or TargetInvocationException wrapping Error if it failed, so element
                ' 0 is read only after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event data for ModificarDIOTCompleted, with the same results handling as
    ''' AgregarDIOTCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ModificarDIOTCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws on cancellation or error before the results array is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event data for BajaDIOTCompleted, built by OnBajaDIOTOperationCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class BajaDIOTCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws on cancellation or error, so Result returns a value only for a call that
                ' completed successfully.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
End Namespace
