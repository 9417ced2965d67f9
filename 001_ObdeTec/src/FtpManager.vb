Imports System.IO
Imports System.Net

''' <summary>
''' Implements FileManager over FTP with FtpWebRequest. Paths are relative to _urlBase, so
''' "ABC/BuzonSAT/a.txt" is read as _urlBase/ABC/BuzonSAT/a.txt.
''' </summary>
Public Class FtpManager

    Implements FileManager

    Private _urlBase As String
    Private _usuario As String
    Private _password As String

    Sub New(urlBase As String, usuario As String, password As String)
        _urlBase = urlBase
        _usuario = usuario
        _password = password
    End Sub

    Public ReadOnly Property rutaBase As String Implements FileManager.rutaBase
        Get
            Return _urlBase
        End Get
    End Property

    Private Function crearPeticion(path As String, metodo As String) As FtpWebRequest
        Dim peticion As FtpWebRequest = WebRequest.Create(_urlBase.TrimEnd("/"c) & "/" & path.Replace("\"c, "/"c).TrimStart("/"c))
        peticion.Method = metodo
        peticion.Credentials = New NetworkCredential(_usuario, _password)
        Return peticion
    End Function

    ''' <summary>
    ''' Sends the request and returns the response text; a refusal surfaces as the WebException
    ''' that carries its FtpWebResponse.
    ''' </summary>
    Private Function ejecutar(path As String, metodo As String) As String
        ' The whole response body is read into one string, and the Using blocks close both the
        ' response and its reader even when reading fails.
        Using respuesta As FtpWebResponse = crearPeticion(path, metodo).GetResponse()
            Using lector As New StreamReader(respuesta.GetResponseStream())
                Return lector.ReadToEnd()
            End Using
        End Using
    End Function

    Public Function prueba() As Boolean Implements FileManager.prueba
        ' Gives True without contacting the server.
        Return True
    End Function

    ''' <summary>
    ''' A folder exists when its own listing is answered.
    ''' </summary>
    Public Function existeDirectorio(path As String) As Boolean Implements FileManager.existeDirectorio
        Try
            ' The trailing "/" asks for the folder's own listing. Any WebException gives False,
            ' whether it comes from a missing folder, a refused login or an unreachable server,
            ' while other exceptions still propagate.
            ejecutar(path.TrimEnd("/"c) & "/", WebRequestMethods.Ftp.ListDirectory)
            Return True
        Catch ex As WebException
            Return False
        End Try
    End Function

    Public Function existeArchivo(path As String) As Boolean Implements FileManager.existeArchivo
        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' destino is the remote path with its file name.
    ''' </summary>
    Public Sub copiarArchivo(origen As String, destino As String) Implements FileManager.copiarArchivo
        Dim peticion As FtpWebRequest = crearPeticion(destino, WebRequestMethods.Ftp.UploadFile)
        ' The Using block closes the request stream before GetResponse is called, so the whole
        ' file has been sent before the server's answer is awaited.
        Using flujo As Stream = peticion.GetRequestStream()
            Using archivo As FileStream = File.OpenRead(origen)
                archivo.CopyTo(flujo)
            End Using
        End Using
        ' The response is only closed, and GetResponse raises WebException if the server refused
        ' the upload.
        peticion.GetResponse().Close()
    End Sub

    Public Sub crearDirectorio(path As String) Implements FileManager.crearDirectorio
        ' Creates one folder level and discards the reply text, and a refusal from the server
        ' surfaces as WebException.
        ejecutar(path, WebRequestMethods.Ftp.MakeDirectory)
    End Sub

    Public Sub borrarArchivo(path As String) Implements FileManager.borrarArchivo
        Throw New NotImplementedException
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

End Class
