Imports System.IO
Imports System.Text

''' <summary>
''' Clase para procesar notificaciones desde archivos TXT del Buzón IMSS
''' </summary>
Public Class BuzonIMSS
    ''' <summary>
    ''' One SOAP client is shared by every call in this class.
    ''' </summary>
    Shared sr As New SerRegBibliotecaDig.RegistroBibliotecaDigSoapClient

    ''' <summary>
    ''' Lee una ruta de carpeta, toma cada archivo que comience con texto definido, extrae la información en cada archivo y la inserta.
    ''' </summary>
    ''' <param name="rutasEntrada">Rutas de archivos a procesar</param>
    ''' <param name="IdEmpresa">Identificador de la empresa para relacionar los documentos. Debe ser guardado en sharedPreferences</param>
    ''' <param name="ProcesarSubdirectorios">Indica si se deben procesar subdirectorios recursivamente</param>
    ''' <param name="Borrado">Indica si después de procesar el archivo se debe borrar</param>
    ''' <param name="BandProces">Indica si después de procesar el archivo se debe mover a otra carpeta.</param>
    ''' <param name="RutaProces"> Indica el path de donde se debe mover el archivo procesado</param>
    ''' <param name="reportarProgreso">Metodo que reporta el progreso durante el proceso</param>
    Public Shared Function ProcesarBuzonIMSS(ByVal rutasEntrada() As String, ByVal IdEmpresa As String,
  ByVal ProcesarSubdirectorios As Boolean, Borrado As Boolean, BandProces As Boolean, RutaProces As String, Optional ByVal reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing) As String
        ' Returns a text report rather than a status. A missing folder returns only an error line
        ' and drops whatever report was already built.
        Dim resultados As New StringBuilder()
        Dim archivosProcesados As Integer = 0
        Dim archivosSinProcesar As Integer = 0
        Dim progreso As New ProgresoProcesamiento()

        Try
            ' Procesar cada ruta de entrada
            For Each rutaEntrada As String In rutasEntrada
                ' Unlike the annual-return scan, a missing folder is not written to the error log.
                If Not Directory.Exists(rutaEntrada) Then
                    Return "Error: La ruta especificada no existe: " & rutaEntrada
                End If

                ' Buscar archivos TXT con prefijo "buzon_imss" recursivamente si está habilitado
                Dim archivosTXT() As String
                If ProcesarSubdirectorios Then
                    archivosTXT = Directory.GetFiles(rutaEntrada, "buzon_imss*.txt", SearchOption.AllDirectories)
                Else
                    archivosTXT = Directory.GetFiles(rutaEntrada, "buzon_imss*.txt", SearchOption.TopDirectoryOnly)
                End If

                If archivosTXT.Length = 0 Then
                    Utilerias.RegistrarEvento("No se encontraron archivos TXT con prefijo 'buzon_imss' en la ruta: " & rutaEntrada & " (incluyendo subdirectorios)")
                    Continue For
                End If

                Console.WriteLine("Se encontraron " & archivosTXT.Length & " archivos TXT con prefijo 'buzon_imss' (incluyendo subdirectorios)")
                resultados.AppendLine("Procesando archivos TXT con prefijo 'buzon_imss' (incluyendo subdirectorios)...")
                resultados.AppendLine("Ruta base: " & rutaEntrada)
                resultados.AppendLine("Total de archivos encontrados: " & archivosTXT.Length)
                resultados.AppendLine("----------------------------------------")

                ' Procesar cada archivo TXT
                For Each archivoTXT As String In archivosTXT
                    Try
                        ' Obtener la ruta relativa para mostrar en el mensaje
                        Dim rutaRelativa As String = archivoTXT.Replace(rutaEntrada, "").TrimStart("\", "/")
                        Console.WriteLine("Procesando: " & rutaRelativa)
                        resultados.AppendLine("Archivo: " & rutaRelativa)
                        resultados.AppendLine("Ruta completa: " & archivoTXT)

                        ' Passing a single string selects the one-file overload below.
                        Dim exitoso As Boolean = ProcesarBuzonIMSS(archivoTXT, IdEmpresa)
                        If exitoso Then
                            If BandProces = True Then
                                ' The copy keeps the file's path below the input folder, whose
                                ' folders are created. A copy that still fails lands in the Catch
                                ' and the file is counted as an error only; the delete is skipped,
                                ' so the file is picked up again next run.
                                UtileriasDocumentos.copiarAProcesados(archivoTXT, RutaProces, rutaRelativa)
                            End If

                            If Borrado = True Then
                                File.Delete(archivoTXT)
                            End If
                            archivosProcesados += 1
                            resultados.AppendLine("Estado: Procesado exitosamente")

                        Else
                            archivosSinProcesar += 1
                            resultados.AppendLine("Estado: Error - No se extrajo contenido")
                        End If
                    Catch ex As Exception
                        archivosSinProcesar += 1
                        If reportarProgreso IsNot Nothing Then
                            progreso.Errores = New String() {ex.Message}
                            reportarProgreso(progreso)
                        End If
                        Utilerias.RegistrarError("Ocurrió un error inesperado al procesar el TXT:" & Path.GetFileName(archivoTXT))
                        Console.WriteLine("Error al procesar " & Path.GetFileName(archivoTXT) & ": " & ex.Message)
                        resultados.AppendLine("Estado: Error - " & ex.Message)
                    End Try

                    If reportarProgreso IsNot Nothing Then
                        progreso.RutaActual = archivoTXT
                        progreso.Archivos = archivosTXT
                        progreso.TotalArchivos = archivosTXT.Length
                        reportarProgreso(progreso)
                        progreso.Errores = Array.Empty(Of String)()
                    End If

                    resultados.AppendLine("----------------------------------------")
                Next
            Next

            ' The summary is written only when the scan finishes without a general error.
            resultados.AppendLine("")
            resultados.AppendLine("RESUMEN:")
            resultados.AppendLine("Total de archivos procesados exitosamente: " & archivosProcesados)
            resultados.AppendLine("Total de archivos con errores: " & archivosSinProcesar)

            Console.WriteLine("Proceso completado. Archivos procesados: " & archivosProcesados & ", Errores: " & archivosSinProcesar)

        Catch ex As Exception
            Console.WriteLine("Error general al procesar opiniones de cumplimiento: " & ex.Message)
            Utilerias.RegistrarError("Error general al procesar opiniones de cumplimiento:" & ex.Message)

            If reportarProgreso IsNot Nothing Then
                progreso.Errores = New String() {ex.Message}
                reportarProgreso(progreso)
            End If

            resultados.AppendLine("Error general: " & ex.Message)
        End Try

        ' The report is returned even after a general error, ending with that error line.
        Return resultados.ToString()
    End Function

    ''' <summary>
    ''' Procesa un archivo TXT del buzón IMSS
    ''' </summary>
    ''' <param name="rutaArchivo">Ruta del archivo TXT a procesar</param>
    ''' <param name="IdEmpresa">Identificador de la empresa para relacionar los documentos. Debe ser guardado en sharedPreferences</param>
    ''' <returns>True si el procesamiento fue exitoso, False en caso contrario</returns>
    Public Shared Function ProcesarBuzonIMSS(ByVal rutaArchivo As String, ByVal IdEmpresa As String) As Boolean
        ' Becomes False when an exception is thrown or the service returns 0; the file is then
        ' neither uploaded nor counted as processed.
        Dim exitoso As Boolean = True

        Try
            ' Parsear el archivo TXT usando el parser dedicado
            Dim notificaciones As List(Of RenleMex.LogicaNegocios.NotificacionRecord) =
                RenleMex.LogicaNegocios.TxtNotificacionesParser.ParseNotificacionesFile(rutaArchivo)

            ' Obtener el ID del receptor por RFC
            Dim idReceptor As Integer = sr.ExisteRFCReceptor(IdEmpresa, notificaciones(0).Rfc)

            ' Llamar a los servicios web
            Dim wsBuzonIMSS As New wsBuzonIMSS.BuzonIMSS()
            Dim result As Integer = wsBuzonIMSS.AgregarBuzonIMSS(0,
                                                              notificaciones.Select(Function(notificacion)
                                                                                        Return New wsBuzonIMSS.ENotificacionBuzonIMSS() With {
                                                                                    .RFC = notificacion.Rfc,
                                                                                    .Folio = notificacion.Folio,
                                                                                    .AutoridadEmisora = notificacion.Autoridad,
                                                                                    .ActoAdministrativo = notificacion.ActoAdministrativo,
                                                                                    .FechaHoraAviso = notificacion.FechaNotificacion.Value,
                                                                                    .Tipo = If(notificacion.Tipo = "Notificaciones", "Notificado", "Pendiente"),
                                                                                    .IdEmpresaReceptora = idReceptor,
                                                                                    .NombreArchivo = Path.GetFileName(rutaArchivo)
                                                                                }
                                                                                    End Function).ToArray())


            If result = 0 Then
                Console.WriteLine("Error al agregar Buzón IMSS")
                Return False
            End If

            ' Registrar el proceso
            Dim nombreArchivo As String = Path.GetFileName(rutaArchivo)
            Utilerias.RegistrarEvento("TXT de Buzón IMSS procesado:" & nombreArchivo)

            ' Uploaded under the RFC's BuzonIMSS folder once the service has stored the notices.
            UtileriasDocumentos.copiarArchivoFTP(rutaArchivo, notificaciones(0).Rfc & "/BuzonIMSS/" & nombreArchivo, IdEmpresa)

        Catch ex As Exception
            exitoso = False
            Console.WriteLine("Error al extraer texto del TXT: " & ex.Message)
        End Try

        Return exitoso

    End Function
End Class
