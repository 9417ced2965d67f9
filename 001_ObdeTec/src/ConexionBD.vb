' Holds one shared SqlConnection built from the BaseDatos appSettings value.
Imports System.Data.SqlClient
Imports System.Configuration

Public Module ConexionBD
    Public conexion As SqlConnection = New SqlConnection(New AppSettingsReader().GetValue("BaseDatos", GetType(String)))
End Module
