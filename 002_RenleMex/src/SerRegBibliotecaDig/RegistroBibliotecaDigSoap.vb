' Declares the SOAP contract that a WCF client uses to call a remote service that registers
' companies, invoice recipients, invoices and their XML documents. Each operation is bound to a
' named SOAP action and serializes its parameters with XmlSerializer instead of the data contract
' serializer. A proxy or channel built on this interface sends the arguments as given and returns
' the reply value. The interface keeps no state, and it needs no call order of its own. Invoice
' line items travel as an array of ConceptoCFDI.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.ServiceModel
Imports System.Xml.Serialization


Namespace SerRegBibliotecaDig
    
    ''' <summary>
    ''' ConfigurationName is the key used to match this contract with an endpoint entry in the
    ''' client configuration, so renaming it breaks that lookup.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="SerRegBibliotecaDig.RegistroBibliotecaDigSoap")>  _
    Public Interface RegistroBibliotecaDigSoap
        
        ''' <summary>
        ''' ReplyAction "*" accepts a reply with any action header. The DataSet reply is handled by
        ''' XmlSerializer as an embedded schema followed by the data.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/DatosEmpresa", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute()>  _
        Function DatosEmpresa(ByVal Lic As String) As System.Data.DataSet
        
        ''' <summary>
        ''' The Integer reply is passed back unchanged, and its meaning is set by the service.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ExisteRFCReceptor", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute()>  _
        Function ExisteRFCReceptor(ByVal IdCliente As Integer, ByVal RFC As String) As Integer
        
        ''' <summary>
        ''' Without IsOneWay this is still request-reply, so the caller waits for the reply and
        ''' receives any fault even though nothing is returned.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AgregarEmpresaReceptora", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute()>  _
        Sub AgregarEmpresaReceptora(ByVal RFC As String, ByVal Nombre As String, ByVal Calle As String, ByVal NoExt As String, ByVal NoInt As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Refer As String, ByVal Mpio As String, ByVal Estado As String, ByVal Pais As String, ByVal CP As String, ByVal idCliente As Integer)
        
        ''' <summary>
        ''' Like the other Sub operations, this one blocks until the service replies, and server
        ''' faults reach the caller as exceptions.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/VerificaRFCEmisor", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute()>  _
        Sub VerificaRFCEmisor(ByVal RFC As String, ByVal Nombre As String, ByVal Calle As String, ByVal NoExt As String, ByVal NoInt As String, ByVal Colonia As String, ByVal Localidad As String, ByVal Refer As String, ByVal Mpio As String, ByVal Estado As String, ByVal Pais As String, ByVal CP As String)
        
        ''' <summary>
        ''' With XmlSerializerFormat, parameter names become element names in the request, so
        ''' renaming or reordering a parameter changes the message the service receives.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AgregarFactura", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute()>  _
        Sub AgregarFactura(ByVal Folio As String, ByVal IdCliente As Integer, ByVal FechaHora As String, ByVal SubTotal As Double, ByVal Total As Double, ByVal NoAprobacion As Integer, ByVal AnoAprobacion As Integer, ByVal NoCertificado As String, ByVal RfcEmisor As String, ByVal IdEmpresaReceptora As Integer, ByVal Xml As String, ByVal Pdf As String, ByVal IdTipoFactura As Integer, ByVal IdCentroDeCostos As Integer, ByVal Serie As String)
        
        ''' <summary>
        ''' lstConceptos is serialized as a repeated sequence of ConceptoCFDI elements in the
        ''' request, and the Integer reply is returned as sent by the service.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AgregarFacturaConImpuestos", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute()>  _
        Function AgregarFacturaConImpuestos(ByVal Folio As String, ByVal IdCliente As Integer, ByVal FechaHora As String, ByVal SubTotal As Double, ByVal Total As Double, ByVal NoAprobacion As Integer, ByVal AnoAprobacion As Integer, ByVal NoCertificado As String, ByVal RfcEmisor As String, ByVal IdEmpresaReceptora As Integer, ByVal Xml As String, ByVal Pdf As String, ByVal IdTipoFactura As Integer, ByVal IdCentroDeCostos As Integer, ByVal Serie As String, ByVal iva As Double, ByVal retencionIVA As Double, ByVal retencionISR As Double, ByVal moneda As String, ByVal uuid As String, ByVal totalImpuestosRetenidos As Double, ByVal totalImpuestosTrasladados As Double, ByVal lstConceptos() As ConceptoCFDI, ByVal metodoPago As String, ByVal cuentaPago As String, ByVal regimen As String, ByVal tipoComprobante As String) As Integer
        
        ''' <summary>
        ''' DoctoXML is a String, so the XML document is sent as escaped text inside the message,
        ''' not as nested XML elements.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AgregarDocumentoXML", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute()>  _
        Function AgregarDocumentoXML(ByVal IdFactura As Integer, ByVal Version As String, ByVal DoctoXML As String) As Integer
        
    End Interface
    
End Namespace
