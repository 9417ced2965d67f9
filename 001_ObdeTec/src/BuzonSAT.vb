' Mirrors the IMSS mailbox code for the BuzonSAT table, pairing each row with its receiving
' company. Writes go through the AgregarBuzonSAT, ModificarBuzonSAT and BajaBuzonSAT procedures,
' each in its own transaction on the shared ConexionBD connection. Reads fill a DataTable from
' inline parameterized SQL. Each call opens and then closes that single connection, so overlapping
' calls fail; any error closes the connection and is rethrown to the caller.
Imports System.Data.SqlClient

Public NotInheritable Class BuzonSAT
    Public Shared Function Agregar(IdUsuario As Integer, RFC As String, Folio As String, AutoridadEmisora As String, ActoAdministrativo As String, FechaHoraAviso As DateTime, Tipo As String, IdEmpresaReceptora As Integer, NombreArchivo As String)
        Dim Cmd As SqlCommand = New SqlCommand
        ObdeTec.ConexionBD.conexion.Open()
        Dim transaction As SqlTransaction = ObdeTec.ConexionBD.conexion.BeginTransaction
        Try
            Cmd.Transaction = transaction
            Cmd.Connection = ObdeTec.ConexionBD.conexion
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "AgregarBuzonSAT"
            Cmd.Parameters.Clear()
            Cmd.Parameters.Add("@RFC", SqlDbType.NVarChar).Value = RFC
            Cmd.Parameters.Add("@Folio", SqlDbType.NVarChar).Value = Folio
            Cmd.Parameters.Add("@AutoridadEmisora", SqlDbType.NVarChar).Value = AutoridadEmisora
            Cmd.Parameters.Add("@ActoAdministrativo", SqlDbType.NVarChar).Value = ActoAdministrativo
            Cmd.Parameters.Add("@FechaHoraAviso", SqlDbType.DateTime).Value = FechaHoraAviso
            Cmd.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = Tipo
            Cmd.Parameters.Add("@IdEmpresaReceptora", SqlDbType.Int).Value = IdEmpresaReceptora
            Cmd.Parameters.Add("@NombreArchivo", SqlDbType.NVarChar).Value = NombreArchivo
            Cmd.Parameters.Add("@IdUsuarioAlta", SqlDbType.Int).Value = IdUsuario
            Dim rslt As Integer = CInt(Cmd.ExecuteScalar)
            ' The transaction is committed first and the connection closed afterwards; reversing
            ' these two steps would silently undo the insert.
            transaction.Commit()
            ConexionBD.conexion.Close()
            Return rslt
        Catch ex As Exception
            Try
                ' A rollback failure is ignored on purpose, so that Close still runs and the
                ' caller sees the exception that actually caused the failure.
                transaction.Rollback()
            Catch
            End Try
            ConexionBD.conexion.Close()
            Throw ex
        End Try
    End Function

    Public Shared Function Modificar(IdUsuario As Integer, IdDocumento As Integer, RFC As String, Folio As String, AutoridadEmisora As String, ActoAdministrativo As String, FechaHoraAviso As DateTime, Tipo As String, IdEmpresaReceptora As Integer, NombreArchivo As String)
        Dim Cmd As SqlCommand = New SqlCommand
        ObdeTec.ConexionBD.conexion.Open()
        Dim transaction As SqlTransaction = ObdeTec.ConexionBD.conexion.BeginTransaction
        Dim rslt As Integer
        Try
            Cmd.Transaction = transaction
            Cmd.Connection = ObdeTec.ConexionBD.conexion
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "ModificarBuzonSAT"
            Cmd.Parameters.Clear()
            Cmd.Parameters.Add("@IdDocumento", SqlDbType.Int).Value = IdDocumento
            Cmd.Parameters.Add("@RFC", SqlDbType.NVarChar).Value = RFC
            Cmd.Parameters.Add("@Folio", SqlDbType.NVarChar).Value = Folio
            Cmd.Parameters.Add("@AutoridadEmisora", SqlDbType.NVarChar).Value = AutoridadEmisora
            Cmd.Parameters.Add("@ActoAdministrativo", SqlDbType.NVarChar).Value = ActoAdministrativo
            Cmd.Parameters.Add("@FechaHoraAviso", SqlDbType.DateTime).Value = FechaHoraAviso
            Cmd.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = Tipo
            Cmd.Parameters.Add("@IdEmpresaReceptora", SqlDbType.Int).Value = IdEmpresaReceptora
            Cmd.Parameters.Add("@NombreArchivo", SqlDbType.NVarChar).Value = NombreArchivo
            Cmd.Parameters.Add("@IdUsuarioCambio", SqlDbType.Int).Value = IdUsuario
            Cmd.ExecuteNonQuery()
            transaction.Commit()
            ConexionBD.conexion.Close()
        Catch ex As Exception
            Try
                transaction.Rollback()
            Catch
            End Try
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return rslt
    End Function

    ''' <summary>
    ''' Hands the id and the user to BajaBuzonSAT, which decides what removal means for the row. On
    ''' success the method returns 0.
    ''' </summary>
    Public Shared Function Baja(IdUsuario As Integer, IdDocumento As Integer)
        Dim Cmd As SqlCommand = New SqlCommand
        ObdeTec.ConexionBD.conexion.Open()
        Dim transaction As SqlTransaction = ObdeTec.ConexionBD.conexion.BeginTransaction
        Dim rslt As Integer
        Try
            Cmd.Transaction = transaction
            Cmd.Connection = ObdeTec.ConexionBD.conexion
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "BajaBuzonSAT"
            Cmd.Parameters.Clear()
            Cmd.Parameters.Add("@IdDocumento", SqlDbType.Int).Value = IdDocumento
            Cmd.Parameters.Add("@IdUsuarioCambio", SqlDbType.Int).Value = IdUsuario
            Cmd.ExecuteNonQuery()
            transaction.Commit()
            ConexionBD.conexion.Close()
        Catch ex As Exception
            Try
                transaction.Rollback()
            Catch
            End Try
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return rslt
    End Function

    Public Shared Function Obtener(IdEmpresa As Integer, FechaInicial As DateTime, FechaFinal As DateTime, FechaAltaInicial As DateTime, FechaAltaFinal As DateTime)
        ' An IdEmpresa of 0 disables the company filter through the CASE; any other value keeps
        ' only that company's rows. The inner join omits documents whose company is missing from
        ' EmpresasReceptoras. The two date ranges are alternatives joined by OR, and both ends of
        ' each are inclusive. Giving one range a start later than its end turns it off, leaving
        ' only the other.
        Dim Cmd As SqlCommand = New SqlCommand("SELECT DT.*, ER.Nombre AS NombreEmpresa FROM BuzonSAT DT
                JOIN EmpresasReceptoras ER ON DT.IdEmpresaReceptora = ER.IdEmpresaReceptora
                WHERE DT.IdEmpresaReceptora = CASE WHEN @IdEmpresa = 0 THEN DT.IdEmpresaReceptora ELSE @IdEmpresa END 
                    AND (FechaHoraAviso BETWEEN @FechaInicial AND @FechaFinal
                    OR FechaHoraAlta BETWEEN @FechaAltaInicial AND @FechaAltaFinal)", ObdeTec.ConexionBD.conexion)
        Cmd.CommandType = CommandType.Text
        Cmd.Parameters.Add("@IdEmpresa", SqlDbType.Int).Value = IdEmpresa
        Cmd.Parameters.Add("@FechaInicial", SqlDbType.DateTime).Value = FechaInicial
        Cmd.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        Cmd.Parameters.Add("@FechaAltaInicial", SqlDbType.DateTime).Value = FechaAltaInicial
        Cmd.Parameters.Add("@FechaAltaFinal", SqlDbType.DateTime).Value = FechaAltaFinal
        Dim dt As New DataTable
        Try
            Dim da As SqlDataAdapter = New SqlDataAdapter(Cmd)
            ObdeTec.ConexionBD.conexion.Open()
            ' Fill loads every matching row, including the joined NombreEmpresa column, into dt on
            ' the connection opened just above.
            da.Fill(dt)
            ObdeTec.ConexionBD.conexion.Close()
        Catch ex As Exception
            ObdeTec.ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return dt
    End Function

    Public Shared Function Obtener(IdDocumento As Integer)
        ' This is a single-document lookup by id with no company name attached; zero rows means
        ' the id was not found.
        Dim Cmd As SqlCommand = New SqlCommand("SELECT * FROM BuzonSAT WHERE IdDocumento = @IdDocumento", ObdeTec.ConexionBD.conexion)
        Cmd.CommandType = CommandType.Text
        Cmd.Parameters.Add("@IdDocumento", SqlDbType.Int).Value = IdDocumento
        Dim dt As New DataTable
        Try
            Dim da As SqlDataAdapter = New SqlDataAdapter(Cmd)
            ObdeTec.ConexionBD.conexion.Open()
            da.Fill(dt)
            ObdeTec.ConexionBD.conexion.Close()
        Catch ex As Exception
            ObdeTec.ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return dt
    End Function
End Class
