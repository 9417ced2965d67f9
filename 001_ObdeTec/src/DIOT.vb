''' <summary>
''' Wraps database access for DIOT declaration records. Agregar, Modificar and Baja each call one
''' stored procedure inside their own transaction on the shared ConexionBD.conexion. The two Obtener
''' overloads load query results into a DataTable. Every method opens that shared connection itself
''' and closes it on both success and failure, so the connection must be closed whenever a method is
''' entered, and no two calls may run on it at once. On failure, the write methods roll back their
''' transaction and then rethrow the exception to the caller.
''' </summary>
Public NotInheritable Class DIOT

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, since all of its members
    ''' are Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function Agregar(IdUsuario As Integer, RFC As String, RazonSocial As String, TipoDeclaracion As String, Periodicidad As String, Ejercicio As String, PeriodoDeclaracion As String, FechaHoraPresentacion As DateTime, NumeroOperacion As String, TipoComplementaria As String, IdEmpresaReceptora As Integer, NombreArchivo As String)
        Dim cmd As New SqlClient.SqlCommand()
        ' Open runs before the Try, so if it throws, the rollback and Close in the catch block are
        ' never reached.
        ConexionBD.conexion.Open()
        Dim tran As SqlClient.SqlTransaction = ConexionBD.conexion.BeginTransaction()

        Dim idInsertado As Integer

        Try
            cmd.Transaction = tran
            cmd.Connection = ConexionBD.conexion
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "AgregarDIOT"

            cmd.Parameters.Clear()
            cmd.Parameters.Add("@RFC", SqlDbType.NVarChar).Value = RFC
            cmd.Parameters.Add("@RazonSocial", SqlDbType.NVarChar).Value = RazonSocial
            cmd.Parameters.Add("@TipoDeclaracion", SqlDbType.NVarChar).Value = TipoDeclaracion
            cmd.Parameters.Add("@Periodicidad", SqlDbType.NVarChar).Value = Periodicidad
            cmd.Parameters.Add("@Ejercicio", SqlDbType.NVarChar).Value = Ejercicio
            cmd.Parameters.Add("@PeriodoDeclaracion", SqlDbType.NVarChar).Value = PeriodoDeclaracion
            cmd.Parameters.Add("@FechaHoraPresentacion", SqlDbType.DateTime).Value = FechaHoraPresentacion
            cmd.Parameters.Add("@NumeroOperacion", SqlDbType.NVarChar).Value = NumeroOperacion
            cmd.Parameters.Add("@TipoComplementaria", SqlDbType.NVarChar).Value = TipoComplementaria
            cmd.Parameters.Add("@IdEmpresaReceptora", SqlDbType.Int).Value = IdEmpresaReceptora
            cmd.Parameters.Add("@NombreArchivo", SqlDbType.NVarChar).Value = NombreArchivo
            cmd.Parameters.Add("@IdUsuarioAlta", SqlDbType.Int).Value = IdUsuario
            idInsertado = cmd.ExecuteScalar()
            tran.Commit()
            ConexionBD.conexion.Close()
        Catch ex As Exception
            ' Rollback has its own Try so that a failed rollback, for example on a dropped
            ' connection, cannot replace the original exception. That original exception is
            ' rethrown once the connection is closed.
            Try
                tran.Rollback()
            Catch
            End Try
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return idInsertado
    End Function

    Public Shared Function Modificar(IdUsuario As Integer, IdDocumento As Integer, RFC As String, RazonSocial As String, TipoDeclaracion As String, Periodicidad As String, Ejercicio As String, PeriodoDeclaracion As String, FechaHoraPresentacion As DateTime, NumeroOperacion As String, TipoComplementaria As String, IdEmpresaReceptora As Integer, NombreArchivo As String)
        Dim cmd As New SqlClient.SqlCommand()
        ConexionBD.conexion.Open()
        Dim tran As SqlClient.SqlTransaction = ConexionBD.conexion.BeginTransaction()

        Dim idInsertado As Integer

        Try
            cmd.Transaction = tran
            cmd.Connection = ConexionBD.conexion
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "ModificarDIOT"

            cmd.Parameters.Clear()
            cmd.Parameters.Add("@IdDocumento", SqlDbType.Int).Value = IdDocumento
            cmd.Parameters.Add("@RFC", SqlDbType.NVarChar).Value = RFC
            cmd.Parameters.Add("@RazonSocial", SqlDbType.NVarChar).Value = RazonSocial
            cmd.Parameters.Add("@TipoDeclaracion", SqlDbType.NVarChar).Value = TipoDeclaracion
            cmd.Parameters.Add("@Periodicidad", SqlDbType.NVarChar).Value = Periodicidad
            cmd.Parameters.Add("@Ejercicio", SqlDbType.NVarChar).Value = Ejercicio
            cmd.Parameters.Add("@PeriodoDeclaracion", SqlDbType.NVarChar).Value = PeriodoDeclaracion
            cmd.Parameters.Add("@FechaHoraPresentacion", SqlDbType.DateTime).Value = FechaHoraPresentacion
            cmd.Parameters.Add("@NumeroOperacion", SqlDbType.NVarChar).Value = NumeroOperacion
            cmd.Parameters.Add("@TipoComplementaria", SqlDbType.NVarChar).Value = TipoComplementaria
            cmd.Parameters.Add("@IdEmpresaReceptora", SqlDbType.Int).Value = IdEmpresaReceptora
            cmd.Parameters.Add("@NombreArchivo", SqlDbType.NVarChar).Value = NombreArchivo
            cmd.Parameters.Add("@IdUsuarioCambio", SqlDbType.Int).Value = IdUsuario
            cmd.ExecuteNonQuery()
            tran.Commit()
            ConexionBD.conexion.Close()
        Catch ex As Exception
            Try
                tran.Rollback()
            Catch
            End Try
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return idInsertado
    End Function

    Public Shared Function Baja(IdUsuario As Integer, IdDocumento As Integer)
        Dim cmd As New SqlClient.SqlCommand()
        ConexionBD.conexion.Open()
        Dim tran As SqlClient.SqlTransaction = ConexionBD.conexion.BeginTransaction()

        Dim idInsertado As Integer

        Try
            cmd.Transaction = tran
            cmd.Connection = ConexionBD.conexion
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "BajaDIOT"

            cmd.Parameters.Clear()
            cmd.Parameters.Add("@IdDocumento", SqlDbType.Int).Value = IdDocumento
            cmd.Parameters.Add("@IdUsuarioCambio", SqlDbType.Int).Value = IdUsuario
            cmd.ExecuteNonQuery()
            tran.Commit()
            ConexionBD.conexion.Close()
        Catch ex As Exception
            Try
                tran.Rollback()
            Catch
            End Try
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return idInsertado
    End Function

    Public Shared Function Obtener(IdEmpresa As Integer, FechaInicial As DateTime, FechaFinal As DateTime, FechaAltaInicial As DateTime, FechaAltaFinal As DateTime)
        ' Lists DIOT rows together with their receiving company's Nombre, returned as
        ' NombreEmpresa. Because the JOIN is inner, rows without a matching EmpresasReceptoras
        ' entry are dropped. An IdEmpresa of 0 makes the CASE compare the column with itself, so
        ' every company passes; any other value keeps only that company. A row passes the date
        ' filter if either its FechaHoraPresentacion or its FechaHoraAlta falls in its inclusive
        ' BETWEEN range. For example, a row presented outside the first range but registered
        ' inside the second is still returned.
        Dim query As String = "SELECT DT.*, ER.Nombre AS NombreEmpresa FROM DIOT DT
                JOIN EmpresasReceptoras ER ON DT.IdEmpresaReceptora = ER.IdEmpresaReceptora
                WHERE DT.IdEmpresaReceptora = CASE WHEN @IdEmpresa = 0 THEN DT.IdEmpresaReceptora ELSE @IdEmpresa END 
                    AND (FechaHoraPresentacion BETWEEN @FechaInicial AND @FechaFinal
                    OR FechaHoraAlta BETWEEN @FechaAltaInicial AND @FechaAltaFinal)"
        Dim cmd As New SqlClient.SqlCommand(query, ConexionBD.conexion)
        cmd.CommandType = CommandType.Text
        cmd.Parameters.Add("@IdEmpresa", SqlDbType.Int).Value = IdEmpresa
        cmd.Parameters.Add("@FechaInicial", SqlDbType.DateTime).Value = FechaInicial
        cmd.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        cmd.Parameters.Add("@FechaAltaInicial", SqlDbType.DateTime).Value = FechaAltaInicial
        cmd.Parameters.Add("@FechaAltaFinal", SqlDbType.DateTime).Value = FechaAltaFinal

        Dim dtDIOT As New DataTable()
        Try
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            ' Fill opens and closes a closed connection by itself, but leaves an already open
            ' connection open. Because the connection is opened here first, the explicit Close
            ' that follows is required.
            ConexionBD.conexion.Open()
            da.Fill(dtDIOT)
            ConexionBD.conexion.Close()
        Catch ex As Exception
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return dtDIOT
    End Function

    ''' <summary>
    ''' Loads the single DIOT row with the given IdDocumento, without the company join. An unknown
    ''' id yields an empty DataTable rather than an error.
    ''' </summary>
    Public Shared Function Obtener(IdDocumento As Integer)
        Dim query As String = "SELECT * FROM DIOT WHERE IdDocumento = @IdDocumento"
        Dim cmd As New SqlClient.SqlCommand(query, ConexionBD.conexion)
        cmd.CommandType = CommandType.Text
        cmd.Parameters.Add("@IdDocumento", SqlDbType.Int).Value = IdDocumento

        Dim dtDIOT As New DataTable()
        Try
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            ConexionBD.conexion.Open()
            da.Fill(dtDIOT)
            ConexionBD.conexion.Close()
        Catch ex As Exception
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return dtDIOT
    End Function
End Class
