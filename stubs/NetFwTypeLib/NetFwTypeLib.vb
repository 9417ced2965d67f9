' Stand-in for the Windows Firewall COM interop assembly (NetFwTypeLib): only the interfaces and
' enums that frmPrincipal.CrearReglaFirewall names. Nothing implements them here; on Windows the
' COM classes HNetCfg.FwPolicy2 and HNetCfg.FWRule do.
Namespace NetFwTypeLib

    Public Enum NET_FW_ACTION_
        NET_FW_ACTION_BLOCK = 0
        NET_FW_ACTION_ALLOW = 1
    End Enum

    Public Enum NET_FW_RULE_DIRECTION_
        NET_FW_RULE_DIR_IN = 1
        NET_FW_RULE_DIR_OUT = 2
    End Enum

    Public Interface INetFwRule
        Property Name As String
        Property ApplicationName As String
        Property Protocol As Integer
        Property InterfaceTypes As String
        Property Direction As NET_FW_RULE_DIRECTION_
        Property Enabled As Boolean
        Property Action As NET_FW_ACTION_
    End Interface

    Public Interface INetFwRule2
        Inherits INetFwRule
    End Interface

    Public Interface INetFwRules
        Inherits IEnumerable
        Sub Add(rule As INetFwRule)
    End Interface

    Public Interface INetFwPolicy2
        ReadOnly Property Rules As INetFwRules
    End Interface

End Namespace
