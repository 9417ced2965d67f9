Imports System.Configuration
Imports System.Data
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports RenleMex
Imports RenleMex.SerRegBibliotecaDig
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Writer

''' <summary>
''' What the processor tests share: the stand-ins' run dir, fresh input folders, the records the
''' BibliotecaDigital stand-in stored and the day's log.
''' </summary>
Public Module Entorno

    ''' <summary>
    ''' Two things of Mono's that differ in the test host, which has no entry assembly: the settings
    ''' provider reads applicationSettings from the entry assembly's config, so RenleMex's web service
    ''' addresses are copied from this config; and the first ASMX client hands the whole config system
    ''' over to System.Web's, which has no appSettings (Ftp...), so one is made here and the config
    ''' system put back. RenleMex.exe itself has neither problem.
    ''' </summary>
    Sub New()
#Disable Warning BC40000
        Dim campos = {GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static), GetType(ConfigurationSettings).GetField("config", BindingFlags.NonPublic Or BindingFlags.Static)}
#Enable Warning BC40000
        Dim antes = campos.Select(Function(c) c.GetValue(Nothing)).ToArray()
        Activator.CreateInstance(GetType(Documentos).Assembly.GetType("RenleMex.wsDIOT.DIOT"))
        campos(0).SetValue(Nothing, antes(0))
        campos(1).SetValue(Nothing, antes(1))
        Dim ajustes As SettingsBase = GetType(Documentos).Assembly.GetType("RenleMex.My.MySettings").GetProperty("Default").GetValue(Nothing)
        For Each ajuste As SettingElement In CType(ConfigurationManager.GetSection("applicationSettings/RenleMex.My.MySettings"), ClientSettingsSection).Settings
            ajustes(ajuste.Name) = ajuste.Value.ValueXml.InnerText
        Next
    End Sub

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
    ''' Writes a PDF holding lineas top to bottom, one AddText each, in DejaVu Sans: the standard 14 fonts
    ''' of PdfPig's builder have no accented letters, which the documents' labels need. A vbFormFeed
    ''' line starts a new page.
    ''' </summary>
    Public Sub CrearPdf(ruta As String, ParamArray lineas() As String)
        Dim builder As New PdfDocumentBuilder()
        Dim fuente = builder.AddTrueTypeFont(File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf"))
        Dim pagina = builder.AddPage(UglyToad.PdfPig.Content.PageSize.Letter)
        Dim y = 760
        For Each linea In lineas
            If linea = vbFormFeed Then
                pagina = builder.AddPage(UglyToad.PdfPig.Content.PageSize.Letter)
                y = 760
                Continue For
            End If
            pagina.AddText(linea, 8, New PdfPoint(30, y), fuente)
            y -= 12
        Next
        File.WriteAllBytes(ruta, builder.Build())
    End Sub

    ''' <summary>The rows of one table of the stand-in's store, oldest first.</summary>
    Public Function Registros(tabla As String) As DataRow()
        Dim ds As New DataSet()
        ds.ReadXml(Path.Combine(RunDir, "soap", "BibliotecaDigital.xml"), XmlReadMode.ReadSchema)
        Return ds.Tables(tabla).Select("", "Id")
    End Function

    ''' <summary>The receptor's id for company 0, registered first when new.</summary>
    Public Function Receptor(rfc As String) As Integer
        Dim sr As New RegistroBibliotecaDigSoapClient()
        sr.AgregarEmpresaReceptora(rfc, "RECEPTOR", "1", "1", "1", "1", "1", "1", "1", "1", "1", "06600", 0)
        Return sr.ExisteRFCReceptor(0, rfc)
    End Function

    Public Function LogDeHoy() As String
        Return File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs", "Log_" & DateTime.Now.ToString("yyyyMMdd") & ".txt"))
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
