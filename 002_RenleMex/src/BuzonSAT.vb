' Loads SAT mailbox notification exports (text files named "buzon_sat*.txt") into a web service
' and uploads each file. The batch overload walks every input folder, builds a plain-text report
' and calls the single-file overload for each file. That overload parses the records with
' TxtNotificacionesParser, looks up the receiving company through the shared SOAP client, sends
' all the records in one call and uploads the file. The file is copied to the processed folder or
' deleted only when that overload returns True, and an optional callback gets a shared progress
' object after every file.
Imports System.IO
Imports RenleMex.wsBuzonSAT
Imports RenleMex.LogicaNegocios

Public Class BuzonSAT

    ''' <summary>
    ''' Shared by every call of both overloads; only ExisteRFCReceptor is used on it, to turn the
    ''' company id and an RFC into the receiver id stored with each record.
    ''' </summary>
    Private Shared sr As New SerRegBibliotecaDig.RegistroBibliotecaDigSoapClient
    Public Shared Function ProcesarBuzonSAT(rutasEntrada() As String, IdEmpresa As String, ProcesarSubdirectorios As Boolean,
                                            Borrado As Boolean, BandProces As Boolean, RutaProces As String, Optional reportarProgreso As Action(Of ProgresoProcesamiento) = Nothing) As String
        Dim resultado As New System.Text.StringBuilder()
        Dim archivosProcesados As Integer = 0
        Dim archivosConError As Integer = 0
        Dim progreso As New ProgresoProcesamiento


        Try
            For Each rutaEntrada In rutasEntrada
                ' Verificar que la ruta existe
                If Not Directory.Exists(rutaEntrada) Then
                    ' Returning here drops the report built so far, though files from earlier
                    ' folders in rutasEntrada may already have been registered, copied or deleted.
                    Return "Error: La ruta especificada no existe: " & rutaEntrada
                End If

                ' Buscar archivos TXT con prefijo "buzon_sat"
                Dim archivosTXT() As String

                If ProcesarSubdirectorios Then
                    ' Buscar recursivamente en todos los subdirectorios
                    archivosTXT = Directory.GetFiles(rutaEntrada, "buzon_sat*.txt", SearchOption.AllDirectories)
                Else
                    ' Buscar solo en el directorio específico
                    archivosTXT = Directory.GetFiles(rutaEntrada, "buzon_sat*.txt", SearchOption.TopDirectoryOnly)
                End If

                If archivosTXT.Length = 0 Then
                    Utilerias.RegistrarEvento("No se encontraron archivos TXT con prefijo 'buzon_sat' en la ruta: " & rutaEntrada & " (incluyendo subdirectorios)")
                    Continue For
                End If

                Console.WriteLine("Se encontraron " & archivosTXT.Length & " archivos TXT con prefijo 'buzon_sat' (incluyendo subdirectorios)")
                resultado.AppendLine("Procesando archivos TXT con prefijo 'buzon_sat' (incluyendo subdirectorios)...")
                resultado.AppendLine("Ruta base: " & rutaEntrada)
                resultado.AppendLine("Total de archivos encontrados: " & archivosTXT.Length)
                resultado.AppendLine("----------------------------------------")

                ' Procesar cada archivo TXT encontrado
                For Each archivoTXT In archivosTXT
                    Try
                        ' Obtener la ruta relativa desde la ruta de entrada original
                        Dim rutaRelativa As String = archivoTXT.Replace(rutaEntrada, "").TrimStart("\"c, "/"c)

                        Console.WriteLine("Procesando: " & rutaRelativa)
                        resultado.AppendLine("Archivo: " & rutaRelativa)
                        resultado.AppendLine("Ruta completa: " & archivoTXT)
                        ' The overload catches its own exceptions, so parse, lookup, service or
                        ' upload failures come back as False; the file is then neither copied nor
                        ' deleted and a later run picks it up again.
                        Dim Resp As Boolean = ProcesarBuzonSAT(archivoTXT, IdEmpresa)
                        If Resp Then
                            ' The copy runs before the delete, so the file survives in
                            ' RutaProces when both flags are set. It keeps its path below the
                            ' input folder, so equal names from different subfolders stay apart;
                            ' True overwrites the copy of an earlier run.
                            If BandProces Then
                                UtileriasDocumentos.copiarAProcesados(archivoTXT, RutaProces, rutaRelativa)
                            End If
                            ' Elimina el archivo fuente si es necesario
                            If Borrado Then
                                File.Delete(archivoTXT)
                            End If
                            archivosProcesados += 1
                            resultado.AppendLine("Estado: Procesado exitosamente")
                        Else
                            archivosConError += 1
                            resultado.AppendLine("Estado: Error - No se extrajo contenido")
                        End If
                    Catch ex As Exception
                        ' Only copy, delete or report failures arrive here. Such a file was
                        ' already registered, but it is counted only as an error.
                        archivosConError += 1
                        If reportarProgreso IsNot Nothing Then
                            ' Errores is replaced, not appended, and cleared after the file's
                            ' progress report.
                            progreso.Errores = {ex.Message}
                            reportarProgreso(progreso)
                        End If
                        Utilerias.RegistrarError("Ocurrió un error inesperado al procesar el PDF:" & Path.GetFileName(archivoTXT))
                        Console.WriteLine("Error al procesar " & Path.GetFileName(archivoTXT) & ": " & ex.Message)
                        resultado.AppendLine("Estado: Error - " & ex.Message)
                    End Try
                    ' Runs after every file, whether it succeeded or failed. The same object is
                    ' reused, so Archivos and TotalArchivos describe the current folder only. When
                    ' the catch above reported first, that earlier report still carried the
                    ' previous file's RutaActual, or Nothing for the very first file.
                    If reportarProgreso IsNot Nothing Then
                        progreso.RutaActual = archivoTXT
                        progreso.Archivos = archivosTXT
                        progreso.TotalArchivos = archivosTXT.Length
                        reportarProgreso(progreso)
                        progreso.Errores = Array.Empty(Of String)()
                    End If

                    resultado.AppendLine("----------------------------------------")
                Next
            Next

            ' Reached only when every folder was walked; a general error skips the summary.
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
    ''' Returns True only when the service accepted the records and the file was logged and
    ''' uploaded; every exception is caught, logged and turned into False.
    ''' </summary>
    Public Shared Function ProcesarBuzonSAT(rutaArchivo As String, IdEmpresa As String) As Boolean
        Dim exitoso As Boolean = True
        Try
            Dim records = TxtNotificacionesParser.ParseNotificacionesFile(rutaArchivo)
            ' All records get the receiver of the first record's RFC. A file with no parsed
            ' records fails here on records(0), and a non-numeric IdEmpresa fails in CInt.
            Dim idreceptor = sr.ExisteRFCReceptor(CInt(IdEmpresa), records(0).Rfc)

            Dim wsBuzon = New wsBuzonSAT.BuzonSAT
            ' ToArray runs the mapping inside the Try, so a record whose date did not parse throws
            ' on .Value and fails the whole file. Section "Notificaciones" maps to "Notificado";
            ' any other section, including "Pendientes" and "Unknown", maps to "Pendiente".
            Dim Entrada = records.Select(
                Function(notificacion) New wsBuzonSAT.ENotificacionBuzonSAT With {
                        .RFC = notificacion.Rfc,
                        .Folio = notificacion.Folio,
                        .AutoridadEmisora = notificacion.Autoridad,
                        .ActoAdministrativo = notificacion.ActoAdministrativo,
                        .FechaHoraAviso = notificacion.FechaNotificacion.Value,
                        .Tipo = If(notificacion.Tipo = "Notificaciones", "Notificado", "Pendiente"),
                        .IdEmpresaReceptora = idreceptor,
                        .NombreArchivo = Path.GetFileName(rutaArchivo)
                        }).ToArray()

            Dim resp = wsBuzon.AgregarBuzonSAT(0, Entrada)

            ' A zero reply is the only rejection checked; the file is then neither logged nor
            ' uploaded.
            If resp = 0 Then
                Console.WriteLine("Error al agregar Buzón SAT")
                Return False
            End If

            ' Registrar el evento de procesamiento
            Dim nombreArchivo As String = Path.GetFileName(rutaArchivo)
            Utilerias.RegistrarEvento("TXT de Buzón SAT procesado:" & nombreArchivo)
            'FTP
            UtileriasDocumentos.copiarArchivoFTP(rutaArchivo, records(0).Rfc & "/BuzonSAT/" & nombreArchivo, CInt(IdEmpresa))

        Catch ex As Exception
            exitoso = False
            Console.WriteLine("Error al extraer texto del TXT: " & ex.Message)
            Utilerias.RegistrarError("Error al extraer texto del TXT: " & Path.GetFileName(rutaArchivo) & " " & ex.Message)
        End Try

        Return exitoso
    End Function


End Class
