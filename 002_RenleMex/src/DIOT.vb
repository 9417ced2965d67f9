Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener
Imports System.Web.Services

''' <summary>
''' Reads DIOT PDFs, registers them through the DIOT web service and uploads each file by FTP under
''' its RFC.
''' </summary>
Public Class DIOT
    Private Shared sr As New SerRegBibliotecaDig.RegistroBibliotecaDigSoapClient
    ''' <summary>
    ''' Funcion para procesar los archivos PDF de DIOT en las rutas especificadas con la opcion de incluir SuBdirectorios
    ''' </summary>
    ''' <param name="rutasEntrada">Parametro para especificar las rutas de entrada</param>
    ''' <param name="ProcesarSubdirectorios">parametro para establecer la opcion de procesar subdirectorios</param>
    ''' <param name="Borrado">Parametro para eliminar los archivos PDF de la ruta original</param>
    ''' <returns>Devuelve un String</returns>
    Public Shared Function ProcesarDIOTs(rutasEntrada() As String, ByVal IdEmpresa As String, ByVal ProcesarSubdirectorios As Boolean, ByVal Borrado As Boolean, ByVal BandProces As Boolean, ByVal RutaProces As String, Optional reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing) As String
        ' Collects the text report that is returned to the caller.
        Dim sb As New StringBuilder
        Dim Confirmado As Integer = 0
        Dim NoConfirmado As Integer = 0
        Dim progreso As New ProgresoProcesamiento()
        Try
            ' An empty array yields only the summary, with zero totals.
            For Each rutaEntrada In rutasEntrada
                ' Verificar si la ruta de entrada existe
                If Not Directory.Exists(rutaEntrada) Then
                    ' A missing folder returns only this message, and the report built so far is
                    ' discarded.
                    Return "Error: La ruta especificada no existe: " & rutaEntrada
                End If
                Dim archivosPDF As String()
                If ProcesarSubdirectorios Then
                    archivosPDF = Directory.GetFiles(rutaEntrada, "DIOT*.pdf", SearchOption.AllDirectories)
                Else
                    archivosPDF = Directory.GetFiles(rutaEntrada, "DIOT*.pdf", SearchOption.TopDirectoryOnly)
                End If
                If archivosPDF.Length = 0 Then
                    ' The message mentions subdirectories even when only the top folder was
                    ' searched.
                    Utilerias.RegistrarEvento("No se encontraron archivos PDF con prefijo 'DIOT' en la ruta: " & rutaEntrada & " (incluyendo subdirectorios)")
                    Continue For
                End If
                Console.WriteLine("Se encontraron " & archivosPDF.Length & " archivos PDF con prefijo 'DIOT' (incluyendo subdirectorios)")
                sb.AppendLine("Procesando archivos PDF con prefijo 'DIOT' (incluyendo subdirectorios)...")
                sb.AppendLine("Ruta base: " & rutaEntrada)
                sb.AppendLine("Total de archivos encontrados: " & archivosPDF.Length)
                sb.AppendLine("----------------------------------------")
                For Each archivo As String In archivosPDF
                    Try
                        ' Obtener la ruta relativa para mostrar en el log
                        Dim rutaRelativa As String = archivo.Replace(rutaEntrada, "").TrimStart("\"c, "/"c)
                        Console.WriteLine("Procesando: " & rutaRelativa)
                        sb.AppendLine("Archivo: " & rutaRelativa)
                        sb.AppendLine("Ruta completa: " & archivo)

                        ' As with DyP, a non-empty text counts as success; ProcesarDIOT returns
                        ' "" when the registration or upload fails.
                        Dim resultado As String = ProcesarDIOT(archivo, IdEmpresa)

                        If Not String.IsNullOrEmpty(resultado) Then
                            If BandProces Then
                                ' The copy keeps the file's path below the input folder. A copy
                                ' failure reaches the Catch, so the file counts only as an error
                                ' and is not deleted.
                                UtileriasDocumentos.copiarAProcesados(archivo, RutaProces, rutaRelativa)
                            End If
                            If Borrado Then
                                ' The delete runs only after the copy has succeeded.
                                File.Delete(archivo)
                            End If
                            Confirmado += 1
                            sb.AppendLine("Estado: Procesado exitosamente")
                        Else
                            NoConfirmado += 1
                            sb.AppendLine("Estado: Error - No se extrajo contenido")
                        End If

                    Catch ex As Exception
                        NoConfirmado += 1
                        If reportarProgreso IsNot Nothing Then
                            progreso.Errores = {ex.Message}
                            reportarProgreso(progreso)
                        End If
                        Utilerias.RegistrarError("Ocurrió un error inesperado al procesar el PDF:" & System.IO.Path.GetFileName(archivo))
                        sb.AppendLine("Estado: Error al procesar el archivo - " & ex.Message)
                    End Try
                    If reportarProgreso IsNot Nothing Then
                        progreso.RutaActual = archivo
                        progreso.Archivos = archivosPDF
                        progreso.TotalArchivos = archivosPDF.Length
                        reportarProgreso(progreso)
                        progreso.Errores = Array.Empty(Of String)()
                    End If
                    sb.AppendLine("----------------------------------------")
                Next
            Next
            sb.AppendLine("")
            sb.AppendLine("RESUMEN:")
            sb.AppendLine("Total de archivos procesados exitosamente: " & Confirmado)
            sb.AppendLine("Total de archivos con errores: " & NoConfirmado)
            Console.WriteLine("Proceso completado. Archivos procesados: " & Confirmado & ", Errores: " & NoConfirmado)
        Catch ex As Exception
            Utilerias.RegistrarError("Error general al procesar los PDF de DIOT:" & ex.Message)
            If reportarProgreso IsNot Nothing Then
                progreso.Errores = {ex.Message}
                reportarProgreso(progreso)
            End If
        End Try

        ' After a general error the partial report is still returned, without the summary.
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Funcion que extrae datos de los archivos PDF de DIOT
    ''' </summary>
    Public Shared Function ProcesarDIOT(rutaArchivo As String, ByVal IdEmpresa As String) As String
        ' Returns the extracted text, or "" when reading, registration or upload fails. Those
        ' failures go only to the console.
        Dim strTexto As String = ""
        Try
            Using reader As New PdfReader(rutaArchivo)
                Using pdfDoc As New PdfDocument(reader)
                    ' Iteramos por todas las páginas del documento
                    For pageNum As Integer = 1 To pdfDoc.GetNumberOfPages()
                        ' A strategy keeps the text of every page it has read, so each page gets a
                        ' new one.
                        Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                        ' Extraemos el texto de cada página
                        Dim page As PdfPage = pdfDoc.GetPage(pageNum)
                        Dim pageText As String = PdfTextExtractor.GetTextFromPage(page, strategy)
                        strTexto &= pageText & Environment.NewLine
                    Next
                End Using
            End Using

            Dim textoPDF As String = strTexto
            Dim rfc As String = Regex.Match(textoPDF, "\b[A-Z]{3,4}[0-9]{6}[A-Z0-9]{3}\b").Value
            If rfc = "" Then Throw New FormatException("No se encontró el RFC en el documento PDF")
            ' The lazy match must reach a line break, so a name line holding any digit or
            ' punctuation gives an empty value.
            Dim denominacion As String = Regex.Match(textoPDF, "(?<=Denominación o razón social:\s)[A-ZÁÉÍÓÚÑa-záéíóúñ ]+?(?=\r|\n)").Value.Trim()
            Dim tipoDeclaracion As String = Regex.Match(textoPDF, "(?<=Tipo de declaración:\s)\w+").Value
            ' Takes the rest of the line, trimmed. It is empty when the label is absent.
            Dim tipoComplementaria As String = Regex.Match(textoPDF, "(?<=Tipo de Complementaria:\s).+?(?=\r|\n|$)").Value.Trim()
            Dim periodicidad As String = Regex.Match(textoPDF, "(?<=Periodicidad:\s)\w+").Value
            Dim periodoDeclaracion As String = Regex.Match(textoPDF, "(?<=Período de la declaración:\s)\w+").Value
            Dim ejercicio As String = Regex.Match(textoPDF, "(?<=Ejercicio:\s)\d{4}").Value
            ' Day and month need two digits here, unlike the DyP pattern.
            Dim fechaPresentacion As String = Regex.Match(textoPDF, "\d{2}/\d{2}/\d{4}\s\d{2}:\d{2}").Value
            Dim numeroOperacion As String = Regex.Match(textoPDF, "(?<=Número de operación:\s)\d+").Value

            Dim idEmpresaFolder = sr.ExisteRFCReceptor(CInt(IdEmpresa), rfc)
            Dim DIOT As New wsDIOT.DIOT
            ' The PDF writes the date day first, whatever the machine's culture. ParseExact throws
            ' when no date was found; the exception is caught below, so nothing is registered or
            ' uploaded.
            Dim result = DIOT.AgregarDIOT(0, rfc, denominacion, tipoDeclaracion, periodicidad, ejercicio, periodoDeclaracion,
                DateTime.ParseExact(fechaPresentacion, "dd/MM/yyyy HH:mm", Globalization.CultureInfo.InvariantCulture), numeroOperacion, tipoComplementaria, idEmpresaFolder, Path.GetFileName(rutaArchivo))
            ' A zero result means nothing was added: the file is neither logged nor uploaded.
            If result = 0 Then
                Console.WriteLine("Error al agregar DIOT")
                Return ""
            End If
            Dim fileName As String = Path.GetFileName(rutaArchivo)
            Utilerias.RegistrarEvento("PDF de DIOT procesado:" & fileName)
            UtileriasDocumentos.copiarArchivoFTP(rutaArchivo, rfc & "/DIOT/" & fileName, CInt(IdEmpresa))
            Console.WriteLine("Nombre: " & denominacion)
            Console.WriteLine("RFC: " & rfc)
            Console.WriteLine("Tipo de Declaración: " & tipoDeclaracion)
            Console.WriteLine("Tipo de Complementaria: " & tipoComplementaria)
            Console.WriteLine("Periodicidad: " & periodicidad)
            Console.WriteLine("Período de la Declaración: " & periodoDeclaracion)
            Console.WriteLine("Ejercicio: " & ejercicio)
            Console.WriteLine("Fecha de Presentación: " & fechaPresentacion)
            Console.WriteLine("Número de Operación: " & numeroOperacion)

        Catch ex As Exception
            ' This error is written only to the console, not to the error log.
            Console.WriteLine("Error al extraer texto del PDF: " & ex.Message)
            strTexto = ""
        End Try
        Return strTexto
    End Function
End Class
