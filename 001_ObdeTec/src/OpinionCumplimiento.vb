' Data access for compliance-opinion records: three shared writes call the
' AgregarOpinionCumplimiento, ModificarOpinionCumplimiento and BajaOpinionCumplimiento procedures,
' and two Obtener overloads run text queries that fill a DataTable. Every method uses the shared
' conexion, opening it per call and closing it on both success and failure, so conexion must be
' closed whenever one of them is entered. The writes run inside a transaction that is rolled back
' and rethrown on error. No return types are declared, so results come back as Object.
Imports System.Data.SqlClient

Public NotInheritable Class OpinionCumplimiento
    Private Sub New()
    End Sub

#Region "Insert, Update y Delete"

    ''' <summary>
    ''' Returns the first column of the first row the procedure selects, converted to Integer; it is
    ''' the new record's id only if the procedure selects that id.
    ''' </summary>
    Public Shared Function Agregar(IdUsuario As Integer, RFC As String, RazonSocial As String, Sentido As String, FechaHoraEmision As Date, CumplimientoObligaciones As String, DeclaracionAnualISR As String,
                Folio As String, IdEmpresaReceptora As Integer, NombreArchivo As String)
        Dim cmd As New SqlCommand()
        ' Open runs outside the Try, so if it fails no rollback or close is attempted and its
        ' error surfaces unchanged.
        conexion.Open()
        Dim tran As SqlTransaction
        tran = conexion.BeginTransaction
        Dim IdDocumento As Integer

        Try
            With cmd
                .Transaction = tran
                .Connection = conexion
                .CommandType = CommandType.StoredProcedure
                .CommandText = "AgregarOpinionCumplimiento"
                .Parameters.Clear()

                ' Parameters bind by name, so their order need not match the procedure; NVarChar
                ' without a size lets SqlClient infer each length from its value.
                .Parameters.Add("@RFC", SqlDbType.NVarChar).Value = RFC
                .Parameters.Add("@RazonSocial", SqlDbType.NVarChar).Value = RazonSocial
                .Parameters.Add("@Sentido", SqlDbType.NVarChar).Value = Sentido
                .Parameters.Add("@FechaHoraEmision", SqlDbType.DateTime).Value = FechaHoraEmision
                .Parameters.Add("@CumplimientoObligaciones", SqlDbType.NVarChar).Value = CumplimientoObligaciones
                .Parameters.Add("@DeclaracionAnualISR", SqlDbType.NVarChar).Value = DeclaracionAnualISR
                .Parameters.Add("@Folio", SqlDbType.NVarChar).Value = Folio
                .Parameters.Add("@NombreArchivo", SqlDbType.NVarChar).Value = NombreArchivo
                .Parameters.Add("@IdEmpresaReceptora", SqlDbType.Int).Value = IdEmpresaReceptora
                ' The caller's IdUsuario goes to @IdUsuarioAlta here, and to @IdUsuarioCambio in
                ' Modificar and Baja.
                .Parameters.Add("@IdUsuarioAlta", SqlDbType.Int).Value = IdUsuario
                IdDocumento = .ExecuteScalar()
                tran.Commit()
                conexion.Close()

            End With
        Catch ex As Exception
            ' Rollback is guarded so that a failing rollback, e.g. after the connection dropped,
            ' does not replace the original exception rethrown below.
            Try
                tran.Rollback()
            Catch
            End Try
            conexion.Close()
            Throw ex
        End Try
        Return IdDocumento
    End Function

    ''' <summary>
    ''' Updates the record identified by IdDocumento with the same fields as Agregar, in the same
    ''' transaction pattern.
    ''' </summary>
    Public Shared Function Modificar(IdUsuario As Integer, IdDocumento As Integer, RFC As String, RazonSocial As String, Sentido As String, FechaHoraEmision As Date, CumplimientoObligaciones As String, DeclaracionAnualISR As String,
                Folio As String, IdEmpresaReceptora As Integer, NombreArchivo As String)
        Dim cmd As New SqlCommand()
        conexion.Open()
        Dim tran As SqlTransaction
        tran = conexion.BeginTransaction
        Dim IdRecibo As Integer

        Try
            With cmd
                .Transaction = tran
                .Connection = conexion
                .CommandType = CommandType.StoredProcedure
                .CommandText = "ModificarOpinionCumplimiento"
                .Parameters.Clear()

                .Parameters.Add("@IdDocumento", SqlDbType.Int).Value = IdDocumento
                .Parameters.Add("@RFC", SqlDbType.NVarChar).Value = RFC
                .Parameters.Add("@RazonSocial", SqlDbType.NVarChar).Value = RazonSocial
                .Parameters.Add("@Sentido", SqlDbType.NVarChar).Value = Sentido
                .Parameters.Add("@FechaHoraEmision", SqlDbType.DateTime).Value = FechaHoraEmision
                .Parameters.Add("@CumplimientoObligaciones", SqlDbType.NVarChar).Value = CumplimientoObligaciones
                .Parameters.Add("@DeclaracionAnualISR", SqlDbType.NVarChar).Value = DeclaracionAnualISR
                .Parameters.Add("@Folio", SqlDbType.NVarChar).Value = Folio
                .Parameters.Add("@NombreArchivo", SqlDbType.NVarChar).Value = NombreArchivo
                .Parameters.Add("@IdEmpresaReceptora", SqlDbType.Int).Value = IdEmpresaReceptora
                .Parameters.Add("@IdUsuarioCambio", SqlDbType.Int).Value = IdUsuario
                .ExecuteNonQuery()

                tran.Commit()
                conexion.Close()

            End With
        Catch ex As Exception
            Try
                tran.Rollback()
            Catch
            End Try
            conexion.Close()
            Throw ex
        End Try
        Return IdRecibo
    End Function

    ''' <summary>
    ''' Sends only the record id and the user to BajaOpinionCumplimiento.
    ''' </summary>
    Public Shared Function Baja(IdUsuario As Integer, IdDocumento As Integer)
        Dim cmd As New SqlCommand()
        conexion.Open()
        Dim tran As SqlTransaction
        tran = conexion.BeginTransaction
        Dim IdRecibo As Integer

        Try
            With cmd
                .Transaction = tran
                .Connection = conexion
                .CommandType = CommandType.StoredProcedure
                .CommandText = "BajaOpinionCumplimiento"
                .Parameters.Clear()

                .Parameters.Add("@IdDocumento", SqlDbType.Int).Value = IdDocumento
                .Parameters.Add("@IdUsuarioCambio", SqlDbType.Int).Value = IdUsuario
                .ExecuteNonQuery()

                tran.Commit()
                conexion.Close()

            End With
        Catch ex As Exception
            Try
                tran.Rollback()
            Catch
            End Try
            conexion.Close()
            Throw ex
        End Try
        Return IdRecibo
    End Function

#End Region

#Region "Consultas"
    ''' <summary>
    ''' Returns all OpinionCumplimiento columns plus the receptor company's Nombre as NombreEmpresa;
    ''' the inner JOIN drops records with no matching EmpresasReceptoras row.
    ''' </summary>
    Public Shared Function Obtener(IdEmpresa As Integer, FechaInicial As DateTime, FechaFinal As DateTime, FechaAltaInicial As DateTime, FechaAltaFinal As DateTime)
        ' IdEmpresa 0 makes the CASE compare the column with itself, so any company matches except
        ' a NULL IdEmpresaReceptora; e.g. 7 keeps only company 7. A record qualifies when either
        ' its emission time or its FechaHoraAlta falls in its own range, both ends inclusive.
        Dim cmd As New SqlCommand("SELECT OP.*, ER.Nombre AS NombreEmpresa FROM OpinionCumplimiento OP
                JOIN EmpresasReceptoras ER ON OP.IdEmpresaReceptora = ER.IdEmpresaReceptora
                WHERE OP.IdEmpresaReceptora = CASE WHEN @IdEmpresa = 0 THEN OP.IdEmpresaReceptora ELSE @IdEmpresa END 
                    AND (OP.FechaHoraEmision BETWEEN @FechaInicial AND @FechaFinal
                    OR OP.FechaHoraAlta BETWEEN @FechaAltaInicial AND @FechaAltaFinal)", conexion)
        With cmd
            .CommandType = CommandType.Text
            .Parameters.Add("@IdEmpresa", SqlDbType.Int).Value = IdEmpresa
            .Parameters.Add("@FechaInicial", SqlDbType.DateTime).Value = FechaInicial
            .Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
            .Parameters.Add("@FechaAltaInicial", SqlDbType.DateTime).Value = FechaAltaInicial
            .Parameters.Add("@FechaAltaFinal", SqlDbType.DateTime).Value = FechaAltaFinal
        End With

        Dim dt As New DataTable

        Try
            Dim da As New SqlDataAdapter(cmd)
            ' Opening here means Fill finds the connection open and leaves closing it to this
            ' code.
            conexion.Open()
            da.Fill(dt)
            conexion.Close()
        Catch ex As Exception
            conexion.Close()
            Throw ex
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Single-record lookup with no join, so NombreEmpresa is absent; an unknown id yields an empty
    ''' DataTable, not an error.
    ''' </summary>
    Public Shared Function Obtener(IdDocumento As Integer)
        Dim cmd As New SqlCommand("SELECT * FROM OpinionCumplimiento WHERE IdDocumento = @IdDocumento", conexion)
        With cmd
            .CommandType = CommandType.Text
            .Parameters.Add("@IdDocumento", SqlDbType.Int).Value = IdDocumento
        End With

        Dim dt As New DataTable

        Try
            Dim da As New SqlDataAdapter(cmd)
            conexion.Open()
            da.Fill(dt)
            conexion.Close()
        Catch ex As Exception
            conexion.Close()
            Throw ex
        End Try

        Return dt
    End Function
#End Region

End Class
