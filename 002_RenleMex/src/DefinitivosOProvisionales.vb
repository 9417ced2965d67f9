' Finds PDF files whose names start with "DyP" in one or more folders, reads the text of each,
' pulls declaration fields out with regular expressions, registers them through a web service, and
' uploads the file by FTP. ProcesaDyP walks the folders and files and calls ExtraerTextoPDF for
' each file. It treats non-empty returned text as success, after which it may copy the file to a
' processed folder and delete the original. The shared SOAP client sr resolves the company folder
' for an RFC. One ProgresoProcesamiento object is reused for every progress report across all
' folders and files.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener
Imports System.Web.Services

Public Class DefinitivosOProvisionales
    ''' <summary>
    ''' Shared client, created once for the class and reused by every call to ExtraerTextoPDF.
    ''' </summary>
    Private Shared sr As New SerRegBibliotecaDig.RegistroBibliotecaDigSoapClient
    ''' <summary>
    ''' Funcion que procesa archivos de DyP
    ''' </summary>
    Public Shared Function ProcesaDyP(rutasEntrada() As String, ByVal IdEmpresa As String, ByVal ProcesarSubdirectorios As Boolean, ByVal borrado As Boolean, ByVal bandProcess As Boolean, ByVal rutaProces As String, Optional reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing) As String
        ' The counters run across all folders. Once every folder is read, any failure turns the
        ' result into the two totals.
        Dim Confirmado As Integer = 0
        Dim NoConfirmado As Integer = 0
        Dim progreso As New ProgresoProcesamiento()
        Try
            ' An empty array is only logged. The loop below then does nothing, NoConfirmado stays
            ' 0, and the all-success text is returned.
            If rutasEntrada.Length = 0 Then
                Utilerias.RegistrarError("No hay rutas de entrada")
            End If
            For Each rutaEntrada In rutasEntrada
                ' Verificar si la ruta de entrada existe
                If Not Directory.Exists(rutaEntrada) Then
                    ' A missing folder ends the whole run at once, so later folders are skipped
                    ' and the counts from earlier folders are not returned.
                    Utilerias.RegistrarError("Error: La ruta especificada no existe: " & rutaEntrada)
                    Return ("Error: La ruta especificada no existe: " & rutaEntrada)
                End If
                Dim archivosPDF As String()
                If ProcesarSubdirectorios Then
                    archivosPDF = Directory.GetFiles(rutaEntrada, "DyP*.pdf", SearchOption.AllDirectories)
                Else
                    archivosPDF = Directory.GetFiles(rutaEntrada, "DyP*.pdf", SearchOption.TopDirectoryOnly)
                End If
                If archivosPDF.Length = 0 Then
                    Utilerias.RegistrarEvento("No se encontraron archivos PDF con prefijo 'DyP' en la ruta: " & rutaEntrada & " (incluyendo subdirectorios)")
                    Continue For
                End If
                Utilerias.RegistrarEvento("Procesando la ruta: " & rutaEntrada)
                For Each archivo As String In archivosPDF
                    Try

                        ' Removing the base path leaves the path below it. For example, base C:\in
                        ' and file C:\in\2024\DyP1.pdf give 2024\DyP1.pdf once the leading
                        ' separator is trimmed.
                        Dim rutaRelativa As String = archivo.Replace(rutaEntrada, "").TrimStart("\"c, "/"c)
                        Console.WriteLine("Procesando: " & rutaRelativa)
                        ' A file counts as a success when its text was read and registered.
                        ' Registration and upload failures are logged inside and return "", so
                        ' the file stays in place.
                        Dim result As String = ExtraerTextoPDF(archivo, IdEmpresa)

                        If Not String.IsNullOrEmpty(result) Then
                            If bandProcess Then
                                ' The copy keeps the file's path below the input folder, whose
                                ' folders are created. An existing copy is overwritten.
                                Directory.CreateDirectory(rutaProces)
                                If Directory.Exists(rutaProces) Then
                                    UtileriasDocumentos.copiarAProcesados(archivo, rutaProces, rutaRelativa)
                                End If
                            End If
                            If borrado Then
                                ' Deletion comes only after the copy returned without an
                                ' exception. A failed copy jumps to the Catch, so the file counts
                                ' as an error and stays in place.
                                File.Delete(archivo)
                            End If
                            Confirmado += 1
                        Else
                            NoConfirmado += 1
                            Utilerias.RegistrarError("No se logro extraer el texto del PDF:" & System.IO.Path.GetFileName(archivo))
                        End If
                    Catch ex As Exception
                        ' A failing file first sends a report holding only its error, then the
                        ' per-file report below, so the callback runs twice for it.
                        NoConfirmado += 1
                        If reportarProgreso IsNot Nothing Then
                            progreso.Errores = {ex.Message}
                            reportarProgreso(progreso)
                        End If
                        Utilerias.RegistrarError("Ocurrio un error inesperado al procesar el PDF:" & System.IO.Path.GetFileName(archivo))
                    End Try
                    ' Errores is cleared after this report, so the next file's reports do not
                    ' carry the last error message.
                    If reportarProgreso IsNot Nothing Then
                        ' The same object is changed and passed each time, so a callback that
                        ' keeps the reference sees later values.
                        progreso.RutaActual = archivo
                        progreso.Archivos = archivosPDF
                        progreso.TotalArchivos = archivosPDF.Length
                        reportarProgreso(progreso)
                        progreso.Errores = Array.Empty(Of String)()
                    End If
                Next
            Next
            ' For example, 3 successes and 1 failure give "Archivos procesados con éxito: 3.
            ' Archivos procesados con errores: 1".
            If NoConfirmado > 0 Then
                Return "Archivos procesados con éxito: " & Confirmado & ". Archivos procesados con errores: " & NoConfirmado
            End If
            Return "Todos los archivos procesados con éxito"
        Catch ex As Exception
            ' An exception outside the per-file Try, such as one from Directory.GetFiles, ends the
            ' run and returns "".
            Utilerias.RegistrarError("Error general al procesar los PDF de anuales:" & ex.Message)
            If reportarProgreso IsNot Nothing Then
                progreso.Errores = {ex.Message}
                reportarProgreso(progreso)
            End If
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the text of all pages, or "" when the registration is refused or any exception is
    ''' caught.
    ''' </summary>
    Public Shared Function ExtraerTextoPDF(rutaArchivo As String, ByVal IdEmpresa As String) As String
        Dim strTexto As String = ""
        Try

            ' The reader and document are disposed before the fields are parsed, so the PDF is
            ' closed by the time ProcesaDyP copies or deletes it.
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

            Dim strDenominacion As String

            ' The lookbehind allows any number of colons after the label. The value covers
            ' letters, digits, spaces and tabs but no line breaks, so it stops at the end of the
            ' line, and Trim drops the leading space.
            strDenominacion = Regex.Match(textoPDF, "(?<=Denominación o razón social:*)[A-ZÁÉÍÓÚÑa-záéíóúñ0-9\t\f\cK ]+").Value.Trim()

            ' The first token of this shape anywhere in the text is taken. Without one, the
            ' FormatException reaches the Catch below and nothing is registered.
            Dim RFC As String = Regex.Match(textoPDF, "\b[A-Z]{3,4}[0-9]{6}[A-Z0-9]{3}\b").Value
            If RFC = "" Then Throw New FormatException("No se encontró el RFC en el documento PDF")
            Dim Ejercicio As String = Regex.Match(textoPDF, "(?<=Ejercicio: )\d{4}").Value
            ' \d{0,} also matches nothing, so a label with no digits after it gives "".
            Dim NumOperacion As String = Regex.Match(textoPDF, "(?<=Número de operación: )\d{0,}").Value
            Dim Periodo As String = Regex.Match(textoPDF, "(?<=Período de la declaración: )[A-Za-z\-\t\f\cK]+").Value
            Dim VencimientoObligacion As String = Regex.Match(textoPDF, "(?<=Vencimiento Obligación: )\d{1,2}/\d{1,2}/\d{4}").Value
            ' The first of the two words found anywhere in the text decides the type; if neither
            ' appears, the value is "".
            Dim TipoDeclaracion As String = Regex.Match(textoPDF, "Normal|Complementaria").Value
            Dim MedioPresentacion As String = Regex.Match(textoPDF, "(?<=Captura:\s)[A-Za-z0-9\-\t\f\cK ]+").Value
            ' The amount must begin with $, + or -, and keeps its thousands groups and cents. The
            ' $ is removed below, so "$5,230.50" becomes "5,230.50".
            Dim ImporteTotalAPagar As String = Regex.Match(textoPDF, "(?<=Importe total a pagar: )[\$+-]\d+(,\d{3})*(\.\d+)?").Value
            Dim VigenteHasta As String = Regex.Match(textoPDF, "(?<=Vigente hasta: )\d{1,2}\/\d{1,2}\/\d{4}").Value
            Dim NumOperacionAnterior As String = ""
            ' Like with a pattern that has no wildcard characters compares the whole string, so
            ' this runs only when the type found is that word.
            If TipoDeclaracion Like "Complementaria" Then
                ' Takes the first parenthesised text in the whole document, parentheses included,
                ' such as "(12345)".
                NumOperacionAnterior = Regex.Match(textoPDF, "\(([^\)]+)\)").Value
            End If
            ' The first date-time anywhere is taken. If there is none, ParseExact below throws and
            ' the file is not registered.
            Dim fechaPresentacion As String = Regex.Match(textoPDF, "\d{1,2}/\d{1,2}/\d{4} \d{2}:\d{2}").Value
            Dim regimen As String = Regex.Match(textoPDF, "Mensual|Trimestral|Semestral").Value
            Dim tipoConcepto As String = ""
            Dim impuestoaCargo As String = ""
            Dim cantidadaCargo As String = ""
            Dim cantidadaPagar As String = ""
            Dim conceptos As New List(Of String)
            Dim i As Integer = 1
            ' i starts at 1 and rises while "Concepto de pago i: " is found; a miss sets i to -1,
            ' which ends the loop. The i-th concept is paired with the i-th match of each amount
            ' pattern, so the amounts must appear in concept order. If any pattern has fewer
            ' matches than there are concepts, the index throws and the file fails.
            Do Until i < 1
                Dim tipoconcep = Regex.Match(textoPDF, "(?<=Concepto de pago " & i & ": )[\/ÉéA-Za-z0-9\t\f\cK ]+")
                If tipoconcep.Success Then
                    tipoConcepto = tipoconcep.Value
                    If TipoDeclaracion Like "Complementaria" Then
                        ' Complementary declarations label the tax "Impuesto a cargo:", while the
                        ' others use "A cargo:".
                        impuestoaCargo = Regex.Matches(textoPDF, "(?<=Impuesto a cargo:[\n\t\f\cK ]?)[+-]?\d+(,\d{3})*(\.\d+)?")(i - 1).Value
                    Else
                        impuestoaCargo = Regex.Matches(textoPDF, "(?<=A cargo:[\n\t\f\cK ]?)[+-]?\d+(,\d{3})*(\.\d+)?")(i - 1).Value
                    End If
                    cantidadaCargo = Regex.Matches(textoPDF, "(?<=Cantidad a cargo:[\n\t\f\cK ]?)[+-]?\d+(,\d{3})*(\.\d+)?")(i - 1).Value
                    cantidadaPagar = Regex.Matches(textoPDF, "(?<=Cantidad a pagar:[\n\t\f\cK ]?)[+-]?\d+(,\d{3})*(\.\d+)?")(i - 1).Value
                    ' Each entry joins four fields with "#", for example concept X with amounts
                    ' 1,200, 0 and 1,200 gives "X#1,200#0#1,200".
                    conceptos.Add(tipoConcepto & "#" & impuestoaCargo & "#" & cantidadaCargo & "#" & cantidadaPagar)
                    i = i + 1
                Else
                    i = -1
                End If
            Loop
            ' Splitting "$5,230.50" on "$" gives {"", "5,230.50"}, and element 1 is kept. An
            ' amount starting with + or - has no $ and keeps its sign.
            If ImporteTotalAPagar.Split("$"c).Count > 1 Then
                ImporteTotalAPagar = ImporteTotalAPagar.Split("$"c)(1)
            End If

            ' The PDF writes dates day first, whatever the machine's culture, and the defaults are
            ' written the same way.
            If VencimientoObligacion Like "" Then VencimientoObligacion = "1/1/1900"
            If VigenteHasta Like "" Then VigenteHasta = "1/1/1900"
            ' "0" lets CDec below succeed when no amount was found.
            If ImporteTotalAPagar Like "" Then ImporteTotalAPagar = "0"

            ' The folder id returned for this RFC within the company is passed on to the
            ' registration.
            Dim idEmpresaFolder = sr.ExisteRFCReceptor(CInt(IdEmpresa), RFC)


            Dim DefinitivoYProvisional As New wsDyPDefOProv.DyPDefOProv()

            Dim result = DefinitivoYProvisional.AgregarDefinitivoYProvisional(RFC, strDenominacion, idEmpresaFolder, Ejercicio, regimen, NumOperacionAnterior, Periodo, NumOperacion,
                                                                              TipoDeclaracion, Date.ParseExact(fechaPresentacion, "d/M/yyyy HH:mm", Globalization.CultureInfo.InvariantCulture), Date.ParseExact(VencimientoObligacion, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture), MedioPresentacion, CDec(ImporteTotalAPagar), Date.ParseExact(VigenteHasta, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture), conceptos.ToArray, IO.Path.GetFileName(rutaArchivo))
            Dim intResult As Integer
            ' Success is judged only by whether the result reads as an integer, so any integer,
            ' zero included, counts. An exception from the FTP upload reaches the Catch and
            ' returns "", leaving the file in place even though it is already registered.
            If Integer.TryParse(CStr(result), intResult) Then
                Utilerias.RegistrarEvento("PDF de definitivos o provisionales procesado:" & IO.Path.GetFileName(rutaArchivo))
                Dim fileName As String = Path.GetFileName(rutaArchivo)
                UtileriasDocumentos.copiarArchivoFTP(rutaArchivo, RFC & "/DefinitivosOProvisionales/" & fileName, CInt(IdEmpresa))
            Else
                Utilerias.RegistrarError("No se logro insertar documento:" & IO.Path.GetFileName(rutaArchivo) & result)
                ' Clearing the text makes ProcesaDyP count the file as an error and leave it in
                ' place.
                strTexto = ""
            End If
        Catch ex As Exception
            Utilerias.RegistrarError("Error al extraer texto del PDF:" & IO.Path.GetFileName(rutaArchivo) & " " & ex.Message)
            strTexto = ""
        End Try
        Return strTexto
    End Function
End Class
