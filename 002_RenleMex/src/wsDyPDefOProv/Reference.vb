' Calls three remote SOAP operations that add, modify and delete a record, using the
' SoapHttpClientProtocol base class to build and send each request. Each operation has a blocking
' call plus two asynchronous overloads that reach the service through InvokeAsync. A per-operation
' callback turns the outcome into a typed event argument and raises the matching Completed event.
' The service address comes from the application settings, and the Url and UseDefaultCredentials
' properties share one flag. That flag decides whether credentials that were switched on
' automatically for a localhost address are switched off again when the address moves elsewhere.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsDyPDefOProv
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DyPDefOProvSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class DyPDefOProv
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first asynchronous call of its operation and reused after that, so every
        ''' call of that operation hands InvokeAsync the same delegate.
        ''' </summary>
        Private AgregarDefinitivoYProvisionalOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ModificarDefinitivoYProvisionalOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EliminarDefinitivoYProvisionalOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once a caller has set UseDefaultCredentials or the first address was not local.
        ''' While it is false, credentials that were turned on automatically may be turned off again
        ''' by the Url setter.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigning through the shadowed Url property runs its setter. The base address is
            ' still empty at this point, so the setter leaves credentials alone.
            Me.Url = My.MySettings.Default.RenleMex_wsDyPDefOProv_DyPDefOProv
            ' For a localhost address on a port of 1024 or above, default credentials are turned
            ' on. The flag is then reset to false, because the property setter has just set it to
            ' true, and this marks the choice as automatic.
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
                ' Credentials are turned off only when all three conditions hold. For example, if
                ' the old address is localhost:8080 with automatic credentials and the new address
                ' is a remote port 80 address, they are turned off. Once a caller has set
                ' UseDefaultCredentials, they are kept.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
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
                MyBase.UseDefaultCredentials = value
                ' Any direct assignment marks the choice as explicit, so later changes to Url
                ' never override it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event AgregarDefinitivoYProvisionalCompleted As AgregarDefinitivoYProvisionalCompletedEventHandler
        
        '''<remarks/>
        Public Event ModificarDefinitivoYProvisionalCompleted As ModificarDefinitivoYProvisionalCompletedEventHandler
        
        '''<remarks/>
        Public Event EliminarDefinitivoYProvisionalCompleted As EliminarDefinitivoYProvisionalCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AgregarDefinitivoYProvisional", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AgregarDefinitivoYProvisional(ByVal RFC As String, ByVal RazonSocial As String, ByVal IdEmpresa As Integer, ByVal Ejercicio As String, ByVal Periodicidad As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal, ByVal Vigencia As Date, ByVal listaConceptos() As String, ByVal nombreArchivo As String) As Object
            ' The array must list the arguments in the same order as the method's parameters,
            ' because Invoke pairs them by position with the SOAP message parts. A failed call
            ' surfaces as an exception thrown from Invoke.
            Dim results() As Object = Me.Invoke("AgregarDefinitivoYProvisional", New Object() {RFC, RazonSocial, IdEmpresa, Ejercicio, Periodicidad, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar, Vigencia, listaConceptos, nombreArchivo})
            ' The first result holds the response value. Its type is left as Object, so callers
            ' must cast it themselves.
            Return CType(results(0),Object)
        End Function
        
        '''<remarks/>
        Public Overloads Sub AgregarDefinitivoYProvisionalAsync(ByVal RFC As String, ByVal RazonSocial As String, ByVal IdEmpresa As Integer, ByVal Ejercicio As String, ByVal Periodicidad As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal, ByVal Vigencia As Date, ByVal listaConceptos() As String, ByVal nombreArchivo As String)
            ' Passing Nothing as userState makes this the operation with no caller state. That
            ' same Nothing value is what CancelAsync(Nothing) targets.
            Me.AgregarDefinitivoYProvisionalAsync(RFC, RazonSocial, IdEmpresa, Ejercicio, Periodicidad, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar, Vigencia, listaConceptos, nombreArchivo, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub AgregarDefinitivoYProvisionalAsync(ByVal RFC As String, ByVal RazonSocial As String, ByVal IdEmpresa As Integer, ByVal Ejercicio As String, ByVal Periodicidad As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal, ByVal Vigencia As Date, ByVal listaConceptos() As String, ByVal nombreArchivo As String, ByVal userState As Object)
            ' Lazy creation here means no callback delegate is allocated until the operation is
            ' first used asynchronously.
            If (Me.AgregarDefinitivoYProvisionalOperationCompleted Is Nothing) Then
                Me.AgregarDefinitivoYProvisionalOperationCompleted = AddressOf Me.OnAgregarDefinitivoYProvisionalOperationCompleted
            End If
            ' The call returns at once. The result later arrives through the callback, together
            ' with userState, which is also the key that CancelAsync accepts.
            Me.InvokeAsync("AgregarDefinitivoYProvisional", New Object() {RFC, RazonSocial, IdEmpresa, Ejercicio, Periodicidad, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar, Vigencia, listaConceptos, nombreArchivo}, Me.AgregarDefinitivoYProvisionalOperationCompleted, userState)
        End Sub
        
        Private Sub OnAgregarDefinitivoYProvisionalOperationCompleted(ByVal arg As Object)
            ' The implicit event backing field is Nothing when nobody has subscribed. In that case
            ' the result, any error and the cancel flag are discarded with no notice.
            If (Not (Me.AgregarDefinitivoYProvisionalCompletedEvent) Is Nothing) Then
                ' The base class passes InvokeCompletedEventArgs as the Object argument, so this
                ' cast relies on that contract.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AgregarDefinitivoYProvisionalCompleted(Me, New AgregarDefinitivoYProvisionalCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ModificarDefinitivoYProvisional", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ModificarDefinitivoYProvisional(ByVal idDefYProv As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Ejercicio As Integer, ByVal Periodicidad As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal, ByVal Vigencia As Date) As Object
            ' Unlike the add operation, this one takes the record id first and sends Ejercicio as
            ' an Integer rather than a String. The array order must still match the parameter
            ' order exactly.
            Dim results() As Object = Me.Invoke("ModificarDefinitivoYProvisional", New Object() {idDefYProv, RFC, RazonSocial, Ejercicio, Periodicidad, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar, Vigencia})
            Return CType(results(0),Object)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ModificarDefinitivoYProvisionalAsync(ByVal idDefYProv As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Ejercicio As Integer, ByVal Periodicidad As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal, ByVal Vigencia As Date)
            Me.ModificarDefinitivoYProvisionalAsync(idDefYProv, RFC, RazonSocial, Ejercicio, Periodicidad, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar, Vigencia, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ModificarDefinitivoYProvisionalAsync(ByVal idDefYProv As Integer, ByVal RFC As String, ByVal RazonSocial As String, ByVal Ejercicio As Integer, ByVal Periodicidad As String, ByVal TipoComplementaria As String, ByVal Periodo As String, ByVal NumeroOperacion As String, ByVal TipoDeclaracion As String, ByVal FechaHoraPresentacion As Date, ByVal VencimientoObligacion As Date, ByVal LineaCaptura As String, ByVal ImportePagar As Decimal, ByVal Vigencia As Date, ByVal userState As Object)
            If (Me.ModificarDefinitivoYProvisionalOperationCompleted Is Nothing) Then
                Me.ModificarDefinitivoYProvisionalOperationCompleted = AddressOf Me.OnModificarDefinitivoYProvisionalOperationCompleted
            End If
            Me.InvokeAsync("ModificarDefinitivoYProvisional", New Object() {idDefYProv, RFC, RazonSocial, Ejercicio, Periodicidad, TipoComplementaria, Periodo, NumeroOperacion, TipoDeclaracion, FechaHoraPresentacion, VencimientoObligacion, LineaCaptura, ImportePagar, Vigencia}, Me.ModificarDefinitivoYProvisionalOperationCompleted, userState)
        End Sub
        
        Private Sub OnModificarDefinitivoYProvisionalOperationCompleted(ByVal arg As Object)
            If (Not (Me.ModificarDefinitivoYProvisionalCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ModificarDefinitivoYProvisionalCompleted(Me, New ModificarDefinitivoYProvisionalCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EliminarDefinitivoYProvisional", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EliminarDefinitivoYProvisional(ByVal idDefYProv As Integer) As Object
            ' Only the record id is sent, and the reply value comes back untyped in the first
            ' result.
            Dim results() As Object = Me.Invoke("EliminarDefinitivoYProvisional", New Object() {idDefYProv})
            Return CType(results(0),Object)
        End Function
        
        '''<remarks/>
        Public Overloads Sub EliminarDefinitivoYProvisionalAsync(ByVal idDefYProv As Integer)
            ' Forwards with Nothing as userState. A cancel request for this call must therefore
            ' pass Nothing as well.
            Me.EliminarDefinitivoYProvisionalAsync(idDefYProv, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub EliminarDefinitivoYProvisionalAsync(ByVal idDefYProv As Integer, ByVal userState As Object)
            If (Me.EliminarDefinitivoYProvisionalOperationCompleted Is Nothing) Then
                Me.EliminarDefinitivoYProvisionalOperationCompleted = AddressOf Me.OnEliminarDefinitivoYProvisionalOperationCompleted
            End If
            ' The eliminate callback is wired in the same way as the other two operations, so the
            ' Completed event fires only if a handler is attached.
            Me.InvokeAsync("EliminarDefinitivoYProvisional", New Object() {idDefYProv}, Me.EliminarDefinitivoYProvisionalOperationCompleted, userState)
        End Sub
        
        Private Sub OnEliminarDefinitivoYProvisionalOperationCompleted(ByVal arg As Object)
            If (Not (Me.EliminarDefinitivoYProvisionalCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EliminarDefinitivoYProvisionalCompleted(Me, New EliminarDefinitivoYProvisionalCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending asynchronous call whose userState matches this argument. Its
            ' Completed event then reports Cancelled set to True.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A missing or empty address is treated as not local, so the constructor then
                ' marks credentials as explicitly set.
                Return false
            End If
            ' A relative or malformed address makes the Uri constructor throw a
            ' UriFormatException, and that exception also escapes from the constructor and from
            ' the Url setter.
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
    Public Class AgregarDefinitivoYProvisionalCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw response array exactly as the callback delivered it. Result reads only its
        ''' first element.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                ' Throws instead of returning a value: an InvalidOperationException if the call
                ' was cancelled, or a TargetInvocationException that wraps the call's error. A
                ' handler should check Error and Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ModificarDefinitivoYProvisionalCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EliminarDefinitivoYProvisionalCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
End Namespace
