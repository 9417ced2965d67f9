' Finds PDF files named ADyP*.pdf in one or more input folders, reads their text with iText, picks
' the declaration fields out with regular expressions and sends them to the wsDyPAnuales service.
' ProcesaAnuales drives the run and calls ExtraerTextoPDF once per file. A non-empty result from
' ExtraerTextoPDF means the service accepted the record and the file was uploaded by FTP under the
' RFC's Anuales folder. Only then may the file be copied to the processed folder and deleted.
' Progress goes to an optional callback through one ProgresoProcesamiento object that is reused
' for every report.
Imports ObdeTec
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Pairs a key of any type with a display text; ToString returns the text, so anything that shows
''' the object as a string shows the description.
''' </summary>
Public Class KeyValueItem
    Public Key As Object
    Public value As String

    ''' <summary>
    ''' The first argument becomes Key and the second becomes value, whatever their parameter names
    ''' suggest.
    ''' </summary>
    Public Sub New(ByVal NewValue As Object, ByVal NewDescription As String)
        Key = NewValue
        value = NewDescription
    End Sub

    Public Overrides Function ToString() As String
        Return value
    End Function

End Class
Public Class Anuales
    ''' <summary>
    ''' One SOAP client shared by every call of the class; here it only resolves the receptor id for
    ''' an RFC.
    ''' </summary>
    Shared sr As New SerRegBibliotecaDig.RegistroBibliotecaDigSoapClient


    ''' <summary>
    ''' Returns the success text once all folders are walked, even if some files failed. It returns
    ''' the error text as soon as a folder is missing, and returns "" when an exception escapes the
    ''' per-file handling.
    ''' </summary>
    Public Shared Function ProcesaAnuales(ByVal rutasEntrada As String(), IdEmpresa As String,
    ByVal ProcesarSubdirectorios As Boolean, borrado As Boolean, bandProces As Boolean, RutaProces As String, Optional ByVal reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing) As String
        Dim archivosProcesados As Integer = 0
        Dim archivosSinProcesar As Integer = 0
        Dim progreso As New ProgresoProcesamiento()

        Try
            ' An empty array is only logged; the loop below then does nothing and the success text
            ' is still returned.
            If rutasEntrada.Length = 0 Then
                Utilerias.RegistrarError("No hay rutas de entrada")
            End If

            For Each rutaEntrada As String In rutasEntrada
                If Not Directory.Exists(rutaEntrada) Then
                    Utilerias.RegistrarError("Error: La ruta especificada no existe: " & rutaEntrada)
                    ' Stops the whole run: folders already handled stay processed, and later
                    ' folders are not looked at.
                    Return "Error: La ruta especificada no existe: " & rutaEntrada
                End If

                ' Buscar archivos ADyP*.pdf recursivamente si está habilitado
                Dim archivosPDFFirma() As String
                If ProcesarSubdirectorios Then
                    archivosPDFFirma = Directory.GetFiles(rutaEntrada, "ADyP*.pdf", SearchOption.AllDirectories)
                Else
                    archivosPDFFirma = Directory.GetFiles(rutaEntrada, "ADyP*.pdf", SearchOption.TopDirectoryOnly)
                End If

                If archivosPDFFirma.Length = 0 Then
                    Utilerias.RegistrarEvento("No se encontraron archivos PDF con prefijo 'ADyP' en la ruta: " & rutaEntrada & " (incluyendo subdirectorios)")
                    Continue For
                End If

                Utilerias.RegistrarEvento("Procesando la ruta: " & rutaEntrada)
                ' Procesar cada archivo PDF
                For Each archivoPDFFirma As String In archivosPDFFirma
                    Try
                        ' Obtener la ruta relativa para mostrar en el mensaje
                        Dim rutaRelativa As String = archivoPDFFirma.Replace(rutaEntrada, "").TrimStart("\", "/")
                        Console.WriteLine("Procesando: " & rutaRelativa)

                        ' ExtraerTextoPDF logs a rejection by the web service or a failed FTP
                        ' upload itself and then returns "", so the file counts as an error.
                        Dim textoExtraido As String = ExtraerTextoPDF(archivoPDFFirma, IdEmpresa)

                        If Not String.IsNullOrEmpty(textoExtraido) Then
                            If bandProces = True Then
                                ' The copy keeps the file's path below the input folder, whose
                                ' folders are created. A copy from an earlier run is overwritten.
                                Directory.CreateDirectory(RutaProces)
                                If Directory.Exists(RutaProces) Then
                                    UtileriasDocumentos.copiarAProcesados(archivoPDFFirma, RutaProces, rutaRelativa)
                                End If
                            End If

                            ' Deletion comes after the copy, so when both flags are set the
                            ' processed copy exists before the source goes away.
                            If borrado = True Then
                                File.Delete(archivoPDFFirma)
                            End If
                            archivosProcesados += 1
                        Else
                            archivosSinProcesar += 1
                            Utilerias.RegistrarError("No se logro extraer el texto del PDF:" & Path.GetFileName(archivoPDFFirma))
                        End If
                    Catch ex As Exception
                        ' The file is neither copied nor deleted here, so it is found again on the
                        ' next run.
                        archivosSinProcesar += 1
                        If reportarProgreso IsNot Nothing Then
                            ' The same progreso object is reused; Errores is cleared after the
                            ' file's progress report.
                            progreso.Errores = New String() {ex.Message}
                            reportarProgreso(progreso)
                        End If
                        Utilerias.RegistrarError("Ocurrio un error inesperado al procesar el PDF:" & Path.GetFileName(archivoPDFFirma))
                    End Try

                    ' Runs after every file, whether it succeeded or failed, so the callback sees
                    ' each file once even when an error report was already sent for it.
                    If reportarProgreso IsNot Nothing Then
                        progreso.RutaActual = archivoPDFFirma
                        progreso.Archivos = archivosPDFFirma
                        progreso.TotalArchivos = archivosPDFFirma.Length
                        reportarProgreso(progreso)
                        progreso.Errores = Array.Empty(Of String)()
                    End If
                Next
            Next
            Return "Todos los archivos procesados con éxito"
        Catch ex As Exception
            Utilerias.RegistrarError("Error general al procesar los PDF de anuales:" & ex.Message)

            ' Reports the error with whatever RutaActual and Archivos the last per-file report
            ' left in the object.
            If reportarProgreso IsNot Nothing Then
                progreso.Errores = New String() {ex.Message}
                reportarProgreso(progreso)
            End If
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the text of all pages. Any failure after extraction (parsing, web service, FTP) is
    ''' logged and swallowed, and "" is returned, as when the PDF cannot be read.
    ''' </summary>
    Public Shared Function ExtraerTextoPDF(ByVal rutaArchivo As String, IdEmpresa As String) As String
        Dim texto As String = ""

        Try
            Using reader As New PdfReader(rutaArchivo)
                Using pdfDoc As New PdfDocument(reader)
                    ' iText page numbers start at 1. A strategy keeps the text of every page it
                    ' has read, so each page gets a new one.
                    For i As Integer = 1 To pdfDoc.GetNumberOfPages()
                        Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                        Dim page As PdfPage = pdfDoc.GetPage(i)
                        Dim pageText As String = PdfTextExtractor.GetTextFromPage(page, strategy)
                        texto &= pageText & Environment.NewLine
                    Next
                End Using
            End Using

            ' Every field below is searched in the text of all pages joined together, and each
            ' regex takes only its first match.
            Dim input As String = texto


            ' The lookbehind allows any number of colons after the label. The value may hold only
            ' letters, digits, spaces, tabs, form feeds and vertical tabs, so it ends at a line
            ' break or at punctuation such as a comma.
            Dim resultadorazonsocial As Match = Regex.Match(input, "(?<=Denominación o razón social:*)[A-ZÁÉÍÓÚÑa-záéíóúñ0-9\t\f\cK ]+")
            Dim razonsocial As String = resultadorazonsocial.Value.Trim()

            ' Takes the first whole word of 3 or 4 capitals, 6 digits and 3 capitals or digits,
            ' e.g. "ABC123456XY1". Without one, the FormatException goes to the Catch below and
            ' the file yields "".
            Dim resultadorfc As Match = Regex.Match(input, "\b[A-Z]{3,4}[0-9]{6}[A-Z0-9]{3}\b")
            Dim rfc As String = resultadorfc.Value
            If rfc = "" Then Throw New FormatException("No se encontró el RFC en el documento PDF")

            Dim resultadoejercicio As Match = Regex.Match(input, "(?<=Ejercicio: )\d{4}")
            Dim ejercicio As String = resultadoejercicio.Value

            ' \d{0,} can match zero digits, so a label followed by no number gives an empty
            ' operation number rather than no match.
            Dim resultadonumoper As Match = Regex.Match(input, "(?<=Número de operación: )\d{0,}")
            Dim numeroope As String = resultadonumoper.Value

            ' The lookbehind applies to every alternative. "Del Ejercicio" is last so the longer
            ' phrases starting with it win at the same position.
            Dim resultadoperiododeclara As Match = Regex.Match(input, "(?<=Período de la declaración: )(Del Ejercicio por Liquidación|Del Ejercicio por Terminación Anticipada|Última del ejercicio por liquidación|Liquidación por cambio de residencia|Del Ejercicio)")
            Dim periodo As String = resultadoperiododeclara.Value

            Dim resultadofechavencimiento As Match = Regex.Match(input, "(?<=Vencimiento Obligación: )\d{1,2}/\d{1,2}/\d{4}")
            Dim fechavencimiento As String = resultadofechavencimiento.Value

            ' Not tied to a label: the first "Normal" or "Complementaria" anywhere in the text
            ' wins.
            Dim resultadotipodeclaracion As Match = Regex.Match(input, "Normal|Complementaria")
            Dim tipodeclaracion As String = resultadotipodeclaracion.Value

            Dim resultadolineadecaptura As Match = Regex.Match(input, "(?<=Línea de Captura: )[A-Za-z0-9\-\t\f\cK ]+")
            Dim lineadecaptura As String = resultadolineadecaptura.Value

            ' Keeps an optional $ or sign, the thousands groups and the cents, e.g. "Importe total
            ' a pagar: $12,345.50" gives "$12,345.50".
            Dim resultadoimportetotalapagar As Match = Regex.Match(input, "(?<=Importe total a pagar: )[\$+-]?\d+(,\d{3})*(\.\d+)?")
            Dim importetotalapagar As String = resultadoimportetotalapagar.Value


            Dim TipoOpinion As String = ""
            ' Like with no wildcard characters compares the whole string. For a complementary
            ' return, the first parenthesised text in the document, parentheses included, becomes
            ' TipoOpinion.
            If tipodeclaracion Like "Complementaria" Then
                Dim resultadodatosreferencias = Regex.Match(input, "\(([^\)]+)\)")
                TipoOpinion = resultadodatosreferencias.Value
            End If

            ' The first date followed by an hh:mm time anywhere in the text is taken as the filing
            ' date.
            Dim resultadofechapresenta As Match = Regex.Match(input, "\d{1,2}/\d{1,2}/\d{4} \d{2}:\d{2}")
            Dim fechapresenta As String = resultadofechapresenta.Value

            Dim concepto As String = ""
            Dim Impuesto As String = ""
            Dim cantidadcargo As String = ""
            Dim cantidadpagar As String = ""
            Dim counter As Integer = 1
            Dim lConceptos As New List(Of String)
            ' Looks for "Concepto de pago 1:", then 2, and so on, falling back to "Concepto
            ' presentado n:". The loop ends at the first number with neither label, which sets
            ' counter to -1.
            While (counter >= 1)
                Dim resultConceptoDePago As Match = Regex.Match(input, "(?<=Concepto de pago " & counter & ": )[\/ÉéA-Za-z0-9\t\f\cK ]+")
                Dim resultConceptoPresentado As Match = Regex.Match(input, "(?<=Concepto presentado " & counter & ": )[\/ÉéA-Za-z0-9\t\f\cK ]+")

                If resultConceptoDePago.Success = True Then
                    concepto = resultConceptoDePago.Value

                    ' The lookbehind accepts one optional whitespace character after the colon, a
                    ' line break included. "A cargo:" is tried only when "Impuesto a cargo:"
                    ' occurs nowhere in the text.
                    Dim resultadoImpuestoACargo As MatchCollection = Regex.Matches(input, "(?<=Impuesto a cargo:[\n\t\f\cK ]?)[+-]?\d+(,\d{3})*(\.\d+)?")
                    If resultadoImpuestoACargo.Count <= 0 Then resultadoImpuestoACargo = Regex.Matches(input, "(?<=A cargo:[\n\t\f\cK ]?)[+-]?\d+(,\d{3})*(\.\d+)?")
                    ' The n-th concept takes the n-th amount of each kind. With fewer amounts than
                    ' concepts, the index throws, and the Catch makes the file yield "".
                    Impuesto = resultadoImpuestoACargo(counter - 1).Value

                    Dim resultadocantidadacargo As MatchCollection = Regex.Matches(input, "(?<=Cantidad a cargo:[\n\t\f\cK ]?)[+-]?\d+(,\d{3})*(\.\d+)?")
                    cantidadcargo = resultadocantidadacargo(counter - 1).Value

                    Dim resultadocantidadapagar As MatchCollection = Regex.Matches(input, "(?<=Cantidad a pagar:[\n\t\f\cK ]?)[+-]?\d+(,\d{3})*(\.\d+)?")
                    cantidadpagar = resultadocantidadapagar(counter - 1).Value

                    ' Paid concepts are stored as "name#tax#amount due#amount to pay". Presented
                    ' concepts, below, store the name alone.
                    lConceptos.Add(concepto & "#" & Impuesto & "#" & cantidadcargo & "#" & cantidadpagar)
                    counter += 1
                ElseIf resultConceptoPresentado.Success = True Then
                    concepto = resultConceptoPresentado.Value
                    lConceptos.Add(concepto)
                    counter += 1
                Else
                    counter = -1
                End If
            End While

            ' Like "" is true only for an empty string. A missing due date becomes 1 Jan 1900 in
            ' the current culture's short date format.
            If fechavencimiento Like "" Then
                fechavencimiento = New Date(1900, 1, 1).ToString("d")
            End If

            ' "$12,345.50" becomes "12,345.50". A value with no "$" splits into a single part and
            ' is left as it is.
            If importetotalapagar.Split("$").Count() > 1 Then
                importetotalapagar = importetotalapagar.Split("$")(1)
            End If
            If importetotalapagar Like "" Then importetotalapagar = "0"

            Dim ReceptorId As Integer = sr.ExisteRFCReceptor(IdEmpresa, rfc)
            Dim wsDyPAnuales As New wsDyPAnuales.DyPAnuales()
            ' Convert.ToDecimal uses the current culture. "12,345.50" gives 12345.50 only where
            ' the comma groups thousands and the dot marks decimals; otherwise it throws or
            ' misreads, and a throw ends in the Catch.
            Dim result = wsDyPAnuales.AgregarAnual(rfc, ReceptorId, razonsocial, ejercicio, TipoOpinion, periodo, numeroope, tipodeclaracion, fechapresenta, fechavencimiento,
                                                    lineadecaptura, Convert.ToDecimal(importetotalapagar), lConceptos.ToArray(), Path.GetFileName(rutaArchivo))
            Dim entero As Integer
            ' Any reply that parses as an integer counts as accepted. Any other reply is appended
            ' to the logged error.
            If Integer.TryParse(result, entero) Then
                Utilerias.RegistrarEvento("PDF de anual procesado:" & Path.GetFileName(rutaArchivo))
                Dim nombrearch As String = Path.GetFileName(rutaArchivo)

                UtileriasDocumentos.copiarArchivoFTP(rutaArchivo, rfc & "/Anuales/" & nombrearch, IdEmpresa)
            Else
                Utilerias.RegistrarError("No se logro insertar documento:" & Path.GetFileName(rutaArchivo) & result)
                ' Clearing the text makes ProcesaAnuales count the file as an error and leave it
                ' in place.
                texto = ""
            End If
        Catch ex As Exception
            Utilerias.RegistrarError("Error al extraer texto del PDF de anuales:" & Path.GetFileName(rutaArchivo) & " " & ex.Message)
            texto = ""
        End Try
        ' On success this is the raw text of all pages, which is non-empty because the RFC match
        ' above required text.
        Return texto
    End Function
End Class
