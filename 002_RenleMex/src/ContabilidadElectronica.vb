Imports System.Text
Imports System.Text.RegularExpressions

Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener

''' <summary>
''' Handles electronic accounting acknowledgements: PDFs whose names start with AR or APA,
''' registered through the web service and uploaded by FTP.
''' </summary>
Public Class ContabilidadElectronica
    ''' <summary>
    ''' One shared SOAP client serves every call in the class.
    ''' </summary>
    Private Shared sr As New SerRegBibliotecaDig.RegistroBibliotecaDigSoapClient
    ''' <summary>
    ''' Procesa los archivos PDF de acuses de contabilidad electrónica (incluyendo subdirectorios)
    ''' </summary>
    ''' <param name="rutasEntrada">Rutas de los directorios a procesar</param>
    ''' <param name="borrado">Indica si se deben borrar los archivos después de procesarlos</param>
    ''' <returns>String con el resultado del procesamiento</returns>
    Public Shared Function ProcesarAcuses(rutasEntrada As String(), IdEmpresa As String, ProcesarSubdirectorios As Boolean, borrado As Boolean, BandProces As Boolean, RutaProces As String, Optional reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing) As String
        ' The report is always returned; after a general error it ends where the error happened,
        ' without the summary.
        Dim resultado As New StringBuilder()
        Dim archivosProcesados As Integer = 0
        Dim archivosConError As Integer = 0
        Dim progreso As New ProgresoProcesamiento()
        Try
            ' Recorrer las rutas de entrada
            For Each rutaEntrada As String In rutasEntrada
                ' Verificar que el directorio existe
                If Not IO.Directory.Exists(rutaEntrada) Then
                    ' A missing folder returns only this message; report lines already built for
                    ' earlier folders are discarded.
                    Return "Error: La ruta especificada no existe: " & rutaEntrada
                End If

                ' Obtener todos los archivos PDF que empiecen con "AR" o "APA" incluyendo subdirectorios
                Dim searchOption As IO.SearchOption = If(ProcesarSubdirectorios, IO.SearchOption.AllDirectories, IO.SearchOption.TopDirectoryOnly)
                Dim todosLosPDF As String() = IO.Directory.GetFiles(rutaEntrada, "*.pdf", searchOption)

                ' Prefixes compare ordinal and case-insensitive; "APA" needs its own test because
                ' it does not start with "AR".
                Dim archivosPDF As String() = todosLosPDF.Where(
                    Function(archivo)
                        Dim nombreArchivo As String = IO.Path.GetFileName(archivo)
                        Return nombreArchivo.StartsWith("AR", StringComparison.OrdinalIgnoreCase) OrElse
                               nombreArchivo.StartsWith("APA", StringComparison.OrdinalIgnoreCase)
                    End Function).ToArray()

                If archivosPDF.Length = 0 Then
                    Utilerias.RegistrarEvento("No se encontraron archivos PDF con prefijo 'AR' o 'APA' en la ruta: " & rutaEntrada & " (incluyendo subdirectorios)")
                    Continue For
                End If

                Console.WriteLine("Se encontraron " & archivosPDF.Length & " archivos PDF con prefijo 'AR' o 'APA' (incluyendo subdirectorios)")
                resultado.AppendLine("Procesando archivos PDF con prefijo 'AR' o 'APA' (incluyendo subdirectorios)...")
                resultado.AppendLine("Ruta base: " & rutaEntrada)
                resultado.AppendLine("Total de archivos encontrados: " & archivosPDF.Length)
                resultado.AppendLine("----------------------------------------")

                For Each archivo As String In archivosPDF
                    Try
                        ' Obtener la ruta relativa para mostrar el archivo actual
                        Dim rutaRelativa As String = archivo.Replace(rutaEntrada, "").TrimStart("\"c, "/"c)
                        Console.WriteLine("Procesando: " & rutaRelativa)

                        resultado.AppendLine("Archivo: " & rutaRelativa)
                        resultado.AppendLine("Ruta completa: " & archivo)
                        ' A non-empty text counts as success; ProcesarAcuse returns "" when the
                        ' web service refuses the acknowledgement or a later step fails.
                        Dim contenido As String = ContabilidadElectronica.ProcesarAcuse(archivo, IdEmpresa)

                        If Not String.IsNullOrEmpty(contenido) Then
                            ' Realizar respaldo
                            If BandProces = True Then
                                ' The copy keeps the file's path below the input folder, whose
                                ' folders are created. If the copy still throws, the file counts
                                ' only as an error and is not deleted, though it was already
                                ' registered and uploaded.
                                UtileriasDocumentos.copiarAProcesados(archivo, RutaProces, rutaRelativa)
                            End If


                            ' Borrar archivo si es necesario
                            If borrado Then
                                ' Runs only after a backup copy that did not throw, when backup is
                                ' on.
                                IO.File.Delete(archivo)
                            End If
                            archivosProcesados += 1
                            resultado.AppendLine("Estado: Procesado exitosamente")
                        Else
                            archivosConError += 1
                            resultado.AppendLine("Estado: Error - No se extrajo contenido")
                        End If
                    Catch ex As Exception
                        archivosConError += 1
                        If reportarProgreso IsNot Nothing Then
                            progreso.Errores = New String() {ex.Message}
                            reportarProgreso(progreso)
                        End If
                        Utilerias.RegistrarError("Ocurrió un error inesperado al procesar el PDF:" & IO.Path.GetFileName(archivo))
                        resultado.AppendLine("Estado: Error al procesar el archivo - " & ex.Message)
                    End Try

                    ' Progress is reported after every file; Errores is then cleared, because the
                    ' object is reused.
                    If reportarProgreso IsNot Nothing Then
                        progreso.RutaActual = archivo
                        progreso.Archivos = archivosPDF
                        progreso.TotalArchivos = archivosPDF.Length
                        reportarProgreso(progreso)
                        progreso.Errores = Array.Empty(Of String)()
                    End If

                    resultado.AppendLine("----------------------------------------")
                Next
            Next

            resultado.AppendLine("")
            resultado.AppendLine("RESUMEN:")
            resultado.AppendLine("Total de archivos procesados exitosamente: " & archivosProcesados)
            resultado.AppendLine("Total de archivos con errores: " & archivosConError)

            Console.WriteLine("Proceso completado. Archivos procesados: " & archivosProcesados & ", Errores: " & archivosConError)

        Catch ex As Exception
            Utilerias.RegistrarError("Error general al procesar los PDF de Acuses:" & ex.Message)
            If reportarProgreso IsNot Nothing Then
                progreso.Errores = New String() {ex.Message}
                reportarProgreso(progreso)
            End If
        End Try

        Return resultado.ToString()
    End Function

    ''' <summary>
    ''' Extrae información específica de un acuse de contabilidad electrónica en formato PDF utilizando iText7.
    ''' </summary>
    ''' <param name="rutaArchivo">Ruta del archivo PDF del acuse de contabilidad electrónica</param>
    ''' <returns>Texto extraído del PDF</returns>
    Public Shared Function ProcesarAcuse(rutaArchivo As String, IdEmpresa As String) As String
        ' Returns the full PDF text, or an empty string if the file could not be read or the
        ' acknowledgement was not registered and uploaded.
        Dim texto As String = ""

        Try
            'Texto procesado del PDF.
            Using reader As New PdfReader(rutaArchivo)
                Using pdfDoc As New PdfDocument(reader)
                    Dim numberOfPages As Integer = pdfDoc.GetNumberOfPages()

                    ' A strategy keeps the text of every page it has read, so each page gets a new
                    ' one.
                    For i As Integer = 1 To numberOfPages
                        Dim textExtractor As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                        Dim page As PdfPage = pdfDoc.GetPage(i)
                        Dim pageText As String = PdfTextExtractor.GetTextFromPage(page, textExtractor)
                        texto = texto & pageText & Environment.NewLine
                    Next
                End Using
            End Using

            'Obtener la infromacion requerida.
            ' IgnoreCase lets labels and the uppercase classes match either case; Multiline makes
            ' ^ and $ match at each line.
            Dim options As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Multiline
            ' Extraer tipo de documento (ACUSE DE ...)
            Dim matchTipoDoc As Match = Regex.Match(texto, "ACUSE DE [A-ZÁÉÍÓÚÑ\s]+", options)
            Dim documento As String = ""
            ' \s in the class crosses line breaks, so only the first line of the match is kept as
            ' the document type.
            If matchTipoDoc.Success Then
                ' Limpiar la coincidencia para quitar cualquier salto de línea o texto adicional
                documento = Regex.Match(matchTipoDoc.Value, "^[^\r\n]+", options).Value.Trim()
            End If
            ' Extraer folio - coincide solo con dígitos después de "Folio:"
            Dim folio As String = Regex.Match(texto, "Folio:\s*([0-9]+)", options).Groups(1).Value.Trim()
            ' Extraer fecha y hora de aceptación
            Dim fechaHoraAceptacion As String = Regex.Match(texto, "Fecha y Hora de Aceptación:\s*([0-9\s-:]+)", options).Groups(1).Value.Trim()
            ' Extraer fecha y hora de recepción (cuando exista)
            Dim patronRecepcion As String = "Fecha y Hora de Recepción:\s*([0-9\s-:]+)"
            ' Reception time is optional; when absent it stays empty and is sent as
            ' DateTime.MinValue.
            Dim matchRecepcion As Match = Regex.Match(texto, patronRecepcion, options)
            Dim fechaHoraRecepcion As String = ""
            If matchRecepcion.Success Then
                fechaHoraRecepcion = matchRecepcion.Groups(1).Value.Trim()
            End If
            ' Extraer RFC del contribuyente
            Dim rfc As String = Regex.Match(texto, "RFC del Contribuyente:\s*([A-Z0-9]+)", options).Groups(1).Value.Trim()
            If rfc = "" Then Throw New FormatException("No se encontró el RFC en el documento PDF")
            ' Extraer periodo(s)
            Dim periodo As String = Regex.Match(texto, "Periodo:\s*([0-9\s-]+)", options).Groups(1).Value.Trim()
            ' The earlier "Periodo:" pattern needs the colon right after the word, so it cannot
            ' pick up this label.
            Dim periodoInicioVigencia As String = Regex.Match(texto, "Periodo inicio de vigencia:\s*([0-9\s-]+)", options).Groups(1).Value.Trim()
            ' Extraer nombre del archivo ZIP
            Dim archivoZip As String = Regex.Match(texto, "Nombre del Archivo:\s*([\w.-]+)", options).Groups(1).Value.Trim()
            ' Extraer tipo de archivo
            Dim tipoArchivo As String = Regex.Match(texto, "Tipo de Archivo:\s*([^\r\n]+)", options).Groups(1).Value.Trim()
            ' Extraer tipo de envío
            Dim tipoEnvio As String = Regex.Match(texto, "Tipo de Envío:\s*([^\r\n]+)", options).Groups(1).Value.Trim()
            ' Extraer motivo
            Dim motivo As String = Regex.Match(texto, "Motivo:\s*([^\r\n]+)", options).Groups(1).Value.Trim()
            ' Extraer estatus (RECIBIDO, ACEPTADO, etc.)
            Dim estatus As String = Regex.Match(texto, "Estatus:\s*([^\r\n]+)", options).Groups(1).Value.Trim()
            ' Extraer número de serie del certificado SAT
            Dim noSerieCertificadoSAT As String = Regex.Match(texto, "No de Serie del Certificado del SAT:\s*([0-9]+)", options).Groups(1).Value.Trim()
            ' Extraer fecha y hora de certificación
            Dim fechaHoraCertificacion As String = Regex.Match(texto, "Fecha y Hora de Certificación:\s*([0-9\s-:]+)", options).Groups(1).Value.Trim()
            ' Extraer cadena original - capturando mejor el texto sin cortarlo
            Dim patronCadenaOriginal As String = "(\|\|1\.1\|[^\r\n\|]+(?:\|[^\r\n\|]+)*\|\|)"
            ' Expects "||1.1|", fields split by "|", and a closing "||", all on one line;
            ' otherwise the text after "digital del SAT:" up to "Sello del SAT:" is taken across
            ' lines.
            Dim matchCadena As Match = Regex.Match(texto, patronCadenaOriginal, options)
            Dim cadenaOriginalSAT As String = ""
            If matchCadena.Success Then
                cadenaOriginalSAT = matchCadena.Groups(1).Value.Trim()
            Else
                ' Patrón alternativo si el primero no coincide
                cadenaOriginalSAT = Regex.Match(texto, "digital del SAT:\s*([^\r\n]+(?:[\r\n]+[^\r\n]+)*?)(?=\s*Sello del SAT:)", options).Groups(1).Value.Trim()
            End If
            ' Extraer sello digital del SAT - capturando el texto completo incluso con saltos de línea
            ' hasta el final del texto (\Z, no el fin de cada línea), una línea en blanco o una
            ' línea con caracteres que no son del sello.
            Dim patronSelloSAT As String = "Sello del SAT:\s*([A-Za-z0-9+/=\s\r\n]+?)(?=(?:\Z|\r\n\r\n|\r?\n[^\r\n]*[^A-Za-z0-9+/=\s]))"
            ' Whitespace inside the capture is stripped on the next line so the seal is sent as
            ' one unbroken Base64 string.
            Dim selloSAT As String = Regex.Match(texto, patronSelloSAT, options).Groups(1).Value.Trim()
            ' Eliminar saltos de línea y espacios del sello SAT para tener una sola cadena
            selloSAT = Regex.Replace(selloSAT, "[\r\n\s]+", "")

            ' Obtener id de receptor.
            Dim idReceptor As Integer = sr.ExisteRFCReceptor(CInt(IdEmpresa), rfc)

            ' Guardar los datos extraídos en la base de datos mediante un servicio web.
            Dim wsAcuses As wsAcusesContabilidadElectronica.AcusesContabilidadElectronica = New wsAcusesContabilidadElectronica.AcusesContabilidadElectronica
            Dim respuesta As Integer
            ' Empty dates go as DateTime.MinValue; others go through DateTime.Parse with the
            ' current culture, and an unreadable date throws, skipping registration and upload.
            respuesta = wsAcuses.AgregarAcuse(documento, folio, If(String.IsNullOrEmpty(fechaHoraAceptacion), DateTime.MinValue, DateTime.Parse(fechaHoraAceptacion)), If(String.IsNullOrEmpty(fechaHoraRecepcion), DateTime.MinValue, DateTime.Parse(fechaHoraRecepcion)), rfc, periodoInicioVigencia, periodo, archivoZip, tipoArchivo, idReceptor,
                                                     tipoEnvio, motivo, estatus, noSerieCertificadoSAT, If(String.IsNullOrEmpty(fechaHoraCertificacion), DateTime.MinValue, DateTime.Parse(fechaHoraCertificacion)), cadenaOriginalSAT, selloSAT, 0, IO.Path.GetFileName(rutaArchivo))

            ' Any non-zero reply counts as success here, negative included.
            If respuesta <> 0 Then
                Utilerias.RegistrarEvento("PDF de Contabilidad Electrónica procesado: " & IO.Path.GetFileName(rutaArchivo))
                'Copiamos al servidor FTP registrado.
                Dim nombreArchivo As String
                nombreArchivo = IO.Path.GetFileName(rutaArchivo)
                ' Remote path is "{rfc}/ContabilidadElectronica/{file name}".
                UtileriasDocumentos.copiarArchivoFTP(rutaArchivo, rfc & "/ContabilidadElectronica/" & nombreArchivo, CInt(IdEmpresa))
            Else
                Utilerias.RegistrarError("No se logró procesar el PDF de Contabilidad Electrónica: " & IO.Path.GetFileName(rutaArchivo))
                texto = ""
            End If

            ' También mantener la impresión en consola para revisar
            Console.WriteLine("--- DATOS EXTRAÍDOS DEL ACUSE ---")
            Console.WriteLine("Documento: " & documento)
            Console.WriteLine("Folio: " & folio)
            Console.WriteLine("Fecha Aceptación: " & fechaHoraAceptacion)
            Console.WriteLine("Fecha Recepción: " & fechaHoraRecepcion)
            Console.WriteLine("RFC: " & rfc)
            Console.WriteLine("Periodo: " & periodo)
            Console.WriteLine("Periodo Inicio Vigencia: " & periodoInicioVigencia)
            Console.WriteLine("Archivo ZIP: " & archivoZip)
            Console.WriteLine("Tipo Archivo: " & tipoArchivo)
            Console.WriteLine("Tipo Envio: " & tipoEnvio)
            Console.WriteLine("Motivo: " & motivo)
            Console.WriteLine("Estatus: " & estatus)
            Console.WriteLine("No Serie: " & noSerieCertificadoSAT)
            Console.WriteLine("Fecha Certificación: " & fechaHoraCertificacion)
            Console.WriteLine("Cadena Original: " & cadenaOriginalSAT)
            Console.WriteLine("Sello del SAT: " & selloSAT)

        Catch ex As Exception
            ' Errors only reach the console, not the error log; "" is returned, so the caller
            ' counts the file as an error.
            Console.WriteLine("Error al extraer texto del PDF: " & ex.Message)
            texto = ""
        End Try

        Return texto
    End Function

End Class
