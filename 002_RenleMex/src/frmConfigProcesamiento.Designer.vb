<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigProcesamiento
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigProcesamiento))
        Me.btnExaminar = New System.Windows.Forms.Button()
        Me.lblGuardar = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnExaminarRutaEntrada = New System.Windows.Forms.Button()
        Me.txtRutaEntrada = New System.Windows.Forms.TextBox()
        Me.btnEliminarCarpetaEntrada = New System.Windows.Forms.Button()
        Me.btnAgregarCarpetaEntrada = New System.Windows.Forms.Button()
        Me.lbCarpetasEntrada = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlRespaldoArchivosProc = New System.Windows.Forms.Panel()
        Me.cbBorrado = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbActivarProces = New System.Windows.Forms.CheckBox()
        Me.txtRuta = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblLeyendaSubdirectorios = New System.Windows.Forms.Label()
        Me.chkProcesarSubdirectorios = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtFrecuenciaMinsEjecucion = New System.Windows.Forms.TextBox()
        Me.lblLeyFrecuenciaMinsEjecucion = New System.Windows.Forms.Label()
        Me.Panel3.SuspendLayout()
        Me.pnlRespaldoArchivosProc.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnExaminar
        '
        Me.btnExaminar.Enabled = False
        Me.btnExaminar.Image = CType(resources.GetObject("btnExaminar.Image"), System.Drawing.Image)
        Me.btnExaminar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExaminar.Location = New System.Drawing.Point(298, 64)
        Me.btnExaminar.Name = "btnExaminar"
        Me.btnExaminar.Size = New System.Drawing.Size(96, 23)
        Me.btnExaminar.TabIndex = 7
        Me.btnExaminar.Text = "Examinar"
        Me.btnExaminar.UseVisualStyleBackColor = True
        '
        'lblGuardar
        '
        Me.lblGuardar.AutoSize = True
        Me.lblGuardar.Enabled = False
        Me.lblGuardar.Location = New System.Drawing.Point(10, 69)
        Me.lblGuardar.Name = "lblGuardar"
        Me.lblGuardar.Size = New System.Drawing.Size(63, 13)
        Me.lblGuardar.TabIndex = 6
        Me.lblGuardar.Text = "Guardar en:"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnExaminarRutaEntrada)
        Me.Panel3.Controls.Add(Me.txtRutaEntrada)
        Me.Panel3.Controls.Add(Me.btnEliminarCarpetaEntrada)
        Me.Panel3.Controls.Add(Me.btnAgregarCarpetaEntrada)
        Me.Panel3.Controls.Add(Me.lbCarpetasEntrada)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Location = New System.Drawing.Point(12, 12)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(420, 157)
        Me.Panel3.TabIndex = 11
        '
        'btnExaminarRutaEntrada
        '
        Me.btnExaminarRutaEntrada.Image = CType(resources.GetObject("btnExaminarRutaEntrada.Image"), System.Drawing.Image)
        Me.btnExaminarRutaEntrada.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExaminarRutaEntrada.Location = New System.Drawing.Point(238, 25)
        Me.btnExaminarRutaEntrada.Name = "btnExaminarRutaEntrada"
        Me.btnExaminarRutaEntrada.Size = New System.Drawing.Size(94, 23)
        Me.btnExaminarRutaEntrada.TabIndex = 7
        Me.btnExaminarRutaEntrada.Text = "Examinar"
        Me.btnExaminarRutaEntrada.UseVisualStyleBackColor = True
        '
        'txtRutaEntrada
        '
        Me.txtRutaEntrada.Location = New System.Drawing.Point(3, 25)
        Me.txtRutaEntrada.Name = "txtRutaEntrada"
        Me.txtRutaEntrada.Size = New System.Drawing.Size(233, 20)
        Me.txtRutaEntrada.TabIndex = 24
        '
        'btnEliminarCarpetaEntrada
        '
        Me.btnEliminarCarpetaEntrada.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEliminarCarpetaEntrada.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEliminarCarpetaEntrada.Location = New System.Drawing.Point(373, 25)
        Me.btnEliminarCarpetaEntrada.Name = "btnEliminarCarpetaEntrada"
        Me.btnEliminarCarpetaEntrada.Size = New System.Drawing.Size(33, 23)
        Me.btnEliminarCarpetaEntrada.TabIndex = 24
        Me.btnEliminarCarpetaEntrada.Text = "-"
        Me.btnEliminarCarpetaEntrada.UseVisualStyleBackColor = True
        '
        'btnAgregarCarpetaEntrada
        '
        Me.btnAgregarCarpetaEntrada.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAgregarCarpetaEntrada.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAgregarCarpetaEntrada.Location = New System.Drawing.Point(336, 25)
        Me.btnAgregarCarpetaEntrada.Name = "btnAgregarCarpetaEntrada"
        Me.btnAgregarCarpetaEntrada.Size = New System.Drawing.Size(33, 23)
        Me.btnAgregarCarpetaEntrada.TabIndex = 24
        Me.btnAgregarCarpetaEntrada.Text = "+"
        Me.btnAgregarCarpetaEntrada.UseVisualStyleBackColor = True
        '
        'lbCarpetasEntrada
        '
        Me.lbCarpetasEntrada.FormattingEnabled = True
        Me.lbCarpetasEntrada.Location = New System.Drawing.Point(3, 51)
        Me.lbCarpetasEntrada.Name = "lbCarpetasEntrada"
        Me.lbCarpetasEntrada.Size = New System.Drawing.Size(403, 95)
        Me.lbCarpetasEntrada.TabIndex = 29
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(5, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(123, 13)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Carpetas de Entrada"
        '
        'pnlRespaldoArchivosProc
        '
        Me.pnlRespaldoArchivosProc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlRespaldoArchivosProc.Controls.Add(Me.cbBorrado)
        Me.pnlRespaldoArchivosProc.Controls.Add(Me.Label3)
        Me.pnlRespaldoArchivosProc.Controls.Add(Me.cbActivarProces)
        Me.pnlRespaldoArchivosProc.Controls.Add(Me.lblGuardar)
        Me.pnlRespaldoArchivosProc.Controls.Add(Me.btnExaminar)
        Me.pnlRespaldoArchivosProc.Controls.Add(Me.txtRuta)
        Me.pnlRespaldoArchivosProc.Location = New System.Drawing.Point(12, 175)
        Me.pnlRespaldoArchivosProc.Name = "pnlRespaldoArchivosProc"
        Me.pnlRespaldoArchivosProc.Size = New System.Drawing.Size(420, 116)
        Me.pnlRespaldoArchivosProc.TabIndex = 12
        '
        'cbBorrado
        '
        Me.cbBorrado.AutoSize = True
        Me.cbBorrado.Checked = My.MySettings.Default.Borrado
        Me.cbBorrado.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbBorrado.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "Borrado", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbBorrado.Enabled = False
        Me.cbBorrado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbBorrado.Location = New System.Drawing.Point(13, 92)
        Me.cbBorrado.Name = "cbBorrado"
        Me.cbBorrado.Size = New System.Drawing.Size(196, 18)
        Me.cbBorrado.TabIndex = 32
        Me.cbBorrado.Text = "Borrar archivos en directorio origen"
        Me.cbBorrado.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(5, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(108, 13)
        Me.Label3.TabIndex = 31
        Me.Label3.Text = "Carpeta de Salida"
        '
        'cbActivarProces
        '
        Me.cbActivarProces.AutoSize = True
        Me.cbActivarProces.Checked = My.MySettings.Default.BandProces
        Me.cbActivarProces.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "BandProces", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbActivarProces.Location = New System.Drawing.Point(13, 40)
        Me.cbActivarProces.Name = "cbActivarProces"
        Me.cbActivarProces.Size = New System.Drawing.Size(223, 17)
        Me.cbActivarProces.TabIndex = 9
        Me.cbActivarProces.Text = "Habilitar respaldo de archivos procesados"
        Me.cbActivarProces.UseVisualStyleBackColor = True
        '
        'txtRuta
        '
        Me.txtRuta.Enabled = False
        Me.txtRuta.Location = New System.Drawing.Point(74, 66)
        Me.txtRuta.Name = "txtRuta"
        Me.txtRuta.Size = New System.Drawing.Size(210, 20)
        Me.txtRuta.TabIndex = 8
        Me.txtRuta.Text = "C:\Temp"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(386, 260)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(37, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "v2.0.0"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblLeyendaSubdirectorios)
        Me.Panel1.Controls.Add(Me.chkProcesarSubdirectorios)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.txtFrecuenciaMinsEjecucion)
        Me.Panel1.Controls.Add(Me.lblLeyFrecuenciaMinsEjecucion)
        Me.Panel1.Location = New System.Drawing.Point(438, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(428, 279)
        Me.Panel1.TabIndex = 20
        '
        'lblLeyendaSubdirectorios
        '
        Me.lblLeyendaSubdirectorios.AutoSize = True
        Me.lblLeyendaSubdirectorios.Enabled = False
        Me.lblLeyendaSubdirectorios.Location = New System.Drawing.Point(10, 75)
        Me.lblLeyendaSubdirectorios.Name = "lblLeyendaSubdirectorios"
        Me.lblLeyendaSubdirectorios.Size = New System.Drawing.Size(379, 13)
        Me.lblLeyendaSubdirectorios.TabIndex = 35
        Me.lblLeyendaSubdirectorios.Text = "* Se requiere para procesar los archivos descargados mediante JaltaRo"
        '
        'chkProcesarSubdirectorios
        '
        Me.chkProcesarSubdirectorios.AutoSize = True
        Me.chkProcesarSubdirectorios.Checked = My.MySettings.Default.ProcesarSubdirectorios
        Me.chkProcesarSubdirectorios.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkProcesarSubdirectorios.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ProcesarSubdirectorios", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkProcesarSubdirectorios.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkProcesarSubdirectorios.Location = New System.Drawing.Point(13, 54)
        Me.chkProcesarSubdirectorios.Name = "chkProcesarSubdirectorios"
        Me.chkProcesarSubdirectorios.Size = New System.Drawing.Size(259, 18)
        Me.chkProcesarSubdirectorios.TabIndex = 34
        Me.chkProcesarSubdirectorios.Text = "Procesar subdirectorios en carpetas de entrada*"
        Me.chkProcesarSubdirectorios.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(10, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(165, 13)
        Me.Label5.TabIndex = 32
        Me.Label5.Text = "Opciones de Procesamiento"
        '
        'txtFrecuenciaMinsEjecucion
        '
        Me.txtFrecuenciaMinsEjecucion.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "FrecuenciaMinsEjecucion", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtFrecuenciaMinsEjecucion.Location = New System.Drawing.Point(196, 28)
        Me.txtFrecuenciaMinsEjecucion.Name = "txtFrecuenciaMinsEjecucion"
        Me.txtFrecuenciaMinsEjecucion.Size = New System.Drawing.Size(88, 20)
        Me.txtFrecuenciaMinsEjecucion.TabIndex = 5
        Me.txtFrecuenciaMinsEjecucion.Text = My.MySettings.Default.FrecuenciaMinsEjecucion
        '
        'lblLeyFrecuenciaMinsEjecucion
        '
        Me.lblLeyFrecuenciaMinsEjecucion.AutoSize = True
        Me.lblLeyFrecuenciaMinsEjecucion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblLeyFrecuenciaMinsEjecucion.Location = New System.Drawing.Point(13, 31)
        Me.lblLeyFrecuenciaMinsEjecucion.Name = "lblLeyFrecuenciaMinsEjecucion"
        Me.lblLeyFrecuenciaMinsEjecucion.Size = New System.Drawing.Size(187, 13)
        Me.lblLeyFrecuenciaMinsEjecucion.TabIndex = 18
        Me.lblLeyFrecuenciaMinsEjecucion.Text = "Frecuencia de ejecución (en minutos):"
        '
        'frmConfigProcesamiento
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(878, 303)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlRespaldoArchivosProc)
        Me.Controls.Add(Me.Panel3)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigProcesamiento"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuración de Procesamiento"
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.pnlRespaldoArchivosProc.ResumeLayout(False)
        Me.pnlRespaldoArchivosProc.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtRuta As System.Windows.Forms.TextBox
    Friend WithEvents btnExaminar As System.Windows.Forms.Button
    Friend WithEvents lblGuardar As System.Windows.Forms.Label
    Friend WithEvents cbActivarProces As System.Windows.Forms.CheckBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnExaminarRutaEntrada As System.Windows.Forms.Button
    Friend WithEvents txtRutaEntrada As System.Windows.Forms.TextBox
    Friend WithEvents btnEliminarCarpetaEntrada As System.Windows.Forms.Button
    Friend WithEvents btnAgregarCarpetaEntrada As System.Windows.Forms.Button
    Friend WithEvents lbCarpetasEntrada As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlRespaldoArchivosProc As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkProcesarSubdirectorios As CheckBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtFrecuenciaMinsEjecucion As TextBox
    Friend WithEvents lblLeyFrecuenciaMinsEjecucion As Label
    Friend WithEvents cbBorrado As CheckBox
    Friend WithEvents lblLeyendaSubdirectorios As Label
End Class
