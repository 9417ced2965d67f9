' Runs as a Windows service that polls configured input folders. OnStart reads the poll interval
' in minutes, runs one poll right away and then enables the timer. On each Elapsed event the
' handler turns the timer off, polls, and turns it back on unless OnStop has set _detenido. Polear
' reads its settings from MyAppConfig, gets the client id from the SOAP service and passes the
' folders to each document processor in a fixed order. It logs any exception it catches, so one
' failed poll does not stop later ones.
Imports System.ServiceProcess
Imports System.IO
Imports System.Data
Imports System.Security.Permissions
Imports RenleMex.SerRegBibliotecaDig
Imports System.Runtime.ExceptionServices
Imports System.Security
Imports System.Timers
Public Class ServicioPooleador
    Inherits ServiceBase

    ''' <summary>
    ''' WithEvents lets timerElapsed bind to Elapsed through Handles. System.Timers.Timer raises
    ''' Elapsed on a thread-pool thread, not on the thread that ran OnStart.
    ''' </summary>
    Dim WithEvents _timer As Timers.Timer
    ''' <summary>
    ''' Created once in New and reused by every poll for the whole life of the service.
    ''' </summary>
    Dim sr As RegistroBibliotecaDigSoapClient
    ''' <summary>Set by OnStop, so a poll still running does not enable the timer again.</summary>
    Dim _detenido As Boolean

    ''' <summary>
    ''' Runs before ServiceBase.Run registers the service. The interval is left unset here because
    ''' OnStart sets it.
    ''' </summary>
    Public Sub New()
        sr = New RegistroBibliotecaDigSoapClient
        _timer = New Timers.Timer()
    End Sub


    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Directorio de trabajo
        Directory.SetCurrentDirectory(System.AppDomain.CurrentDomain.BaseDirectory)

        ' Buscamos el intervalo del timer en el archivo de configuración para ejecutar tarea cada X minutos
        Dim numMinutosEjec As Integer
        ' A missing setting makes Settings(...) return Nothing, which throws and aborts the start.
        ' For example, 15 minutes becomes 900000 ms. A value of 0 or less is rejected by
        ' Timer.Interval. Any value above 35791 overflows the Integer multiplication.
        numMinutosEjec = Convert.ToInt32(MyAppConfig.AppSettings.Settings("FrecuenciaMinsEjecucion").Value)
        _timer.Interval = numMinutosEjec * 60000
        ' Cleared on every start, so a service that was stopped and then started again polls on
        ' schedule.
        _detenido = False

        RegistrarEvento("Se inicio servicio")

        ' The first poll runs inside OnStart, so the service reports started only after it
        ' returns. The timer is enabled after it, so no timed poll runs alongside.
        Polear()

        ' Habilitamos el timer para ejecutarse
        _timer.Enabled = True
    End Sub


    Private Sub timerElapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles _timer.Elapsed
        ' Tarea a realizar en el intervalo definido
        RegistrarEvento("Comienzo de poleo de archivos")
        ' Turning the timer off before polling keeps a poll longer than the interval from
        ' overlapping the next tick.
        _timer.Enabled = False

        Polear()

        ' OnStop during the poll leaves the timer off.
        _timer.Enabled = Not _detenido
        RegistrarEvento("Termino de poleo de archivos")
    End Sub

    Protected Overrides Sub OnStop()
        RegistrarEvento("Se detuvo el servicio")
        ' The flag is set before the timer is disabled, so a poll still running sees it when it
        ' finishes.
        _detenido = True
        _timer.Enabled = False
    End Sub

    <HandleProcessCorruptedStateExceptions> <SecurityCritical()>
    Private Sub Polear()
        ' VB converts the one-character string to a Char array holding only '|'.
        Dim separador As Char() = "|"
        Dim dsEmpresa As New DataSet

        ' The catch below also receives corrupted-state exceptions because of the attribute on the
        ' method. They are logged and swallowed, and the timer keeps running.
        Try
            ' RemoveEmptyEntries drops blank pieces: "C:\a||C:\b|" gives two folders, and an empty
            ' value gives none, which leads to the Else branch.
            Dim sCarpetasEntrada() As String = MyAppConfig.AppSettings.Settings("CarpetasEntrada").Value.Split(separador, StringSplitOptions.RemoveEmptyEntries)
            For Each elemento As String In sCarpetasEntrada
                RegistrarEvento(elemento)
            Next elemento
            Dim Subdirectorios As Boolean = Convert.ToBoolean(MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value)
            Dim TipoDocto As Integer = CInt(MyAppConfig.AppSettings.Settings("TipoDocto").Value)
            Dim CentroCosto As Integer = CInt(MyAppConfig.AppSettings.Settings("CentroCosto").Value)
            Dim Borrador As Boolean = Convert.ToBoolean(MyAppConfig.AppSettings.Settings("Borrado").Value)
            Dim BandProces As Boolean = Convert.ToBoolean(MyAppConfig.AppSettings.Settings("BandProces").Value)

            Dim rutaProces As String = MyAppConfig.AppSettings.Settings("RutaProces").Value
            Dim Licencia As String = MyAppConfig.AppSettings.Settings("LicenciaCliente").Value
            Dim CentroCostoIR As String = MyAppConfig.AppSettings.Settings("CentroCostoIR").Value
            Dim CentroCostoPE As String = MyAppConfig.AppSettings.Settings("CentroCostoPE").Value
            Dim CentroCostoPR As String = MyAppConfig.AppSettings.Settings("CentroCostoPR").Value
            Dim CentroCostoRE As String = MyAppConfig.AppSettings.Settings("CentroCostoRE").Value
            Dim CentroCostoRR As String = MyAppConfig.AppSettings.Settings("CentroCostoRR").Value
            If sCarpetasEntrada.Length > 0 Then
                dsEmpresa = sr.DatosEmpresa(Licencia)
                ' An empty "Licencia" table throws here, and the catch logs it. No processor then
                ' runs in this poll.
                Dim IdCliente As String = CStr(dsEmpresa.Tables("Licencia").AsEnumerable()(0)(0))
                ' The processors run one after another in this order. An exception in one of them
                ' skips the remaining ones until the next poll.
                Documentos.Procesar(sCarpetasEntrada, IdCliente, TipoDocto, CentroCosto, CInt(CentroCostoIR), CInt(CentroCostoPE), CInt(CentroCostoPR), CInt(CentroCostoRE), CInt(CentroCostoRR), Licencia, Subdirectorios, Borrador, BandProces, rutaProces, Nothing)
                OpinionCumplimiento.ProcesarOpinionesCumplimiento(sCarpetasEntrada, IdCliente, Subdirectorios, Borrador, BandProces, rutaProces, Nothing)
                DIOT.ProcesarDIOTs(sCarpetasEntrada, IdCliente, Subdirectorios, Borrador, BandProces, rutaProces, Nothing)
                Anuales.ProcesaAnuales(sCarpetasEntrada, IdCliente, Subdirectorios, Borrador, BandProces, rutaProces, Nothing)
                DefinitivosOProvisionales.ProcesaDyP(sCarpetasEntrada, IdCliente, Subdirectorios, Borrador, BandProces, rutaProces, Nothing)
                ContabilidadElectronica.ProcesarAcuses(sCarpetasEntrada, IdCliente, Subdirectorios, Borrador, BandProces, rutaProces, Nothing)
                BuzonSAT.ProcesarBuzonSAT(sCarpetasEntrada, IdCliente, Subdirectorios, Borrador, BandProces, rutaProces, Nothing)
                BuzonIMSS.ProcesarBuzonIMSS(sCarpetasEntrada, IdCliente, Subdirectorios, Borrador, BandProces, rutaProces, Nothing)
                ConstanciaFiscalSAT.ProcesaConstanciaFiscalSAT(sCarpetasEntrada, IdCliente, Subdirectorios, Borrador, BandProces, rutaProces, Nothing)
            Else
                RegistrarError("No se encontraron rutas de entrada de documentos")
            End If
        Catch ex As Exception
            RegistrarError("Se encontro un error inesperado durante el poleo de archivos" & ex.Message)
        End Try

    End Sub

End Class
