''' <summary>
''' Contract for storage back ends: path-based checks, creation, copying, deletion and listing of
''' files and directories, plus a base location in rutaBase and a parameterless boolean prueba.
''' </summary>
Public Interface FileManager
    ReadOnly Property rutaBase As String
    Function prueba() As Boolean
    Function existeDirectorio(path As String) As Boolean
    Function existeArchivo(path As String) As Boolean
    Sub copiarArchivo(origen As String, destino As String)
    Sub crearDirectorio(path As String)
    Sub borrarArchivo(path As String)
    Sub eliminarDirectorio(path As String)
    Function obtenerDirectorios(path As String) As List(Of String)
    Function obtenerArchivosDirectorio(path As String) As List(Of String)
End Interface
