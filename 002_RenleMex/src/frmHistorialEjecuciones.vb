Imports System.IO

Public Class frmHistorialEjecuciones
    Public Sub New()
        InitializeComponent()
        ' Runs once at construction; files added to Logs later appear only in a new window.
        CargarArchivos()
    End Sub
    Private Sub CargarArchivos()
        ' Any exception is swallowed, leaving the list empty or partly filled.
        Try
            ' Limpia el ListBox
            lbArchivosLogs.Items.Clear()

            ' Ruta de la carpeta con archivos de historial
            Dim rutaLogs As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")

            ' Verifica si la carpeta existe
            If Not Directory.Exists(rutaLogs) Then Return

            ' Obtén todos los archivos con extensión .txt
            Dim archivos() As String = Directory.GetFiles(rutaLogs, "*.txt")
            ' Compares full path strings in one folder, so newest first holds only if file names
            ' sort by time.
            Dim archivosOrdenados() As String = archivos.OrderByDescending(Function(f) f).ToArray()
            ' Agrega los nombres de archivo al ListBox
            For Each archivo In archivosOrdenados
                ' Stores only the name; the selection handler rejoins it to the same Logs folder.
                lbArchivosLogs.Items.Add(Path.GetFileName(archivo))
            Next

        Catch ex As Exception
        End Try
    End Sub

    Private Sub MostrarArchivos(ruta As String)
        Try
            rtbTextoLog.Clear()
            ' Leer línea por línea
            ' ReadWrite sharing lets a log that the service holds open be read.
            Using reader As New StreamReader(New FileStream(ruta, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                Dim linea As String
                While Not reader.EndOfStream
                    ' Each line is re-ended with Environment.NewLine, so original line endings are
                    ' normalized.
                    linea = reader.ReadLine()
                    AgregarLinea(linea)
                End While
            End Using
        Catch ex As Exception
            ' Manejo de errores
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub AgregarLinea(linea As String)
        ' Solo agrega el texto con un salto de línea
        rtbTextoLog.AppendText(linea & Environment.NewLine)
    End Sub
    Private Sub lbArchivosLogs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbArchivosLogs.SelectedIndexChanged
        ' Obtenemos la ruta de la carpeta Logs en El directorio actual de la aplicación
        Dim directorioApp As String = AppDomain.CurrentDomain.BaseDirectory
        Dim rutaLogs As String = Path.Combine(directorioApp, "Logs")

        ' Obtenemos el archivo seleccionado en el ListBox
        If lbArchivosLogs.SelectedItem IsNot Nothing Then
            Dim archivoSeleccionado As String = lbArchivosLogs.SelectedItem.ToString()
            Dim rutaCompleta As String = Path.Combine(rutaLogs, archivoSeleccionado)

            ' Mostramos el contenido del archivo seleccionado
            MostrarArchivos(rutaCompleta)
        End If
    End Sub

End Class
