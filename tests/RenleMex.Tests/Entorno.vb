Imports System.Text.RegularExpressions
''' <summary>
''' What the processor tests share: the run dir of the stand-ins and a fresh input folder a test.
''' </summary>
Public Module Entorno

    Public ReadOnly Property RunDir As String
        Get
            Return If(Environment.GetEnvironmentVariable("RUN_DIR"), Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".run")))
        End Get
    End Property

    ''' <summary>An empty folder under RUN_DIR/entrada, new for each call.</summary>
    Public Function Entrada() As String
        Dim ruta = Path.Combine(RunDir, "entrada", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(ruta)
        Return ruta
    End Function

    ''' <summary>
    ''' Runs trabajo in a new AppDomain whose config sets the app setting Ftp to "http", the HTTP file
    ''' API: Mono reads a domain's config only once, so the setting cannot be changed in place.
    ''' </summary>
    Public Sub ConApiHttp(trabajo As CrossAppDomainDelegate)
        Dim copia = Path.Combine(RunDir, "http.config")
        File.WriteAllText(copia, Regex.Replace(File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile), "(key=""Ftp"" value="")[^""]*", "$1http"))
        Dim dominio = AppDomain.CreateDomain("http", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = copia})
        Try
            dominio.DoCallBack(trabajo)
        Finally
            AppDomain.Unload(dominio)
        End Try
    End Sub

End Module
