Imports System.IO
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener

Public Class OpinionCumplimiento
    Private Shared sr As New SerRegBibliotecaDig.RegistroBibliotecaDigSoapClient
    ''' <summary>
    ''' Same flow as BuzonSAT.ProcesarBuzonSAT. A missing folder returns one error line
    ''' immediately. Per-file failures are counted and the loop continues.
    ''' </summary>
    Public Shared Function ProcesarOpinionesCumplimiento(rutasEntrada() As String, IdEmpresa As String, ProcesarSubdirectorios As Boolean,
                                            Borrado As Boolean, BandProces As Boolean, RutaProces As String, Optional reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing) As String
        Dim resultado As New System.Text.StringBuilder()
        Dim archivosProcesados As Integer = 0
        Dim archivosConError As Integer = 0
        Dim progreso As New ProgresoProcesamiento

        Try
            For Each rutaEntrada In rutasEntrada

                ' Verificar que la ruta existe
                If Not Directory.Exists(rutaEntrada) Then
                    Return "Error: La ruta especificada no existe: " & rutaEntrada
                End If

                ' Buscar archivos PDF que comienzan con "OP"
                Dim archivosPDF() As String

                If ProcesarSubdirectorios Then
                    ' Buscar recursivamente en todos los subdirectorios
                    archivosPDF = Directory.GetFiles(rutaEntrada, "OP*.pdf", SearchOption.AllDirectories)
                Else
                    ' Buscar solo en el directorio específico
                    archivosPDF = Directory.GetFiles(rutaEntrada, "OP*.pdf", SearchOption.TopDirectoryOnly)
                End If

                If archivosPDF.Length = 0 Then
                    Utilerias.RegistrarEvento("No se encontraron archivos PDF con prefijo 'OP' en la ruta: " & rutaEntrada & " (incluyendo subdirectorios)")
                    Continue For
                End If

                Console.WriteLine("Se encontraron " & archivosPDF.Length & " archivos PDF con prefijo 'OP' (incluyendo subdirectorios)")
                resultado.AppendLine("Procesando archivos PDF con prefijo 'OP' (incluyendo subdirectorios)...")
                resultado.AppendLine("Ruta base: " & rutaEntrada)
                resultado.AppendLine("Total de archivos encontrados: " & archivosPDF.Length)
                resultado.AppendLine("----------------------------------------")

                ' Procesar cada archivo PDF encontrado
                For Each archivoPDF In archivosPDF
                    Try
                        ' Obtener la ruta relativa desde la ruta de entrada original
                        Dim rutaRelativa As String = archivoPDF.Replace(rutaEntrada, "").TrimStart("\"c, "/"c)

                        Console.WriteLine("Procesando: " & rutaRelativa)
                        resultado.AppendLine("Archivo: " & rutaRelativa)
                        resultado.AppendLine("Ruta completa: " & archivoPDF)
                        ' Success is judged by non-empty returned text. The overload catches
                        ' its own errors and returns "" when the fields, date, registration or
                        ' upload fail, as for a PDF with no extractable text or one that cannot
                        ' be opened; such a file counts as an error and stays in place.
                        Dim textoExtraido As String = ProcesarOpinionCumplimiento(archivoPDF, IdEmpresa)

                        If Not String.IsNullOrEmpty(textoExtraido) Then
                            ' The copy runs before the delete and keeps the file's path below
                            ' the input folder; a copy from an earlier run is overwritten.
                            If BandProces Then
                                UtileriasDocumentos.copiarAProcesados(archivoPDF, RutaProces, rutaRelativa)
                            End If
                            If Borrado Then
                                File.Delete(archivoPDF)
                            End If
                            archivosProcesados += 1
                            resultado.AppendLine("Estado: Procesado exitosamente")

                        Else
                            archivosConError += 1
                            resultado.AppendLine("Estado: Error - No se extrajo contenido")
                        End If
                    Catch ex As Exception
                        ' Only copy, delete or report failures arrive here.
                        archivosConError += 1
                        If reportarProgreso IsNot Nothing Then
                            progreso.Errores = {ex.Message}
                            reportarProgreso(progreso)
                        End If
                        Utilerias.RegistrarError("Ocurrió un error inesperado al procesar el PDF:" & Path.GetFileName(archivoPDF))
                        Console.WriteLine("Error al procesar " & Path.GetFileName(archivoPDF) & ": " & ex.Message)
                        resultado.AppendLine("Estado: Error - " & ex.Message)
                    End Try
                    If reportarProgreso IsNot Nothing Then
                        progreso.RutaActual = archivoPDF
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
            Console.WriteLine("Error general al procesar opiniones de cumplimiento: " & ex.Message)
            Utilerias.RegistrarError("Error general al procesar opiniones de cumplimiento:" & ex.Message)
            If reportarProgreso IsNot Nothing Then
                progreso.Errores = {ex.Message}
                reportarProgreso(progreso)
            End If
            resultado.AppendLine("Error general: " & ex.Message)
        End Try

        Return resultado.ToString()
    End Function

    ''' <summary>
    ''' Returns the text of all pages, each followed by a NewLine, or "" if the PDF cannot be
    ''' read or its fields, registration or upload fail after the text is read.
    ''' </summary>
    Public Shared Function ProcesarOpinionCumplimiento(rutaArchivo As String, IdEmpresa As String) As String
        Dim texto As String = ""
        Try
            Using reader As New PdfReader(rutaArchivo)
                Using pdfDoc As New PdfDocument(reader)
                    Dim numPages As Integer = pdfDoc.GetNumberOfPages()

                    ' iText numbers pages from 1 up to the page count inclusive. A strategy keeps
                    ' the text of every page it has read, so each page gets a new one.
                    For i As Integer = 1 To numPages
                        Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                        Dim page As PdfPage = pdfDoc.GetPage(i)
                        Dim textFromPage As String = PdfTextExtractor.GetTextFromPage(page, strategy)
                        texto &= textFromPage & Environment.NewLine
                    Next
                End Using
            End Using


            ' Convertir para búsqueda
            Dim contenido As String = texto

            ' RFC y Folio
            Dim matchRFC = System.Text.RegularExpressions.Regex.Match(contenido, "RFC\s+Folio\s*\r?\n([A-Z0-9]+)\s+([A-Z0-9]+)")
            ' Takes the text after the line containing "Nombre", up to the first POSITIVO or
            ' NEGATIVO. It is "" when not found. .NET regex allows this variable-length
            ' lookbehind.
            Dim Nombre = System.Text.RegularExpressions.Regex.Match(contenido, "(?<=Nombre.*\n)[A-Z][A-Z0-9\s]+?(?=\s+(POSITIVO|NEGATIVO))").Value.Trim()
            ' A failed match yields empty group values, so a missing header gives "" for rfc
            ' and folio; an empty rfc is thrown below.
            Dim rfc = matchRFC.Groups(1).Value
            Dim folio = matchRFC.Groups(2).Value
            If rfc = "" Then Throw New FormatException("No se encontró el RFC en el documento PDF")

            ' Sentido: NEGATIVO o POSITIVO
            Dim sentido = System.Text.RegularExpressions.Regex.Match(contenido, "NEGATIVO|POSITIVO").Value

            ' Fecha
            Dim fecha = System.Text.RegularExpressions.Regex.Match(contenido, "\d{1,2} de \w+ de \d{4} a las \d{2}:\d{2} horas").Value

            ' Encabezado de tabla
            Dim encabezado = System.Text.RegularExpressions.Regex.Match(contenido, "(?s)(Cumplimiento de obligaciones)").Value

            ' Declaración anual de ISR y Ejercicio
            Dim obligacion = System.Text.RegularExpressions.Regex.Match(contenido, "(?s)(Declaración anual de ISR.*\d{4})").Value

            ' Insertar en la base de datos
            Dim idrfc = sr.ExisteRFCReceptor(CInt(IdEmpresa), rfc)
            Dim wsOpinion As New wsOpinionCumplimiento.OpinionCumplimiento
            Dim fechaEmisionParsed As Date
            ' For example, "5 de marzo de 2024 a las 14:30 horas" parses with es-MX month
            ' names to 2024-03-05 14:30. The regex requires a two-digit hour, which matches
            ' HH.
            If Not String.IsNullOrEmpty(fecha) Then
                Dim culturaInfo As New Globalization.CultureInfo("es-MX")
                ' A month word that is not an es-MX month name throws FormatException. The
                ' catch below then skips registration and upload.
                fechaEmisionParsed = DateTime.ParseExact(fecha, "d 'de' MMMM 'de' yyyy 'a las' HH:mm 'horas'", culturaInfo)
            Else
                ' This is caught below, and "" is returned, so the file counts as an error.
                Throw New FormatException("No se encontró la fecha en el documento PDF")
            End If
            ' Id 0 is always sent. idrfc comes from ExisteRFCReceptor using the RFC extracted
            ' above.
            Dim idtexto = wsOpinion.AgregarOpinionCumplimiento(0, rfc, Nombre, sentido, fechaEmisionParsed, encabezado, obligacion, folio, idrfc, Path.GetFileName(rutaArchivo))

            ' A zero id means nothing was stored: the file is neither logged nor uploaded.
            If idtexto = 0 Then
                Console.WriteLine("Error al agregar Opinión de Cumplimiento")
                Return ""
            End If

            ' Registrar el evento de procesamiento
            Dim nombreArchivo As String = Path.GetFileName(rutaArchivo)
            Utilerias.RegistrarEvento("PDF de opinión de cumplimiento procesado:" & nombreArchivo)
            'FTP
            UtileriasDocumentos.copiarArchivoFTP(rutaArchivo, rfc & "/OP/" & nombreArchivo, CInt(IdEmpresa))

            Console.WriteLine("Nombre: " & Nombre)
            Console.WriteLine("RFC: " & rfc)
            Console.WriteLine("Sentido: " & sentido)
            Console.WriteLine("Fecha emisión: " & fecha)
            Console.WriteLine("Encabezado: " & encabezado)
            Console.WriteLine("Obligación: " & obligacion)

        Catch ex As Exception
            Console.WriteLine("Error al extraer texto del PDF: " & ex.Message)
            texto = ""
        End Try

        Return texto
    End Function
End Class
