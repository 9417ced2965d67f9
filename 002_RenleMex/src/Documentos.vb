' Reads XML invoice files from folder trees, pairs each with a PDF of the same base name, extracts
' header, tax and line-item data, uploads the files and registers the invoice through the
' RegistroBibliotecaDig SOAP client. Control runs Procesar → ProcesarRutas → Recursive, once per
' folder, which filters each XML with ValidarXmlDeclaration and hands it to AgregarXMLV33.
' AgregarXMLV33 reads with both the streaming LeerDatoXml and a loaded XmlDocument. Two shared
' fields carry state across calls: the service client and the bandCFDI flag, which Recursive
' resets per file and LeerDatoXml sets. A separate path, ProcesarMetadata with
' ObtenerDatosTxTMetadata, reads '~'-separated metadata text files and updates invoice status
' through another web service, reporting problems through the optional progress callback or its
' summary text.
Imports System.IO
Imports System.Xml
Imports RenleMex.SerRegBibliotecaDig

Public Class Documentos

    ''' <summary>
    ''' One client instance shared by every call in the process; Recursive uses it for company data
    ''' and AgregarXMLV33 for receptor, emisor and invoice registration.
    ''' </summary>
    Private Shared sr As RegistroBibliotecaDigSoapClient = New RegistroBibliotecaDigSoapClient
    ''' <summary>
    ''' Reset to False by Recursive before each file and set to True by LeerDatoXml whenever it
    ''' matches a "cfdi:" or "tfd:" prefixed element, so it reflects every LeerDatoXml call made for
    ''' the current file so far; AgregarXMLV33 reads it to choose how the folio and the upload name
    ''' are built.
    ''' </summary>
    Private Shared bandCFDI As Boolean = False

    ''' <summary>
    ''' Forwards every argument unchanged to ProcesarRutas and sets no return value.
    ''' </summary>
    Public Shared Function Procesar(ByVal rutas() As String, ByVal IdEmpresa As String, ByVal IdTipoFactura As Integer, ByVal IdCentroCostos As Integer, ByVal IdCentroCostosVenta As Integer, ByVal IdCentroCostosPagoEmitido As Integer, ByVal IdCentroCostosPagoRecibido As Integer, ByVal IdCentroCostosRetencionEmitida As Integer, ByVal IdCentroCostosRetencionRecibida As Integer, ByVal Licencia As String, ByVal ProcesarSubdirectorios As Boolean, ByVal Borrado As Boolean, ByVal BandProces As Boolean, ByVal RutaProces As String, Optional reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing)
        ProcesarRutas(rutas, IdEmpresa, IdTipoFactura, IdCentroCostos, IdCentroCostosVenta, IdCentroCostosPagoEmitido, IdCentroCostosPagoRecibido, IdCentroCostosRetencionEmitida, IdCentroCostosRetencionRecibida, Licencia, ProcesarSubdirectorios, Borrado, BandProces, RutaProces, reportarProgreso)
    End Function

    ''' <summary>
    ''' Processes each root folder in turn. Per-file failures are handled deeper down, so only
    ''' folder-level failures, such as a missing directory, reach the Catch here.
    ''' </summary>
    Public Shared Sub ProcesarRutas(ByVal rutas() As String, ByVal IdEmpresa As String, ByVal IdTipoFactura As Integer, ByVal IdCentroCostos As Integer, ByVal IdCentroCostosVenta As Integer, ByVal IdCentroCostosPagoEmitido As Integer, ByVal IdCentroCostosPagoRecibido As Integer, ByVal IdCentroCostosRetencionEmitida As Integer, ByVal IdCentroCostosRetencionRecibida As Integer, ByVal Licencia As String, ByVal ProcesarSubdirectorios As Boolean, ByVal Borrado As Boolean, ByVal BandProces As Boolean, ByVal RutaProces As String, Optional reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing)

        Dim b As Boolean = False
        Dim ProgresoProc As New ProgresoProcesamiento()

        Try
            ' The Try encloses the whole loop, so an exception from one root stops the remaining
            ' roots and is reported once.
            For Each rut In rutas
                b = True
                Recursive(rut, ProcesarSubdirectorios, IdEmpresa, IdTipoFactura, IdCentroCostos, IdCentroCostosVenta, IdCentroCostosPagoEmitido, IdCentroCostosPagoRecibido, IdCentroCostosRetencionEmitida, IdCentroCostosRetencionRecibida, Licencia, Borrado, BandProces, RutaProces, reportarProgreso)
            Next
        Catch ex As Exception
            ' Without a callback the exception is swallowed and the caller gets no signal.
            If reportarProgreso IsNot Nothing Then
                ProgresoProc.Errores = {"Error: " & ex.Message}
                reportarProgreso(ProgresoProc)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Handles one folder: it descends into subfolders first, then processes this folder's XML
    ''' files. The folder path decides the invoice type and cost center, and every file-level error
    ''' is reported through the callback instead of being thrown.
    ''' </summary>
    Private Shared Sub Recursive(ByVal sourceDir As String, ByVal fRecursive As Boolean, ByVal IdEmpresa As String, ByVal IdTipoFactura As Integer, ByVal IdCentroCostos As Integer, ByVal IdCentroCostosVenta As Integer, ByVal IdCentroCostosPagoEmitido As Integer, ByVal IdCentroCostosPagoRecibido As Integer, ByVal IdCentroCostosRetencionEmitida As Integer, ByVal IdCentroCostosRetencionRecibida As Integer, ByVal licencia As String, ByVal Borrado As Boolean, ByVal BandProces As Boolean, ByVal RutaProces As String, Optional reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing)
        Dim LastIndex As Integer
        Dim idx As Integer
        Dim RFC As String
        Dim subdirectorios() As String
        Dim ProgresoProc As New ProgresoProcesamiento()

        ' Guarantees a trailing separator so the folder-name checks below and the file listings
        ' see a consistent path.
        If sourceDir.EndsWith(Path.DirectorySeparatorChar.ToString) = False Then
            sourceDir = sourceDir & Path.DirectorySeparatorChar
        End If
        'Carpetas
        If fRecursive = True Then
            ' Depth-first: every subfolder is fully processed before any file of this folder. The
            ' recursive call passes the caller's IdTipoFactura and IdCentroCostos, because they
            ' are reassigned only further down.
            subdirectorios = Directory.GetDirectories(sourceDir)
            For idx = 0 To subdirectorios.GetUpperBound(0)
                LastIndex = subdirectorios(idx).LastIndexOf("\")
                RFC = subdirectorios(idx).Substring(LastIndex + 1, subdirectorios(idx).Length - (LastIndex + 1))
                Recursive(subdirectorios(idx), fRecursive, IdEmpresa, IdTipoFactura, IdCentroCostos, IdCentroCostosVenta, IdCentroCostosPagoEmitido, IdCentroCostosPagoRecibido, IdCentroCostosRetencionEmitida, IdCentroCostosRetencionRecibida, licencia, Borrado, BandProces, RutaProces, reportarProgreso)
            Next
        End If

        'Archivos
        Dim files() As String = Directory.GetFiles(sourceDir, "*.xml")
        ' PDFs are listed once per folder and searched for each XML by base name below.
        Dim filesPDF() As String = Directory.GetFiles(sourceDir, "*.pdf")
        Dim objFile As FileInfo
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim bandVal As Boolean
        Dim DS As DataSet
        Dim DT As DataTable
        Dim DR As DataRow
        Dim tipoFactura As String

        ' Upper bound for the file loop; an empty folder gives -1 and the loop body never runs.
        j = files.Length - 1
        DS = New DataSet
        DT = New DataTable
        tipoFactura = ""

        ' Company data is fetched from the service once per folder, including folders with no XML
        ' files; its TiposFactura table maps type names to ids.
        DS = sr.DatosEmpresa(licencia)
        DT = DS.Tables("TiposFactura")

        ' Matches on the full path with Contains, so any folder nested below, for example,
        ' "Ingresos - emitidos" is treated the same way; the first matching branch wins. "Ingresos
        ' - recibidos" keeps the IdCentroCostos passed in, and a path matching none keeps both ids
        ' unchanged. These are ByVal copies, so the change holds only for this folder's files.
        If sourceDir.Contains("Ingresos - emitidos") Then
            tipoFactura = "Venta"
            IdCentroCostos = IdCentroCostosVenta
        ElseIf sourceDir.Contains("Ingresos - recibidos") Then
            tipoFactura = "Gasto"
        ElseIf sourceDir.Contains("Pagos - emitidos") Then
            tipoFactura = "Pago Emitido"
            IdCentroCostos = IdCentroCostosPagoEmitido
        ElseIf sourceDir.Contains("Pagos - recibidos") Then
            tipoFactura = "Pago Recibido"
            IdCentroCostos = IdCentroCostosPagoRecibido
        ElseIf sourceDir.Contains("Retenciones - emitidas") Then
            tipoFactura = "Retención Emitida"
            IdCentroCostos = IdCentroCostosRetencionEmitida
        ElseIf sourceDir.Contains("Retenciones - recibidas") Then
            tipoFactura = "Retención Recibida"
            IdCentroCostos = IdCentroCostosRetencionRecibida
        End If

        ' Example: under "Pagos - emitidos", tipoFactura is "Pago Emitido" and the row with Nombre
        ' = 'Pago Emitido' supplies IdTipoFactura; if no row matches, the passed-in id stays.
        If Not String.IsNullOrEmpty(tipoFactura) Then
            DR = DT.Select(String.Format("Nombre = '{0}'", tipoFactura)).FirstOrDefault()
            If DR IsNot Nothing Then
                IdTipoFactura = DR("IdTipoFactura")
            End If
        End If

        ' One progress object is reused for the whole folder, so later error reports still carry
        ' this TotalArchivos and RutaActual.
        If reportarProgreso IsNot Nothing Then
            ProgresoProc.TotalArchivos = files.Length
            ProgresoProc.RutaActual = sourceDir
            reportarProgreso(ProgresoProc)
        End If

        ' The Catch is inside the loop. An exception from one file, such as a damaged XML
        ' rethrown by AgregarXMLV33, is reported and the remaining files in this folder go on.
        For i = 0 To j
            Try
                objFile = New FileInfo(files(i))

                Dim nombreXML As String = Path.GetFileNameWithoutExtension(files(i))

                Dim bandPDF_Encontrado As Boolean = False
                Dim posPDF_Actual As Integer = -1

                ' The counter is bumped before the comparison, so on a match it holds that PDF's
                ' index in filesPDF. The base-name comparison is case-sensitive: "A200.xml" pairs
                ' with "A200.pdf" but not "a200.PDF". Without a match the index is not used,
                ' because bandPDF_Encontrado stays False.
                For Each pdfFile As String In filesPDF
                    posPDF_Actual += 1
                    If nombreXML = Path.GetFileNameWithoutExtension(pdfFile) Then
                        bandPDF_Encontrado = True
                        Exit For
                    End If
                Next
                ' Must happen before any LeerDatoXml call for this file, or the flag would still
                ' hold the previous file's result.
                bandCFDI = False
                'Formato IFD Normales
                bandVal = True
                ' Files that lack an XML declaration, or fail to parse before one is found, are
                ' reported and skipped.
                bandVal = ValidarXmlDeclaration(files(i))
                If bandVal Then
                    Dim VersionDoc As String = ""
                    Dim versDefault As String = ""

                    VersionDoc = Trim(LeerDatoXml("Comprobante", "version", files(i)))
                    versDefault = Trim(LeerDatoXml("Comprobante", "Version", files(i)))

                    If versDefault = "" Then
                        versDefault = "0"
                    End If

                    ' Passes the folder-derived type and cost center along. AgregarXMLV33 reports
                    ' most of its own failures, but errors from its XmlDocument load and its
                    ' pre-upload parsing reach the Catch below.
                    AgregarXMLV33(files, i, filesPDF, posPDF_Actual, objFile, bandPDF_Encontrado, IdEmpresa, IdTipoFactura, IdCentroCostos, Borrado, BandProces, RutaProces, reportarProgreso)
                Else
                    ' The declaration error gets the folder's progress object, so it also carries
                    ' TotalArchivos and RutaActual.
                    If reportarProgreso IsNot Nothing Then
                        ProgresoProc.Errores = {"Archivo sin Declaración XML: " & files(i)}
                        reportarProgreso(ProgresoProc)
                    End If
                End If
            Catch ex As Exception
                ' ex.ToString includes the stack trace, unlike the other reports that use only
                ' ex.Message.
                If reportarProgreso IsNot Nothing Then
                    ProgresoProc.Errores = {"Error: " & ex.ToString() & " " & files(i)}
                    reportarProgreso(ProgresoProc)
                End If
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Streams the file until the first element named nodo, "cfdi:" &amp; nodo or "tfd:" &amp;
    ''' nodo, and returns its attribute dato; for example, nodo "Emisor" with dato "Rfc" reads Rfc
    ''' from the first cfdi:Emisor. Attribute names are matched case-sensitively, which is why
    ''' callers ask for both "Version" and "version". Other prefixes never match.
    ''' </summary>
    Public Shared Function LeerDatoXml(ByVal nodo As String, ByVal dato As String,
                                       ByVal xml As String) As String
        Dim txt As String = ""
        Dim reader As XmlTextReader = New XmlTextReader(xml)
        ' No resolver, so external DTDs or entities are not fetched while reading.
        reader.XmlResolver = Nothing
        Try
            Do While reader.Read
                Select Case reader.NodeType
                    Case XmlNodeType.XmlDeclaration
                    Case XmlNodeType.ProcessingInstruction
                    Case XmlNodeType.DocumentType
                    Case XmlNodeType.Comment
                    ' An element's Value is empty, and text nodes overwrite txt, so when no
                    ' element matches, the result is whatever the last element or text node left
                    ' in txt.
                    Case XmlNodeType.Element
                        'Verificamos el nodo exacto
                        txt = reader.Value
                        If reader.Name = nodo Then
                            txt = reader.Item(dato)
                            Exit Do
                        ElseIf reader.Name.Length >= 6 AndAlso reader.Name.Substring(0, 5) = "cfdi:" AndAlso reader.Name.Substring(5, reader.Name.Length - 5) = nodo Then
                            txt = reader.Item(dato)
                            bandCFDI = True
                            Exit Do
                        ElseIf reader.Name.Length >= 5 AndAlso reader.Name.Substring(0, 4) = "tfd:" AndAlso reader.Name.Substring(4, reader.Name.Length - 4) = nodo Then
                            txt = reader.Item(dato)
                            bandCFDI = True
                            Exit Do
                        End If
                    Case XmlNodeType.Text
                        txt = reader.Value
                    Case XmlNodeType.Whitespace
                End Select
            Loop
        Catch ex As Exception
            ' Parse errors reach the caller after the Finally closes the file.
            Throw ex
        Finally
            reader.Close()
            reader = Nothing
        End Try
        ' reader.Item returns Nothing when the attribute is absent; this turns that into an empty
        ' string for callers.
        If (txt Is Nothing) Then
            txt = ""
        End If

        Return txt
    End Function

    ''' <summary>
    ''' Returns True only if an &lt;?xml ...?&gt; declaration node is read; XmlTextReader reports it
    ''' first when present, so the loop stops at once on valid files.
    ''' </summary>
    Public Shared Function ValidarXmlDeclaration(ByVal xml As String) As Boolean
        Dim reader As XmlTextReader = New XmlTextReader(xml)
        reader.XmlResolver = Nothing
        Dim encontro As Boolean = False
        Try
            Do While reader.Read
                Select Case reader.NodeType
                    Case XmlNodeType.XmlDeclaration
                        encontro = True
                        Exit Do
                End Select
            Loop
        Catch ex As Exception
            ' A file that cannot be read or parsed counts as having no declaration rather than
            ' raising an error.
            encontro = False
        End Try
        reader.Close()
        reader = Nothing
        Return encontro
    End Function

    ''' <summary>
    ''' Rejects ".", ".." and any value holding "/" or "\", so each RFC stays a single folder level
    ''' in the FTP and local paths built from it. Nothing returns without a check.
    ''' </summary>
    Private Shared Sub ValidarSegmentoRuta(ByVal segmento As String)
        If segmento Is Nothing Then Return
        If segmento = "." OrElse segmento = ".." OrElse segmento.IndexOfAny(New Char() {"/"c, "\"c}) >= 0 Then
            Throw New Exception("El valor """ & segmento & """ no es un nombre de carpeta válido.")
        End If
    End Sub

    ''' <summary>
    ''' Reads one XML invoice, resolves the receptor company id, then uploads, optionally copies,
    ''' registers and optionally deletes the file and its PDF. j is the index into tFilesXML, and
    ''' posPDF is meaningful only when ExistePDF is True. objFile is used only to delete the XML.
    ''' </summary>
    Private Shared Sub AgregarXMLV33(ByVal tFilesXML() As String, ByVal j As Integer, ByVal tFilesPDF() As String, ByVal posPDF As Integer, ByRef objFile As FileInfo, ByVal ExistePDF As Boolean,
                                     ByVal IdEmpresa As String, ByVal IdTipoFactura As Integer, ByVal IdCentroCostos As Integer,
                                     ByVal Borrado As Boolean, ByVal BandProces As Boolean, ByVal RutaProces As String, Optional reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing)
        Dim rfcEmisor As String
        Dim nombreEmisor As String
        Dim RegimenFiscal As String
        Dim calleEmisor As String
        Dim noExtEmisor As String
        Dim noIntEmisor As String
        Dim coloniaEmisor As String
        Dim localidadEmisor As String
        Dim municipioEmisor As String
        Dim estadoEmisor As String
        Dim paisEmisor As String
        Dim cpEmisor As String
        'Receptor
        Dim rfcReceptor As String
        Dim nombreReceptor As String
        'Factura
        Dim Folio As String
        Dim FechaFac As String
        Dim SubTotal As Double
        Dim Total As Double
        Dim NoAprobacion As Integer = 0
        Dim AnoAprobacion As Integer = 0
        Dim NoCertificado As String
        Dim NoSerie As String
        Dim xmlDoc As XmlDocument
        Dim xmlNodesList As XmlNodeList
        Dim ExisteTimbre As Boolean
        Dim ExisteComprobante As Boolean
        Dim nsmgr As XmlNamespaceManager
        Dim versionCFDI As String = ""
        Dim LugarExpedicion As String

        Dim comprobante As XmlNode
        Dim Moneda As String
        Dim MetodoPago As String
        Dim NumCtaPago As String
        Dim TipoDeComprobante As String

        Dim RegimenFiscalNode As XmlNode
        Dim impuestosNode As XmlNode
        Dim retencionesTotalesNode As XmlNode
        Dim trasladosTotalesNode As XmlNode
        Dim conceptosNode As XmlNode
        Dim TotalIVATrasladado As Double

        Dim TotalIVARetenido As Double
        Dim ISRRetenido As Double
        Dim Uuid As String
        Dim TotalImpuestoTrasladado As Double
        Dim TotalImpuestoRetenidos As Double

        Dim RegimenFiscalProveedor As String

        Dim ListaConceptos As List(Of ConceptoCFDI)
        Dim UuidFile As String
        ' A probe read: if the XML cannot even be streamed, the error is reported and the file is
        ' skipped without throwing to Recursive.
        Try
            rfcEmisor = Trim(LeerDatoXml("Emisor", "Rfc", tFilesXML(j)))
        Catch ex As Exception
            If reportarProgreso IsNot Nothing Then
                Dim ProgresoProc As New ProgresoProcesamiento()
                ProgresoProc.Errores = {"Error: " & ex.Message & " " & tFilesXML(j)}
                reportarProgreso(ProgresoProc)
            End If
            Exit Sub
        End Try

        rfcEmisor = ""
        ' Every LeerDatoXml call reopens and rescans the file from the start, taking the first
        ' matching element in document order.
        rfcEmisor = Trim(LeerDatoXml("Emisor", "Rfc", tFilesXML(j)))
        nombreEmisor = ""
        nombreEmisor = LeerDatoXml("Emisor", "Nombre", tFilesXML(j))
        RegimenFiscal = ""

        calleEmisor = ""
        noExtEmisor = ""
        noIntEmisor = ""
        coloniaEmisor = ""
        localidadEmisor = ""
        municipioEmisor = ""
        estadoEmisor = ""
        paisEmisor = ""
        cpEmisor = ""
        rfcReceptor = ""
        rfcReceptor = Trim(LeerDatoXml("Receptor", "Rfc", tFilesXML(j)))
        nombreReceptor = ""
        nombreReceptor = Trim(LeerDatoXml("Receptor", "Nombre", tFilesXML(j)))

        LugarExpedicion = ""
        LugarExpedicion = Trim(LeerDatoXml("Receptor", "DomicilioFiscalReceptor", tFilesXML(j)))

        Folio = ""
        Folio = LeerDatoXml("Comprobante", "Folio", tFilesXML(j))
        FechaFac = LeerDatoXml("Comprobante", "Fecha", tFilesXML(j))
        SubTotal = 0
        ' The string-to-Double conversion throws on an empty or non-numeric value; that exception
        ' goes to Recursive's per-file Catch.
        SubTotal = LeerDatoXml("Comprobante", "SubTotal", tFilesXML(j))
        Total = 0
        Total = LeerDatoXml("Comprobante", "Total", tFilesXML(j))

        Dim TempString As String = ""
        NoAprobacion = 0
        ' Converted only when the attribute is present; otherwise it stays 0.
        TempString = LeerDatoXml("Comprobante", "NoAprobacion", tFilesXML(j))
        If TempString <> "" Then
            NoAprobacion = CInt(TempString)
        End If
        TempString = ""
        AnoAprobacion = 0
        If TempString <> "" Then
            AnoAprobacion = CInt(TempString)
        End If
        NoCertificado = ""
        NoCertificado = LeerDatoXml("Comprobante", "NoCertificado", tFilesXML(j))
        NoSerie = ""
        NoSerie = LeerDatoXml("Comprobante", "Serie", tFilesXML(j))

        ' bandCFDI is True if any earlier read for this file hit a prefixed element. Without a
        ' Folio, the stamp's UUID becomes both the folio sent to the service and the upload file
        ' name.
        If (bandCFDI = True And Folio = "") Then
            Folio = LeerDatoXml("TimbreFiscalDigital", "UUID", tFilesXML(j))
            UuidFile = Folio
        Else
            ' Separators are stripped so the name stays one path segment; Serie "A/B" with Folio
            ' "12" gives "AB12".
            UuidFile = NoSerie.Replace("/", "").Replace("\", "") & Folio.Replace("/", "").Replace("\", "")
        End If

        ' The full DOM is needed for XPath lookups of taxes and concepts, which the streaming
        ' reader above cannot provide.
        xmlDoc = New XmlDocument
        xmlDoc.XmlResolver = Nothing
        Try
            xmlDoc.Load(tFilesXML(j))
        Catch ex As Exception
            Throw New Exception("El archivo XML proporcionado esta dañado.")
        End Try
        ' GetElementsByTagName matches the qualified name "cfdi:Comprobante" literally, so a
        ' document using another prefix for the same namespace is treated as unprefixed.
        xmlNodesList = xmlDoc.GetElementsByTagName("cfdi:Comprobante")
        ExisteTimbre = (xmlDoc.GetElementsByTagName("TimbreFiscalDigital") IsNot Nothing)
        ExisteComprobante = (xmlDoc.GetElementsByTagName("cfdi:Comprobante")(0) IsNot Nothing)

        nsmgr = New XmlNamespaceManager(xmlDoc.NameTable)
        ' Binds prefix "f" to whichever namespace the root uses, xmlns:cfdi on a prefixed root or
        ' the default xmlns otherwise, so the same "/f:..." XPath works for both layouts. A
        ' document with neither layout throws here, and Recursive reports it.
        If (ExisteComprobante) Then
            nsmgr.AddNamespace("f", xmlDoc.GetElementsByTagName("cfdi:Comprobante")(0).Attributes("xmlns:cfdi").Value)
        Else
            nsmgr.AddNamespace("f", xmlDoc.GetElementsByTagName("Comprobante")(0).Attributes("xmlns").Value)
        End If

        ' Nothing here would make the attribute reads below throw; Recursive catches that case.
        comprobante = xmlDoc.SelectSingleNode("/f:Comprobante", nsmgr)

        ' Tries the capitalised attribute first, then the lowercase one, and falls back to an
        ' empty string.
        Try
            versionCFDI = comprobante.Attributes("Version").Value.ToString()
        Catch ex As Exception
            Try
                versionCFDI = comprobante.Attributes("version").Value.ToString()
            Catch ex2 As Exception
                versionCFDI = ""
            End Try
        End Try

        ' Each optional attribute becomes an empty string when absent, so the service always
        ' receives a value.
        Moneda = If(comprobante.Attributes("Moneda") Is Nothing, "", comprobante.Attributes("Moneda").Value)
        MetodoPago = If(comprobante.Attributes("MetodoPago") Is Nothing, "", comprobante.Attributes("MetodoPago").Value)
        NumCtaPago = If(comprobante.Attributes("NumCtaPago") Is Nothing, "", comprobante.Attributes("NumCtaPago").Value)
        TipoDeComprobante = If(comprobante.Attributes("TipoDeComprobante") Is Nothing, "", comprobante.Attributes("TipoDeComprobante").Value)

        RegimenFiscalNode = xmlDoc.SelectSingleNode("/f:Comprobante/f:Emisor/f:RegimenFiscal", nsmgr)

        impuestosNode = xmlDoc.SelectSingleNode("/f:Comprobante/f:Impuestos", nsmgr)
        retencionesTotalesNode = xmlDoc.SelectSingleNode("/f:Comprobante/f:Impuestos/f:Retenciones", nsmgr)
        trasladosTotalesNode = xmlDoc.SelectSingleNode("/f:Comprobante/f:Impuestos/f:Traslados", nsmgr)

        conceptosNode = xmlDoc.SelectSingleNode("/f:Comprobante/f:Conceptos", nsmgr)

        TotalIVATrasladado = 0
        TotalIVARetenido = 0
        ISRRetenido = 0
        Uuid = ""
        TotalImpuestoTrasladado = 0
        TotalImpuestoRetenidos = 0

        RegimenFiscalProveedor = ""

        ' Version 3.2 writes the regime as an Emisor/RegimenFiscal element, later versions as the
        ' Emisor's RegimenFiscal attribute.
        If (RegimenFiscalNode IsNot Nothing) Then
            RegimenFiscalProveedor = If(RegimenFiscalNode.Attributes("Regimen") Is Nothing, "", RegimenFiscalNode.Attributes("Regimen").Value)
        Else
            RegimenFiscalProveedor = Trim(LeerDatoXml("Emisor", "RegimenFiscal", tFilesXML(j)))
        End If

        ' The UUID comes from the first tfd:TimbreFiscalDigital; a prefixed document without one
        ' throws here, and Recursive reports it.
        If (ExisteComprobante) Then
            Uuid = xmlDoc.GetElementsByTagName("tfd:TimbreFiscalDigital")(0).Attributes("UUID").Value
        Else
            Uuid = ""
        End If

        ' Document-level totals; a missing attribute counts as 0.
        If (impuestosNode IsNot Nothing) Then
            TotalImpuestoTrasladado = If(impuestosNode.Attributes("TotalImpuestosTrasladados") Is Nothing, 0, CDbl(impuestosNode.Attributes("TotalImpuestosTrasladados").Value))
            TotalImpuestoRetenidos = If(impuestosNode.Attributes("TotalImpuestosRetenidos") Is Nothing, 0, CDbl(impuestosNode.Attributes("TotalImpuestosRetenidos").Value))
        End If


        ' Only children whose Impuesto is "002" add to TotalIVATrasladado; two such children with
        ' Importe 16.00 and 8.00 give 24.00.
        If (trasladosTotalesNode IsNot Nothing) Then
            For Each child As XmlNode In trasladosTotalesNode.ChildNodes
                If child.Attributes("Impuesto") IsNot Nothing AndAlso child.Attributes("Impuesto").Value.ToUpper() = "002" Then
                    TotalIVATrasladado += If(child.Attributes("Importe") Is Nothing, 0, Convert.ToDouble(child.Attributes("Importe").Value))
                End If
            Next

        End If

        ' One pass splits the withholdings: Impuesto "001" adds to ISRRetenido and "002" to
        ' TotalIVARetenido. Other codes are ignored, and a missing Importe adds 0.
        If (retencionesTotalesNode IsNot Nothing) Then
            For Each NodoChild As XmlNode In retencionesTotalesNode.ChildNodes
                If NodoChild.Attributes("Impuesto") IsNot Nothing AndAlso NodoChild.Attributes("Impuesto").Value.ToUpper() = "001" Then
                    ISRRetenido += If(NodoChild.Attributes("Importe") Is Nothing, 0, Convert.ToDouble(NodoChild.Attributes("Importe").Value))
                End If
                If NodoChild.Attributes("Impuesto") IsNot Nothing AndAlso NodoChild.Attributes("Impuesto").Value.ToUpper() = "002" Then
                    TotalIVARetenido += If(NodoChild.Attributes("Importe") Is Nothing, 0, Convert.ToDouble(NodoChild.Attributes("Importe").Value))
                End If
            Next
        End If

        ' One ConceptoCFDI per child of Conceptos, in document order. IdFactura is 0, numeric
        ' attributes default to 0 and text attributes to "". A document without Conceptos sends an
        ' empty array.
        ListaConceptos = New List(Of ConceptoCFDI)
        If (conceptosNode IsNot Nothing) Then
            For Each child As XmlNode In conceptosNode.ChildNodes
                Dim concepto As New ConceptoCFDI()
                concepto.IdFactura = 0
                concepto.Cantidad = If(child.Attributes("Cantidad") Is Nothing, 0, CDbl(child.Attributes("Cantidad").Value))
                concepto.Unidad = If(child.Attributes("Unidad") Is Nothing, "", child.Attributes("Unidad").Value)
                concepto.NoIdentidicacion = If(child.Attributes("NoIdentificacion") Is Nothing, "", child.Attributes("NoIdentificacion").Value)
                concepto.Descripcion = If(child.Attributes("Descripcion") Is Nothing, "", child.Attributes("Descripcion").Value)
                concepto.ValorUnitario = If(child.Attributes("ValorUnitario") Is Nothing, 0, CDbl(child.Attributes("ValorUnitario").Value))
                concepto.Importe = If(child.Attributes("Importe") Is Nothing, 0, CDbl(child.Attributes("Importe").Value))
                ListaConceptos.Add(concepto)
            Next
        End If

        ' A result of 0 or less means the receptor RFC is not known for this company.
        Dim IdReceptor As Integer
        IdReceptor = sr.ExisteRFCReceptor(IdEmpresa, rfcReceptor)

        ' An unknown receptor is registered with placeholder "1" values and
        ' DomicilioFiscalReceptor as its location, then looked up again. If the second lookup
        ' still gives 0 or less, the file is reported as not registered below.
        If (IdReceptor <= 0) Then
            sr.AgregarEmpresaReceptora(rfcReceptor, nombreReceptor, "1", "1", "1", "1", "1", "1", "1", "1", "1", LugarExpedicion, IdEmpresa)
            IdReceptor = sr.ExisteRFCReceptor(IdEmpresa, rfcReceptor)
        End If

        ' Steps run in this order: upload, optional local copy, registration with the service,
        ' then the optional delete of the originals. An exception from AgregarFacturaConImpuestos
        ' leaves the source files in place.
        If ExistePDF Then
            Try
                ' Each step inside this Try reports its error through the callback and does not
                ' rethrow, so Recursive moves on to the next file.
                If IdReceptor > 0 Then
                    ' Checked before any upload, so an RFC containing a separator stops the file
                    ' before any path is built from it.
                    ValidarSegmentoRuta(rfcReceptor)
                    ValidarSegmentoRuta(rfcEmisor)
                    sr.VerificaRFCEmisor(rfcEmisor, nombreEmisor, RegimenFiscal, calleEmisor, noExtEmisor, noIntEmisor, coloniaEmisor, localidadEmisor, municipioEmisor, estadoEmisor, paisEmisor, cpEmisor)

                    ' Upload paths are IdEmpresa/receptor/emisor/name; IdEmpresa "7", receptor
                    ' "R1", emisor "E1" and UuidFile "A200" give "7/R1/E1/A200.xml" and
                    ' "7/R1/E1/A200.pdf".
                    Dim rutaFTP1 As String = IdEmpresa & "/" & rfcReceptor & "/" & rfcEmisor & "/" & UuidFile & ".xml"
                    Dim rutaFTP2 As String = IdEmpresa & "/" & rfcReceptor & "/" & rfcEmisor & "/" & UuidFile & ".pdf"

                    UtileriasDocumentos.copiarArchivoFTP(tFilesXML(j), rutaFTP1, IdEmpresa)
                    UtileriasDocumentos.copiarArchivoFTP(tFilesPDF(posPDF), rutaFTP2, IdEmpresa)

                    ' The local copy keeps the original file names under
                    ' RutaProces\receptor\emisor and overwrites an existing copy.
                    If BandProces = True Then
                        If Not Directory.Exists(RutaProces & "\" & rfcReceptor & "\" & rfcEmisor) Then
                            Directory.CreateDirectory(RutaProces & "\" & rfcReceptor & "\" & rfcEmisor)
                        End If
                        File.Copy(tFilesXML(j), RutaProces & "\" & rfcReceptor & "\" & rfcEmisor & "\" & Path.GetFileName(tFilesXML(j)), True)
                        File.Copy(tFilesPDF(posPDF), RutaProces & "\" & rfcReceptor & "\" & rfcEmisor & "\" & Path.GetFileName(tFilesPDF(posPDF)), True)
                    End If

                    Dim resAgregarfactura As Integer
                    ' Registration runs after both uploads, with the paths prefixed by
                    ' "Biblioteca/"; if either upload throws, the invoice is not registered.
                    resAgregarfactura = sr.AgregarFacturaConImpuestos(Folio, IdEmpresa, FechaFac, SubTotal, Total, NoAprobacion, AnoAprobacion, NoCertificado, rfcEmisor, IdReceptor, "Biblioteca/" & rutaFTP1, "Biblioteca/" & rutaFTP2, IdTipoFactura, IdCentroCostos, NoSerie, TotalIVATrasladado, TotalIVARetenido, ISRRetenido, Moneda, Uuid, TotalImpuestoRetenidos, TotalImpuestoTrasladado, ListaConceptos.ToArray(), MetodoPago, NumCtaPago, RegimenFiscalProveedor, TipoDeComprobante)

                    ' Deletion comes last, so the source files are removed only after upload, copy
                    ' and registration have all returned.
                    If Borrado Then
                        objFile.Delete()
                        File.Delete(tFilesPDF(posPDF))
                    End If

                    If reportarProgreso IsNot Nothing Then
                        Dim ProgresoProc As New ProgresoProcesamiento()
                        ProgresoProc.Archivos.Append(tFilesXML(j))
                        reportarProgreso(ProgresoProc)
                    End If
                Else
                    If reportarProgreso IsNot Nothing Then
                        Dim ProgresoProc As New ProgresoProcesamiento()
                        ProgresoProc.Errores = {"Su RFC """ & rfcReceptor & """ de empresa, no está dado de alta en el sistema! " & tFilesXML(j)}
                        reportarProgreso(ProgresoProc)
                    End If
                End If
            Catch ex As Exception
                ' Only ex.Message is reported here, without the file path.
                If reportarProgreso IsNot Nothing Then
                    Dim ProgresoProc As New ProgresoProcesamiento()
                    ProgresoProc.Errores = {"Error: " & ex.Message}
                    reportarProgreso(ProgresoProc)
                End If
            End Try
        Else
            ' Same sequence as the PDF branch, for an XML that has no PDF of the same name.
            Try
                If IdReceptor > 0 Then
                    ValidarSegmentoRuta(rfcReceptor)
                    ValidarSegmentoRuta(rfcEmisor)
                    sr.VerificaRFCEmisor(rfcEmisor, nombreEmisor, RegimenFiscal, calleEmisor, noExtEmisor, noIntEmisor, coloniaEmisor, localidadEmisor, municipioEmisor, estadoEmisor, paisEmisor, cpEmisor)

                    'ruta en servidor FTP
                    Dim rutaFTP1 As String
                    ' Named like the PDF branch: Serie "A" and Folio "200" give "A200.xml".
                    rutaFTP1 = IdEmpresa & "/" & rfcReceptor & "/" & rfcEmisor & "/" & UuidFile & ".xml"

                    ' Only the XML is uploaded; the service receives an empty PDF path below.
                    UtileriasDocumentos.copiarArchivoFTP(tFilesXML(j), rutaFTP1, IdEmpresa)

                    If BandProces = True Then
                        If Not Directory.Exists(RutaProces & "\" & rfcReceptor & "\" & rfcEmisor) Then
                            Directory.CreateDirectory(RutaProces & "\" & rfcReceptor & "\" & rfcEmisor)
                        End If
                        File.Copy(tFilesXML(j), RutaProces & "\" & rfcReceptor & "\" & rfcEmisor & "\" & Path.GetFileName(tFilesXML(j)), True)
                    End If

                    Dim resAgregarfactura As Integer
                    ' The empty string in the PDF-path position tells the service call there is no
                    ' PDF for this invoice.
                    resAgregarfactura = sr.AgregarFacturaConImpuestos(Folio, IdEmpresa, FechaFac, SubTotal, Total, NoAprobacion, AnoAprobacion, NoCertificado, rfcEmisor, IdReceptor, "Biblioteca/" & rutaFTP1, "", IdTipoFactura, IdCentroCostos, NoSerie, TotalIVATrasladado, TotalIVARetenido, ISRRetenido, Moneda, Uuid, TotalImpuestoRetenidos, TotalImpuestoTrasladado, ListaConceptos.ToArray(), MetodoPago, NumCtaPago, RegimenFiscalProveedor, TipoDeComprobante)

                    If Borrado Then
                        objFile.Delete()
                    End If

                    If reportarProgreso IsNot Nothing Then
                        Dim ProgresoProc As New ProgresoProcesamiento()
                        ProgresoProc.RutaActual = tFilesXML(j)
                        reportarProgreso(ProgresoProc)
                    End If
                Else
                    If reportarProgreso IsNot Nothing Then
                        Dim ProgresoProc As New ProgresoProcesamiento()
                        ProgresoProc.Errores = {"Su RFC """ & rfcReceptor & """ de empresa, no está dado de alta en el sistema! " & tFilesXML(j)}
                        reportarProgreso(ProgresoProc)
                    End If
                End If
            Catch ex As Exception
                If reportarProgreso IsNot Nothing Then
                    Dim ProgresoProc As New ProgresoProcesamiento()
                    ProgresoProc.Errores = {"Error: " & ex.Message}
                    reportarProgreso(ProgresoProc)
                End If
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The first line is the header row and names the fields; each later non-blank line becomes one
    ''' dictionary keyed by those names. Example: header "Uuid~Estatus" with line "X~1" gives {Uuid:
    ''' X, Estatus: 1}. Only rows with a non-blank Uuid are returned, and an empty file gives an
    ''' empty list.
    ''' </summary>
    Public Shared Function ObtenerDatosTxTMetadata(ruta As String) As List(Of Dictionary(Of String, String))
        Dim oLista As New List(Of Dictionary(Of String, String))
        Try
            Using reader As New StreamReader(ruta)
                Dim headerLine As String = ""
                If Not reader.EndOfStream Then
                    headerLine = reader.ReadLine()
                    Dim headers() As String = headerLine.Split("~"c)

                    While Not reader.EndOfStream
                        Dim line As String = reader.ReadLine()
                        If String.IsNullOrWhiteSpace(line) Then Continue While

                        Dim values() As String = line.Split("~"c)

                        Dim dictionary As New Dictionary(Of String, String)

                        ' Pairs columns up to the shorter of the two arrays, so extra values are
                        ' dropped and missing trailing columns are simply absent keys.
                        For i As Integer = 0 To Math.Min(headers.Length, values.Length) - 1
                            Dim header As String = headers(i).Trim()
                            Dim datoMeta As String = values(i).Trim()
                            ' Indexer assignment: a repeated header name keeps the last column's
                            ' value.
                            dictionary(header) = datoMeta
                        Next

                        If dictionary.ContainsKey("Uuid") AndAlso Not String.IsNullOrWhiteSpace(dictionary("Uuid")) Then
                            oLista.Add(dictionary)
                        End If
                    End While
                End If
            End Using
        Catch ex As Exception
            ' Any read failure is rethrown with a message prefix; ProcesarMetadata's per-file
            ' Catch counts and reports it.
            Throw New Exception("Error al leer el archivo de metadatos: " & ex.Message)
        End Try
        Return oLista
    End Function

    ''' <summary>
    ''' Scans each input root for .txt metadata files and updates each listed invoice's status
    ''' through the Metadata web service. It builds and returns a text summary, while errors are
    ''' also logged and sent to the optional callback.
    ''' </summary>
    Public Shared Function ProcesarMetadata(rutasEntrada() As String, IdEmpresa As String, ProcesarSubdirectorios As Boolean, borrado As Boolean, BandProces As Boolean, RutaProces As String, Optional reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing) As String
        Dim resumen As New System.Text.StringBuilder()
        Dim archivosProcesados As Integer = 0
        Dim archivosConError As Integer = 0
        Dim ProgresoProc As New ProgresoProcesamiento()

        ' A text file is processed only when its immediate parent folder has one of these names,
        ' compared case-insensitively; files elsewhere are skipped and not counted.
        Dim carpetasEmpresa As New List(Of String) From {
            "Ingresos - recibidos",
            "Retenciones - emitidas",
            "Retenciones - recibidas",
            "Pagos - recibidos",
            "Pagos - emitidos",
            "Ingresos - emitidos"
        }

        Try
            ' Controls whether .txt files in subfolders are found as well, which is how files
            ' inside the six named folders are reached from a root above them.
            Dim opcionBusqueda As System.IO.SearchOption = If(ProcesarSubdirectorios, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)

            For Each rutaEntrada In rutasEntrada
                ' A missing root returns at once with an error string: later roots are not
                ' processed, and the summary built so far is discarded.
                If Not System.IO.Directory.Exists(rutaEntrada) Then
                    Return "Error: La ruta especificada no existe: " & rutaEntrada
                End If

                ' Files are found anywhere below the root when subdirectories are enabled, but the
                ' parent-folder check below still decides which ones are processed.
                Dim archivosTXT As String() = System.IO.Directory.GetFiles(rutaEntrada, "*.txt", opcionBusqueda)

                If archivosTXT.Length = 0 Then
                    Utilerias.RegistrarEvento("No se encontraron archivos Metadata en la ruta: " & rutaEntrada & " (incluyendo subdirectorios)")
                    Continue For
                End If

                Console.WriteLine("Se encontraron " & archivosTXT.Length & " archivos de Metadata (incluyendo subdirectorios)")
                resumen.AppendLine("Procesando archivos Metadata (incluyendo subdirectorios)...")
                resumen.AppendLine("Ruta base: " & rutaEntrada)
                resumen.AppendLine("Total de archivos encontrados: " & archivosTXT.Length)
                resumen.AppendLine("----------------------------------------")

                For Each archivoTXT As String In archivosTXT
                    Try
                        ' Removes the root from the path; root "C:\in" and file "C:\in\Pagos -
                        ' emitidos\m.txt" give "Pagos - emitidos\m.txt".
                        Dim rutaRelativa As String = archivoTXT.Replace(rutaEntrada, "").TrimStart("\"c, "/"c)

                        Console.WriteLine("Procesando: " & rutaRelativa)
                        resumen.AppendLine("Archivo: " & rutaRelativa)
                        resumen.AppendLine("Ruta completa: " & archivoTXT)

                        ' Takes the last folder name of the file's directory, for example "Pagos -
                        ' emitidos".
                        Dim carpetaPadre As String = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(archivoTXT))

                        If carpetasEmpresa.Contains(carpetaPadre, StringComparer.OrdinalIgnoreCase) Then
                            Dim oLista As List(Of Dictionary(Of String, String)) = ObtenerDatosTxTMetadata(archivoTXT)

                            For Each oMetadata In oLista
                                If oMetadata IsNot Nothing AndAlso oMetadata.Count > 0 Then
                                    ' Estatus "0" maps to "Cancelado" and any other value to
                                    ' "Vigente". A row without an Estatus or FechaCancelacion
                                    ' column throws KeyNotFoundException, which skips the rest of
                                    ' that file.
                                    Dim Estatus As String = If(oMetadata("Estatus") = "0", "Cancelado", "Vigente")
                                    ' A blank cancellation date is sent as an empty string,
                                    ' otherwise as its trimmed value.
                                    Dim FCancelacion As String = If(String.IsNullOrWhiteSpace(oMetadata("FechaCancelacion").Trim()), "", oMetadata("FechaCancelacion").Trim())

                                    Dim MetadataService As New wsMetadata.Metadata()
                                    Dim idActualizado As Integer = 0
                                    idActualizado = MetadataService.ActualizarEstatusFacturaMetadata(oMetadata("Uuid"), Estatus, FCancelacion)

                                    ' Counted once per metadata row sent to the service, so one
                                    ' file with many rows adds many to this total.
                                    archivosProcesados += 1
                                    resumen.AppendLine("Estado: Procesado exitosamente")
                                Else
                                    archivosConError += 1
                                    resumen.AppendLine("Estado: Error - No se extrajo contenido")
                                End If
                            Next

                            If BandProces = True Then
                                ' Copies keep their path below the input folder, so same-named
                                ' files from different subfolders stay apart.
                                UtileriasDocumentos.copiarAProcesados(archivoTXT, RutaProces, rutaRelativa)
                            End If
                            ' Deletion follows the optional copy, and only after every row of the
                            ' file has been sent.
                            If borrado = True Then
                                File.Delete(archivoTXT)
                            End If
                        End If

                    Catch exArchivo As Exception
                        ' A failing file is counted once, and its earlier rows stay updated. It is
                        ' neither copied nor deleted, because those steps come after the row loop.
                        archivosConError += 1
                        If reportarProgreso IsNot Nothing Then
                            ProgresoProc.Errores = {exArchivo.Message}
                            reportarProgreso(ProgresoProc)
                        End If
                        Utilerias.RegistrarError("Ocurrió un error inesperado al procesar el PDF:" & System.IO.Path.GetFileName(archivoTXT))
                        resumen.AppendLine("Estado: Error al procesar el archivo - " & exArchivo.Message)
                        Console.WriteLine($"Error en archivo {System.IO.Path.GetFileName(archivoTXT)}: {exArchivo.Message}")
                    End Try
                Next
            Next

            resumen.AppendLine("")
            resumen.AppendLine("RESUMEN:")
            resumen.AppendLine("Total de archivos Metadata procesados exitosamente: " & archivosProcesados)
            resumen.AppendLine("Total de archivos Metadata con errores: " & archivosConError)

            Console.WriteLine("Proceso completado. Archivos Metadata procesados: " & archivosProcesados & ", Errores: " & archivosConError)

        Catch ex As Exception
            ' Catches errors outside the per-file handling; the summary returned still holds the
            ' lines written before the failure, but not the totals.
            Utilerias.RegistrarError("Error general al procesar los txt de Metadata:" & ex.Message)
            If reportarProgreso IsNot Nothing Then
                ProgresoProc.Errores = {ex.Message}
                reportarProgreso(ProgresoProc)
            End If
        End Try
        ' Returned whether or not the outer Catch ran; only a missing root returns something else.
        Return resumen.ToString()
    End Function
End Class
