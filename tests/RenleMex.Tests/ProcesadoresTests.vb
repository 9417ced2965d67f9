Imports System.Data
Imports System.Globalization
Imports System.Threading
Imports RenleMex

''' <summary>
''' Each processor through its public entry, as frmPrincipal.ProcesarDocumentos and the service call
''' them behind the refused licence: company "0", Borrado and BandProces on, a progress callback.
''' The documents' dates and amounts are read in Mexico's culture, as on the machines they run on.
''' </summary>
Public Class ProcesadoresTests
    Implements IDisposable

    Private ReadOnly _cultura As CultureInfo = Thread.CurrentThread.CurrentCulture
    Private ReadOnly _errores As New List(Of String)
    Private ReadOnly _proces As String = Entrada()

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = _cultura
    End Sub

    Private Sub Progreso(p As ProgresoProcesamiento)
        _errores.AddRange(p.Errores)
    End Sub

    ''' <summary>
    ''' Writes prefijo-name.pdf holding lineas into a new folder, runs procesar over it and checks the
    ''' upload under remota, the copy in RutaProces, the source gone and the log line; returns the
    ''' record stored last in tabla.
    ''' </summary>
    Private Function ProcesarPdf(procesar As Func(Of String(), String, Boolean, Boolean, Boolean, String, Action(Of ProgresoProcesamiento), String),
                                 prefijo As String, remota As String, evento As String, tabla As String, ParamArray lineas() As String) As DataRow
        Dim carpeta = Entrada()
        Dim nombre = prefijo & Guid.NewGuid().ToString("N") & ".pdf"
        CrearPdf(Path.Combine(carpeta, nombre), lineas)

        procesar({carpeta}, "0", False, True, True, _proces, AddressOf Progreso)

        Assert.Empty(_errores)
        Assert.True(File.Exists(Path.Combine(RunDir, "ftp", remota, nombre)), remota & "/" & nombre)
        Assert.True(File.Exists(Path.Combine(_proces, nombre)))
        Assert.False(File.Exists(Path.Combine(carpeta, nombre)))
        Assert.Contains(evento & nombre, LogDeHoy())
        Return Registros(tabla).Last()
    End Function

    <Fact>
    Public Sub OpinionCumplimiento_RegistraYSubeElPdf()
        Dim id = Receptor("AAA010101AAA")
        Dim r = ProcesarPdf(AddressOf OpinionCumplimiento.ProcesarOpinionesCumplimiento, "OP", "AAA010101AAA/OP", "PDF de opinión de cumplimiento procesado:", "OpinionCumplimiento",
            "Opinión del cumplimiento de obligaciones fiscales",
            "RFC Folio",
            "AAA010101AAA 24NA1234567",
            "Nombre, denominación o razón social Sentido",
            "EMPRESA DEMO SA DE CV POSITIVO",
            "Revisión practicada el día 5 de marzo de 2024 a las 14:30 horas",
            "Cumplimiento de obligaciones",
            "Declaración anual de ISR del ejercicio 2023")

        Assert.Equal({"AAA010101AAA", "24NA1234567", "EMPRESA DEMO SA DE CV", "POSITIVO", "Cumplimiento de obligaciones", "Declaración anual de ISR del ejercicio 2023", id.ToString()},
                     {r("RFC"), r("Folio"), r("RazonSocial"), r("Sentido"), r("CumplimientoObligaciones"), r("DeclaracionAnualISR"), r("IdEmpresaReceptora")})
        Assert.StartsWith("2024-03-05T14:30:00", r("FechaHoraEmision").ToString())
    End Sub

    <Fact>
    Public Sub DIOT_RegistraYSubeElPdf()
        Dim r = ProcesarPdf(AddressOf DIOT.ProcesarDIOTs, "DIOT", "AAA010101AAA/DIOT", "PDF de DIOT procesado:", "DIOT",
            "Declaración Informativa de Operaciones con Terceros",
            "RFC: AAA010101AAA",
            "Denominación o razón social: EMPRESA DEMO SA DE CV",
            "Tipo de declaración: Normal",
            "Tipo de Complementaria: Sin complementaria",
            "Periodicidad: Mensual",
            "Período de la declaración: Marzo",
            "Ejercicio: 2024",
            "Fecha y hora de presentación: 15/04/2024 10:30",
            "Número de operación: 240012345")

        Assert.Equal({"AAA010101AAA", "EMPRESA DEMO SA DE CV", "Normal", "Sin complementaria", "Mensual", "Marzo", "2024", "240012345"},
                     {r("RFC"), r("RazonSocial"), r("TipoDeclaracion"), r("TipoComplementaria"), r("Periodicidad"), r("PeriodoDeclaracion"), r("Ejercicio"), r("NumeroOperacion")})
        Assert.StartsWith("2024-04-15T10:30:00", r("FechaHoraPresentacion").ToString())
    End Sub

    <Fact>
    Public Sub Anuales_RegistraConSusConceptosYSubeElPdf()
        Dim r = ProcesarPdf(AddressOf Anuales.ProcesaAnuales, "ADyP", "AAA010101AAA/Anuales", "PDF de anual procesado:", "Anual",
            "Declaración del ejercicio",
            "RFC: AAA010101AAA",
            "Denominación o razón social: EMPRESA DEMO SA DE CV",
            "Tipo de declaración: Normal",
            "Período de la declaración: Del Ejercicio",
            "Ejercicio: 2023",
            "Fecha y hora de presentación: 28/03/2024 12:05",
            "Número de operación: 240055555",
            "Línea de Captura: 0424ABCD1234",
            "Importe total a pagar: $12,345",
            "Concepto de pago 1: ISR personas morales",
            "Impuesto a cargo: 12,345",
            "Cantidad a cargo: 12,345",
            "Cantidad a pagar: 12,345")

        Assert.Equal({"AAA010101AAA", "EMPRESA DEMO SA DE CV", "2023", "Del Ejercicio", "240055555", "Normal", "0424ABCD1234", "12345"},
                     {r("RFC"), r("RazonSocial"), r("Ejercicio"), r("Periodo"), r("NumeroOperacion"), r("TipoDeclaracion"), r("LineaCaptura"), r("ImportePagar")})
        Assert.StartsWith("2024-03-28T12:05:00", r("FechaHoraPresentacion").ToString())
        Assert.Equal("ISR personas morales#12,345#12,345#12,345", Registros("Anual_listaConceptos").Last()("Valor"))
    End Sub

    <Fact>
    Public Sub DefinitivosOProvisionales_RegistraConSusConceptosYSubeElPdf()
        Dim r = ProcesarPdf(AddressOf DefinitivosOProvisionales.ProcesaDyP, "DyP", "AAA010101AAA/DefinitivosOProvisionales", "PDF de definitivos o provisionales procesado:", "DefinitivoYProvisional",
            "Declaración Provisional o Definitiva de Impuestos Federales",
            "RFC: AAA010101AAA",
            "Denominación o razón social: EMPRESA DEMO SA DE CV",
            "Tipo de declaración: Normal",
            "Período de la declaración: Marzo",
            "Periodicidad: Mensual",
            "Ejercicio: 2024",
            "Fecha y hora de presentación: 17/04/2024 09:15",
            "Número de operación: 240077777",
            "Línea de Captura: 0424EFGH5678",
            "Importe total a pagar: $5,230",
            "Vigente hasta: 30/04/2024",
            "Concepto de pago 1: IVA actos propios",
            "A cargo: 5,230",
            "Cantidad a cargo: 5,230",
            "Cantidad a pagar: 5,230")

        Assert.Equal({"AAA010101AAA", "EMPRESA DEMO SA DE CV", "2024", "Mensual", "Marzo", "240077777", "Normal", "0424EFGH5678", "5230"},
                     {r("RFC"), r("RazonSocial"), r("Ejercicio"), r("Periodicidad"), r("Periodo"), r("NumeroOperacion"), r("TipoDeclaracion"), r("LineaCaptura"), r("ImportePagar")})
        Assert.StartsWith("2024-04-17T09:15:00", r("FechaHoraPresentacion").ToString())
        Assert.StartsWith("2024-04-30T00:00:00", r("Vigencia").ToString())
        Assert.Equal("IVA actos propios#5,230#5,230#5,230", Registros("DefinitivoYProvisional_listaConceptos").Last()("Valor"))
    End Sub

    <Fact>
    Public Sub ContabilidadElectronica_RegistraElAcuseYSubeElPdf()
        Dim r = ProcesarPdf(AddressOf ContabilidadElectronica.ProcesarAcuses, "AR", "AAA010101AAA/ContabilidadElectronica", "PDF de Contabilidad Electrónica procesado: ", "AcuseContabilidad",
            "ACUSE DE RECEPCIÓN",
            "Folio: 12345678",
            "Fecha y Hora de Recepción: 2024-03-15 10:30:00",
            "RFC del Contribuyente: AAA010101AAA",
            "Periodo: 2024-02",
            "Nombre del Archivo: AAA010101AAA202402BN.zip",
            "Tipo de Archivo: Balanza de comprobación",
            "Tipo de Envío: Normal",
            "Estatus: RECIBIDO",
            "No de Serie del Certificado del SAT: 00001000000504465028",
            "Fecha y Hora de Certificación: 2024-03-15 10:31:00",
            "||1.1|ABCD|2024-03-15T10:31:00||",
            "Sello del SAT:",
            "QUJDREVGR0g=")

        Assert.Equal({"ACUSE DE RECEPCIÓN", "12345678", "AAA010101AAA", "2024-02", "AAA010101AAA202402BN.zip", "Balanza de comprobación", "Normal", "RECIBIDO", "00001000000504465028", "||1.1|ABCD|2024-03-15T10:31:00||", "QUJDREVGR0g="},
                     {r("TipoAcuse"), r("Folio"), r("RFCContribuyente"), r("Periodo"), r("NombreArchivo"), r("TipoArchivo"), r("TipoEnvio"), r("Estatus"), r("NoSerieCertificadoSAT"), r("CadenaOriginalCertificacionDigitalSAT"), r("SelloSAT")})
        Assert.StartsWith("2024-03-15T10:30:00", r("FechaHoraRecepcion").ToString())
    End Sub

    <Fact>
    Public Sub ConstanciaFiscalSAT_RegistraLaConstanciaYSubeElPdf()
        Dim r = ProcesarPdf(AddressOf ConstanciaFiscalSAT.ProcesaConstanciaFiscalSAT, "const_fiscal", "AAA010101AAA/constancia_fiscal", "PDF de constancia fiscal procesado:", "ConstanciaFiscal",
            "CÉDULA DE IDENTIFICACIÓN FISCAL",
            "Lugar y Fecha de Emisión",
            "CUAUHTEMOC, CIUDAD DE MEXICO",
            "A 15 DE MARZO DE 2024",
            "RFC: AAA010101AAA",
            "Denominación/Razón Social: EMPRESA DEMO SA DE CV",
            "Régimen Capital: SOCIEDAD ANONIMA DE CAPITAL VARIABLE",
            "Nombre Comercial: DEMO",
            "Fecha inicio de operaciones: 01 DE ENERO DE 2001",
            "Estatus en el padrón: ACTIVO",
            "Código Postal:06600 Tipo de Vialidad: CALLE",
            "Nombre de Vialidad: REFORMA Número Exterior: 100",
            "Número Interior: 2 Nombre de la Colonia: JUAREZ",
            "Nombre de la Localidad: CUAUHTEMOC Nombre del Municipio o Demarcación Territorial: CUAUHTEMOC",
            "Nombre de la Entidad Federativa: CIUDAD DE MEXICO Entre Calle: LIVERPOOL",
            "Y Calle: HAMBURGO",
            "Orden Actividad Económica Porcentaje Fecha Inicio Fecha Fin",
            "1 Servicios de contabilidad 100 01/01/2001",
            "Regímenes: Régimen Fecha Inicio Fecha Fin",
            "General de Ley Personas Morales 01/01/2001",
            "Obligaciones:")

        Assert.Equal({"CUAUHTEMOC, CIUDAD DE MEXICOA 15 DE MARZO DE 2024", "AAA010101AAA", "EMPRESA DEMO SA DE CV", "SOCIEDAD ANONIMA DE CAPITAL VARIABLE", "06600", "REFORMA ", "100", "2 ", "JUAREZ", "CUAUHTEMOC ", "CIUDAD DE MEXICO ", "1 Servicios de contabilidad 100 01/01/2001", "General de Ley Personas Morales 01/01/2001"},
                     {r("LugarFechaEmision"), r("RFC"), r("RazonSocial"), r("RegimenCapital"), r("CodigoPostal"), r("NombreVialidad"), r("NumeroExterior"), r("NumeroInterior"), r("NombreColonia"), r("NombreLocalidad"), r("EntidadFederativa"), r("ActividadesEconomicas"), r("RegimenesFiscales")})
    End Sub

End Class
