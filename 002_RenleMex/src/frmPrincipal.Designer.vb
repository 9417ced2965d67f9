<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrincipal
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrincipal))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblIdEmpresa = New System.Windows.Forms.Label()
        Me.pbMelritix = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tmrPooleador = New System.Windows.Forms.Timer(Me.components)
        Me.btnIniciar = New System.Windows.Forms.Button()
        Me.btnDetener = New System.Windows.Forms.Button()
        Me.lbMsjsError = New System.Windows.Forms.ListBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbTiposFactura = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmbCentrosDeCostos = New System.Windows.Forms.ComboBox()
        Me.msPrincipal = New System.Windows.Forms.MenuStrip()
        Me.miConfiguracion = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProcesamientoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GbEstatusServ = New System.Windows.Forms.GroupBox()
        Me.lblNombreServicioLey = New System.Windows.Forms.Label()
        Me.btnActualizarEstatusServicio = New System.Windows.Forms.Button()
        Me.lblHorasEjecucionServicio = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblTipoInicioServicio = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblFechaInicioServicio = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lblEstadoServicio = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblDescripcionServicio = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblNombreServicio = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnDesinstalarServicio = New System.Windows.Forms.Button()
        Me.btnDetenerServicio = New System.Windows.Forms.Button()
        Me.btnIniciarServicio = New System.Windows.Forms.Button()
        Me.btnInstalarServicio = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnHistorialEjecucion = New System.Windows.Forms.Button()
        Me.lblUltimoErrorDocumento = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.lblErroresDocumentosProcesados = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lblDocumentosProcesados = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.lblFrecuenciaEjecucion = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lbEventosDelDiaServicio = New System.Windows.Forms.ListBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lbArchivos = New System.Windows.Forms.ListBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtRuta = New System.Windows.Forms.TextBox()
        Me.txtLicencia = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cmbCentrosDeCostosIngresosR = New System.Windows.Forms.ComboBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.cmbCentrosDeCostosPagosE = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.cmbCentrosDeCostosPagosR = New System.Windows.Forms.ComboBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.cmbCentrosDeCostosRetencionesE = New System.Windows.Forms.ComboBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.cmbCentrosDeCostosRetencionesR = New System.Windows.Forms.ComboBox()
        Me.msPrincipal.SuspendLayout()
        Me.GbEstatusServ.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 347)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Directorio actual"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(25, 71)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Licencia"
        '
        'lblIdEmpresa
        '
        Me.lblIdEmpresa.AutoSize = True
        Me.lblIdEmpresa.Location = New System.Drawing.Point(362, 72)
        Me.lblIdEmpresa.Name = "lblIdEmpresa"
        Me.lblIdEmpresa.Size = New System.Drawing.Size(60, 13)
        Me.lblIdEmpresa.TabIndex = 10
        Me.lblIdEmpresa.Text = "Id Empresa"
        Me.lblIdEmpresa.Visible = False
        '
        'pbMelritix
        '
        Me.pbMelritix.Location = New System.Drawing.Point(28, 374)
        Me.pbMelritix.Name = "pbMelritix"
        Me.pbMelritix.Size = New System.Drawing.Size(475, 23)
        Me.pbMelritix.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(26, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(249, 41)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Melritix para hacer la carga de archivos al sitio Biblioteca Digital"
        '
        'tmrPooleador
        '
        Me.tmrPooleador.Interval = 300000
        '
        'btnIniciar
        '
        Me.btnIniciar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnIniciar.Enabled = False
        Me.btnIniciar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIniciar.ForeColor = System.Drawing.Color.ForestGreen
        Me.btnIniciar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnIniciar.Location = New System.Drawing.Point(347, 24)
        Me.btnIniciar.Name = "btnIniciar"
        Me.btnIniciar.Size = New System.Drawing.Size(81, 34)
        Me.btnIniciar.TabIndex = 13
        Me.btnIniciar.Text = "Iniciar"
        Me.btnIniciar.UseVisualStyleBackColor = True
        '
        'btnDetener
        '
        Me.btnDetener.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDetener.ForeColor = System.Drawing.Color.OrangeRed
        Me.btnDetener.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDetener.Location = New System.Drawing.Point(434, 24)
        Me.btnDetener.Name = "btnDetener"
        Me.btnDetener.Size = New System.Drawing.Size(70, 34)
        Me.btnDetener.TabIndex = 14
        Me.btnDetener.Text = "Detener"
        Me.btnDetener.UseVisualStyleBackColor = True
        '
        'lbMsjsError
        '
        Me.lbMsjsError.ForeColor = System.Drawing.Color.Red
        Me.lbMsjsError.FormattingEnabled = True
        Me.lbMsjsError.HorizontalScrollbar = True
        Me.lbMsjsError.Location = New System.Drawing.Point(27, 599)
        Me.lbMsjsError.Name = "lbMsjsError"
        Me.lbMsjsError.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbMsjsError.Size = New System.Drawing.Size(475, 108)
        Me.lbMsjsError.TabIndex = 16
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(24, 583)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(124, 13)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Errores y/o Advertencias"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(4, 26)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(91, 13)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "Centro de Costos:"
        '
        'cmbTiposFactura
        '
        Me.cmbTiposFactura.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTiposFactura.FormattingEnabled = True
        Me.cmbTiposFactura.Location = New System.Drawing.Point(224, 8)
        Me.cmbTiposFactura.Name = "cmbTiposFactura"
        Me.cmbTiposFactura.Size = New System.Drawing.Size(154, 21)
        Me.cmbTiposFactura.TabIndex = 19
        Me.cmbTiposFactura.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(17, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(35, 13)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "Gasto"
        '
        'cmbCentrosDeCostos
        '
        Me.cmbCentrosDeCostos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCentrosDeCostos.FormattingEnabled = True
        Me.cmbCentrosDeCostos.Location = New System.Drawing.Point(168, 52)
        Me.cmbCentrosDeCostos.Name = "cmbCentrosDeCostos"
        Me.cmbCentrosDeCostos.Size = New System.Drawing.Size(167, 21)
        Me.cmbCentrosDeCostos.TabIndex = 21
        '
        'msPrincipal
        '
        Me.msPrincipal.BackColor = System.Drawing.SystemColors.Control
        Me.msPrincipal.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.msPrincipal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miConfiguracion})
        Me.msPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.msPrincipal.Name = "msPrincipal"
        Me.msPrincipal.Padding = New System.Windows.Forms.Padding(4, 2, 0, 2)
        Me.msPrincipal.Size = New System.Drawing.Size(1088, 24)
        Me.msPrincipal.TabIndex = 22
        Me.msPrincipal.Text = "Menu principal"
        '
        'miConfiguracion
        '
        Me.miConfiguracion.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProcesamientoToolStripMenuItem})
        Me.miConfiguracion.Name = "miConfiguracion"
        Me.miConfiguracion.Size = New System.Drawing.Size(95, 20)
        Me.miConfiguracion.Text = "Configuración"
        '
        'ProcesamientoToolStripMenuItem
        '
        Me.ProcesamientoToolStripMenuItem.Name = "ProcesamientoToolStripMenuItem"
        Me.ProcesamientoToolStripMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.ProcesamientoToolStripMenuItem.Text = "Procesamiento"
        '
        'GbEstatusServ
        '
        Me.GbEstatusServ.Controls.Add(Me.lblNombreServicioLey)
        Me.GbEstatusServ.Controls.Add(Me.btnActualizarEstatusServicio)
        Me.GbEstatusServ.Controls.Add(Me.lblHorasEjecucionServicio)
        Me.GbEstatusServ.Controls.Add(Me.Label14)
        Me.GbEstatusServ.Controls.Add(Me.Label9)
        Me.GbEstatusServ.Controls.Add(Me.lblTipoInicioServicio)
        Me.GbEstatusServ.Controls.Add(Me.Label12)
        Me.GbEstatusServ.Controls.Add(Me.lblFechaInicioServicio)
        Me.GbEstatusServ.Controls.Add(Me.Label13)
        Me.GbEstatusServ.Controls.Add(Me.lblEstadoServicio)
        Me.GbEstatusServ.Controls.Add(Me.Label11)
        Me.GbEstatusServ.Controls.Add(Me.lblDescripcionServicio)
        Me.GbEstatusServ.Controls.Add(Me.Label10)
        Me.GbEstatusServ.Controls.Add(Me.lblNombreServicio)
        Me.GbEstatusServ.Location = New System.Drawing.Point(521, 24)
        Me.GbEstatusServ.Margin = New System.Windows.Forms.Padding(2)
        Me.GbEstatusServ.Name = "GbEstatusServ"
        Me.GbEstatusServ.Padding = New System.Windows.Forms.Padding(2)
        Me.GbEstatusServ.Size = New System.Drawing.Size(554, 124)
        Me.GbEstatusServ.TabIndex = 23
        Me.GbEstatusServ.TabStop = False
        Me.GbEstatusServ.Text = "Estatus del servicio"
        '
        'lblNombreServicioLey
        '
        Me.lblNombreServicioLey.AutoSize = True
        Me.lblNombreServicioLey.Location = New System.Drawing.Point(45, 18)
        Me.lblNombreServicioLey.Name = "lblNombreServicioLey"
        Me.lblNombreServicioLey.Size = New System.Drawing.Size(106, 13)
        Me.lblNombreServicioLey.TabIndex = 15
        Me.lblNombreServicioLey.Text = "Nombre del  servicio:"
        '
        'btnActualizarEstatusServicio
        '
        Me.btnActualizarEstatusServicio.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnActualizarEstatusServicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnActualizarEstatusServicio.ForeColor = System.Drawing.Color.DarkCyan
        Me.btnActualizarEstatusServicio.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnActualizarEstatusServicio.Location = New System.Drawing.Point(393, 76)
        Me.btnActualizarEstatusServicio.Margin = New System.Windows.Forms.Padding(2)
        Me.btnActualizarEstatusServicio.Name = "btnActualizarEstatusServicio"
        Me.btnActualizarEstatusServicio.Size = New System.Drawing.Size(141, 28)
        Me.btnActualizarEstatusServicio.TabIndex = 14
        Me.btnActualizarEstatusServicio.Text = "Actualizar estatus"
        Me.btnActualizarEstatusServicio.UseVisualStyleBackColor = True
        '
        'lblHorasEjecucionServicio
        '
        Me.lblHorasEjecucionServicio.AutoSize = True
        Me.lblHorasEjecucionServicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHorasEjecucionServicio.ForeColor = System.Drawing.Color.DarkCyan
        Me.lblHorasEjecucionServicio.Location = New System.Drawing.Point(422, 48)
        Me.lblHorasEjecucionServicio.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblHorasEjecucionServicio.Name = "lblHorasEjecucionServicio"
        Me.lblHorasEjecucionServicio.Size = New System.Drawing.Size(79, 20)
        Me.lblHorasEjecucionServicio.TabIndex = 13
        Me.lblHorasEjecucionServicio.Text = "12:00:00"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(409, 28)
        Me.Label14.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(109, 13)
        Me.Label14.TabIndex = 12
        Me.Label14.Text = "Tiempo en ejecución:"
        '
        'Label9
        '
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label9.Location = New System.Drawing.Point(362, 17)
        Me.Label9.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(2, 98)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Label9"
        '
        'lblTipoInicioServicio
        '
        Me.lblTipoInicioServicio.AutoSize = True
        Me.lblTipoInicioServicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipoInicioServicio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTipoInicioServicio.Location = New System.Drawing.Point(152, 105)
        Me.lblTipoInicioServicio.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTipoInicioServicio.Name = "lblTipoInicioServicio"
        Me.lblTipoInicioServicio.Size = New System.Drawing.Size(60, 13)
        Me.lblTipoInicioServicio.TabIndex = 9
        Me.lblTipoInicioServicio.Text = "Automático"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(45, 105)
        Me.Label12.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(73, 13)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "Tipo de inicio:"
        '
        'lblFechaInicioServicio
        '
        Me.lblFechaInicioServicio.AutoSize = True
        Me.lblFechaInicioServicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFechaInicioServicio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFechaInicioServicio.Location = New System.Drawing.Point(152, 84)
        Me.lblFechaInicioServicio.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFechaInicioServicio.Name = "lblFechaInicioServicio"
        Me.lblFechaInicioServicio.Size = New System.Drawing.Size(0, 13)
        Me.lblFechaInicioServicio.TabIndex = 7
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(45, 84)
        Me.Label13.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(58, 13)
        Me.Label13.TabIndex = 6
        Me.Label13.Text = "Iniciado el:"
        '
        'lblEstadoServicio
        '
        Me.lblEstadoServicio.AutoSize = True
        Me.lblEstadoServicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEstadoServicio.ForeColor = System.Drawing.Color.ForestGreen
        Me.lblEstadoServicio.Location = New System.Drawing.Point(152, 67)
        Me.lblEstadoServicio.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblEstadoServicio.Name = "lblEstadoServicio"
        Me.lblEstadoServicio.Size = New System.Drawing.Size(105, 13)
        Me.lblEstadoServicio.TabIndex = 5
        Me.lblEstadoServicio.Text = "EJECUTÁNDOSE"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(45, 67)
        Me.Label11.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(75, 13)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "Estado actual:"
        '
        'lblDescripcionServicio
        '
        Me.lblDescripcionServicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescripcionServicio.Location = New System.Drawing.Point(152, 36)
        Me.lblDescripcionServicio.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDescripcionServicio.Name = "lblDescripcionServicio"
        Me.lblDescripcionServicio.Size = New System.Drawing.Size(183, 31)
        Me.lblDescripcionServicio.TabIndex = 3
        Me.lblDescripcionServicio.Text = "Servicio para el poleo automático de la biblioteca digital"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(45, 36)
        Me.Label10.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(66, 13)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Descripcion:"
        '
        'lblNombreServicio
        '
        Me.lblNombreServicio.AutoSize = True
        Me.lblNombreServicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNombreServicio.Location = New System.Drawing.Point(152, 17)
        Me.lblNombreServicio.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblNombreServicio.Name = "lblNombreServicio"
        Me.lblNombreServicio.Size = New System.Drawing.Size(149, 13)
        Me.lblNombreServicio.TabIndex = 1
        Me.lblNombreServicio.Text = "MelritixBibliotecaDigital"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnDesinstalarServicio)
        Me.GroupBox1.Controls.Add(Me.btnDetenerServicio)
        Me.GroupBox1.Controls.Add(Me.btnIniciarServicio)
        Me.GroupBox1.Controls.Add(Me.btnInstalarServicio)
        Me.GroupBox1.Location = New System.Drawing.Point(521, 153)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(554, 72)
        Me.GroupBox1.TabIndex = 24
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Administración del servicio"
        '
        'btnDesinstalarServicio
        '
        Me.btnDesinstalarServicio.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnDesinstalarServicio.Enabled = False
        Me.btnDesinstalarServicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDesinstalarServicio.ForeColor = System.Drawing.Color.Red
        Me.btnDesinstalarServicio.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDesinstalarServicio.Location = New System.Drawing.Point(402, 17)
        Me.btnDesinstalarServicio.Margin = New System.Windows.Forms.Padding(2)
        Me.btnDesinstalarServicio.Name = "btnDesinstalarServicio"
        Me.btnDesinstalarServicio.Size = New System.Drawing.Size(140, 44)
        Me.btnDesinstalarServicio.TabIndex = 18
        Me.btnDesinstalarServicio.Text = "Desinstalar servicio"
        Me.btnDesinstalarServicio.UseVisualStyleBackColor = True
        '
        'btnDetenerServicio
        '
        Me.btnDetenerServicio.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnDetenerServicio.Enabled = False
        Me.btnDetenerServicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDetenerServicio.ForeColor = System.Drawing.Color.OrangeRed
        Me.btnDetenerServicio.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDetenerServicio.Location = New System.Drawing.Point(269, 17)
        Me.btnDetenerServicio.Margin = New System.Windows.Forms.Padding(2)
        Me.btnDetenerServicio.Name = "btnDetenerServicio"
        Me.btnDetenerServicio.Size = New System.Drawing.Size(129, 44)
        Me.btnDetenerServicio.TabIndex = 17
        Me.btnDetenerServicio.Text = "Detener servicio"
        Me.btnDetenerServicio.UseVisualStyleBackColor = True
        '
        'btnIniciarServicio
        '
        Me.btnIniciarServicio.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnIniciarServicio.Enabled = False
        Me.btnIniciarServicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIniciarServicio.ForeColor = System.Drawing.Color.ForestGreen
        Me.btnIniciarServicio.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnIniciarServicio.Location = New System.Drawing.Point(141, 17)
        Me.btnIniciarServicio.Margin = New System.Windows.Forms.Padding(2)
        Me.btnIniciarServicio.Name = "btnIniciarServicio"
        Me.btnIniciarServicio.Size = New System.Drawing.Size(124, 44)
        Me.btnIniciarServicio.TabIndex = 16
        Me.btnIniciarServicio.Text = "Iniciar servicio"
        Me.btnIniciarServicio.UseVisualStyleBackColor = True
        '
        'btnInstalarServicio
        '
        Me.btnInstalarServicio.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnInstalarServicio.Enabled = False
        Me.btnInstalarServicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInstalarServicio.ForeColor = System.Drawing.Color.DarkCyan
        Me.btnInstalarServicio.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInstalarServicio.Location = New System.Drawing.Point(7, 17)
        Me.btnInstalarServicio.Margin = New System.Windows.Forms.Padding(2)
        Me.btnInstalarServicio.Name = "btnInstalarServicio"
        Me.btnInstalarServicio.Size = New System.Drawing.Size(130, 44)
        Me.btnInstalarServicio.TabIndex = 15
        Me.btnInstalarServicio.Text = "Instalar servicio"
        Me.btnInstalarServicio.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnHistorialEjecucion)
        Me.GroupBox2.Controls.Add(Me.lblUltimoErrorDocumento)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.lblErroresDocumentosProcesados)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.Controls.Add(Me.lblDocumentosProcesados)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.lblFrecuenciaEjecucion)
        Me.GroupBox2.Controls.Add(Me.Label20)
        Me.GroupBox2.Location = New System.Drawing.Point(521, 229)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox2.Size = New System.Drawing.Size(282, 260)
        Me.GroupBox2.TabIndex = 25
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Información del servicio"
        '
        'btnHistorialEjecucion
        '
        Me.btnHistorialEjecucion.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnHistorialEjecucion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHistorialEjecucion.ForeColor = System.Drawing.Color.DarkCyan
        Me.btnHistorialEjecucion.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHistorialEjecucion.Location = New System.Drawing.Point(26, 222)
        Me.btnHistorialEjecucion.Margin = New System.Windows.Forms.Padding(2)
        Me.btnHistorialEjecucion.Name = "btnHistorialEjecucion"
        Me.btnHistorialEjecucion.Size = New System.Drawing.Size(236, 23)
        Me.btnHistorialEjecucion.TabIndex = 26
        Me.btnHistorialEjecucion.Text = "Ver historial de ejecución"
        Me.btnHistorialEjecucion.UseVisualStyleBackColor = True
        '
        'lblUltimoErrorDocumento
        '
        Me.lblUltimoErrorDocumento.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUltimoErrorDocumento.ForeColor = System.Drawing.Color.Red
        Me.lblUltimoErrorDocumento.Location = New System.Drawing.Point(144, 80)
        Me.lblUltimoErrorDocumento.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblUltimoErrorDocumento.Name = "lblUltimoErrorDocumento"
        Me.lblUltimoErrorDocumento.Size = New System.Drawing.Size(113, 129)
        Me.lblUltimoErrorDocumento.TabIndex = 21
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(4, 80)
        Me.Label17.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(63, 13)
        Me.Label17.TabIndex = 20
        Me.Label17.Text = "Ultimo error:"
        '
        'lblErroresDocumentosProcesados
        '
        Me.lblErroresDocumentosProcesados.AutoSize = True
        Me.lblErroresDocumentosProcesados.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErroresDocumentosProcesados.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblErroresDocumentosProcesados.Location = New System.Drawing.Point(144, 61)
        Me.lblErroresDocumentosProcesados.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblErroresDocumentosProcesados.Name = "lblErroresDocumentosProcesados"
        Me.lblErroresDocumentosProcesados.Size = New System.Drawing.Size(0, 13)
        Me.lblErroresDocumentosProcesados.TabIndex = 19
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(4, 61)
        Me.Label16.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(43, 13)
        Me.Label16.TabIndex = 18
        Me.Label16.Text = "Errores:"
        '
        'lblDocumentosProcesados
        '
        Me.lblDocumentosProcesados.AutoSize = True
        Me.lblDocumentosProcesados.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDocumentosProcesados.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDocumentosProcesados.Location = New System.Drawing.Point(144, 41)
        Me.lblDocumentosProcesados.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDocumentosProcesados.Name = "lblDocumentosProcesados"
        Me.lblDocumentosProcesados.Size = New System.Drawing.Size(0, 13)
        Me.lblDocumentosProcesados.TabIndex = 17
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(4, 41)
        Me.Label18.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(128, 13)
        Me.Label18.TabIndex = 16
        Me.Label18.Text = "Documentos procesados:"
        '
        'lblFrecuenciaEjecucion
        '
        Me.lblFrecuenciaEjecucion.AutoSize = True
        Me.lblFrecuenciaEjecucion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFrecuenciaEjecucion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFrecuenciaEjecucion.Location = New System.Drawing.Point(144, 23)
        Me.lblFrecuenciaEjecucion.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFrecuenciaEjecucion.Name = "lblFrecuenciaEjecucion"
        Me.lblFrecuenciaEjecucion.Size = New System.Drawing.Size(0, 13)
        Me.lblFrecuenciaEjecucion.TabIndex = 15
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(4, 23)
        Me.Label20.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(127, 13)
        Me.Label20.TabIndex = 14
        Me.Label20.Text = "Frecuencia de ejecución:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lbEventosDelDiaServicio)
        Me.GroupBox3.Location = New System.Drawing.Point(813, 229)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox3.Size = New System.Drawing.Size(262, 260)
        Me.GroupBox3.TabIndex = 26
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Registro de eventos del día"
        '
        'lbEventosDelDiaServicio
        '
        Me.lbEventosDelDiaServicio.FormattingEnabled = True
        Me.lbEventosDelDiaServicio.Location = New System.Drawing.Point(5, 18)
        Me.lbEventosDelDiaServicio.Name = "lbEventosDelDiaServicio"
        Me.lbEventosDelDiaServicio.Size = New System.Drawing.Size(245, 225)
        Me.lbEventosDelDiaServicio.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label23)
        Me.Panel1.Controls.Add(Me.cmbCentrosDeCostosRetencionesR)
        Me.Panel1.Controls.Add(Me.Label22)
        Me.Panel1.Controls.Add(Me.cmbCentrosDeCostosRetencionesE)
        Me.Panel1.Controls.Add(Me.Label21)
        Me.Panel1.Controls.Add(Me.cmbCentrosDeCostosPagosR)
        Me.Panel1.Controls.Add(Me.Label19)
        Me.Panel1.Controls.Add(Me.cmbCentrosDeCostosPagosE)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.cmbCentrosDeCostosIngresosR)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.cmbTiposFactura)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.cmbCentrosDeCostos)
        Me.Panel1.Location = New System.Drawing.Point(30, 98)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(345, 238)
        Me.Panel1.TabIndex = 23
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(0, 6)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(87, 13)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "Exclusivo CFDI´s"
        '
        'lbArchivos
        '
        Me.lbArchivos.FormattingEnabled = True
        Me.lbArchivos.Location = New System.Drawing.Point(27, 426)
        Me.lbArchivos.Name = "lbArchivos"
        Me.lbArchivos.ScrollAlwaysVisible = True
        Me.lbArchivos.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbArchivos.Size = New System.Drawing.Size(475, 147)
        Me.lbArchivos.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(25, 406)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(120, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Archivos en el directorio"
        '
        'txtRuta
        '
        Me.txtRuta.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Ruta", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtRuta.Enabled = False
        Me.txtRuta.Location = New System.Drawing.Point(116, 344)
        Me.txtRuta.Name = "txtRuta"
        Me.txtRuta.Size = New System.Drawing.Size(388, 20)
        Me.txtRuta.TabIndex = 5
        Me.txtRuta.Text = My.MySettings.Default.Ruta
        '
        'txtLicencia
        '
        Me.txtLicencia.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "LicenciaCliente", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtLicencia.Location = New System.Drawing.Point(83, 68)
        Me.txtLicencia.Name = "txtLicencia"
        Me.txtLicencia.Size = New System.Drawing.Size(154, 20)
        Me.txtLicencia.TabIndex = 9
        Me.txtLicencia.Text = My.MySettings.Default.LicenciaCliente
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(17, 85)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(35, 13)
        Me.Label15.TabIndex = 23
        Me.Label15.Text = "Venta"
        '
        'cmbCentrosDeCostosIngresosR
        '
        Me.cmbCentrosDeCostosIngresosR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCentrosDeCostosIngresosR.FormattingEnabled = True
        Me.cmbCentrosDeCostosIngresosR.Location = New System.Drawing.Point(168, 79)
        Me.cmbCentrosDeCostosIngresosR.Name = "cmbCentrosDeCostosIngresosR"
        Me.cmbCentrosDeCostosIngresosR.Size = New System.Drawing.Size(167, 21)
        Me.cmbCentrosDeCostosIngresosR.TabIndex = 24
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(17, 114)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(74, 13)
        Me.Label19.TabIndex = 25
        Me.Label19.Text = "Pagos Emitido"
        '
        'cmbCentrosDeCostosPagosE
        '
        Me.cmbCentrosDeCostosPagosE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCentrosDeCostosPagosE.FormattingEnabled = True
        Me.cmbCentrosDeCostosPagosE.Location = New System.Drawing.Point(168, 108)
        Me.cmbCentrosDeCostosPagosE.Name = "cmbCentrosDeCostosPagosE"
        Me.cmbCentrosDeCostosPagosE.Size = New System.Drawing.Size(167, 21)
        Me.cmbCentrosDeCostosPagosE.TabIndex = 26
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(17, 143)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(77, 13)
        Me.Label21.TabIndex = 27
        Me.Label21.Text = "Pago Recibido"
        '
        'cmbCentrosDeCostosPagosR
        '
        Me.cmbCentrosDeCostosPagosR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCentrosDeCostosPagosR.FormattingEnabled = True
        Me.cmbCentrosDeCostosPagosR.Location = New System.Drawing.Point(168, 137)
        Me.cmbCentrosDeCostosPagosR.Name = "cmbCentrosDeCostosPagosR"
        Me.cmbCentrosDeCostosPagosR.Size = New System.Drawing.Size(167, 21)
        Me.cmbCentrosDeCostosPagosR.TabIndex = 28
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(17, 172)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(93, 13)
        Me.Label22.TabIndex = 29
        Me.Label22.Text = "Retención Emitida"
        '
        'cmbCentrosDeCostosRetencionesE
        '
        Me.cmbCentrosDeCostosRetencionesE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCentrosDeCostosRetencionesE.FormattingEnabled = True
        Me.cmbCentrosDeCostosRetencionesE.Location = New System.Drawing.Point(168, 166)
        Me.cmbCentrosDeCostosRetencionesE.Name = "cmbCentrosDeCostosRetencionesE"
        Me.cmbCentrosDeCostosRetencionesE.Size = New System.Drawing.Size(167, 21)
        Me.cmbCentrosDeCostosRetencionesE.TabIndex = 30
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(17, 201)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(101, 13)
        Me.Label23.TabIndex = 31
        Me.Label23.Text = "Retención Recibida"
        '
        'cmbCentrosDeCostosRetencionesR
        '
        Me.cmbCentrosDeCostosRetencionesR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCentrosDeCostosRetencionesR.FormattingEnabled = True
        Me.cmbCentrosDeCostosRetencionesR.Location = New System.Drawing.Point(168, 195)
        Me.cmbCentrosDeCostosRetencionesR.Name = "cmbCentrosDeCostosRetencionesR"
        Me.cmbCentrosDeCostosRetencionesR.Size = New System.Drawing.Size(167, 21)
        Me.cmbCentrosDeCostosRetencionesR.TabIndex = 32
        '
        'frmPrincipal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1088, 715)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GbEstatusServ)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lbMsjsError)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnDetener)
        Me.Controls.Add(Me.txtRuta)
        Me.Controls.Add(Me.btnIniciar)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pbMelritix)
        Me.Controls.Add(Me.lblIdEmpresa)
        Me.Controls.Add(Me.txtLicencia)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lbArchivos)
        Me.Controls.Add(Me.msPrincipal)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.msPrincipal
        Me.MaximizeBox = False
        Me.Name = "frmPrincipal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Melritix Biblioteca Digital"
        Me.msPrincipal.ResumeLayout(False)
        Me.msPrincipal.PerformLayout()
        Me.GbEstatusServ.ResumeLayout(False)
        Me.GbEstatusServ.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents txtRuta As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtLicencia As System.Windows.Forms.TextBox
    Friend WithEvents lblIdEmpresa As System.Windows.Forms.Label
    Friend WithEvents pbMelritix As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tmrPooleador As System.Windows.Forms.Timer
    Friend WithEvents btnIniciar As System.Windows.Forms.Button
    Friend WithEvents btnDetener As System.Windows.Forms.Button
    Friend WithEvents lbMsjsError As System.Windows.Forms.ListBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbTiposFactura As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmbCentrosDeCostos As System.Windows.Forms.ComboBox
    Friend WithEvents msPrincipal As System.Windows.Forms.MenuStrip
    Friend WithEvents miConfiguracion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProcesamientoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lbArchivos As System.Windows.Forms.ListBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GbEstatusServ As System.Windows.Forms.GroupBox
    Friend WithEvents lblNombreServicio As System.Windows.Forms.Label
    Friend WithEvents lblDescripcionServicio As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblEstadoServicio As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblFechaInicioServicio As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblTipoInicioServicio As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblHorasEjecucionServicio As System.Windows.Forms.Label
    Friend WithEvents btnActualizarEstatusServicio As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnDetenerServicio As System.Windows.Forms.Button
    Friend WithEvents btnIniciarServicio As System.Windows.Forms.Button
    Friend WithEvents btnInstalarServicio As System.Windows.Forms.Button
    Friend WithEvents btnDesinstalarServicio As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblErroresDocumentosProcesados As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblDocumentosProcesados As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lblFrecuenciaEjecucion As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents lblUltimoErrorDocumento As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents btnHistorialEjecucion As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lblNombreServicioLey As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lbEventosDelDiaServicio As System.Windows.Forms.ListBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents cmbCentrosDeCostosRetencionesE As System.Windows.Forms.ComboBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents cmbCentrosDeCostosPagosR As System.Windows.Forms.ComboBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents cmbCentrosDeCostosPagosE As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cmbCentrosDeCostosIngresosR As System.Windows.Forms.ComboBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents cmbCentrosDeCostosRetencionesR As System.Windows.Forms.ComboBox

End Class
