' Runs a polling pass over the input folders listed in appSettings and manages a Windows service
' built from the same executable. Each pass first checks the licence through the SOAP client `sr`.
' It then hands the folders to ten document processors in a fixed order, and their callbacks fill
' the progress bar and list boxes. `tmrPooleador` repeats the pass every FrecuenciaMinsEjecucion
' minutes while `bandTimer` is True. The service side looks the service up with ServiceController,
' installs and removes it through sc.exe, starts and stops it, opens a firewall rule, and shows
' today's log files. Settings live in MyAppConfig: the constructor adds missing keys, Load binds
' them to the controls, and GuardarConfig writes them back before a service start or install and
' on close.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.ServiceProcess
Imports System.Configuration
Imports System.Diagnostics
Imports RenleMex.Utilerias
Imports System.Threading.Tasks
Imports System.Configuration.ConfigurationManager

Public Class frmPrincipal
    ''' <summary>
    ''' Web service client shared by Load and ProcesaRuta. DatosEmpresa returns a DataSet whose
    ''' "Licencia" table holds the company id in its first cell, next to the "TiposFactura" and
    ''' "CentrosDeCostos" tables.
    ''' </summary>
    Dim sr As New SerRegBibliotecaDig.RegistroBibliotecaDigSoapClient
    ''' <summary>
    ''' Set to True only after the first pass has armed the timer. Later passes just process files.
    ''' Detener or a rejected licence resets it so that polling stops and the next Iniciar arms the
    ''' timer again.
    ''' </summary>
    Protected Friend bandTimer As Boolean = False
    Dim bandCFDI As Boolean = False
    ''' <summary>
    ''' Used as the service name for the lookup, for sc create/stop/delete, and as the firewall rule
    ''' name.
    ''' </summary>
    Dim NombreServicio As String = "MelritixBibliotecaDigital"
    ''' <summary>
    ''' Serves as both the process name searched for the service start time and the executable name
    ''' used in binPath and the firewall rule.
    ''' </summary>
    Dim NombreProcesos As String = "RenleMex"
    Dim MensajeServicioNoInstalado As String = "Servicio no instalado en el equipo"
    ''' <summary>
    ''' Refreshed by every ValidarControlesServicio call. Nothing means the service is not installed
    ''' or there is no service manager, and the button states are computed from it.
    ''' </summary>
    Dim Servicio As System.ServiceProcess.ServiceController = Nothing
    ''' <summary>
    ''' Time since the service process started, set by ObtenerTiempoServicio.
    ''' </summary>
    Dim runTime As TimeSpan

    Private Sub frmPrincipal_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        sr = Nothing
    End Sub

    Sub New()
        ' Initialice los componentes

        InitializeComponent()

        ' Realice cualquier inicialización necesaria después de la llamada a InitializeComponent()
        validarLlavesExistentes()
        ' Must run after validarLlavesExistentes, because it reads FrecuenciaMinsEjecucion through
        ' .Value, and a missing key would fail on Nothing here.
        ValidarControlesServicio()

    End Sub
    ''' <summary>
    ''' The timer is switched off before the pass because ActualizarProgreso pumps messages with
    ''' Application.DoEvents, and a long pass could otherwise receive another Tick in the middle of
    ''' itself.
    ''' </summary>
    Private Sub tmrPooleador_Tick(sender As Object, e As EventArgs) Handles tmrPooleador.Tick
        'Proceso con timer
        tmrPooleador.Enabled = False
        ' Each tick goes through the button handler, so CarpetasEntrada is reread and both list
        ' boxes are cleared on every pass. Detener or a rejected licence during the pass clears
        ' bandTimer, and the timer then stays off.
        btnIniciar_Click(sender, e)
        ' Turns the timer back on only if the pass left polling armed.
        tmrPooleador.Enabled = bandTimer
    End Sub

    Private Sub btnIniciar_Click(sender As Object, e As EventArgs) Handles btnIniciar.Click
        ' Folders are separated by "|" and empty pieces are dropped. For example, "C:\A||C:\B|"
        ' gives {"C:\A","C:\B"}, and a blank setting gives an empty array, which leads to the
        ' message below.
        Dim locs() As String = MyAppConfig.AppSettings.Settings("CarpetasEntrada").Value.Split("|".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        lbMsjsError.Items.Clear()
        lbArchivos.Items.Clear()

        ' Service buttons stay off during a pass. btnDetener_Click or a status refresh turns them
        ' back on.
        btnIniciarServicio.Enabled = False
        btnDetenerServicio.Enabled = False
        btnInstalarServicio.Enabled = False
        If locs.Length > 0 Then
            btnIniciar.Enabled = False
            btnDetener.Enabled = True
            Me.msPrincipal.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            ' ProcesaRuta runs on the UI thread, so Refresh paints the disabled controls and wait
            ' cursor before the work blocks the form.
            Me.Refresh()
            ProcesaRuta(locs)

            ' A rejected licence leaves polling off, so Iniciar becomes available again here. A
            ' tick turns the timer off during its pass, so bandTimer tells whether polling goes on.
            btnIniciar.Enabled = Not bandTimer
            btnDetener.Enabled = bandTimer
            Me.msPrincipal.Enabled = True
            Me.Cursor = Cursors.Default
            Me.Refresh()
        Else
            MessageBox.Show("No se han configurado directorios de entrada", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Can run in the middle of a pass, because the progress callbacks call DoEvents. Clearing
    ''' bandTimer then stops Tick from re-arming the timer afterwards. Service buttons are
    ''' recomputed from the cached Servicio without querying again.
    ''' </summary>
    Private Sub btnDetener_Click(sender As Object, e As EventArgs) Handles btnDetener.Click
        btnIniciar.Enabled = True
        btnDetener.Enabled = False
        tmrPooleador.Enabled = False
        bandTimer = False
        msPrincipal.Enabled = True
        btnIniciarServicio.Enabled = Servicio IsNot Nothing AndAlso Servicio?.Status = ServiceControllerStatus.Stopped
        btnDetenerServicio.Enabled = Servicio IsNot Nothing AndAlso Servicio?.Status = ServiceControllerStatus.Running
        btnInstalarServicio.Enabled = Servicio Is Nothing
        btnDesinstalarServicio.Enabled = Servicio IsNot Nothing
    End Sub

    ''' <summary>
    ''' Checks the licence again on every pass, so a licence revoked between ticks stops polling.
    ''' Any exception, whether from the web call, the settings or a processor, is listed in
    ''' lbMsjsError rather than shown as a dialog.
    ''' </summary>
    Private Sub ProcesaRuta(rutas() As String)
        Dim dData As New DataSet
        Try
            dData = sr.DatosEmpresa(txtLicencia.Text)
            If dData.Tables.Count > 0 Then
                ' First row and first column of the "Licencia" table. The text "0" marks a
                ' rejected licence.
                lblIdEmpresa.Text = dData.Tables("Licencia")(0)(0)
                If lblIdEmpresa.Text <> "0" Then
                    ' The first pass processes the files and then arms the timer. If it throws,
                    ' the lines that arm the timer are skipped and polling never starts. A later
                    ' pass that throws leaves bandTimer True, so Tick re-arms the timer.
                    If bandTimer = False Then
                        pbMelritix.Value = 0
                        ProcesarDocumentos(rutas)
                        ' Minutes are converted to milliseconds, so "10" gives 600000 and "0.5"
                        ' gives 30000. A value of "0" gives an interval of 0, which the Interval
                        ' setter rejects. The exception goes to the Catch below and the timer is
                        ' not armed.
                        tmrPooleador.Interval = CDbl(MyAppConfig.AppSettings.Settings("FrecuenciaMinsEjecucion").Value) * 60000
                        tmrPooleador.Enabled = True
                        bandTimer = True
                        btnIniciar.Enabled = False
                        btnDetener.Enabled = True
                        Me.msPrincipal.Enabled = False
                        Me.Refresh()
                    Else
                        ProcesarDocumentos(rutas)
                    End If
                Else
                    bandTimer = False
                    MsgBox("La licencia no es válida!", vbExclamation, "Mensaje")
                End If
            Else
                bandTimer = False
                MsgBox("La licencia no es válida!", vbExclamation, "Mensaje")
            End If
        Catch ex As Exception
            lbMsjsError.Items.Add("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs ten processors in sequence with the same folders and company id: documents, compliance
    ''' opinions, DIOT, annual, definitive or provisional, accounting acknowledgements, the SAT and
    ''' IMSS mailboxes, document metadata, and tax certificates. Only the first also receives the
    ''' combo selections and the licence. The four shared settings are read again for each call, and
    ''' a non-Boolean Borrado or similar value raises FormatException, which reaches ProcesaRuta's
    ''' Catch.
    ''' </summary>
    Private Sub ProcesarDocumentos(rutas() As String)
        Call Documentos.Procesar(rutas, _
                                 lblIdEmpresa.Text, _
                                 cmbTiposFactura.SelectedValue, _
                                 cmbCentrosDeCostos.SelectedValue, _
                                 cmbCentrosDeCostosIngresosR.SelectedValue, _
                                 cmbCentrosDeCostosPagosE.SelectedValue, _
                                 cmbCentrosDeCostosPagosR.SelectedValue, _
                                 cmbCentrosDeCostosRetencionesE.SelectedValue, _
                                 cmbCentrosDeCostosRetencionesR.SelectedValue, _
                                 txtLicencia.Text, _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("Borrado").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("BandProces").Value), _
                                 MyAppConfig.AppSettings.Settings("RutaProces").Value, _
                                 Sub(pro As ProgresoProcesamiento)
                                     ' DoEvents lets the form repaint and react to clicks such as
                                     ' Detener while the pass holds the UI thread. Every
                                     ' processor's callback below does the same.
                                     Call ActualizarProgreso(pro) : Application.DoEvents()
                                 End Sub)
        Call OpinionCumplimiento.ProcesarOpinionesCumplimiento(rutas, _
                                 lblIdEmpresa.Text, _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("Borrado").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("BandProces").Value), _
                                 MyAppConfig.AppSettings.Settings("RutaProces").Value, _
                                 Sub(pro As ProgresoProcesamiento)
                                     Call ActualizarProgreso(pro) : Application.DoEvents()
                                 End Sub)
        Call DIOT.ProcesarDIOTs(rutas, _
                                 lblIdEmpresa.Text, _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("Borrado").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("BandProces").Value), _
                                 MyAppConfig.AppSettings.Settings("RutaProces").Value, _
                                 Sub(pro As ProgresoProcesamiento)
                                     Call ActualizarProgreso(pro) : Application.DoEvents()
                                 End Sub)

        Call Anuales.ProcesaAnuales(rutas, _
                                    lblIdEmpresa.Text, _
                                    Convert.ToBoolean(MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value), _
                                    Convert.ToBoolean(MyAppConfig.AppSettings.Settings("Borrado").Value), _
                                    Convert.ToBoolean(MyAppConfig.AppSettings.Settings("BandProces").Value), _
                                    MyAppConfig.AppSettings.Settings("RutaProces").Value, _
                                    Sub(Pro As ProgresoProcesamiento)
                                        Call ActualizarProgreso(Pro) : Application.DoEvents()
                                    End Sub)
        Call DefinitivosOProvisionales.ProcesaDyP(rutas, _
                                   lblIdEmpresa.Text, _
                                   Convert.ToBoolean(MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value), _
                                   Convert.ToBoolean(MyAppConfig.AppSettings.Settings("Borrado").Value), _
                                   Convert.ToBoolean(MyAppConfig.AppSettings.Settings("BandProces").Value), _
                                   MyAppConfig.AppSettings.Settings("RutaProces").Value, _
                                   Sub(Pro As ProgresoProcesamiento)
                                       Call ActualizarProgreso(Pro) : Application.DoEvents()
                                   End Sub)

        Call ContabilidadElectronica.ProcesarAcuses(rutas, _
                                 lblIdEmpresa.Text, _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("Borrado").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("BandProces").Value), _
                                 MyAppConfig.AppSettings.Settings("RutaProces").Value, _
                                 Sub(pro As ProgresoProcesamiento)
                                     Call ActualizarProgreso(pro) : Application.DoEvents()
                                 End Sub)

        Call BuzonSAT.ProcesarBuzonSAT(rutas, _
                                 lblIdEmpresa.Text, _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("Borrado").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("BandProces").Value), _
                                 MyAppConfig.AppSettings.Settings("RutaProces").Value, _
                                 Sub(pro As ProgresoProcesamiento)
                                     Call ActualizarProgreso(pro) : Application.DoEvents()
                                 End Sub)

        Call BuzonIMSS.ProcesarBuzonIMSS(rutas, _
                                 lblIdEmpresa.Text, _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("Borrado").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("BandProces").Value), _
                                 MyAppConfig.AppSettings.Settings("RutaProces").Value, _
                                 Sub(pro As ProgresoProcesamiento)
                                     Call ActualizarProgreso(pro) : Application.DoEvents()
                                 End Sub)

        Call Documentos.ProcesarMetadata(rutas, _
                                 lblIdEmpresa.Text, _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("Borrado").Value), _
                                 Convert.ToBoolean(MyAppConfig.AppSettings.Settings("BandProces").Value), _
                                 MyAppConfig.AppSettings.Settings("RutaProces").Value, _
                                 Sub(pro As ProgresoProcesamiento)
                                     Call ActualizarProgreso(pro) : Application.DoEvents()
                                 End Sub)

        Call ConstanciaFiscalSAT.ProcesaConstanciaFiscalSAT(rutas, _
                                  lblIdEmpresa.Text, _
                                  Convert.ToBoolean(MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value), _
                                  Convert.ToBoolean(MyAppConfig.AppSettings.Settings("Borrado").Value), _
                                  Convert.ToBoolean(MyAppConfig.AppSettings.Settings("BandProces").Value), _
                                  MyAppConfig.AppSettings.Settings("RutaProces").Value, _
                                  Sub(pro As ProgresoProcesamiento)
                                      Call ActualizarProgreso(pro) : Application.DoEvents()
                                  End Sub)

    End Sub

    ''' <summary>
    ''' Ignores Nothing. The bar's position is the index of RutaActual in Archivos plus one. For
    ''' example, Archivos {a,b,c} with RutaActual b gives idx 1 and Value 2 of Maximum 3. A path not
    ''' in the list gives 0. Value must not exceed TotalArchivos, or the ProgressBar setter throws.
    ''' </summary>
    Private Sub ActualizarProgreso(pro As ProgresoProcesamiento)
        If pro Is Nothing Then Exit Sub
        pbMelritix.Maximum = pro.TotalArchivos
        If pro.Archivos IsNot Nothing AndAlso pro.Archivos.Length > 0 Then
            Dim idx As Integer = Array.IndexOf(pro.Archivos, pro.RutaActual)
            pbMelritix.Value = If(idx >= 0, idx + 1, 0)
        Else
            pbMelritix.Value = 0
        End If
        'actualizar listbox
        txtRuta.Text = pro.RutaActual
        ' Deduplicates against what is already listed, because callbacks repeat within a pass.
        ' Both lists are cleared only at the start of each pass in btnIniciar_Click.
        Dim setExistentes = lbArchivos.Items.Cast(Of String).ToHashSet()
        ' A substring match on the current path: a folder path pulls in every file beneath it, and
        ' a file path pulls in itself and any longer path containing it.
        Dim nuevos = pro.Archivos.Where(Function(a) a.Contains(txtRuta.Text)).Distinct().Where(Function(x) Not setExistentes.Contains(x)).ToArray()
        If nuevos.Length > 0 Then lbArchivos.Items.AddRange(nuevos)

        setExistentes = lbMsjsError.Items.Cast(Of String).ToHashSet()
        ' Errors are cumulative per pass, so only messages not yet shown are appended.
        Dim nuevosErr = pro.Errores.Where(Function(x) Not setExistentes.Contains(x)).ToArray()
        If nuevosErr.Length > 0 Then lbMsjsError.Items.AddRange(nuevosErr)
    End Sub

    ''' <summary>
    ''' Loads the licence from config, asks the web service for the company id and catalogs, and
    ''' binds the seven combos to the stored selections. An exception at any step, for example a
    ''' non-numeric stored id in CInt, stops the rest and leaves later combos unbound. GuardarConfig
    ''' then falls back to their stored values.
    ''' </summary>
    Private Sub frmPrincipal_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        btnIniciar.Enabled = True
        btnDetener.Enabled = False

        Dim dData As New DataSet
        Dim dtTipoF As New DataTable
        Dim dtCentroC As New DataTable
        Try
            txtLicencia.Text = MyAppConfig.AppSettings.Settings("LicenciaCliente").Value
            dData = sr.DatosEmpresa(txtLicencia.Text)
            If dData.Tables.Count > 0 Then
                lblIdEmpresa.Text = dData.Tables("Licencia")(0)(0)
                If lblIdEmpresa.Text <> "0" Then
                    'Tipo de facturas
                    dtTipoF = dData.Tables("TiposFactura")
                    cmbTiposFactura.DisplayMember = "Nombre"
                    cmbTiposFactura.ValueMember = "IdTipoFactura"
                    cmbTiposFactura.DataSource = dtTipoF
                    cmbTiposFactura.SelectedValue = CInt(MyAppConfig.AppSettings.Settings("TipoDocto").Value)
                    'Centros de costo
                    dtCentroC = dData.Tables("CentrosDeCostos")
                    cmbCentrosDeCostos.DisplayMember = "Nombre"
                    cmbCentrosDeCostos.ValueMember = "IdCentroDeCostos"
                    ' Each cost-centre combo gets its own DataView over the same table. Combos
                    ' bound to the same source share a CurrencyManager, so choosing in one would
                    ' change all six.
                    cmbCentrosDeCostos.DataSource = New DataView(dtCentroC)
                    cmbCentrosDeCostos.SelectedValue = CInt(MyAppConfig.AppSettings.Settings("CentroCosto").Value)

                    cmbCentrosDeCostosIngresosR.DisplayMember = "Nombre"
                    cmbCentrosDeCostosIngresosR.ValueMember = "IdCentroDeCostos"
                    cmbCentrosDeCostosIngresosR.DataSource = New DataView(dtCentroC)
                    cmbCentrosDeCostosIngresosR.SelectedValue = CInt(MyAppConfig.AppSettings.Settings("CentroCostoIR").Value)

                    cmbCentrosDeCostosPagosE.DisplayMember = "Nombre"
                    cmbCentrosDeCostosPagosE.ValueMember = "IdCentroDeCostos"
                    cmbCentrosDeCostosPagosE.DataSource = New DataView(dtCentroC)
                    cmbCentrosDeCostosPagosE.SelectedValue = CInt(MyAppConfig.AppSettings.Settings("CentroCostoPE").Value)

                    cmbCentrosDeCostosPagosR.DisplayMember = "Nombre"
                    cmbCentrosDeCostosPagosR.ValueMember = "IdCentroDeCostos"
                    cmbCentrosDeCostosPagosR.DataSource = New DataView(dtCentroC)
                    cmbCentrosDeCostosPagosR.SelectedValue = CInt(MyAppConfig.AppSettings.Settings("CentroCostoPR").Value)

                    cmbCentrosDeCostosRetencionesE.DisplayMember = "Nombre"
                    cmbCentrosDeCostosRetencionesE.ValueMember = "IdCentroDeCostos"
                    cmbCentrosDeCostosRetencionesE.DataSource = New DataView(dtCentroC)
                    cmbCentrosDeCostosRetencionesE.SelectedValue = CInt(MyAppConfig.AppSettings.Settings("CentroCostoRE").Value)

                    cmbCentrosDeCostosRetencionesR.DisplayMember = "Nombre"
                    cmbCentrosDeCostosRetencionesR.ValueMember = "IdCentroDeCostos"
                    cmbCentrosDeCostosRetencionesR.DataSource = New DataView(dtCentroC)
                    cmbCentrosDeCostosRetencionesR.SelectedValue = CInt(MyAppConfig.AppSettings.Settings("CentroCostoRR").Value)
                    Dim locs() As String = MyAppConfig.AppSettings.Settings("CarpetasEntrada").Value.Split("|".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                    If locs.Length > 0 Then
                        ' Shows the first input folder until the progress callbacks replace it
                        ' with the current path.
                        txtRuta.Text = locs(0)
                    End If
                Else
                    MsgBox("Licencia no válida!", vbExclamation, "Mensaje")
                End If
            Else
                ' An empty DataSet, with no tables at all, is treated as a missing licence.
                MsgBox("Proporcione su licencia para iniciar el pooleador de archivos!", vbExclamation, "Mensaje")
            End If
        Catch eR As Exception
            MsgBox(eR.ToString, vbCritical, "Error con servicio web")
        End Try
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        Me.Activate()
    End Sub

    Private Sub ProcesamientoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProcesamientoToolStripMenuItem.Click
        frmConfigProcesamiento.ShowDialog()
    End Sub

    Private Sub FolderBrowserDialog1_HelpRequest(sender As Object, e As EventArgs) Handles FolderBrowserDialog1.HelpRequest

    End Sub

    ''' <summary>
    ''' Finds the installed service by exact ServiceName among all services on the machine, or
    ''' returns Nothing when none matches.
    ''' </summary>
    Private Function ObtenerServicio(NombreServicio As String) As ServiceController
        Dim serviciosEncontrados As ServiceController()
        Try
            serviciosEncontrados = ServiceController.GetServices()
        Catch ex As NotImplementedException
            ' No service manager on this platform (Mono): no service is installed
            Return Nothing
        End Try
        Dim servicio As ServiceController = serviciosEncontrados.FirstOrDefault(Function(s) s.ServiceName = NombreServicio)
        Return servicio
    End Function
    ''' <summary>
    ''' Takes the first process named NombreProcesos and shows its start time and elapsed time. The
    ''' "hh" format shows only the hours component, so 26 hours of runtime displays as "02:00:00".
    ''' Reading StartTime of a process the user cannot access throws, which clears both labels and
    ''' logs the failure.
    ''' </summary>
    Private Sub ObtenerTiempoServicio()
        Try
            Dim procesos = Process.GetProcessesByName(NombreProcesos)

            If procesos.Length > 0 Then
                Dim proceso = procesos(0)
                Dim startTime = proceso.StartTime
                lblFechaInicioServicio.Text = startTime.ToString("g")
                runTime = DateTime.Now - startTime
                lblHorasEjecucionServicio.Text = runTime.ToString("hh\:mm\:ss")
            Else
                Console.WriteLine("El servicio no esta corriendo.")
            End If
        Catch ex As Exception
            lblFechaInicioServicio.Text = ""
            lblHorasEjecucionServicio.Text = ""
            RegistrarError("No se logro obtener las fechas y horas del servicio")
        End Try
    End Sub
    ''' <summary>
    ''' Re-queries the service each time so the labels and buttons reflect its current state.
    ''' Stopped and StopPending show red, while StartPending and Running show green. Form polling
    ''' and the service are kept apart: Iniciar needs a stopped service and no armed timer, and the
    ''' service buttons need the timer off. When the service is missing, btnIniciar is left as it
    ''' was.
    ''' </summary>
    Private Sub ValidarControlesServicio()
        Servicio = ObtenerServicio(NombreServicio)

        If Servicio IsNot Nothing Then
            lblEstadoServicio.Text = Utilerias.ToSpanish(Servicio.Status)
            If Servicio.Status = System.ServiceProcess.ServiceControllerStatus.Stopped OrElse Servicio.Status = System.ServiceProcess.ServiceControllerStatus.StopPending Then
                lblEstadoServicio.ForeColor = System.Drawing.Color.Red
            ElseIf Servicio.Status = System.ServiceProcess.ServiceControllerStatus.StartPending OrElse Servicio.Status = System.ServiceProcess.ServiceControllerStatus.Running Then
                lblEstadoServicio.ForeColor = System.Drawing.Color.ForestGreen
            End If
            lblDescripcionServicio.Text = Servicio.DisplayName
            ' Late bound: Mono's ServiceController has no StartType, and an early-bound call keeps
            ' this method from compiling there
            lblTipoInicioServicio.Text = Utilerias.ToSpanish(CObj(Servicio).StartType)
            lblFrecuenciaEjecucion.Text = "Cada " & MyAppConfig.AppSettings.Settings("FrecuenciaMinsEjecucion").Value & " Minutos"
            lblDocumentosProcesados.Text = "0"
            lblErroresDocumentosProcesados.Text = "0"
            ' With a service installed, in-form polling is offered only while the service is
            ' stopped, so a running service and the poller do not both process the folders.
            btnIniciar.Enabled = (Servicio?.Status = ServiceControllerStatus.Stopped) AndAlso Not bandTimer
            ' Detener is enabled only when Iniciar is not and polling is armed.
            btnDetener.Enabled = If(btnIniciar.Enabled, False, bandTimer)
            ObtenerTiempoServicio()
        Else
            lblEstadoServicio.Text = "No instalado"
            lblFechaInicioServicio.Text = ""
            lblHorasEjecucionServicio.Text = ""
            lblDescripcionServicio.Text = ""
            lblFrecuenciaEjecucion.Text = ""
            lblTipoInicioServicio.Text = "No instalado"
            lblUltimoErrorDocumento.Text = ""
        End If
        LeerLog()
        LeerLogError()
        btnInstalarServicio.Enabled = Servicio Is Nothing
        ' Uninstall is offered here only for a stopped service, although btnDetener_Click enables
        ' it for any installed one.
        btnDesinstalarServicio.Enabled = Servicio IsNot Nothing AndAlso Servicio?.Status = ServiceControllerStatus.Stopped
        btnIniciarServicio.Enabled = Servicio IsNot Nothing AndAlso Servicio?.Status = ServiceControllerStatus.Stopped AndAlso Not tmrPooleador.Enabled
        btnDetenerServicio.Enabled = Servicio IsNot Nothing AndAlso Servicio?.Status = ServiceControllerStatus.Running AndAlso Not tmrPooleador.Enabled
    End Sub
    Private Sub btnActualizarEstatusServicio_Click(sender As Object, e As EventArgs) Handles btnActualizarEstatusServicio.Click

        Try
            ValidarControlesServicio()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the state first and again at the end. Each check builds a new ServiceController, so
    ''' the Status tested and shown is current. Config is saved before starting so the file holds
    ''' what the form shows. Start returns without waiting, so the final refresh can show
    ''' StartPending.
    ''' </summary>
    Private Sub btnIniciarServicio_Click(sender As Object, e As EventArgs) Handles btnIniciarServicio.Click
        Try
            ValidarControlesServicio()
            If Servicio IsNot Nothing AndAlso Servicio.Status = ServiceControllerStatus.Stopped Then   'start
                GuardarConfig()
                Dim dirApp As String = System.IO.Path.GetDirectoryName(If(System.Reflection.Assembly.GetExecutingAssembly()?.Location, ""))
                If Not dirApp Is String.Empty Then
                    CrearReglaFirewall(Me.NombreServicio, System.IO.Path.Combine(dirApp, Me.NombreProcesos + ".exe"))
                End If
                Servicio.Start()
            End If
            ValidarControlesServicio()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the Windows Firewall COM API through ProgIDs. An existing rule with the same name is
    ''' left as it is, even if it points to another path. Otherwise it adds an enabled inbound allow
    ''' rule for TCP on all interface types, limited to the given executable. If the rule cannot be
    ''' added, the exception reaches the caller's message box.
    ''' </summary>
    Private Sub CrearReglaFirewall(nombre As String, ruta As String)
        Dim pd As NetFwTypeLib.INetFwPolicy2 = Activator.CreateInstance(Type.GetTypeFromProgID("HNetCfg.FwPolicy2"))

        For Each rule As NetFwTypeLib.INetFwRule2 In pd.Rules
            If nombre.Equals(rule.Name) Then
                Console.WriteLine("la regla de Windows Firewall ({0}) ya existe. No se creara la regla", rule.Name)
                Return   ' rule name match so don't add it again.
            End If
        Next

        Dim InBoundRule As NetFwTypeLib.INetFwRule = Activator.CreateInstance(Type.GetTypeFromProgID("HNetCfg.FWRule"))

        If InBoundRule Is Nothing Then
            Return
        End If

        InBoundRule.Action = NetFwTypeLib.NET_FW_ACTION_.NET_FW_ACTION_ALLOW
        InBoundRule.Direction = NetFwTypeLib.NET_FW_RULE_DIRECTION_.NET_FW_RULE_DIR_IN
        InBoundRule.Enabled = True

        InBoundRule.InterfaceTypes = "All"
        InBoundRule.Name = nombre
        InBoundRule.Protocol = 6 '6 is tcp
        InBoundRule.ApplicationName = ruta

        ' Add the Inbound Connection Allow Rule.
        pd.Rules.Add(InBoundRule)
    End Sub
    ''' <summary>
    ''' Runs sc.exe hidden with the given arguments and waits for it to exit. It then shows the exit
    ''' code, the standard output with the "[SC]" tag removed, and any standard error in one message
    ''' box. If no process was started, it does nothing.
    ''' </summary>
    Private Async Function EjecutarComando(comando As String) As Task
        ' Configurar el proceso
        Dim psi As New ProcessStartInfo("sc.exe", comando)
        psi.CreateNoWindow = True
        psi.UseShellExecute = False
        psi.RedirectStandardError = True
        psi.RedirectStandardOutput = True

        ' Iniciar el proceso
        Dim proceso As Process = Process.Start(psi)
        If proceso Is Nothing Then Exit Function
        proceso.WaitForExit()
        ' Leer la salida estándar y los errores
        Dim salida As String = Await proceso.StandardOutput.ReadToEndAsync()
        Dim errores As String = Await proceso.StandardError.ReadToEndAsync()
        MessageBox.Show(proceso.ExitCode.ToString() + vbCrLf + salida.Replace("[SC]", "").Trim() + vbCrLf + errores, "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Cerrar el proceso
        proceso.Close()
    End Function
    ''' <summary>
    ''' Creates the service only when none is found, saving the config first. It uses delayed
    ''' automatic start, and the binPath points to NombreProcesos.exe in the folder of the running
    ''' assembly.
    ''' </summary>
    Private Async Sub btnInstalarServicio_Click(sender As Object, e As EventArgs) Handles btnInstalarServicio.Click
        Try
            ValidarControlesServicio()
            If Servicio Is Nothing Then
                GuardarConfig()
                Dim dirApp As String = System.IO.Path.GetDirectoryName(If(System.Reflection.Assembly.GetExecutingAssembly()?.Location, ""))
                If Not dirApp Is String.Empty Then
                    'Creamos el servicio
                    ' The quotes around the path keep a folder name with spaces as one value; sc
                    ' needs a space after each "option=".
                    Dim comando As String = $"create {NombreServicio} binPath= ""{dirApp}\{NombreProcesos}.exe"" start= delayed-auto DisplayName= ""Melritix del servicio de biblioteca digital"""
                    Await EjecutarComando(comando)
                End If
            End If
            ValidarControlesServicio()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Removes an installed service, stopping it first through sc when it is running. Each sc call
    ''' is awaited and shows its own message box before the next one runs.
    ''' </summary>
    Private Async Sub btnDesinstalarServicio_Click(sender As Object, e As EventArgs) Handles btnDesinstalarServicio.Click
        Try
            ValidarControlesServicio()
            If Servicio IsNot Nothing Then
                Dim dirApp As String = System.IO.Path.GetDirectoryName(If(System.Reflection.Assembly.GetExecutingAssembly()?.Location, ""))
                If Not dirApp Is String.Empty Then
                    'Eliminamos el servicio
                    Dim comando As String = $"delete {NombreServicio}"
                    If Servicio.Status = ServiceControllerStatus.Running Then
                        Await EjecutarComando($"stop {NombreServicio}")
                    End If
                    Await EjecutarComando(comando)
                End If
            End If
            ValidarControlesServicio()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Stops a running service. Stop returns without waiting, so the final refresh can show
    ''' StopPending.
    ''' </summary>
    Private Sub btnDetenerServicio_Click(sender As Object, e As EventArgs) Handles btnDetenerServicio.Click
        Try
            ValidarControlesServicio()
            If Servicio IsNot Nothing AndAlso Servicio.Status = ServiceControllerStatus.Running Then   'stop
                Servicio.Stop()
            End If
            ValidarControlesServicio()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Loads today's log, Logs\Log_yyyyMMdd.txt under the application base folder, into the list in
    ''' full on each refresh. The list is cleared only when the Logs folder exists, so without it
    ''' the old lines stay.
    ''' </summary>
    Private Sub LeerLog()
        Dim carpetalog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")
        If (Directory.Exists(carpetalog)) Then
            lbEventosDelDiaServicio.Items.Clear()
            Dim ultimoArchivo As String = Path.Combine(carpetalog, $"Log_{DateTime.Now:yyyyMMdd}.txt")

            If File.Exists(ultimoArchivo) Then
                For Each Linea As String In File.ReadLines(ultimoArchivo)
                    lbEventosDelDiaServicio.Items.Add(Linea)
                Next
            End If

        End If
    End Sub
    ''' <summary>
    ''' Shows the last line of today's LogErrores_yyyyMMdd.txt. An empty file makes Last throw
    ''' InvalidOperationException, which from the refresh button ends in a message box. Without a
    ''' file, the label keeps its previous text.
    ''' </summary>
    Private Sub LeerLogError()
        Dim carpetalog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")
        If (Directory.Exists(carpetalog)) Then
            Dim ultimoArchivo As String = Path.Combine(carpetalog, $"LogErrores_{DateTime.Now:yyyyMMdd}.txt")

            If File.Exists(ultimoArchivo) Then
                lblUltimoErrorDocumento.Text = File.ReadLines(ultimoArchivo).Last
            End If

        End If
    End Sub

    Private Sub btnHistorialEjecucion_Click(sender As Object, e As EventArgs) Handles btnHistorialEjecucion.Click
        ' Opens a new non-modal history window on each click.
        Dim ventana As New frmHistorialEjecuciones()
        ventana.Show()
    End Sub

    Private Sub frmPrincipal_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        My.Settings.Save()
        ' Saves both the user settings and the appSettings file, so the combo choices and licence
        ' survive a restart.
        GuardarConfig()
    End Sub

    ''' <summary>
    ''' An unbound combo (Nothing SelectedValue) keeps the value already stored.
    ''' RefreshSection makes later appSettings reads see the new values.
    ''' </summary>
    Private Sub GuardarConfig()
        MyAppConfig.AppSettings.Settings("LicenciaCliente").Value = txtLicencia.Text
        ' CInt turns either the combo value or the stored string into an integer, and the
        ' assignment stores it back as text. For example, a stored "0" with an unbound combo is
        ' written back as "0". A non-numeric stored value makes CInt throw.
        MyAppConfig.AppSettings.Settings("TipoDocto").Value = CInt(If(cmbTiposFactura.SelectedValue, MyAppConfig.AppSettings.Settings("TipoDocto").Value))
        MyAppConfig.AppSettings.Settings("CentroCosto").Value = CInt(If(cmbCentrosDeCostos.SelectedValue, MyAppConfig.AppSettings.Settings("CentroCosto").Value))
        MyAppConfig.AppSettings.Settings("CentroCostoIR").Value = CInt(If(cmbCentrosDeCostosIngresosR.SelectedValue, MyAppConfig.AppSettings.Settings("CentroCostoIR").Value))
        MyAppConfig.AppSettings.Settings("CentroCostoPE").Value = CInt(If(cmbCentrosDeCostosPagosE.SelectedValue, MyAppConfig.AppSettings.Settings("CentroCostoPE").Value))
        MyAppConfig.AppSettings.Settings("CentroCostoPR").Value = CInt(If(cmbCentrosDeCostosPagosR.SelectedValue, MyAppConfig.AppSettings.Settings("CentroCostoPR").Value))
        MyAppConfig.AppSettings.Settings("CentroCostoRE").Value = CInt(If(cmbCentrosDeCostosRetencionesE.SelectedValue, MyAppConfig.AppSettings.Settings("CentroCostoRE").Value))
        MyAppConfig.AppSettings.Settings("CentroCostoRR").Value = CInt(If(cmbCentrosDeCostosRetencionesR.SelectedValue, MyAppConfig.AppSettings.Settings("CentroCostoRR").Value))
        ' Modified mode also writes the keys that validarLlavesExistentes added in memory, so the
        ' defaults reach the file here.
        MyAppConfig.Save(ConfigurationSaveMode.Modified)
        RefreshSection("appSettings")
    End Sub

    ''' <summary>
    ''' Adds any missing key with a default value to the in-memory configuration only, because
    ''' nothing is saved here. A fresh config therefore polls every 10 minutes, has no input folders
    ''' (Iniciar then shows its message), and uses 0 for every selection.
    ''' </summary>
    Private Sub validarLlavesExistentes()
        If MyAppConfig.AppSettings.Settings("FrecuenciaMinsEjecucion") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("FrecuenciaMinsEjecucion", "10")
        If MyAppConfig.AppSettings.Settings("CarpetasEntrada") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("CarpetasEntrada", "")
        If MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("ProcesarSubdirectorios", "True")
        If MyAppConfig.AppSettings.Settings("Borrado") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("Borrado", "True")
        If MyAppConfig.AppSettings.Settings("BandProces") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("BandProces", "True")
        If MyAppConfig.AppSettings.Settings("RutaProces") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("RutaProces", "C:\Temp")

        If MyAppConfig.AppSettings.Settings("LicenciaCliente") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("LicenciaCliente", "0004")
        If MyAppConfig.AppSettings.Settings("TipoDocto") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("TipoDocto", "0")
        If MyAppConfig.AppSettings.Settings("CentroCosto") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("CentroCosto", "0")
        If MyAppConfig.AppSettings.Settings("CentroCostoIR") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("CentroCostoIR", "0")
        If MyAppConfig.AppSettings.Settings("CentroCostoPE") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("CentroCostoPE", "0")
        If MyAppConfig.AppSettings.Settings("CentroCostoPR") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("CentroCostoPR", "0")
        If MyAppConfig.AppSettings.Settings("CentroCostoRE") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("CentroCostoRE", "0")
        If MyAppConfig.AppSettings.Settings("CentroCostoRR") Is Nothing Then MyAppConfig.AppSettings.Settings.Add("CentroCostoRR", "0")
    End Sub
End Class
