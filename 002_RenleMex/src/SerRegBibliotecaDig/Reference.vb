' Declares the XML-serialized line-item type ConceptoCFDI and the client proxy
' RegistroBibliotecaDigSoapClient for the RegistroBibliotecaDig SOAP service. The proxy implements
' the service contract interface, and each of its methods passes its arguments unchanged to
' ClientBase's Channel and returns whatever the service answers. It does no caching, no retries
' and no error handling, so faults and timeouts reach the caller as exceptions. ConceptoCFDI is
' the only complex argument: an array of it travels in AgregarFacturaConImpuestos. Every setter on
' ConceptoCFDI stores the value and then raises PropertyChanged, so bound controls see each
' change.
Option Strict On
Option Explicit On


Namespace SerRegBibliotecaDig
    
    ''' <summary>
    ''' One concept line of a CFDI invoice, sent to the service inside the lstConceptos array.
    ''' XmlType puts its elements in the service's XML namespace, and Serializable lets it be copied
    ''' by binary serialization as well.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class ConceptoCFDI
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Backing fields hold the values. They are written only through the matching property
        ''' setters, which is what keeps PropertyChanged in step with the stored values.
        ''' </summary>
        Private idFacturaField As Integer
        
        Private cantidadField As Double
        
        Private unidadField As String
        
        Private noIdentidicacionField As String
        
        Private descripcionField As String
        
        Private valorUnitarioField As Double
        
        Private importeField As Double
        
        ''' <summary>
        ''' The Order values 0 to 6 fix the sequence of the elements in the serialized XML.
        ''' Reordering or renumbering them changes the message the service receives.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property IdFactura() As Integer
            Get
                Return Me.idFacturaField
            End Get
            Set
                Me.idFacturaField = value
                ' The event is raised after the field is written, so a handler that reads
                ' IdFactura already sees the new value. It is also raised when the same value is
                ' assigned again.
                Me.RaisePropertyChanged("IdFactura")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Cantidad() As Double
            Get
                Return Me.cantidadField
            End Get
            Set
                Me.cantidadField = value
                Me.RaisePropertyChanged("Cantidad")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property Unidad() As String
            Get
                Return Me.unidadField
            End Get
            Set
                Me.unidadField = value
                Me.RaisePropertyChanged("Unidad")
            End Set
        End Property
        
        ''' <summary>
        ''' No ElementName is given, so the XML element is named after the property as spelled.
        ''' Renaming the property would rename the element on the wire.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property NoIdentidicacion() As String
            Get
                Return Me.noIdentidicacionField
            End Get
            Set
                Me.noIdentidicacionField = value
                Me.RaisePropertyChanged("NoIdentidicacion")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property Descripcion() As String
            Get
                Return Me.descripcionField
            End Get
            Set
                Me.descripcionField = value
                Me.RaisePropertyChanged("Descripcion")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property ValorUnitario() As Double
            Get
                Return Me.valorUnitarioField
            End Get
            Set
                Me.valorUnitarioField = value
                Me.RaisePropertyChanged("ValorUnitario")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property Importe() As Double
            Get
                Return Me.importeField
            End Get
            Set
                Me.importeField = value
                Me.RaisePropertyChanged("Importe")
            End Set
        End Property
        
        ''' <summary>
        ''' VB creates a hidden PropertyChangedEvent delegate field for this event, and
        ''' RaisePropertyChanged reads that field directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The delegate is copied to a local first. If another thread removes the last handler
            ' between the Nothing check and the call, the call still uses the copy and does not
            ' fail on Nothing.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' Each instance owns one channel to the service. Callers such as ServicioPooleador create one
    ''' instance and reuse it for every call.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class RegistroBibliotecaDigSoapClient
        Inherits System.ServiceModel.ClientBase(Of RenleMex.SerRegBibliotecaDig.RegistroBibliotecaDigSoap)
        Implements RenleMex.SerRegBibliotecaDig.RegistroBibliotecaDigSoap
        
        ''' <summary>
        ''' Takes the binding and the address from the endpoint configured for this contract in the
        ''' application's configuration file.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client from an explicit binding and address, without reading any endpoint
        ''' configuration.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Returns a DataSet built by the service from the license string. ServicioPooleador takes
        ''' the first column of the first row of its "Licencia" table as the client id.
        ''' </summary>
        Public Function DatosEmpresa(ByVal Lic As String) As System.Data.DataSet Implements RenleMex.SerRegBibliotecaDig.RegistroBibliotecaDigSoap.DatosEmpresa
            Return MyBase.Channel.DatosEmpresa(Lic)
        End Function
        
        ''' <summary>
        ''' Only forwards IdCliente and RFC. How the returned Integer is to be read is decided by
        ''' the service.
        ''' </summary>
        Public Function ExisteRFCReceptor(ByVal IdCliente As Integer, ByVal RFC As String) As Integer Implements RenleMex.SerRegBibliotecaDig.RegistroBibliotecaDigSoap.ExisteRFCReceptor
            Return MyBase.Channel.ExisteRFCReceptor(IdCliente, RFC)
        End Function
        
        ''' <summary>
        ''' A one-way-looking Sub: nothing comes back except a fault, so the caller learns of
        ''' failure only through an exception.
        ''' </summary>
        Public Sub AgregarEmpresaReceptora(ByVal RFC As String, ByVal Nombre As String, ByVal Calle As String, ByVal NoExt As String, ByVal NoInt As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Refer As String, ByVal Mpio As String, ByVal Estado As String, ByVal Pais As String, ByVal CP As String, ByVal idCliente As Integer) Implements RenleMex.SerRegBibliotecaDig.RegistroBibliotecaDigSoap.AgregarEmpresaReceptora
            MyBase.Channel.AgregarEmpresaReceptora(RFC, Nombre, Calle, NoExt, NoInt, Colonia, Localidad, Refer, Mpio, Estado, Pais, CP, idCliente)
        End Sub
        
        Public Sub VerificaRFCEmisor(ByVal RFC As String, ByVal Nombre As String, ByVal Calle As String, ByVal NoExt As String, ByVal NoInt As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Refer As String, ByVal Mpio As String, ByVal Estado As String, ByVal Pais As String, ByVal CP As String) Implements RenleMex.SerRegBibliotecaDig.RegistroBibliotecaDigSoap.VerificaRFCEmisor
            MyBase.Channel.VerificaRFCEmisor(RFC, Nombre, Calle, NoExt, NoInt, Colonia, Localidad, Refer, Mpio, Estado, Pais, CP)
        End Sub
        
        ''' <summary>
        ''' FechaHora travels as a string, and Xml and Pdf are passed as strings. Any formatting or
        ''' encoding of these values has to be done by the caller.
        ''' </summary>
        Public Sub AgregarFactura(ByVal Folio As String, ByVal IdCliente As Integer, ByVal FechaHora As String, ByVal SubTotal As Double, ByVal Total As Double, ByVal NoAprobacion As Integer, ByVal AnoAprobacion As Integer, ByVal NoCertificado As String, ByVal RfcEmisor As String, ByVal IdEmpresaReceptora As Integer, ByVal Xml As String, ByVal Pdf As String, ByVal IdTipoFactura As Integer, ByVal IdCentroDeCostos As Integer, ByVal Serie As String) Implements RenleMex.SerRegBibliotecaDig.RegistroBibliotecaDigSoap.AgregarFactura
            MyBase.Channel.AgregarFactura(Folio, IdCliente, FechaHora, SubTotal, Total, NoAprobacion, AnoAprobacion, NoCertificado, RfcEmisor, IdEmpresaReceptora, Xml, Pdf, IdTipoFactura, IdCentroDeCostos, Serie)
        End Sub
        
        ''' <summary>
        ''' Extends AgregarFactura with tax totals, currency, uuid, payment data and the concept
        ''' lines. It returns an Integer from the service, which the caller can pass on as IdFactura
        ''' to AgregarDocumentoXML.
        ''' </summary>
        Public Function AgregarFacturaConImpuestos(ByVal Folio As String, ByVal IdCliente As Integer, ByVal FechaHora As String, ByVal SubTotal As Double, ByVal Total As Double, ByVal NoAprobacion As Integer, ByVal AnoAprobacion As Integer, ByVal NoCertificado As String, ByVal RfcEmisor As String, ByVal IdEmpresaReceptora As Integer, ByVal Xml As String, ByVal Pdf As String, ByVal IdTipoFactura As Integer, ByVal IdCentroDeCostos As Integer, ByVal Serie As String, ByVal iva As Double, ByVal retencionIVA As Double, ByVal retencionISR As Double, ByVal moneda As String, ByVal uuid As String, ByVal totalImpuestosRetenidos As Double, ByVal totalImpuestosTrasladados As Double, ByVal lstConceptos() As RenleMex.SerRegBibliotecaDig.ConceptoCFDI, ByVal metodoPago As String, ByVal cuentaPago As String, ByVal regimen As String, ByVal tipoComprobante As String) As Integer Implements RenleMex.SerRegBibliotecaDig.RegistroBibliotecaDigSoap.AgregarFacturaConImpuestos
            Return MyBase.Channel.AgregarFacturaConImpuestos(Folio, IdCliente, FechaHora, SubTotal, Total, NoAprobacion, AnoAprobacion, NoCertificado, RfcEmisor, IdEmpresaReceptora, Xml, Pdf, IdTipoFactura, IdCentroDeCostos, Serie, iva, retencionIVA, retencionISR, moneda, uuid, totalImpuestosRetenidos, totalImpuestosTrasladados, lstConceptos, metodoPago, cuentaPago, regimen, tipoComprobante)
        End Function
        
        ''' <summary>
        ''' Attaches an XML document with a version string to an invoice id and returns the
        ''' service's Integer result.
        ''' </summary>
        Public Function AgregarDocumentoXML(ByVal IdFactura As Integer, ByVal Version As String, ByVal DoctoXML As String) As Integer Implements RenleMex.SerRegBibliotecaDig.RegistroBibliotecaDigSoap.AgregarDocumentoXML
            Return MyBase.Channel.AgregarDocumentoXML(IdFactura, Version, DoctoXML)
        End Function
    End Class
End Namespace
