Imports System.Configuration

''' <summary>
''' Storage settings read from the calling program's app settings (FtpBase, FtpUser, FtpPassword).
''' </summary>
Public Module FileManagerPropierties
    Public ReadOnly Property FtpBase As String
        Get
            Return New AppSettingsReader().GetValue("FtpBase", GetType(String))
        End Get
    End Property

    Public ReadOnly Property FtpUser As String
        Get
            Return New AppSettingsReader().GetValue("FtpUser", GetType(String))
        End Get
    End Property

    Public ReadOnly Property FtpPassword As String
        Get
            Return New AppSettingsReader().GetValue("FtpPassword", GetType(String))
        End Get
    End Property
End Module
