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

    ''' <summary>
    ''' The thread's culture when the test starts. The constructor switches to es-MX and some tests
    ''' to en-US, so Dispose puts this one back.
    ''' </summary>
    Private ReadOnly _cultura As CultureInfo = Thread.CurrentThread.CurrentCulture
    ''' <summary>
    ''' Error texts from every progress report. Most tests expect none after processing.
    ''' </summary>
    Private ReadOnly _errores As New List(Of String)
    ''' <summary>
    ''' RutaProces for this test: a new empty folder, because xUnit builds a new instance for each
    ''' test.
    ''' </summary>
    Private ReadOnly _proces As String = Entrada()

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = _cultura
    End Sub

    Private Sub Progreso(p As ProgresoProcesamiento)
        ' Only the errors are kept; nothing else in a report is checked.
        _errores.AddRange(p.Errores)
    End Sub

    ''' <summary>
    ''' Writes nombre (its {0} a new guid) holding lineas, a PDF or a text, into the subfolder "sub" of a
    ''' new folder, runs procesar over it with a RutaProces not made yet and checks the upload under
    ''' remota, the copy under RutaProces/sub, the source gone and the log line; returns the record
    ''' stored last in tabla.
    ''' </summary>
    Private Function ProcesarArchivo(procesar As Func(Of String(), String, Boolean, Boolean, Boolean, String, Action(Of ProgresoProcesamiento), String),
                                     nombre As String, remota As String, evento As String, tabla As String, ParamArray lineas() As String) As DataRow
        Dim carpeta = Entrada()
        ' The file sits one level down, in "sub", so the test can check that the processed copy
        ' keeps that relative folder under RutaProces.
        Dim sub_ = Directory.CreateDirectory(Path.Combine(carpeta, "sub")).FullName
        ' The guid makes the name unique, so the uploaded file, the copy and the log line found
        ' can only be this run's.
        nombre = String.Format(nombre, Guid.NewGuid().ToString("N"))
        ' The extension chooses the writer: ".pdf" gets one PDF text line per entry (vbFormFeed
        ' starts a page), anything else a plain text file.
        If nombre.EndsWith(".pdf") Then CrearPdf(Path.Combine(sub_, nombre), lineas) Else File.WriteAllLines(Path.Combine(sub_, nombre), lineas)

        ' RutaProces points to "nueva", which does not exist yet, so the processor has to create
        ' it. The returned summary is not checked here.
        procesar({carpeta}, "0", True, True, True, Path.Combine(_proces, "nueva"), AddressOf Progreso)

        Assert.Empty(_errores)
        ' Uploads land under RunDir/ftp plus remota, e.g. "AAA010101AAA/OP" for an opinion, so
        ' remota is the RFC read from the document plus the processor's folder.
        Assert.True(File.Exists(Path.Combine(RunDir, "ftp", remota, nombre)), remota & "/" & nombre)
        Assert.True(File.Exists(Path.Combine(_proces, "nueva", "sub", nombre)))
        ' The source is gone, so the file was moved, not copied.
        Assert.False(File.Exists(Path.Combine(sub_, nombre)))
        ' Contains needs an exact match up to the file name. Most evento texts end at ":" with no
        ' space, while ContabilidadElectronica's ends in a space, as each processor writes its own
        ' log line.
        Assert.Contains(evento & nombre, LogDeHoy())
        ' Rows are sorted by Id, so Last is the newest record. With one test at a time, that is
        ' the one this run stored.
        Return Registros(tabla).Last()
    End Function

    ''' <summary>A CFDI 4.0 with the cfdi:/tfd: prefixes: one concept of 2 x 500 and IVA 160.</summary>
    Private Shared Function Cfdi(serie As String, folio As String, uuid As String) As String
        ' One concept of 2 × 500 gives SubTotal 1000; IVA 160 gives Total 1160. Only the Serie,
        ' the Folio and the UUID vary between calls.
        Return "<?xml version=""1.0"" encoding=""UTF-8""?>" &
            "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/4"" xmlns:tfd=""http://www.sat.gob.mx/TimbreFiscalDigital"" Version=""4.0"" Serie=""" & serie & """ Folio=""" & folio & """ Fecha=""2024-03-15T10:30:00"" SubTotal=""1000.00"" Total=""1160.00"" Moneda=""MXN"" MetodoPago=""PUE"" TipoDeComprobante=""I"" NoCertificado=""00001000000504465028"">" &
            "<cfdi:Emisor Rfc=""EEE010101EE1"" Nombre=""EMISOR DEMO"" RegimenFiscal=""601""/>" &
            "<cfdi:Receptor Rfc=""RRR010101RR1"" Nombre=""RECEPTOR DEMO"" DomicilioFiscalReceptor=""06600""/>" &
            "<cfdi:Conceptos><cfdi:Concepto Cantidad=""2"" Unidad=""Pieza"" NoIdentificacion=""P1"" Descripcion=""Servicio contable"" ValorUnitario=""500.00"" Importe=""1000.00""/></cfdi:Conceptos>" &
            "<cfdi:Impuestos TotalImpuestosTrasladados=""160.00""><cfdi:Traslados><cfdi:Traslado Impuesto=""002"" Base=""1000.00"" Importe=""160.00""/></cfdi:Traslados></cfdi:Impuestos>" &
            "<cfdi:Complemento><tfd:TimbreFiscalDigital UUID=""" & uuid & """/></cfdi:Complemento></cfdi:Comprobante>"
    End Function

    <Fact>
    Public Sub Facturas_YMetadata_RegistranSubenYMarcanElEstatus()
        Dim raiz = Entrada()
        ' Files under this subfolder get IdCentroDeCostos 2 in the records, while those directly
        ' in raiz get 1.
        Dim ingresos = Path.Combine(raiz, "Ingresos - emitidos")
        Directory.CreateDirectory(ingresos)
        ' Three upper-case UUIDs for f1, f2 and f3. The metadata lines refer to them in the same
        ' form.
        Dim u = Enumerable.Range(0, 3).Select(Function(x) Guid.NewGuid().ToString().ToUpper()).ToArray()
        File.WriteAllText(Path.Combine(raiz, "f1.xml"), Cfdi("A", "200", u(0)))
        ' f1.pdf shares f1.xml's base name, so it is uploaded beside it as A200.pdf and recorded
        ' as A200's Pdf. f2 has no PDF, and its Pdf stays empty.
        File.WriteAllText(Path.Combine(raiz, "f1.pdf"), "pdf")
        File.WriteAllText(Path.Combine(raiz, "f2.xml"), Cfdi("B", "201", u(1)))
        File.WriteAllText(Path.Combine(ingresos, "f3.xml"), Cfdi("C", "300", u(2)))
        ' sin.xml has no XML declaration, and mal.xml has a Total of "x". Each gives one error
        ' naming the file, and both stay in raiz.
        File.WriteAllText(Path.Combine(raiz, "sin.xml"), "<cfdi:Comprobante/>")
        File.WriteAllText(Path.Combine(raiz, "mal.xml"), Cfdi("D", "400", Guid.NewGuid().ToString()).Replace(" Total=""1160.00""", " Total=""x"""))
        ' '~'-separated with a header line. Estatus 0 gives "Cancelado" with its date, and 1 gives
        ' "Vigente" with no date. This file is moved to RutaProces, while otro.txt in raiz stays
        ' and f2's invoice keeps an empty status.
        File.WriteAllLines(Path.Combine(ingresos, "meta.txt"), {"Uuid~Estatus~FechaCancelacion", u(0) & "~0~2024-05-01", u(2) & "~1~"})
        File.WriteAllLines(Path.Combine(raiz, "otro.txt"), {"Uuid~Estatus~FechaCancelacion", u(1) & "~0~2024-05-01"})

        ' Invoices run first, so they are stored before ProcesarMetadata sets their status.
        ' Procesar's numeric arguments are passed as the application passes them.
        Documentos.Procesar({raiz}, "0", 0, 1, 2, 3, 4, 5, 6, "0004", True, True, True, _proces, AddressOf Progreso)
        Documentos.ProcesarMetadata({raiz}, "0", True, True, True, _proces, AddressOf Progreso)

        Assert.Equal(2, _errores.Count)
        Assert.Contains("Archivo sin Declaración XML: " & Path.Combine(raiz, "sin.xml"), _errores)
        Assert.Contains(_errores, Function(e) e.EndsWith(" " & Path.Combine(raiz, "mal.xml")))
        ' Remote names are Serie and Folio (A200.xml) under company, receptor RFC and emisor RFC.
        ' The processed copies below keep the original file names.
        Dim remota = Path.Combine(RunDir, "ftp", "0", "RRR010101RR1", "EEE010101EE1")
        Assert.All({"A200.xml", "A200.pdf", "B201.xml", "C300.xml"}, Sub(f) Assert.True(File.Exists(Path.Combine(remota, f)), f))
        Assert.All({"f1.xml", "f1.pdf", "f2.xml", "f3.xml"}, Sub(f) Assert.True(File.Exists(Path.Combine(_proces, "RRR010101RR1", "EEE010101EE1", f)), f))
        Assert.Equal({"mal.xml", "otro.txt", "sin.xml"}, Directory.GetFiles(raiz, "*", SearchOption.AllDirectories).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.True(File.Exists(Path.Combine(_proces, "Ingresos - emitidos", "meta.txt")))

        ' The receptor was registered from the CFDI's Receptor RFC for company "0", and all three
        ' invoices point to it.
        Dim receptor = Registros("EmpresaReceptora").Single(Function(e) e("RFC") = "RRR010101RR1" AndAlso e("idCliente") = "0")
        Dim facturas = u.Select(Function(x) Registros("Factura").Single(Function(f) f("uuid") = x)).ToArray()
        ' Each string holds Folio, Serie, amounts, the cost centre (1 for raiz, 2 for the
        ' subfolder), the receptor id, the Xml and Pdf paths, status, cancellation date and the
        ' emisor's RegimenFiscal 601. Empty fields leave double spaces.
        Assert.Equal({"200 A 1000 1160 160 1 " & receptor("Id") & " Biblioteca/0/RRR010101RR1/EEE010101EE1/A200.xml Biblioteca/0/RRR010101RR1/EEE010101EE1/A200.pdf Cancelado 2024-05-01 601",
                      "201 B 1000 1160 160 1 " & receptor("Id") & " Biblioteca/0/RRR010101RR1/EEE010101EE1/B201.xml    601",
                      "300 C 1000 1160 160 2 " & receptor("Id") & " Biblioteca/0/RRR010101RR1/EEE010101EE1/C300.xml  Vigente  601"},
                     facturas.Select(Function(f) String.Join(" ", f("Folio"), f("Serie"), f("SubTotal"), f("Total"), f("iva"), f("IdCentroDeCostos"), f("IdEmpresaReceptora"), f("Xml"), f("Pdf"), f("estatus"), f("fechaCancelacionStr"), f("regimen"))))
        ' A200's single concept keeps quantity 2, unit price 500 and amount 1000. NoIdentidicacion
        ' is the column's name as stored.
        Dim concepto = Registros("Factura_lstConceptos").Single(Function(c) c("IdRegistro") = facturas(0)("Id"))
        Assert.Equal("2 Pieza P1 Servicio contable 500 1000", String.Join(" ", concepto("Cantidad"), concepto("Unidad"), concepto("NoIdentidicacion"), concepto("Descripcion"), concepto("ValorUnitario"), concepto("Importe")))
    End Sub

    <Fact>
    Public Sub OpinionCumplimiento_RegistraYSubeElPdf()
        ' Registers the RFC for company 0 if new and returns its id, which the opinion must carry
        ' as IdEmpresaReceptora.
        Dim id = Receptor("AAA010101AAA")
        ' Labels sit on one line and their values on the next, as in "RFC Folio" followed by the
        ' RFC and the folio.
        Dim r = ProcesarArchivo(AddressOf OpinionCumplimiento.ProcesarOpinionesCumplimiento, "OP{0}.pdf", "AAA010101AAA/OP", "PDF de opinión de cumplimiento procesado:", "OpinionCumplimiento",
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
        ' "5 de marzo de 2024 a las 14:30 horas" becomes 2024-03-05T14:30.
        Assert.StartsWith("2024-03-05T14:30:00", r("FechaHoraEmision").ToString())
    End Sub

    <Fact>
    Public Sub DIOT_RegistraYSubeElPdf()
        ' Runs under en-US, yet "15/04/2024 10:30" is still read day first as 15 April.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Dim r = ProcesarArchivo(AddressOf DIOT.ProcesarDIOTs, "DIOT{0}.pdf", "AAA010101AAA/DIOT", "PDF de DIOT procesado:", "DIOT",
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
        ' Runs under es-MX. "$1,246,912.50" is stored as 1246912.50, and the two concepts on
        ' separate pages are both stored as '#'-joined text with their amounts as written.
        Dim r = ProcesarArchivo(AddressOf Anuales.ProcesaAnuales, "ADyP{0}.pdf", "AAA010101AAA/Anuales", "PDF de anual procesado:", "Anual",
            "Declaración del ejercicio",
            "RFC: AAA010101AAA",
            "Denominación o razón social: EMPRESA DEMO SA DE CV",
            "Tipo de declaración: Normal",
            "Período de la declaración: Del Ejercicio",
            "Ejercicio: 2023",
            "Fecha y hora de presentación: 28/03/2024 12:05",
            "Número de operación: 240055555",
            "Línea de Captura: 0424ABCD1234",
            "Importe total a pagar: $1,246,912.50",
            "Concepto de pago 1: ISR personas morales",
            "Impuesto a cargo: 12,345.50",
            "Cantidad a cargo: 12,345.50",
            "Cantidad a pagar: 12,345.50",
            vbFormFeed,
            "Concepto de pago 2: IVA actos propios",
            "Impuesto a cargo: 1,234,567",
            "Cantidad a cargo: 1,234,567",
            "Cantidad a pagar: 1,234,567")

        Assert.Equal({"AAA010101AAA", "EMPRESA DEMO SA DE CV", "2023", "Del Ejercicio", "240055555", "Normal", "0424ABCD1234", "1246912.50"},
                     {r("RFC"), r("RazonSocial"), r("Ejercicio"), r("Periodo"), r("NumeroOperacion"), r("TipoDeclaracion"), r("LineaCaptura"), r("ImportePagar")})
        Assert.StartsWith("2024-03-28T12:05:00", r("FechaHoraPresentacion").ToString())
        Assert.Equal({"ISR personas morales#12,345.50#12,345.50#12,345.50", "IVA actos propios#1,234,567#1,234,567#1,234,567"},
                     Registros("Anual_listaConceptos").Where(Function(c) c("IdRegistro") = r("Id")).Select(Function(c) c("Valor")))
    End Sub

    <Fact>
    Public Sub DefinitivosOProvisionales_RegistraConSusConceptosYSubeElPdf()
        ' Runs under en-US. "30/04/2024" after "Vigente hasta" becomes the Vigencia of 30 April.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Dim r = ProcesarArchivo(AddressOf DefinitivosOProvisionales.ProcesaDyP, "DyP{0}.pdf", "AAA010101AAA/DefinitivosOProvisionales", "PDF de definitivos o provisionales procesado:", "DefinitivoYProvisional",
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
            "Importe total a pagar: $6,230.50",
            "Vigente hasta: 30/04/2024",
            "Concepto de pago 1: IVA actos propios",
            "A cargo: 5,230.50",
            "Cantidad a cargo: 5,230.50",
            "Cantidad a pagar: 5,230.50",
            vbFormFeed,
            "Concepto de pago 2: ISR retenciones",
            "A cargo: 1,000",
            "Cantidad a cargo: 1,000",
            "Cantidad a pagar: 1,000")

        Assert.Equal({"AAA010101AAA", "EMPRESA DEMO SA DE CV", "2024", "Mensual", "Marzo", "240077777", "Normal", "0424EFGH5678", "6230.50"},
                     {r("RFC"), r("RazonSocial"), r("Ejercicio"), r("Periodicidad"), r("Periodo"), r("NumeroOperacion"), r("TipoDeclaracion"), r("LineaCaptura"), r("ImportePagar")})
        Assert.StartsWith("2024-04-17T09:15:00", r("FechaHoraPresentacion").ToString())
        Assert.StartsWith("2024-04-30T00:00:00", r("Vigencia").ToString())
        ' Each concept keeps its own line's amounts, including "1,000" on the second page, as
        ' text.
        Assert.Equal({"IVA actos propios#5,230.50#5,230.50#5,230.50", "ISR retenciones#1,000#1,000#1,000"},
                     Registros("DefinitivoYProvisional_listaConceptos").Where(Function(c) c("IdRegistro") = r("Id")).Select(Function(c) c("Valor")))
    End Sub

    <Fact>
    Public Sub ContabilidadElectronica_RegistraElAcuseYSubeElPdf()
        ' The seal runs over two lines after "Sello del SAT:" and is stored as one string with no
        ' separator. TipoAcuse is the document's first line.
        Dim r = ProcesarArchivo(AddressOf ContabilidadElectronica.ProcesarAcuses, "AR{0}.pdf", "AAA010101AAA/ContabilidadElectronica", "PDF de Contabilidad Electrónica procesado: ", "AcuseContabilidad",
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
            "QUJDREVG",
            "R0g=")

        Assert.Equal({"ACUSE DE RECEPCIÓN", "12345678", "AAA010101AAA", "2024-02", "AAA010101AAA202402BN.zip", "Balanza de comprobación", "Normal", "RECIBIDO", "00001000000504465028", "||1.1|ABCD|2024-03-15T10:31:00||", "QUJDREVGR0g="},
                     {r("TipoAcuse"), r("Folio"), r("RFCContribuyente"), r("Periodo"), r("NombreArchivo"), r("TipoArchivo"), r("TipoEnvio"), r("Estatus"), r("NoSerieCertificadoSAT"), r("CadenaOriginalCertificacionDigitalSAT"), r("SelloSAT")})
        Assert.StartsWith("2024-03-15T10:30:00", r("FechaHoraRecepcion").ToString())
    End Sub

    <Fact>
    Public Sub ConstanciaFiscalSAT_RegistraLaConstanciaYSubeElPdf()
        ' LugarFechaEmision joins the two lines after its label with no space. Values followed by
        ' another label on the same line keep a trailing space, as in "REFORMA ".
        Dim r = ProcesarArchivo(AddressOf ConstanciaFiscalSAT.ProcesaConstanciaFiscalSAT, "const_fiscal{0}.pdf", "AAA010101AAA/constancia_fiscal", "PDF de constancia fiscal procesado:", "ConstanciaFiscal",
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
            vbFormFeed,
            "Obligaciones:")

        Assert.Equal({"CUAUHTEMOC, CIUDAD DE MEXICOA 15 DE MARZO DE 2024", "AAA010101AAA", "EMPRESA DEMO SA DE CV", "SOCIEDAD ANONIMA DE CAPITAL VARIABLE", "06600", "REFORMA ", "100", "2 ", "JUAREZ", "CUAUHTEMOC ", "CIUDAD DE MEXICO ", "1 Servicios de contabilidad 100 01/01/2001", "General de Ley Personas Morales 01/01/2001"},
                     {r("LugarFechaEmision"), r("RFC"), r("RazonSocial"), r("RegimenCapital"), r("CodigoPostal"), r("NombreVialidad"), r("NumeroExterior"), r("NumeroInterior"), r("NombreColonia"), r("NombreLocalidad"), r("EntidadFederativa"), r("ActividadesEconomicas"), r("RegimenesFiscales")})
    End Sub

    <Theory>
    <InlineData("SAT")>
    <InlineData("IMSS")>
    Public Sub Buzon_RegistraCadaAvisoConSuTipoYElReceptorYSubeElTxt(buzon As String)
        ' The notices' RFC must match a registered receptor, whose id each notice carries.
        Dim id = Receptor("BBB010101BBB")
        ' Both mailbox processors share this signature, so one delegate serves either case.
        Dim procesar As Func(Of String(), String, Boolean, Boolean, Boolean, String, Action(Of ProgresoProcesamiento), String) = AddressOf BuzonSAT.ProcesarBuzonSAT
        If buzon = "IMSS" Then procesar = AddressOf BuzonIMSS.ProcesarBuzonIMSS

        ' Two sections, each with a header, an underline and one notice line. Each notice becomes
        ' a child row of the mailbox record.
        Dim r = ProcesarArchivo(procesar, "buzon_" & buzon.ToLower() & "{0}.txt", "BBB010101BBB/Buzon" & buzon, "TXT de Buzón " & buzon & " procesado:", "Buzon" & buzon,
            "Notificaciones", "==============",
            "folio: F1 | autoridad: SAT | acto administrativo: OFICIO | rfc: BBB010101BBB | fecha notificacion: 13/08/2026",
            "", "Pendientes", "==========",
            "folio: F2 | autoridad: SAT | acto administrativo: REQUERIMIENTO | rfc: BBB010101BBB | fecha notificacion: 12/08/2026")

        Dim avisos = Registros("Buzon" & buzon & "_Notificacion").Where(Function(a) a("IdRegistro") = r("Id")).ToArray()
        ' The section decides Tipo: "Notificaciones" gives "Notificado" and "Pendientes" gives
        ' "Pendiente". The rows keep file order.
        Assert.Equal({"F1 Notificado OFICIO " & id, "F2 Pendiente REQUERIMIENTO " & id}, avisos.Select(Function(a) String.Join(" ", a("Folio"), a("Tipo"), a("ActoAdministrativo"), a("IdEmpresaReceptora"))))
        ' "13/08/2026" is read day first under es-MX.
        Assert.StartsWith("2026-08-13T00:00:00", avisos(0)("FechaHoraAviso").ToString())
    End Sub

    <Fact>
    Public Sub UnaCarpetaQueNoExiste_SeDevuelveComoError()
        Dim falta = Path.Combine(RunDir, "no-existe")
        Dim procesadores As Func(Of String(), String, Boolean, Boolean, Boolean, String, Action(Of ProgresoProcesamiento), String)() = {
            AddressOf OpinionCumplimiento.ProcesarOpinionesCumplimiento, AddressOf DIOT.ProcesarDIOTs, AddressOf Anuales.ProcesaAnuales,
            AddressOf DefinitivosOProvisionales.ProcesaDyP, AddressOf ContabilidadElectronica.ProcesarAcuses, AddressOf BuzonSAT.ProcesarBuzonSAT,
            AddressOf BuzonIMSS.ProcesarBuzonIMSS, AddressOf ConstanciaFiscalSAT.ProcesaConstanciaFiscalSAT, AddressOf Documentos.ProcesarMetadata}

        ' Every processor, metadata included, returns the same error text naming the folder
        ' instead of throwing, with the flags here set True, False, False.
        Assert.All(procesadores, Sub(p) Assert.Equal("Error: La ruta especificada no existe: " & falta, p({falta}, "0", True, False, False, _proces, AddressOf Progreso)))
    End Sub

    <Fact>
    Public Sub UnPdfSinSusDatos_NoSeRegistraNiSeMueve()
        ' Both folders get the same six single-line PDFs, named with each processor's prefix, none
        ' holding the data the processors look for.
        Dim carpetas = {Entrada(), Entrada()}
        Dim nombres = {"OP", "DIOT", "ADyP", "DyP", "AR", "const_fiscal"}.Select(Function(x) x & Guid.NewGuid().ToString("N") & ".pdf").ToArray()
        For Each n In nombres
            CrearPdf(Path.Combine(carpetas(0), n), "Documento sin datos")
            CrearPdf(Path.Combine(carpetas(1), n), "Documento sin datos")
        Next
        Dim procesadores As Func(Of String(), String, Boolean, Boolean, Boolean, String, Action(Of ProgresoProcesamiento), String)() = {
            AddressOf OpinionCumplimiento.ProcesarOpinionesCumplimiento, AddressOf DIOT.ProcesarDIOTs, AddressOf Anuales.ProcesaAnuales,
            AddressOf DefinitivosOProvisionales.ProcesaDyP, AddressOf ContabilidadElectronica.ProcesarAcuses, AddressOf ConstanciaFiscalSAT.ProcesaConstanciaFiscalSAT}

        ' All six processors run over both folders, with the first flag off and the other two on.
        Dim resultados = procesadores.Select(Function(p) p(carpetas, "0", False, True, True, _proces, AddressOf Progreso)).ToArray()

        ' The files in the second folder are still in place, and no file reached RutaProces's top
        ' level.
        Assert.All(nombres, Sub(n) Assert.True(File.Exists(Path.Combine(carpetas(1), n)), n))
        Assert.Empty(Directory.GetFiles(_proces))
        ' Both folders are read before DyP reports its totals.
        Assert.Equal("Archivos procesados con éxito: 0. Archivos procesados con errores: 2", resultados(3))
    End Sub

    <Theory>
    <InlineData(False, "ftp")>
    <InlineData(True, "archivos")>
    Public Sub CopiarArchivoFTP_CreaLasCarpetasQueFaltanYSubeElArchivo(http As Boolean, carpeta As String)
        Dim raiz = Path.Combine(RunDir, carpeta)
        ' Clears ABC left by an earlier run, so the upload has to create both missing folder
        ' levels.
        If Directory.Exists(Path.Combine(raiz, "ABC")) Then Directory.Delete(Path.Combine(raiz, "ABC"), True)
        File.WriteAllText(Path.Combine(RunDir, "a.txt"), "hola")

        ' The HTTP case runs in another AppDomain whose config selects the HTTP API. SubirA is
        ' Shared, so it crosses domains without this instance.
        If http Then ConApiHttp(AddressOf SubirA) Else SubirA()

        Assert.Equal("hola", File.ReadAllText(Path.Combine(raiz, "ABC", "BuzonSAT", "a.txt")))
    End Sub

    Private Shared Sub SubirA()
        ' The remote path is relative, with two folder levels, ABC and BuzonSAT, that may not
        ' exist yet.
        UtileriasDocumentos.copiarArchivoFTP(Path.Combine(RunDir, "a.txt"), "ABC/BuzonSAT/a.txt", 0)
    End Sub

    <Fact>
    Public Sub CopiarArchivoFTP_UnaSubidaFallidaLanzaConLosNombres()
        ' A folder named carpeta.txt takes the remote file's path, so the upload has to fail.
        Directory.CreateDirectory(Path.Combine(RunDir, "ftp", "ABC", "carpeta.txt"))
        Dim origen = Path.Combine(Entrada(), "a.txt")
        File.WriteAllText(origen, "hola")

        ' ThrowsAny also accepts exception types derived from Exception.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() UtileriasDocumentos.copiarArchivoFTP(origen, "ABC/carpeta.txt", 0))

        ' The message quotes both the local source and the remote path.
        Assert.Contains("No se pudo copiar el archivo '" & origen & "' a 'ABC/carpeta.txt'", ex.Message)
    End Sub

End Class
