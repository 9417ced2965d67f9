Imports System.Configuration
Imports System.Reflection
Imports System.Windows.Forms
Imports RenleMex

' The main window and its dialogs under Xvfb, built as the program builds them and worked through
' their controls. Message boxes and other modal boxes (Forms under Mono) are read and closed by a
' timer, which ticks inside their modal loop.
Public Class VentanaTests

    ''' <summary>The forms are built here as Program.Main builds them under Mono.</summary>
    Shared Sub New()
        ' Set in the shared constructor so that it holds before any form in this class is created;
        ' with False, building a control leaves the thread's SynchronizationContext as it was.
        WindowsFormsSynchronizationContext.AutoInstall = False
    End Sub

    ''' <summary>
    ''' Mono's MessageBox shows a private nested MessageBoxForm whose message sits in the field
    ''' msgbox_text; reading it gives the box's body text, not its title.
    ''' </summary>
    Private Shared ReadOnly TextoCuadro As FieldInfo = GetType(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic).GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)

    ''' <summary>
    ''' Runs accion; every modal box it opens is closed, and its text (or title) returned in order.
    ''' paso, if given, runs on the ticks that find no box open.
    ''' </summary>
    Private Shared Function Cuadros(accion As Action, Optional paso As Action = Nothing) As List(Of String)
        Dim textos As New List(Of String)
        Dim limite = DateTime.Now.AddMinutes(1)
        ' A Windows Forms timer ticks from the message loop, so ticks come during any modal loop
        ' or Application.Run that accion enters.
        Using reloj As New Timer With {.Interval = 100}
            AddHandler reloj.Tick, Sub()
                                       ' Past a minute every form is closed, so that a broken job fails instead of hanging.
                                       Dim abiertos = Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal OrElse DateTime.Now > limite).ToArray()
                                       For Each f In abiertos
                                           ' A message box gives its body text; any other form
                                           ' gives its title.
                                           textos.Add(If(TextoCuadro.DeclaringType.IsInstanceOfType(f), CStr(TextoCuadro.GetValue(f)), f.Text))
                                           f.Close()
                                       Next
                                       ' paso runs only on ticks that closed nothing, so it never
                                       ' runs while a box is still open.
                                       If abiertos.Length = 0 Then paso?.Invoke()
                                   End Sub
            reloj.Start()
            ' accion runs on this thread; when it returns, the Using disposes the timer, so boxes
            ' are caught only while accion pumps messages.
            accion()
        End Using
        Return textos
    End Function

    Private Shared Function Ctl(Of T As Control)(f As Form, nombre As String) As T
        ' Searches nested controls too; Single throws when the name matches no control or more
        ' than one.
        Return DirectCast(f.Controls.Find(nombre, True).Single(), T)
    End Function

    Private Shared Function Miembro(f As Object, nombre As String) As Object
        ' VB exposes WithEvents members as properties backed by a hidden field, which is why this
        ' reads a non-public property and not a field.
        Return f.GetType().GetProperty(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
    End Function

    Private Shared Sub Poner(clave As String, valor As String)
        ' Remove does nothing when the key is absent, and it keeps Add from meeting an existing
        ' key; the change stays in memory until something saves it.
        Utilerias.MyAppConfig.AppSettings.Settings.Remove(clave)
        Utilerias.MyAppConfig.AppSettings.Settings.Add(clave, valor)
    End Sub

    ''' <summary>The value MyApp.config holds on disk.</summary>
    Private Shared Function Guardado(clave As String) As String
        ' Opens a new Configuration from the same file path, so it shows what was saved to disk
        ' and not the in-memory values that Poner changed.
        Dim mapa As New ExeConfigurationFileMap With {.ExeConfigFilename = Utilerias.MyAppConfig.FilePath}
        Return ConfigurationManager.OpenMappedExeConfiguration(mapa, ConfigurationUserLevel.None).AppSettings.Settings(clave).Value
    End Function

    Private Shared Sub ConfigurarDialogo(frecuencia As String, carpetas As String)
        Poner("FrecuenciaMinsEjecucion", frecuencia)
        Poner("CarpetasEntrada", carpetas)
        Poner("ProcesarSubdirectorios", "True")
        Poner("Borrado", "True")
        Poner("BandProces", "True")
        Poner("RutaProces", Path.GetTempPath())
    End Sub

    <Fact>
    Public Sub VentanaPrincipal_AbreConSusRecursosYLaLicenciaRechazada()
        Poner("CentroCosto", "7")
        Using v As New frmPrincipal()
            ' Show raises Load inside Cuadros, so the license box opened during startup is closed
            ' and is the only text returned.
            Assert.Equal({"Licencia no válida!"}, Cuadros(AddressOf v.Show))

            Assert.Equal("No instalado", Ctl(Of Label)(v, "lblEstadoServicio").Text)
            Assert.Null(Ctl(Of ComboBox)(v, "cmbTiposFactura").DataSource)
            v.Close()
        End Using
        ' The combos were never bound, so closing keeps the stored selection.
        Assert.Equal("7", Guardado("CentroCosto"))
    End Sub

    <Fact>
    Public Sub Iniciar_SinCarpetasOConLicenciaRechazadaDejaElTimerApagado()
        Using v As New frmPrincipal()
            Cuadros(AddressOf v.Show)
            Dim iniciar = Ctl(Of Button)(v, "btnIniciar")
            Dim reloj = DirectCast(Miembro(v, "tmrPooleador"), Timer)

            ' An empty folder list is rejected first; with a folder set, the license check rejects
            ' next. Neither case starts the timer or changes the buttons.
            Poner("CarpetasEntrada", "")
            Assert.Equal({"No se han configurado directorios de entrada"}, Cuadros(AddressOf iniciar.PerformClick))
            Assert.False(reloj.Enabled)

            Poner("CarpetasEntrada", Path.GetTempPath())
            Assert.Equal({"La licencia no es válida!"}, Cuadros(AddressOf iniciar.PerformClick))
            Assert.False(reloj.Enabled)
            Assert.True(iniciar.Enabled)
            Assert.False(Ctl(Of Button)(v, "btnDetener").Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' Program.Main runs the window; with its flag set (a pass armed the timer), the dialog's
    ''' Examinar opens no folder browser.
    ''' </summary>
    <Fact>
    Public Sub Procesamiento_LeeLaBanderaDeLaVentanaQueCorre()
        Dim hecho As Boolean
        ' Main's Application.Run is the modal loop here; the paso callback waits until the window
        ' is visible, and hecho keeps it from acting twice.
        Dim textos = Cuadros(Sub() GetType(frmPrincipal).Assembly.EntryPoint.Invoke(Nothing, Nothing),
                             Sub()
                                 Dim v = Application.OpenForms.OfType(Of frmPrincipal)().FirstOrDefault()
                                 If hecho OrElse v Is Nothing OrElse Not v.Visible Then Return
                                 hecho = True
                                 GetType(frmPrincipal).GetField("bandTimer", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(v, True)
                                 ' Posted, not run in the tick: a Mono timer does not tick again while its handler runs.
                                 v.BeginInvoke(New MethodInvoker(Sub()
                                                                     Using d As New frmConfigProcesamiento()
                                                                         d.Show()
                                                                         Ctl(Of Button)(d, "btnExaminarRutaEntrada").PerformClick()
                                                                     End Using
                                                                     ' Closing the window ends Main's loop, so
                                                                     ' EntryPoint.Invoke returns; the only text collected
                                                                     ' is the license box from startup, since Examinar
                                                                     ' opened nothing.
                                                                     v.Close()
                                                                 End Sub))
                             End Sub)

        Assert.True(hecho)
        Assert.Equal({"Licencia no válida!"}, textos)
    End Sub

    <Fact>
    Public Sub Procesamiento_CarpetasDeEntradaIdaYVueltaPorMyAppConfig()
        Dim a = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "entradaA")).FullName
        Dim b = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "entradaB")).FullName
        ' Starts from an empty folder list, so the saved value below holds only what this test
        ' adds.
        ConfigurarDialogo("10", "")
        Using d As New frmConfigProcesamiento()
            d.Show()
            Dim ruta = Ctl(Of TextBox)(d, "txtRutaEntrada")
            Dim agregar = Ctl(Of Button)(d, "btnAgregarCarpetaEntrada")

            Assert.Equal({"Debe capturar o seleccionar una ruta de entrada"}, Cuadros(AddressOf agregar.PerformClick))
            ruta.Text = Path.Combine(a, "no existe")
            Assert.Equal({"El directotio no existe"}, Cuadros(AddressOf agregar.PerformClick))
            ' Rejected paths are not added, so nothing is saved for them.
            Assert.Equal("", Guardado("CarpetasEntrada"))

            For Each carpeta In {a, b}
                ruta.Text = carpeta
                agregar.PerformClick()
            Next
            ' Each accepted add saves right away, with folders joined by "|" in the order they
            ' were added.
            Assert.Equal(a & "|" & b, Guardado("CarpetasEntrada"))

            Ctl(Of ListBox)(d, "lbCarpetasEntrada").SelectedItem = a
            Ctl(Of Button)(d, "btnEliminarCarpetaEntrada").PerformClick()
            Assert.Equal(b, Guardado("CarpetasEntrada"))
            d.Close()
        End Using

        Using d As New frmConfigProcesamiento()
            d.Show()
            ' A new dialog reads back the saved list, which now holds only b.
            Assert.Equal({b}, Ctl(Of ListBox)(d, "lbCarpetasEntrada").Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub Procesamiento_FrecuenciaNoNumericaVuelveA10YLasOpcionesSeGuardanAlCerrar()
        ConfigurarDialogo("15", "")
        Using d As New frmConfigProcesamiento()
            d.Show()
            Dim frecuencia = Ctl(Of TextBox)(d, "txtFrecuenciaMinsEjecucion")
            Assert.Equal("15", frecuencia.Text)
            frecuencia.Text = "5a"
            ' The check right after the assignment shows the reset to 10 happens during the Text
            ' change itself.
            Assert.Equal("10", frecuencia.Text)
            Ctl(Of CheckBox)(d, "chkProcesarSubdirectorios").Checked = False
            Ctl(Of CheckBox)(d, "cbActivarProces").Checked = False
            ' Closing saves every option; Borrado and RutaProces were left untouched and come back
            ' as they were set.
            d.Close()
        End Using
        Assert.Equal("10", Guardado("FrecuenciaMinsEjecucion"))
        Assert.Equal("False", Guardado("ProcesarSubdirectorios"))
        Assert.Equal("False", Guardado("BandProces"))
        Assert.Equal("True", Guardado("Borrado"))
        Assert.Equal(Path.GetTempPath(), Guardado("RutaProces"))

        Using d As New frmConfigProcesamiento()
            d.Show()
            Assert.Equal("10", Ctl(Of TextBox)(d, "txtFrecuenciaMinsEjecucion").Text)
            Assert.False(Ctl(Of CheckBox)(d, "chkProcesarSubdirectorios").Checked)
            Assert.False(Ctl(Of CheckBox)(d, "cbActivarProces").Checked)
            Assert.True(Ctl(Of CheckBox)(d, "cbBorrado").Checked)
        End Using
    End Sub

    <Fact>
    Public Sub Historial_ListaLosLogsDelMasNuevoYMuestraElElegido()
        Dim logs = Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")).FullName
        ' Dates in 1999 keep these files apart from real logs in the same folder, and the filter
        ' below checks only them.
        File.WriteAllLines(Path.Combine(logs, "Log_19990101.txt"), {"[1999-01-01] uno"})
        File.WriteAllLines(Path.Combine(logs, "Log_19990102.txt"), {"[1999-01-02] dos", "tres"})
        Try
            Using h As New frmHistorialEjecuciones()
                h.Show()
                Dim lista = Ctl(Of ListBox)(h, "lbArchivosLogs")
                ' Newer logs come first, and with these names that is descending name order.
                Assert.Equal({"Log_19990102.txt", "Log_19990101.txt"}, lista.Items.Cast(Of String)().Where(Function(n) n.StartsWith("Log_1999")))

                lista.SelectedItem = "Log_19990102.txt"
                ' WriteAllLines ends the last line with a newline, which gives the trailing empty
                ' entry.
                Assert.Equal({"[1999-01-02] dos", "tres", ""}, Ctl(Of RichTextBox)(h, "rtbTextoLog").Lines)
            End Using
        Finally
            ' Removed in Finally so the fake logs do not show up in later runs.
            File.Delete(Path.Combine(logs, "Log_19990101.txt"))
            File.Delete(Path.Combine(logs, "Log_19990102.txt"))
        End Try
    End Sub

End Class
