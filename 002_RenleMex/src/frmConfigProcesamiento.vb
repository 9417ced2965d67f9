''' <summary>
''' Lets the user edit the processing settings kept in the appSettings of Utilerias.MyAppConfig: an
''' output folder, a run frequency in minutes, flags for subdirectories, deletion and enabling
''' processing, and a list of input folders. Load copies each key into its control and rebuilds the
''' input list from the pipe-separated CarpetasEntrada value. The input list is saved as soon as a
''' folder is added or removed, while the other keys are written only when the form closes. Neither
''' browse button opens a dialog while frmPrincipal.bandTimer is True.
''' </summary>
Public Class frmConfigProcesamiento

    ''' <summary>
    ''' Lets the user pick the folder shown in txtRuta, which is saved under RutaProces on close;
    ''' any exception is shown in a message box instead of propagating.
    ''' </summary>
    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click

        Try



            If frmPrincipal.bandTimer = False Then
                With FolderBrowserDialog1
                    .Reset() 'Resetea el directorio seleccionado.
                    .Description = " Seleccionar una carpeta " 'Descripción para que el usuario lo identifique.

                    ' An empty box starts the dialog at the user's Documents folder; otherwise it
                    ' starts at the current text.
                    If txtRuta.Text = "" Then
                        .SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                    Else
                        .SelectedPath = txtRuta.Text 'Establece la ruta predeterminada al mostrar el diálogo.
                    End If

                    .ShowNewFolderButton = False 'Evita q se pueda crear una carpeta.

                    Dim r As DialogResult = .ShowDialog 'Muestra el diálogo.

                    ' Cancel leaves txtRuta unchanged.
                    If r = Windows.Forms.DialogResult.OK Then 'Reviso solo si el usuario presionó aceptar
                        Dim n As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(.SelectedPath) 'Capturo los archivos de la ruta seleccionada

                        Dim archs As String() = IO.Directory.GetFiles(.SelectedPath) 'Capturo los archivos de la ruta seleccionada.
                        txtRuta.Text = .SelectedPath 'Presento el directorio seleccionado en mi caja de texto.


                        Me.Refresh()
                    End If

                    .Dispose() 'Disponsar el objeto
                End With
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' The output folder label and browse button are usable only while processing is enabled;
    ''' setting Checked during Load also fires this, so the controls match the saved BandProces
    ''' value.
    ''' </summary>
    Private Sub cbActivarProces_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbActivarProces.CheckedChanged
        If cbActivarProces.Checked = True Then
            lblGuardar.Enabled = True
            btnExaminar.Enabled = True
        Else
            lblGuardar.Enabled = False
            btnExaminar.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Only fills txtRutaEntrada; the folder joins the saved list once btnAgregarCarpetaEntrada is
    ''' pressed.
    ''' </summary>
    Private Sub btnExaminarRutaEntrada_Click(sender As Object, e As EventArgs) Handles btnExaminarRutaEntrada.Click
        Try


            'Si no hay una extracción activa, permite seleccionar carpetas de entrada y salida.
            If frmPrincipal.bandTimer = False Then
                '---------------------------------
                'Consulta de directorio a examinar
                '---------------------------------
                With FolderBrowserDialog1
                    .Reset() 'Resetea el directorio seleccionado.
                    .Description = " Seleccionar una carpeta " 'Descripción para que el usuario lo identifique.

                    If txtRuta.Text = "" Then
                        .SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                    Else
                        .SelectedPath = txtRuta.Text 'Establece la ruta predeterminada al mostrar el diálogo.
                    End If

                    .ShowNewFolderButton = False 'Evita q se pueda crear una carpeta.

                    Dim r As DialogResult = .ShowDialog 'Muestra el diálogo.

                    If r = Windows.Forms.DialogResult.OK Then 'Reviso solo si el usuario presionó aceptar


                        txtRutaEntrada.Text = .SelectedPath 'Presento el directorio seleccionado en mi caja de texto.


                        Me.Refresh()
                    End If

                    .Dispose() 'Disponsar el objeto
                End With
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a path only if it is non-empty and exists on disk, then clears the box and saves the
    ''' whole list at once; a path already in the list is added again.
    ''' </summary>
    Private Sub btnAgregarCarpetaEntrada_Click(sender As Object, e As EventArgs) Handles btnAgregarCarpetaEntrada.Click
        If txtRutaEntrada.Text <> "" Then
            If IO.Directory.Exists(txtRutaEntrada.Text) = True Then
                lbCarpetasEntrada.Items.Add(txtRutaEntrada.Text)
                txtRutaEntrada.Text = ""
                actualizarRutasEntrada()
            Else
                MsgBox("El directotio no existe", MsgBoxStyle.Exclamation, "Error")
            End If
        Else
            MsgBox("Debe capturar o seleccionar una ruta de entrada", MsgBoxStyle.Exclamation, "Error")
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected folder and saves the list again; the Count check only skips an empty
    ''' list.
    ''' </summary>
    Private Sub btnEliminarCarpetaEntrada_Click(sender As Object, e As EventArgs) Handles btnEliminarCarpetaEntrada.Click
        If lbCarpetasEntrada.Items.Count > 0 Then

            lbCarpetasEntrada.Items.Remove(lbCarpetasEntrada.SelectedItem)
            actualizarRutasEntrada()

        End If

    End Sub

    ''' <summary>
    ''' Any text that does not parse as an Integer, including an empty box after the digits are
    ''' deleted, becomes "10"; setting Text fires this handler again, which then parses and stops.
    ''' Zero and negative numbers parse and are kept.
    ''' </summary>
    Private Sub txtFrecuenciaMinsEjecucion_TextChanged(sender As Object, e As EventArgs) Handles txtFrecuenciaMinsEjecucion.TextChanged
        Dim cadena As String = txtFrecuenciaMinsEjecucion.Text
        Dim numero As Integer = 0
        If Not Integer.TryParse(cadena, numero) Then
            txtFrecuenciaMinsEjecucion.Text = "10"
        End If
    End Sub

    ''' <summary>
    ''' Joins the list into one pipe-separated string, e.g. "C:\a" and "D:\b" give "|C:\a|D:\b", and
    ''' the leading pipe is then dropped to give "C:\a|D:\b". An empty list is saved as "".
    ''' </summary>
    Private Sub actualizarRutasEntrada()
        Dim contenido As String = ""

        For Each carpeta As String In lbCarpetasEntrada.Items
            contenido = contenido & "|" & carpeta
        Next

        If contenido <> "" Then
            contenido = contenido.Remove(0, 1)
        End If

        Utilerias.MyAppConfig.AppSettings.Settings("CarpetasEntrada").Value = contenido
        ' Writes the config file right away, so list changes are stored without waiting for
        ' FormClosing.
        Utilerias.MyAppConfig.Save()
    End Sub

    Private Sub frmConfigProcesamiento_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtRuta.Text = Utilerias.MyAppConfig.AppSettings.Settings("RutaProces").Value
        txtFrecuenciaMinsEjecucion.Text = Utilerias.MyAppConfig.AppSettings.Settings("FrecuenciaMinsEjecucion").Value
        ' These keys hold the "True"/"False" text written in FormClosing; any other text makes
        ' Convert.ToBoolean throw, and Load has no Try block.
        chkProcesarSubdirectorios.Checked = Convert.ToBoolean(Utilerias.MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value)
        cbBorrado.Checked = Convert.ToBoolean(Utilerias.MyAppConfig.AppSettings.Settings("Borrado").Value)
        cbActivarProces.Checked = Convert.ToBoolean(Utilerias.MyAppConfig.AppSettings.Settings("BandProces").Value)
        cargarDirectoriosEntrada()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from CarpetasEntrada, the reverse of actualizarRutasEntrada; an empty
    ''' value leaves the list empty rather than adding one blank entry.
    ''' </summary>
    Private Sub cargarDirectoriosEntrada()
        lbCarpetasEntrada.Items.Clear()
        If Utilerias.MyAppConfig.AppSettings.Settings("CarpetasEntrada").Value <> "" Then
            Dim carpetas() As String = Utilerias.MyAppConfig.AppSettings.Settings("CarpetasEntrada").Value.Split("|"c)

            If carpetas.Length > 0 Then
                For Each carpeta As String In carpetas
                    lbCarpetasEntrada.Items.Add(carpeta)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the remaining controls into appSettings; Checked values become "True"/"False" text
    ''' when assigned to Value.
    ''' </summary>
    Private Sub frmConfigProcesamiento_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        My.Settings.Save()
        ' Restores the process working directory to the application folder before the
        ' configuration is saved.
        IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Utilerias.MyAppConfig.AppSettings.Settings("FrecuenciaMinsEjecucion").Value = txtFrecuenciaMinsEjecucion.Text
        Utilerias.MyAppConfig.AppSettings.Settings("ProcesarSubdirectorios").Value = chkProcesarSubdirectorios.Checked
        Utilerias.MyAppConfig.AppSettings.Settings("Borrado").Value = cbBorrado.Checked
        Utilerias.MyAppConfig.AppSettings.Settings("BandProces").Value = cbActivarProces.Checked
        Utilerias.MyAppConfig.AppSettings.Settings("RutaProces").Value = txtRuta.Text
        ' Saves only the entries that changed.
        Utilerias.MyAppConfig.Save(Configuration.ConfigurationSaveMode.Modified)
        ' Makes later ConfigurationManager reads load appSettings from the file again instead of a
        ' cached copy.
        Configuration.ConfigurationManager.RefreshSection("appSettings")
    End Sub
End Class
