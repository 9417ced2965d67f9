Imports System.Configuration
Imports ObdeTec

Public Class UtileriasDocumentos
    ''' <summary>
    ''' Copies rutaOrigen into RutaProces under its path below the input folder (rutaRelativa),
    ''' creating the folders it needs; a copy from an earlier run is overwritten.
    ''' </summary>
    Public Shared Sub copiarAProcesados(rutaOrigen As String, RutaProces As String, rutaRelativa As String)
        Dim destino As String = IO.Path.Combine(RutaProces, rutaRelativa)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(destino))
        IO.File.Copy(rutaOrigen, destino, True)
    End Sub

    ''' <summary>
    ''' Uploads a local file to rutaDestino and creates each missing folder level first. The
    ''' "Ftp" app setting picks the backend: a value starting with "ftp:" in any case uses FTP
    ''' at that address, and any other value uses the HTTP file API. GetValue throws when the
    ''' setting is absent.
    ''' </summary>
    Public Shared Sub copiarArchivoFTP(rutaOrigen As String, rutaDestino As String, IdEmpresa As Integer)
        Dim appSettings = New AppSettingsReader()
        Dim strFtpSetting As String = CStr(appSettings.GetValue("Ftp", GetType(String)))
        Dim Apikey As String = "YOUR_API_KEY"
        Dim url As String = "biblioteca"

        ' Crear gestor de FTP o HTTP
        Dim gestorArchivos As FileManager = New FtpManager(FileManagerPropierties.FtpBase, FileManagerPropierties.FtpUser,
                                                     FileManagerPropierties.FtpPassword)

        ' Both branches replace the manager built above, so that one is never used for
        ' transfers.
        If strFtpSetting.ToLower().StartsWith("ftp:") Then
            gestorArchivos = New FtpManager(strFtpSetting, FileManagerPropierties.FtpUser, FileManagerPropierties.FtpPassword)
        Else

            gestorArchivos = New HttpFileApiManager(FileManagerPropierties.FtpBase, Apikey, IdEmpresa, url)
        End If

        ' Procesar carpeta destino (rutaDestino puede contener archivos, se sobrescriben)
        Dim carpetasNecesarias As String
        Dim carpetasArray As String()

        ' Backslashes become slashes and a trailing slash is dropped. For example,
        ' "ABC\BuzonSAT\a.txt" becomes segments "ABC", "BuzonSAT" and "a.txt".
        carpetasNecesarias = rutaDestino.Replace("\"c, "/"c).TrimEnd("/"c)
        carpetasArray = If(carpetasNecesarias = "", New String() {}, carpetasNecesarias.Split("/"c))

        Dim carpetasParaCrear As String()
        Dim nombreArchivo As String
        If carpetasArray.Length = 0 Then
            carpetasParaCrear = New String() {}
        Else
            nombreArchivo = carpetasArray(carpetasArray.Length - 1)
            ' A last segment with an extension is the file name and is left out. Without an
            ' extension it is created as a folder too. In the example above, "ABC" and then
            ' "ABC/BuzonSAT" are created.
            If IO.Path.HasExtension(nombreArchivo) Then
                If carpetasArray.Length > 1 Then
                    ReDim carpetasParaCrear(carpetasArray.Length - 2)
                    For i As Integer = 0 To carpetasArray.Length - 2
                        carpetasParaCrear(i) = carpetasArray(i)
                    Next
                Else
                    carpetasParaCrear = New String() {}
                End If
            Else
                carpetasParaCrear = carpetasArray
            End If
        End If

        Dim rutaParcial As String = ""
        For Each carpeta As String In carpetasParaCrear
            ' Empty segments, such as those from a leading slash or "//", are skipped, so
            ' built paths never contain an empty level.
            If Not String.IsNullOrEmpty(carpeta) Then
                If String.IsNullOrEmpty(rutaParcial) Then
                    rutaParcial = carpeta
                Else
                    rutaParcial = rutaParcial & "/" & carpeta
                End If
                If Not gestorArchivos.existeDirectorio(rutaParcial) Then
                    Try
                        gestorArchivos.crearDirectorio(rutaParcial)
                    Catch ex As System.Net.WebException
                        ' An FTP "action not taken, file unavailable" reply is ignored and the
                        ' loop goes on. Other failures, including those with no reply, are
                        ' rethrown with the folder name.
                        If If(DirectCast(ex.Response, System.Net.FtpWebResponse)?.StatusCode, System.Net.FtpStatusCode.Undefined) <> System.Net.FtpStatusCode.ActionNotTakenFileUnavailable Then
                            Throw New Exception("No se pudo crear el directorio '" & rutaParcial & "'. " & ex.ToString())
                        End If
                    End Try

                End If
            End If
        Next

        ' Copiar archivo origen a destino
        Try
            ' Any upload failure is rethrown as a plain Exception that carries the full
            ' original exception text. The HTTP file API takes the target folder and keeps the
            ' local file name; FTP takes the whole remote path.
            gestorArchivos.copiarArchivo(rutaOrigen, If(TypeOf gestorArchivos Is HttpFileApiManager, rutaParcial, rutaDestino))
        Catch ex As Exception
            Throw New Exception("No se pudo copiar el archivo '" & rutaOrigen & "' a '" & rutaDestino & "'. " & ex.ToString())
        End Try
    End Sub
End Class
