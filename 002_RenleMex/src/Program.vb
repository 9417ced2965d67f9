Imports System.ServiceProcess
Imports System.Windows
Imports System.Windows.Forms

Module Program

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment.
    ''' </summary>
    <STAThread()>
    Public Sub Main()
        ' Si se ejecuta como consola o interactivo; Mono always reports False here, so there
        ' only a start outside mono-service opens the window
        If System.Environment.UserInteractive OrElse (Type.GetType("Mono.Runtime") IsNot Nothing AndAlso Not Environment.CommandLine.Contains("mono-service")) Then
            ' Under Mono a web service call made on the UI thread can sit out its whole timeout
            ' waiting on the WinForms synchronization context: the window runs without one there
            If Type.GetType("Mono.Runtime") IsNot Nothing Then WindowsFormsSynchronizationContext.AutoInstall = False
            ' Es para que se vean bien los controles
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            ' Se crea una aplicacion de Windows, on the default instance that frmConfigProcesamiento reads
            Application.Run(My.Forms.frmPrincipal)
        Else ' Si se ejecuta como servicio de windows
            ' Se crea un servidor y se ejecuta
            Dim servicio As New ServicioPooleador()
            ' Blocks until the service stops; works only when launched by the service manager.
            ServiceBase.Run(servicio)
        End If
    End Sub

End Module
