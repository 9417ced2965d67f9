Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "18.10.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\Entrada")>  _
        Public Property Ruta() As String
            Get
                Return CType(Me("Ruta"),String)
            End Get
            Set
                Me("Ruta") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property BandProces() As Boolean
            Get
                Return CType(Me("BandProces"),Boolean)
            End Get
            Set
                Me("BandProces") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\Temp")>  _
        Public Property RutaProces() As String
            Get
                Return CType(Me("RutaProces"),String)
            End Get
            Set
                Me("RutaProces") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CarpetasEntrada() As String
            Get
                Return CType(Me("CarpetasEntrada"),String)
            End Get
            Set
                Me("CarpetasEntrada") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ProcesarSubdirectorios() As Boolean
            Get
                Return CType(Me("ProcesarSubdirectorios"),Boolean)
            End Get
            Set
                Me("ProcesarSubdirectorios") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property FrecuenciaMinsEjecucion() As String
            Get
                Return CType(Me("FrecuenciaMinsEjecucion"),String)
            End Get
            Set
                Me("FrecuenciaMinsEjecucion") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property Borrado() As Boolean
            Get
                Return CType(Me("Borrado"),Boolean)
            End Get
            Set
                Me("Borrado") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/BibliotecaDigital/Servicios_Web/DIOT.asmx")>  _
        Public ReadOnly Property RenleMex_wsDIOT_DIOT() As String
            Get
                Return CType(Me("RenleMex_wsDIOT_DIOT"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/BibliotecaDigital/Servicios_Web/OpinionCumplimiento.asmx")>  _
        Public ReadOnly Property RenleMex_wsOpinionCumplimiento_OpinionCumplimiento() As String
            Get
                Return CType(Me("RenleMex_wsOpinionCumplimiento_OpinionCumplimiento"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/BibliotecaDigital/Servicios_Web/DyPAnuales.asmx")>  _
        Public ReadOnly Property RenleMex_wsDyPAnuales_DyPAnuales() As String
            Get
                Return CType(Me("RenleMex_wsDyPAnuales_DyPAnuales"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/BibliotecaDigital/Servicios_Web/DyPDefOProv.asmx")>  _
        Public ReadOnly Property RenleMex_wsDyPDefOProv_DyPDefOProv() As String
            Get
                Return CType(Me("RenleMex_wsDyPDefOProv_DyPDefOProv"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/BibliotecaDigital/Servicios_Web/AcusesContabilidadElectronica.asmx")>  _
        Public ReadOnly Property RenleMex_wsAcusesContabilidadElectronica_AcusesContabilidadElectronica() As String
            Get
                Return CType(Me("RenleMex_wsAcusesContabilidadElectronica_AcusesContabilidadElectronica"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/BibliotecaDigital/Servicios_Web/BuzonSAT.asmx")>  _
        Public ReadOnly Property RenleMex_wsBuzonSAT_BuzonSAT() As String
            Get
                Return CType(Me("RenleMex_wsBuzonSAT_BuzonSAT"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0004")>  _
        Public Property LicenciaCliente() As String
            Get
                Return CType(Me("LicenciaCliente"),String)
            End Get
            Set
                Me("LicenciaCliente") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/BibliotecaDigital/Servicios_Web/BuzonIMSS.asmx")>  _
        Public ReadOnly Property RenleMex_wsBuzonIMSS_BuzonIMSS() As String
            Get
                Return CType(Me("RenleMex_wsBuzonIMSS_BuzonIMSS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/BibliotecaDigital/Servicios_Web/Metadata.asmx")>  _
        Public ReadOnly Property RenleMex_wsMetadata_Metadata() As String
            Get
                Return CType(Me("RenleMex_wsMetadata_Metadata"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/BibliotecaDigital/Servicios_Web/ConstanciaFiscalSAT.asmx")>  _
        Public ReadOnly Property RenleMex_wsConstanciaFiscalSAT_ConstanciaFiscalSAT() As String
            Get
                Return CType(Me("RenleMex_wsConstanciaFiscalSAT_ConstanciaFiscalSAT"),String)
            End Get
        End Property
    End Class
End Namespace
