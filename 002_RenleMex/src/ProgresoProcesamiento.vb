''' <summary>
''' Holds progress as plain settable properties; the string and arrays start empty rather than
''' Nothing, and the count starts at zero.
''' </summary>
Public Class ProgresoProcesamiento
    Public Property RutaActual As String = String.Empty
    Public Property Archivos As String() = Array.Empty(Of String)()
    Public Property Errores As String() = Array.Empty(Of String)()
    Public Property TotalArchivos As Integer = 0
End Class
