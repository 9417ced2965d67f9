<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHistorialEjecuciones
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHistorialEjecuciones))
        Me.lbArchivosLogs = New System.Windows.Forms.ListBox()
        Me.rtbTextoLog = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'lbArchivosLogs
        '
        Me.lbArchivosLogs.FormattingEnabled = True
        Me.lbArchivosLogs.Location = New System.Drawing.Point(12, 12)
        Me.lbArchivosLogs.Name = "lbArchivosLogs"
        Me.lbArchivosLogs.Size = New System.Drawing.Size(259, 433)
        Me.lbArchivosLogs.TabIndex = 0
        '
        'rtbTextoLog
        '
        Me.rtbTextoLog.Location = New System.Drawing.Point(278, 13)
        Me.rtbTextoLog.Name = "rtbTextoLog"
        Me.rtbTextoLog.ReadOnly = True
        Me.rtbTextoLog.Size = New System.Drawing.Size(510, 432)
        Me.rtbTextoLog.TabIndex = 1
        Me.rtbTextoLog.Text = ""
        '
        'frmHistorialEjecuciones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.rtbTextoLog)
        Me.Controls.Add(Me.lbArchivosLogs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmHistorialEjecuciones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmHistorialEjecuciones"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lbArchivosLogs As ListBox
    Friend WithEvents rtbTextoLog As RichTextBox
End Class
