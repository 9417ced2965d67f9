Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener
Imports iText.Kernel.Pdf
Imports System.Text.RegularExpressions

''' <summary>
''' Handles the tax status certificates: reads each const_fiscal*.pdf, pulls taxpayer and address
''' fields from its text, registers them through the web service and uploads the file by FTP.
''' </summary>
Public Class ConstanciaFiscalSAT
    ''' <summary>
    ''' One shared SOAP client serves every call in the class; it is created once per type, not once
    ''' per file.
    ''' </summary>
    Private Shared sr As New SerRegBibliotecaDig.RegistroBibliotecaDigSoapClient
    ''' <summary>
    ''' Metodo para procesar los PDF de las constancias fiscales del SAT.
    ''' </summary>
    ''' <param name="rutasEntrada"></param>
    ''' <param name="borrado"></param>
    ''' <returns></returns>
    Public Shared Function ProcesaConstanciaFiscalSAT(ByVal rutasEntrada As String(), ByVal IdEmpresa As String, ByVal ProcesarSubdirectorios As Boolean, ByVal borrado As Boolean, bandProces As Boolean, RutaProces As String, Optional reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing) As String
        ' Returns the success text, the error text for a missing folder, or an empty string after
        ' an unexpected general failure.
        Dim resultado As String
        Dim archivosProcesados As Integer = 0 'Contador de archivos procesados con éxito.
        Dim archivosConError As Integer = 0 'Contador de archivos con error.
        Dim progreso As New ProgresoProcesamiento()
        Try
            ' An empty list is only logged; the loop below then runs zero times and the success
            ' text is returned.
            If rutasEntrada.Length = 0 Then
                Utilerias.RegistrarError("No hay rutas de entrada")
            End If
            'Recorrer las rutas de entrada.
            For Each rutaEntrada As String In rutasEntrada
                ' A missing folder ends the whole run at once, so folders later in the list are
                ' not scanned; files from earlier folders stay processed.
                If Not IO.Directory.Exists(rutaEntrada) Then
                    Utilerias.RegistrarError("Error: La ruta especificada no existe: " & rutaEntrada)
                    Return "Error: La ruta especificada no existe: " & rutaEntrada
                End If
                Dim archivosPDF As String()
                If ProcesarSubdirectorios Then
                    archivosPDF = IO.Directory.GetFiles(rutaEntrada, "const_fiscal*.pdf", System.IO.SearchOption.AllDirectories)
                Else
                    archivosPDF = IO.Directory.GetFiles(rutaEntrada, "const_fiscal*.pdf", IO.SearchOption.TopDirectoryOnly)
                End If
                If archivosPDF.Length = 0 Then
                    Utilerias.RegistrarEvento("No se encontraron archivos PDF con prefijo 'const_fiscal' en la ruta: " & rutaEntrada & " (incluyendo subdirectorios)")
                    Continue For
                Else
                    Utilerias.RegistrarEvento("Procesando la ruta: " & rutaEntrada)
                    'Recorrer los archivos PDF.
                    For Each archivo As String In archivosPDF
                        Try
                            ' Used only for the console line; Replace strips every occurrence of
                            ' the base path text, not just the leading one.
                            Dim rutaRelativa As String = archivo.Replace(rutaEntrada, "").TrimStart("\"c, "/"c)
                            Console.WriteLine("Procesando: " & rutaRelativa)
                            Dim res As String
                            ' ExtraerTextoPDF returns "" when the insert was refused or failed, so
                            ' copy and delete run only for a registered file.
                            res = ExtraerTextoPDF(archivo, IdEmpresa)
                            If Not String.IsNullOrEmpty(res) Then
                                If bandProces = True Then
                                    ' The backup keeps the file's path below the input folder,
                                    ' whose folders are created, so a same-named file from another
                                    ' subfolder does not replace it.
                                    IO.Directory.CreateDirectory(RutaProces)
                                    If IO.Directory.Exists(RutaProces) Then
                                        UtileriasDocumentos.copiarAProcesados(archivo, RutaProces, rutaRelativa)
                                    End If
                                End If
                                ' Delete comes after the copy so that, with both flags set, the
                                ' backup exists before the original is removed.
                                If borrado = True Then
                                    IO.File.Delete(archivo)
                                End If
                                archivosProcesados += 1
                            Else
                                archivosConError += 1
                                Utilerias.RegistrarError("No se logro extraer el texto del PDF:" & IO.Path.GetFileName(archivo))
                            End If
                        Catch ex As Exception
                            ' A failure on one file is counted and logged, and the loop moves on
                            ' to the next file.
                            archivosConError += 1
                            If reportarProgreso IsNot Nothing Then
                                progreso.Errores = New String() {ex.Message}
                                reportarProgreso(progreso)
                            End If
                            Utilerias.RegistrarError("Ocurrio un error inesperado al procesar el PDF:" & IO.Path.GetFileName(archivo))
                        End Try
                        ' Progress is reported after every file, whether it worked or not; the
                        ' same progress object is reused, so Errores is cleared after the report.
                        If reportarProgreso IsNot Nothing Then
                            progreso.RutaActual = archivo
                            progreso.Archivos = archivosPDF
                            progreso.TotalArchivos = archivosPDF.Length
                            reportarProgreso(progreso)
                            progreso.Errores = Array.Empty(Of String)()
                        End If
                    Next
                End If
            Next
            resultado = "Todos los archivos procesados con éxito"
        Catch ex As Exception
            Utilerias.RegistrarError("Error general al procesar los PDF de constancia fiscal:" & ex.Message)
            If reportarProgreso IsNot Nothing Then
                progreso.Errores = New String() {ex.Message}
                reportarProgreso(progreso)
            End If
            ' An empty string tells the caller the run stopped on a general error.
            Return ""
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Metodo para extraer el texto de los PDF de las constancias fiscales del SAT.
    ''' </summary>
    ''' <param name="rutaArchivo"></param>
    ''' <returns></returns>
    Public Shared Function ExtraerTextoPDF(rutaArchivo As String, IdEmpresa As String) As String
        ' The text is filled before any parsing; a refused insert or a failure after reading
        ' returns "", so the caller counts the file as an error.
        Dim texto As String = ""
        Try
            'Texto procesado del PDF.
            Using lector As New PdfReader(rutaArchivo)
                Using documento As New PdfDocument(lector)
                    Dim paginas As Integer = documento.GetNumberOfPages()

                    For i As Integer = 1 To paginas
                        ' A strategy keeps the text of every page it has read, so each page gets a
                        ' new one.
                        Dim estrategia As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                        Dim pagina As PdfPage = documento.GetPage(i)
                        Dim textoPagina As String = PdfTextExtractor.GetTextFromPage(pagina, estrategia)
                        ' Pages are joined with Environment.NewLine; the patterns below mostly
                        ' expect plain \n between lines.
                        texto = texto & textoPagina & Environment.NewLine
                    Next
                End Using
            End Using

            'Obtener la infromacion requerida.
            'Lugar y fecha de emisión.
            Dim lugarFechaEmision As String = Regex.Match(texto, "(?<=Lugar y Fecha de Emisión(\r\n|\r|\n))[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+\n[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            'RFC.
            Dim rfc As String = Regex.Match(texto, "\b[A-Z]{3,4}[0-9]{6}[A-Z0-9]{3}\b").Value
            If rfc = "" Then Throw New FormatException("No se encontró el RFC en el documento PDF")
            '------Receptor------'
            Dim curp As String = ""
            ' Fields of the branch not taken stay empty so the service always receives every
            ' argument.
            Dim nombre As String = ""
            Dim primerApellido As String = ""
            Dim segundoApellido As String = ""
            Dim denominacionRazonSocial As String = ""
            Dim regimenCapital As String = ""
            ' The RFC pattern gives 3 or 4 letters + 6 digits + 3 characters: 4+6+3 = 13 for an
            ' individual, 3+6+3 = 12 for a legal entity.
            If rfc.Length = 13 Then
                'Persona física.
                curp = Regex.Match(texto, "(?<=CURP: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
                ' Name patterns leave out digits and commas, unlike the other fields.
                nombre = Regex.Match(texto, "(?<=Nombre\(s\): )[A-ZÁÉÍÓÚÑa-záéíóúñ\t\f\cK ]+").Value.Trim
                primerApellido = Regex.Match(texto, "(?<=Primer Apellido: )[A-ZÁÉÍÓÚÑa-záéíóúñ\t\f\cK ]+").Value.Trim
                segundoApellido = Regex.Match(texto, "(?<=Segundo Apellido: )[A-ZÁÉÍÓÚÑa-záéíóúñ\t\f\cK ]+").Value.Trim
            Else
                'Persona moral.
                denominacionRazonSocial = Regex.Match(texto, "(?<=Denominación\/Razón Social: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
                regimenCapital = Regex.Match(texto, "(?<=Régimen Capital: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK\ ]+").Value.Trim
            End If
            Dim nombreComercial As String = Regex.Match(texto, "(?<=Nombre Comercial: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            Dim fechaInicioOperaciones As String = Regex.Match(texto, "(?<=Fecha inicio de operaciones: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            Dim estatusPadron As String = Regex.Match(texto, "(?<=Estatus en el padrón: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            Dim fechaUltimoCambioEstado As String = Regex.Match(texto, "(?<=Fecha de último cambio de estado: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            Dim codigoPostal As String = Regex.Match(texto, "(?<=Código Postal:)[0-9\t\f\cK]+").Value.Trim
            Dim tipoVialidad As String = Regex.Match(texto, "(?<=Tipo de Vialidad: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            Dim nombreVialidad As String = Regex.Match(texto, "(?<=Nombre de Vialidad: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            ' The character class allows spaces, so the match runs into the next label on the same
            ' line: "REFORMA Número Exterior" splits to "REFORMA " (untrimmed). When no "Número"
            ' follows, the value is kept as matched.
            Dim partes As String() = nombreVialidad.Split({"Número"}, StringSplitOptions.None)
            If partes.Length > 1 Then
                nombreVialidad = partes(0)
            End If
            Dim numeroExterior As String = Regex.Match(texto, "(?<=Número Exterior: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            Dim numeroInterior As String = Regex.Match(texto, "(?<=Número Interior: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            ' Same cut as above, at the following "Nombre de la Colonia" label; with no label the
            ' value is kept.
            partes = numeroInterior.Split({"Nombre"}, StringSplitOptions.None)
            If partes.Length > 1 Then
                numeroInterior = partes(0)
            End If
            Dim nombreColonia As String = Regex.Match(texto, "(?<=Nombre de la Colonia: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            Dim localidad As String = Regex.Match(texto, "(?<=Nombre de la Localidad: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            ' Cut at the following "Nombre del Municipio" label; with no label the value is kept.
            partes = localidad.Split({"Nombre"}, StringSplitOptions.None)
            If partes.Length > 1 Then
                localidad = partes(0)
            End If
            Dim municipio As String = Regex.Match(texto, "(?<=Nombre del Municipio o Demarcación Territorial: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            Dim entidadFederativa As String = Regex.Match(texto, "(?<=Nombre de la Entidad Federativa: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            ' Cut at the following "Entre Calle" label; with no label the value is kept.
            partes = entidadFederativa.Split({"Entre"}, StringSplitOptions.None)
            If partes.Length > 1 Then
                entidadFederativa = partes(0)
            End If
            Dim entreCalle As String = Regex.Match(texto, "(?<=Entre Calle: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            Dim yCalle As String = Regex.Match(texto, "(?<=Y Calle: )[A-ZÁÉÍÓÚÑa-záéíóúñ,0-9\t\f\cK ]+").Value.Trim
            Dim actividadesEconomicas As String = ""
            Dim regimenesSociedad As String = ""
            ' Activities are the lines between the "Página 2 de 2" line and the "Regímenes:" line;
            ' \n in the class lets the match span rows. The header-row pattern is tried only when
            ' this one finds nothing.
            actividadesEconomicas = Regex.Match(texto, "(?<=Página 2 de 2\n)[A-ZÁÉÍÓÚÑa-záéíóúñ0-9\/\t\f\cK\n ]+(?=\nRegímenes: )").Value.Trim
            If String.IsNullOrEmpty(actividadesEconomicas) Then
                actividadesEconomicas = Regex.Match(texto, "(?<=Orden Actividad Económica Porcentaje Fecha Inicio Fecha Fin\n)[A-ZÁÉÍÓÚÑa-záéíóúñ0-9\/\t\f\cK\n ]+(?=\nRegímenes: )").Value.Trim
            End If
            ' The 12-character RFC cuts at "Obligaciones", every other length at "Sus"; Split
            ' always yields at least one part, so (0) holds even with no match.
            regimenesSociedad = Regex.Match(texto, "(?<=Régimen Fecha Inicio Fecha Fin\n)[A-ZÁÉÍÓÚÑa-záéíóúñ0-9\/\t\f\cK\n ]+").Value.Trim
            If rfc.Length = 12 Then
                regimenesSociedad = regimenesSociedad.Split({"Obligaciones"}, StringSplitOptions.None)(0)
            Else
                regimenesSociedad = regimenesSociedad.Split({"Sus"}, StringSplitOptions.None)(0)
            End If
            'Limpiar saltos de línea en los campos de texto.
            lugarFechaEmision = lugarFechaEmision.Replace(vbLf, "").Replace(vbCr, "")
            ' Line breaks are removed with no separator, so "A\nB" becomes "AB".
            actividadesEconomicas = actividadesEconomicas.Replace(vbLf, "").Replace(vbCr, "")
            regimenesSociedad = regimenesSociedad.Replace(vbLf, "").Replace(vbCr, "")
            'Obtenemos Id del receptor
            Dim idReceptor As Integer = sr.ExisteRFCReceptor(CInt(IdEmpresa), rfc)
            'Insertar la constancia fiscal.
            Dim wsConstancia As wsConstanciaFiscalSAT.ConstanciaFiscalSAT = New wsConstanciaFiscalSAT.ConstanciaFiscalSAT
            Dim respuesta As Integer
            respuesta = wsConstancia.AgregarConstancia(lugarFechaEmision, rfc, curp, nombre, primerApellido, segundoApellido, denominacionRazonSocial, regimenCapital, nombreComercial, fechaInicioOperaciones, estatusPadron, fechaUltimoCambioEstado,
                                                     codigoPostal, tipoVialidad, nombreVialidad, numeroExterior, numeroInterior, nombreColonia, localidad, municipio, entidadFederativa, entreCalle, yCalle,
                                                     actividadesEconomicas, regimenesSociedad, idReceptor, 0)
            Dim numeroRespuesta As Integer = 0
            If Integer.TryParse(CStr(respuesta), numeroRespuesta) Then
                ' Only a positive reply counts as inserted; zero or negative skips the FTP upload.
                If numeroRespuesta > 0 Then
                    Utilerias.RegistrarEvento("PDF de constancia fiscal procesado:" & IO.Path.GetFileName(rutaArchivo))
                    'Copiamos al servidor FTP registrado.
                    Dim nombreArchivo As String
                    nombreArchivo = IO.Path.GetFileName(rutaArchivo)
                    ' Remote path is "{rfc}/constancia_fiscal/{file name}".
                    UtileriasDocumentos.copiarArchivoFTP(rutaArchivo, rfc & "/constancia_fiscal/" & nombreArchivo, CInt(IdEmpresa))
                Else
                    Utilerias.RegistrarError("No se logro insertar documento:" & IO.Path.GetFileName(rutaArchivo) & CStr(respuesta))
                    texto = ""
                End If
            Else
                Utilerias.RegistrarError("No se logro insertar documento:" & IO.Path.GetFileName(rutaArchivo) & CStr(respuesta))
                texto = ""
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed; the caller gets "".
            Utilerias.RegistrarError("Error al extraer texto del PDF de constancia fiscal:" & IO.Path.GetFileName(rutaArchivo) & " " & ex.Message)
            texto = ""
        End Try
        Return texto
    End Function
End Class
