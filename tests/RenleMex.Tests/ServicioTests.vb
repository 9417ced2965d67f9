Imports System.Diagnostics

''' <summary>
''' The background service as the README starts it: mono-service over the built RenleMex.exe, with a
''' MyApp.config of one input folder, stopped with kill on the pid in its lock file.
''' </summary>
Public Class ServicioTests

    ''' <summary>
    ''' Climbs five folders from the test output folder to the built service's folder; the service
    ''' starts with this as its working directory, and the log path below sits under it.
    ''' </summary>
    Private Shared ReadOnly Bin As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "002_RenleMex", "src", "bin", "Debug", "net48"))
    ''' <summary>
    ''' The date is read once, when the class loads, so every wait in a run reads the same file,
    ''' named Log_ followed by eight digits for year, month and day.
    ''' </summary>
    Private Shared ReadOnly Log As String = Path.Combine(Bin, "Logs", "Log_" & DateTime.Now.ToString("yyyyMMdd") & ".txt")
    ''' <summary>
    ''' The service reads its settings from this file under CommonApplicationData, which other runs
    ''' on the machine share, so the test saves whatever is there and puts it back afterwards.
    ''' </summary>
    Private Shared ReadOnly Config As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "MyApp", "MyApp.config")

    ''' <summary>What the day's service log gained past desde, once cumple holds it or 60 s have passed.</summary>
    Private Shared Function EsperarLog(desde As Integer, cumple As Func(Of String, Boolean)) As String
        ' Only the text after the offset desde counts; while the log does not exist yet, cumple is
        ' tested on the empty string.
        Dim texto = ""
        ' The deadline is taken on each call, so each of the two waits in the test gets its own 60
        ' seconds.
        Dim limite = DateTime.Now.AddSeconds(60)
        Do
            If File.Exists(Log) Then texto = File.ReadAllText(Log).Substring(desde)
            ' On timeout the text read so far is still returned, and the caller's assertions fail
            ' showing it.
            If cumple(texto) OrElse DateTime.Now > limite Then Return texto
            Threading.Thread.Sleep(250)
        Loop
    End Function

    <Fact>
    Public Sub Servicio_AlIniciarProcesaLasCarpetasYAlDetenerseLoRegistra()
        Dim carpeta = Entrada()
        Dim id = Guid.NewGuid().ToString("N")
        ' The Notificaciones line comes before the Pendientes line, and the folio assertion at the
        ' end expects the S folio first and then the P folio; the id keeps both folios unique to
        ' this run.
        File.WriteAllLines(Path.Combine(carpeta, "buzon_sat_" & id & ".txt"), {"Notificaciones", "==============",
            "folio: S" & id & " | autoridad: SAT | acto administrativo: OFICIO | rfc: SSS010101SSS | fecha notificacion: 13/08/2026",
            "", "Pendientes", "==========",
            "folio: P" & id & " | autoridad: SAT | acto administrativo: REQUERIMIENTO | rfc: SSS010101SSS | fecha notificacion: 12/08/2026"})
        ' The strings passed include folio 24NA7654321 and NEGATIVO, the pair the last assertion
        ' reads back for this PDF.
        CrearPdf(Path.Combine(carpeta, "OP" & id & ".pdf"), "RFC Folio", "SSS010101SSS 24NA7654321", "Nombre, denominación o razón social Sentido",
                 "EMPRESA SERVICIO SA DE CV NEGATIVO", "Revisión practicada el día 6 de marzo de 2024 a las 09:00 horas")
        ' Flat key/value list: pair i is elements 2i and 2i+1, so its 28 elements become 14 add
        ' entries, i=0 giving key CarpetasEntrada with value carpeta.
        Dim ajustes = {"CarpetasEntrada", carpeta, "FrecuenciaMinsEjecucion", "10", "ProcesarSubdirectorios", "False", "TipoDocto", "0", "CentroCosto", "1",
                       "Borrado", "True", "BandProces", "True", "RutaProces", Entrada(), "LicenciaCliente", "0004", "CentroCostoIR", "2",
                       "CentroCostoPE", "3", "CentroCostoPR", "4", "CentroCostoRE", "5", "CentroCostoRR", "6"}
        ' Nothing means no file existed before, and the Finally block then deletes the test's
        ' file.
        Dim anterior = If(File.Exists(Config), File.ReadAllBytes(Config), Nothing)
        Directory.CreateDirectory(Path.GetDirectoryName(Config))
        File.WriteAllText(Config, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings>" &
            String.Concat(Enumerable.Range(0, ajustes.Length \ 2).Select(Function(i) "<add key=""" & ajustes(2 * i) & """ value=""" & ajustes(2 * i + 1) & """ />")) &
            "</appSettings></configuration>")
        Dim candado = Path.Combine(RunDir, "servicio.lock")
        ' Log text from earlier runs that day ends at this offset and is skipped by both waits.
        Dim desde = If(File.Exists(Log), File.ReadAllText(Log).Length, 0)
        Dim texto As String
        Try
            ' UseShellExecute must be False for EnvironmentVariables to reach the child process.
            Dim inicio As New ProcessStartInfo("mono-service", "-l:" & candado & " RenleMex.exe") With {.WorkingDirectory = Bin, .UseShellExecute = False}
            ' MONO_IOMAP=all makes Mono resolve file paths without regard to case or Windows
            ' separators.
            inicio.EnvironmentVariables("MONO_IOMAP") = "all"
            inicio.EnvironmentVariables("LANG") = "es_MX.UTF-8"
            ' Not waited on: the service keeps running until the kill below.
            Process.Start(inicio)
            texto = EsperarLog(desde, Function(t) t.Contains("procesado:buzon_sat_" & id) AndAlso t.Contains("procesado:OP" & id))
            ' kill sends SIGTERM by default; with no lock file nothing is sent, and the next wait
            ' times out.
            If File.Exists(candado) Then Process.Start("kill", File.ReadAllText(candado).Trim()).WaitForExit()
            ' This wait reuses the same offset, so its text holds both processed lines and the
            ' stop line checked below.
            texto = EsperarLog(desde, Function(t) t.Contains("Se detuvo el servicio"))
        Finally
            ' The assertions run after this restore, so a failing assertion does not leave the
            ' test settings in place.
            If anterior Is Nothing Then File.Delete(Config) Else File.WriteAllBytes(Config, anterior)
        End Try

        Assert.Contains("TXT de Buzón SAT procesado:buzon_sat_" & id & ".txt", texto)
        Assert.Contains("PDF de opinión de cumplimiento procesado:OP" & id & ".pdf", texto)
        ' If the start line is missing its IndexOf is -1 and fails the first check; if the stop
        ' line is missing its IndexOf is -1 and fails the second.
        Assert.True(texto.IndexOf("Se inicio servicio") >= 0 AndAlso texto.IndexOf("Se inicio servicio") < texto.IndexOf("Se detuvo el servicio"), texto)
        Assert.True(File.Exists(Path.Combine(RunDir, "ftp", "SSS010101SSS", "BuzonSAT", "buzon_sat_" & id & ".txt")))
        Assert.True(File.Exists(Path.Combine(RunDir, "ftp", "SSS010101SSS", "OP", "OP" & id & ".pdf")))
        Assert.Equal({"S" & id, "P" & id}, Registros("BuzonSAT_Notificacion").Where(Function(a) a("NombreArchivo") = "buzon_sat_" & id & ".txt").Select(Function(a) a("Folio")))
        Assert.Equal("24NA7654321 NEGATIVO", String.Join(" ", Registros("OpinionCumplimiento").Where(Function(o) o("NombreArchivo") = "OP" & id & ".pdf").Select(Function(o) o("Folio") & " " & o("Sentido"))))
    End Sub

End Class
