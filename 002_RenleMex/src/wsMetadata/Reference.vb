' Calls one remote SOAP operation that updates a status for a given identifier and returns an
' Integer. That operation can be called blocking or asynchronously through the
' SoapHttpClientProtocol base class. The asynchronous path sends through InvokeAsync, and a
' private callback wraps the outcome in typed event arguments before raising the Completed event.
' The address comes from the application settings. The Url and UseDefaultCredentials properties
' share a flag that decides whether credentials turned on automatically for a localhost address
' are dropped when the address changes.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsMetadata
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MetadataSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Metadata
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Private ActualizarEstatusFacturaMetadataOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only after the constructor has turned credentials on automatically for a local
        ''' address. Any direct assignment to UseDefaultCredentials sets it to true.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.RenleMex_wsMetadata_Metadata
            ' A localhost address on port 1024 or above turns default credentials on. The flag is
            ' then cleared so that a later non-local Url can turn them off again.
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
                ' When the old address is local, credentials were set automatically and the new
                ' address is not local, credentials are switched off before the new address is
                ' stored.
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
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event ActualizarEstatusFacturaMetadataCompleted As ActualizarEstatusFacturaMetadataCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ActualizarEstatusFacturaMetadata", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ActualizarEstatusFacturaMetadata(ByVal uuid As String, ByVal estatus As String, ByVal fechaCancelacionStr As String) As Integer
            ' The three string arguments are sent in this order. A fault from the service raises
            ' an exception from Invoke.
            Dim results() As Object = Me.Invoke("ActualizarEstatusFacturaMetadata", New Object() {uuid, estatus, fechaCancelacionStr})
            ' The conversion assumes the response value is numeric. If it is not, the cast throws.
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ActualizarEstatusFacturaMetadataAsync(ByVal uuid As String, ByVal estatus As String, ByVal fechaCancelacionStr As String)
            Me.ActualizarEstatusFacturaMetadataAsync(uuid, estatus, fechaCancelacionStr, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ActualizarEstatusFacturaMetadataAsync(ByVal uuid As String, ByVal estatus As String, ByVal fechaCancelacionStr As String, ByVal userState As Object)
            If (Me.ActualizarEstatusFacturaMetadataOperationCompleted Is Nothing) Then
                Me.ActualizarEstatusFacturaMetadataOperationCompleted = AddressOf Me.OnActualizarEstatusFacturaMetadataOperationCompleted
            End If
            ' The call returns at once. The callback later raises the Completed event with
            ' userState attached.
            Me.InvokeAsync("ActualizarEstatusFacturaMetadata", New Object() {uuid, estatus, fechaCancelacionStr}, Me.ActualizarEstatusFacturaMetadataOperationCompleted, userState)
        End Sub
        
        Private Sub OnActualizarEstatusFacturaMetadataOperationCompleted(ByVal arg As Object)
            ' When no handler is attached, the outcome of the call, including any error, is
            ' silently dropped.
            If (Not (Me.ActualizarEstatusFacturaMetadataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ActualizarEstatusFacturaMetadataCompleted(Me, New ActualizarEstatusFacturaMetadataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed address throws here.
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
    Public Class ActualizarEstatusFacturaMetadataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' This is reached only after RaiseExceptionIfNecessary finds no error and no
                ' cancellation. Reading Result after a failure throws instead.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
End Namespace
