Imports System.Configuration
Imports System.IO
Public Module Utilerias
    ''' <summary>
    ''' One lock serves both log files; it orders writers inside this process only, not across
    ''' processes.
    ''' </summary>
    Private ReadOnly _lock As New Object()

    ''' <summary>
    ''' Loaded once, when the module is first used, from CommonApplicationData, for example
    ''' C:\ProgramData\MyApp\MyApp.config; later edits are not seen by this object.
    ''' </summary>
    Public MyAppConfig As Configuration = ConfigurationManager.OpenMappedExeConfiguration(
                                      New ExeConfigurationFileMap() With {
                                          .ExeConfigFilename = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "MyApp", "MyApp.config")
                                      }, ConfigurationUserLevel.None)

    ''' <summary>
    ''' Both overloads return an empty string for values outside their enumeration.
    ''' </summary>
    Public Function ToSpanish(Estatus As ServiceProcess.ServiceControllerStatus)
        Select Case Estatus
            Case ServiceProcess.ServiceControllerStatus.Stopped
                Return "Detenido"
            Case ServiceProcess.ServiceControllerStatus.StartPending
                Return "Inicio Pendiente"
            Case ServiceProcess.ServiceControllerStatus.StopPending
                Return "Deteniendose"
            Case ServiceProcess.ServiceControllerStatus.Running
                Return "En Ejecución"
            Case ServiceProcess.ServiceControllerStatus.ContinuePending
                Return "Cotinuación Pendiente"
            Case ServiceProcess.ServiceControllerStatus.PausePending
                Return "Pausa Pendiente"
            Case ServiceProcess.ServiceControllerStatus.Paused
                Return "En Pausa"
            Case Else
                Return ""
        End Select
    End Function

    Public Function ToSpanish(tipo As ServiceProcess.ServiceStartMode)
        Select Case tipo
            Case ServiceProcess.ServiceStartMode.Automatic
                Return "Automático"
            Case ServiceProcess.ServiceStartMode.Boot
                Return "Inicio"
            Case ServiceProcess.ServiceStartMode.Disabled
                Return "Desactivado"
            Case ServiceProcess.ServiceStartMode.Manual
                Return "Manual"
            Case ServiceProcess.ServiceStartMode.System
                Return "Sistema"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Deletes every .txt in Logs, both event and error files, last written more than five days
    ''' ago.
    ''' </summary>
    Private Sub EliminarLogsViejos()
        ' Define la carpeta donde se almacenan los logs
        Dim carpetaLogs As String = _
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")

        ' Define la antigüedad máxima (en este caso 5 días)
        Dim fechaLimite As DateTime = DateTime.Now.AddDays(-5)

        ' Crear un DirectoryInfo para la carpeta de logs
        Dim dirInfo As New DirectoryInfo(carpetaLogs)

        ' Obtener todos los archivos .txt en la carpeta de logs
        Dim archivos() As FileInfo = dirInfo.GetFiles("*.txt")

        ' Eliminar aquellos archivos cuya fecha de última modificación sea
        ' anterior a la fecha límite
        For Each archivo As FileInfo In archivos
            ' Compares full local timestamps, not dates: a file written five days and one minute
            ' ago is deleted, while the file just written always stays.
            If archivo.LastWriteTime < fechaLimite Then
                Try
                    archivo.Delete()
                Catch Ex As Exception
                    Console.WriteLine($"Error deleting {archivo.Name}: {Ex.Message}")
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs the old-log purge after every line, so each call scans the Logs folder.
    ''' </summary>
    Public Sub RegistrarEvento(Mensaje As String)
        ' Path to the logs folder
        Dim logFolder As String = _
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")

        ' Ensure the folder exists
        If Not Directory.Exists(logFolder) Then _
        Directory.CreateDirectory(logFolder)

        ' Creating the folder sits outside the Try, so a failure there reaches the caller.
        Try
            ' Create a filename that includes the current date (e.g. Log_20250331.txt)
            Dim filename As String = String.Format("Log_{0:yyyyMMdd}.txt", _
                                                     DateTime.Now)
            Dim fullFilePath As String = Path.Combine(logFolder, filename)

            ' Append the new log line.
            Dim sb As New System.Text.StringBuilder()
            sb.Append(String.Format("[{0:yyyy-MM-dd HH:mm:ss}] ", DateTime.Now))
            ' Newlines in Mensaje are kept, so one event can span several lines, unlike
            ' RegistrarError.
            sb.Append(Mensaje)
            sb.AppendLine()

            ' Write the log entry in a thread-safe manner.
            SyncLock _lock
                File.AppendAllText(fullFilePath, sb.ToString())
            End SyncLock

            ' After logging, delete any logs older than 5 days.
            EliminarLogsViejos()
        Catch Ex As Exception
            ' In case something goes wrong during logging, output the error.
            Debug.WriteLine("Error Logger: " & Ex.Message)
        End Try
    End Sub


    Public Sub RegistrarError(Mensaje As String)
        Dim logFolder As String = _
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")

        ' Aseguramos que exista
        If Not Directory.Exists(logFolder) Then _
        Directory.CreateDirectory(logFolder)

        Try
            Dim filename As String = String.Format("LogErrores_{0:yyyyMMdd}.txt", DateTime.Now)
            Dim fullFilePath As String = Path.Combine(logFolder, filename)

            ' Escribimos SIEMPRE en una sola línea
            Dim sb As New System.Text.StringBuilder()
            sb.Append(String.Format("[{0:yyyy-MM-dd HH:mm:ss}] ", DateTime.Now))
            ' Removes CR and LF without inserting a space, so "a" CR LF "b" becomes "ab"; a
            ' Nothing message throws and nothing is written.
            sb.Append(Mensaje.Replace(vbCr, "").Replace(vbLf, ""))
            sb.AppendLine()

            SyncLock _lock
                File.AppendAllText(fullFilePath, sb.ToString())
            End SyncLock

            EliminarLogsViejos()
        Catch ex As Exception
            Debug.WriteLine("Error Logger: " & ex.Message)
        End Try
    End Sub


End Module
