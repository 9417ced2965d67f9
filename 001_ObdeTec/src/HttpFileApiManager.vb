' Implements FileManager by sending each operation as a JSON POST to a remote API rooted at the
' constructor's URL. Every request body carries the API key, company id and tipo fixed at
' construction, plus the operation's own path fields. Each call builds and disposes its own
' HttpClient and blocks on .Result until the reply arrives. The existence checks turn any failure
' into False, while creation and copying wrap any failure, including a reply whose ResultadoApi
' has Exito false, in a new exception.
Imports System.Net.Http
Imports Newtonsoft.Json

Public Class HttpFileApiManager

    Implements FileManager

    ''' <summary>
    ''' Set once by the constructor and copied into every request body; _urlBase is also what
    ''' rutaBase reports.
    ''' </summary>
    Private _urlBase As String
    Private _apiKey As String
    Private _idEmpresa As Integer
    Private _tipo As String

    ''' <summary>
    ''' Private, so the base URL is readable only through a FileManager reference, not through an
    ''' HttpFileApiManager variable.
    ''' </summary>
    Private ReadOnly Property FileManager_rutaBase As String Implements FileManager.rutaBase
        Get
            Return _urlBase
        End Get
    End Property

    Sub New(urlBase As String, apiKey As String, idEmpresa As Integer, tipo As String)
        Me._urlBase = urlBase
        _apiKey = apiKey
        _idEmpresa = idEmpresa
        _tipo = tipo
    End Sub

    Sub dispose()
        _urlBase = Nothing
        _apiKey = Nothing
        _idEmpresa = Nothing
        _tipo = Nothing
        Me.Finalize()
    End Sub

    Public Function prueba() As Boolean Implements FileManager.prueba
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when the status is 2xx and the lowercased body equals true exactly; e.g.
    ''' True or TRUE give True, while a quoted or padded body, an error status, a timeout or any
    ''' exception give False.
    ''' </summary>
    Public Function existeDirectorio(rutaDirectorio As String) As Boolean Implements FileManager.existeDirectorio
        Try
            Using client As New HttpClient()
                ' The anonymous type's property names become the JSON keys the API reads, so
                ' renaming them changes the request.
                Dim param As New With {.ApiKey = _apiKey, .IdEmpresa = _idEmpresa, .Tipo = _tipo, .RutaDirectorio = rutaDirectorio}
                Using response = client.PostAsJsonAsync(_urlBase + "/Directorios/Existe", param).Result
                    If response.IsSuccessStatusCode Then
                        Dim respuesta = response.Content.ReadAsStringAsync.Result
                        Return respuesta.ToLower = "true"
                    End If
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same protocol as existeDirectorio, against /Archivos/Existe and with the key RutaArchivo.
    ''' </summary>
    Public Function existeArchivo(rutaArchivo As String) As Boolean Implements FileManager.existeArchivo
        Try
            Using client As New HttpClient()
                Dim param As New With {.ApiKey = _apiKey, .IdEmpresa = _idEmpresa, .Tipo = _tipo, .RutaArchivo = rutaArchivo}
                Using response = client.PostAsJsonAsync(_urlBase + "/Archivos/Existe", param).Result
                    If response.IsSuccessStatusCode Then

                        Dim respuesta = response.Content.ReadAsStringAsync.Result
                        Return respuesta.ToLower = "true"
                    End If
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' A 2xx reply whose body deserializes to a ResultadoApi with Exito false is raised with the
    ''' API's Mensaje.
    ''' </summary>
    Public Sub crearDirectorio(rutaDirectorio As String) Implements FileManager.crearDirectorio
        Try
            Using client As New HttpClient()
                Dim param As New With {.ApiKey = _apiKey, .IdEmpresa = _idEmpresa, .Tipo = _tipo, .RutaDirectorio = rutaDirectorio}
                Using response = client.PostAsJsonAsync(_urlBase + "/Directorios/Crear", param).Result
                    If response.IsSuccessStatusCode Then
                        Dim respuesta = response.Content.ReadAsStringAsync.Result
                        Dim resultadoBase = JsonConvert.DeserializeObject(Of ResultadoApi)(respuesta)
                        If resultadoBase.Exito = False Then
                            Throw New Exception(resultadoBase.Mensaje)
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Every failure, including the one thrown above, is rewrapped with its full ToString
            ' text (type, message and stack) in the new message, not as InnerException.
            Throw New Exception("No se pudo crear el directorio. " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The whole local file is read into memory and sent base64-encoded, which grows it by a third,
    ''' e.g. a 3 MB file becomes a 4 MB string inside the JSON body.
    ''' </summary>
    Public Sub copiarArchivo(rutaAbsolutaOrigen As String, directorioFtpDestino As String) Implements FileManager.copiarArchivo
        Try
            Dim byteDataCuerpo As Byte() = IO.File.ReadAllBytes(rutaAbsolutaOrigen)
            Using client As New HttpClient()
                Dim Base64String As String = Convert.ToBase64String(byteDataCuerpo)
                ' NombreArchivo keeps only the file name, e.g. C:\datos\f.xml gives f.xml;
                ' RutaArchivo carries the destination directory.
                Dim param As New With {.ApiKey = _apiKey,
                                      .IdEmpresa = _idEmpresa,
                                      .Tipo = _tipo,
                                      .NombreArchivo = IO.Path.GetFileName(rutaAbsolutaOrigen),
                                      .RutaArchivo = directorioFtpDestino,
                                      .ArchivoBase64 = Base64String
                                      }
                Using response = client.PostAsJsonAsync(_urlBase + "/Archivos/Crear", param).Result
                    If response.IsSuccessStatusCode Then
                        Dim respuesta = response.Content.ReadAsStringAsync.Result
                        Dim resultadoBase = JsonConvert.DeserializeObject(Of ResultadoApi)(respuesta)
                        If resultadoBase.Exito = False Then
                            Throw New Exception(resultadoBase.Mensaje)
                        End If
                    Else
                        ' An error status raises the reason phrase followed directly by the
                        ' response body, with no separator.
                        Dim respuesta = response.Content.ReadAsStringAsync.Result
                        Throw New Exception(response.ReasonPhrase & respuesta)
                    End If
                End Using
            End Using
        Catch ex As Exception
            Throw New Exception("No se pudo copiar el archivo. " & ex.ToString)
        End Try
    End Sub
    Public Sub borrarArchivo(path As String) Implements FileManager.borrarArchivo
        Throw New Exception("No se borrar el archivo. Operacion no implementada")
    End Sub

    Public Sub eliminarDirectorio(path As String) Implements FileManager.eliminarDirectorio
        Throw New NotImplementedException
    End Sub

    Public Function obtenerDirectorios(path As String) As List(Of String) Implements FileManager.obtenerDirectorios
        Throw New NotImplementedException
    End Function

    Public Function obtenerArchivosDirectorio(path As String) As List(Of String) Implements FileManager.obtenerArchivosDirectorio
        Throw New NotImplementedException
    End Function

#Region "Clases API"

    ''' <summary>
    ''' Shape of the create replies; Json.NET maps the Exito and Mensaje keys onto these properties.
    ''' </summary>
    Public Class ResultadoApi

        Public Property Exito As Boolean

        Public Property Mensaje As String

    End Class

#End Region

End Class
