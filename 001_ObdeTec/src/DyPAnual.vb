''' <summary>
''' Reads and writes annual declaration headers (DyPAnuales) and their concept lines
''' (DetallesAnuales). AgregarAnual is the only multi-step operation. It inserts the header, then
''' reuses the same command, connection and transaction to read the existing detail rows and to
''' insert or update one detail per concept string. It commits only after every step succeeds.
''' ObtenerDetallesAnualesParaInsercion and the two detail helpers never open or close anything and
''' depend on the command their caller supplies. Every other method opens and closes the shared
''' ConexionBD.conexion itself, so the connection must be closed when any of them is entered.
''' </summary>
Public Class DyPAnual

    Public Shared Function ObtenerTodosAnuales(IdEmpresa As Integer, FechaInicio As Date, FechaFin As Date, FechaInicioPresentacion As Date, FechaFinPresentacion As Date)
        Dim q As String = "SELECT * FROM DyPAnuales WHERE IdEmpresa = CASE WHEN @IdEmpresa > 0 THEN @IdEmpresa ELSE IdEmpresa END AND (FechaHoraPresentacion BETWEEN @FechaInicioP AND @FechaFinP OR FechaHoraAlta BETWEEN @FechaInicio AND @FechaFin)"
        Dim cmd As New SqlClient.SqlCommand(q, ConexionBD.conexion)
        cmd.CommandType = CommandType.Text
        cmd.Parameters.Add("@IdEmpresa", SqlDbType.Int).Value = IdEmpresa
        cmd.Parameters.Add("@FechaInicioP", SqlDbType.DateTime).Value = FechaInicioPresentacion
        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinP", SqlDbType.DateTime).Value = FechaFinPresentacion
        cmd.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        Dim dtDyPAnuales As New DataTable()
        Try
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            ConexionBD.conexion.Open()
            da.Fill(dtDyPAnuales)
            ConexionBD.conexion.Close()
        Catch ex As Exception
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return dtDyPAnuales
    End Function
    ''' <summary>
    ''' Returns the header rows whose IdAnual matches as a DataTable, which is empty when the id
    ''' does not exist.
    ''' </summary>
    Public Shared Function ObtenerAnualPorId(idAnual As Integer)
        Dim q As String = "SELECT * FROM DyPAnuales WHERE IdAnual = @IdAnual"
        Dim cmd As New SqlClient.SqlCommand(q, ConexionBD.conexion)
        cmd.CommandType = CommandType.Text
        cmd.Parameters.Add("@IdAnual", SqlDbType.Int).Value = idAnual
        Dim dtDyPAnuales As New DataTable()
        Try
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            ConexionBD.conexion.Open()
            da.Fill(dtDyPAnuales)
            ConexionBD.conexion.Close()
        Catch ex As Exception
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return dtDyPAnuales
    End Function
    ''' <summary>
    ''' Loads the detail rows for one header with its own open and close of the connection. Inside
    ''' AgregarAnual's transaction, ObtenerDetallesAnualesParaInsercion is used instead.
    ''' </summary>
    Public Shared Function ObtenerDetallesAnuales(idAnual As Integer)
        Dim q As String = "SELECT * FROM DetallesAnuales WHERE IdAnual = @IdAnual"
        Dim cmd As New SqlClient.SqlCommand(q, ConexionBD.conexion)
        cmd.CommandType = CommandType.Text
        cmd.Parameters.Add("@IdAnual", SqlDbType.Int).Value = idAnual
        Dim dtDyPDetalles As New DataTable()
        Try
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            ConexionBD.conexion.Open()
            da.Fill(dtDyPDetalles)
            ConexionBD.conexion.Close()
        Catch ex As Exception
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return dtDyPDetalles
    End Function
    ''' <summary>
    ''' Runs the same detail query on a command the caller has already bound to an open connection
    ''' and transaction, so the read sees that transaction's own uncommitted writes. It overwrites
    ''' the command's text, type and parameters, so the next use must set them again, as both detail
    ''' helpers do. Exceptions go back to the caller, which is responsible for the rollback.
    ''' </summary>
    Public Shared Function ObtenerDetallesAnualesParaInsercion(idAnual As Integer, cmd As SqlClient.SqlCommand)
        cmd.CommandText = "SELECT * FROM DetallesAnuales WHERE IdAnual = @IdAnual"
        cmd.CommandType = CommandType.Text
        cmd.Parameters.Clear()
        cmd.Parameters.Add("@IdAnual", SqlDbType.Int).Value = idAnual
        Dim dtDyPDetalles As New DataTable()
        Try
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDyPDetalles)
        Catch ex As Exception
            Throw ex
        End Try

        Return dtDyPDetalles
    End Function
    ''' <summary>
    ''' Creates a header with AgregarDyPAnuales and writes its detail lines in one transaction. Each
    ''' listaConceptos entry is either a bare concept name or
    ''' "Concepto#ImpuestoACargo#CantidadACargo#CantidadAPagar", and the numeric parts are converted
    ''' implicitly to Decimal when passed on. On success it returns the new id as a String. On
    ''' failure it rolls back and returns the exception message instead of throwing, so callers
    ''' receive a String either way and must tell the two apart.
    ''' </summary>
    Public Shared Function AgregarAnual(RFC As String, IdEmpresa As Integer, RazonSocial As String, Ejercicio As String, TipoComplementaria As String, Periodo As String, NumeroOperacion As String, TipoDeclaracion As String, FechaHoraPresentacion As Date, VencimientoObligacion As Date, LineaCaptura As String, ImportePagar As Decimal, listaConceptos() As String, nombreArchivo As String)
        Dim cmd As New SqlClient.SqlCommand()
        Dim idInsertado As Integer
        Dim msgBack As String = ""
        ConexionBD.conexion.Open()
        Dim tran As SqlClient.SqlTransaction = ConexionBD.conexion.BeginTransaction()
        Try
            cmd.Transaction = tran
            cmd.Connection = ConexionBD.conexion
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "AgregarDyPAnuales"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@RFC", SqlDbType.NVarChar).Value = RFC
            cmd.Parameters.Add("@IdEmpresa", SqlDbType.Int).Value = IdEmpresa
            cmd.Parameters.Add("@RazonSocial", SqlDbType.NVarChar).Value = RazonSocial
            cmd.Parameters.Add("@Periodo", SqlDbType.NVarChar).Value = Periodo
            cmd.Parameters.Add("@NumeroOperacion", SqlDbType.NVarChar).Value = NumeroOperacion
            cmd.Parameters.Add("@TipoDeclaracion", SqlDbType.NVarChar).Value = TipoDeclaracion
            cmd.Parameters.Add("@LineaCaptura", SqlDbType.NVarChar).Value = LineaCaptura
            cmd.Parameters.Add("@Ejercicio", SqlDbType.NVarChar).Value = Ejercicio
            cmd.Parameters.Add("@TipoComplementaria", SqlDbType.NVarChar).Value = TipoComplementaria
            cmd.Parameters.Add("@FechaPresentacion", SqlDbType.DateTime).Value = FechaHoraPresentacion
            cmd.Parameters.Add("@VencimientoObligacion", SqlDbType.DateTime).Value = VencimientoObligacion
            cmd.Parameters.Add("@ImportePagar", SqlDbType.Decimal).Value = ImportePagar
            cmd.Parameters.Add("@NombreArchivo", SqlDbType.NVarChar).Value = nombreArchivo
            ' The first column of the procedure's result is taken as the new IdAnual and is
            ' attached to every detail line written below.
            idInsertado = cmd.ExecuteScalar()
            ' From here on the insert command is reused, and its stored procedure settings are
            ' replaced by the SELECT.
            Dim dtAnuales As DataTable = DyPAnual.ObtenerDetallesAnualesParaInsercion(idInsertado, cmd)
            ' When no detail rows exist yet, every concept is inserted. A bare name such as "ISR"
            ' splits into one field and is stored with three zero amounts, while
            ' "ISR#1200#300#900" supplies all four fields.
            If Not dtAnuales.Rows.Count > 0 Then
                For Each concepto As String In listaConceptos
                    Dim conceptoInfo = concepto.Split("#")
                    Dim cntConceptos = conceptoInfo.Count
                    If cntConceptos = 1 Then
                        DyPAnual.AgregarDetalleAnuales(conceptoInfo(0), 0, 0, 0, cmd, idInsertado, IdEmpresa)
                    Else
                        DyPAnual.AgregarDetalleAnuales(conceptoInfo(0), conceptoInfo(1), conceptoInfo(2), conceptoInfo(3), cmd, idInsertado, IdEmpresa)
                    End If
                Next
            Else
                Dim cntConcepto As Integer = 0
                For Each concepto As String In listaConceptos
                    Dim conceptoInfo = concepto.Split("#")
                    ' Concepts are matched to existing detail rows by position. With 2 existing
                    ' rows and 3 concepts, cntConcepto 0 and 1 update rows 0 and 1 by their
                    ' IdDetalleAnuales. For cntConcepto 2 the test 2 < 3 is true, so that concept
                    ' is inserted. Existing rows beyond the number of concepts are left untouched.
                    If dtAnuales.Rows.Count < cntConcepto + 1 Then
                        DyPAnual.AgregarDetalleAnuales(conceptoInfo(0), conceptoInfo(1), conceptoInfo(2), conceptoInfo(3), cmd, idInsertado, IdEmpresa)
                    Else
                        Dim idDetalleAnual = dtAnuales.Rows(cntConcepto)("IdDetalleAnuales")
                        If conceptoInfo.Count = 1 Then
                            DyPAnual.ModificarDetalleAnuales(idDetalleAnual, conceptoInfo(0), 0, 0, 0, cmd, idInsertado, IdEmpresa)
                        Else
                            DyPAnual.ModificarDetalleAnuales(idDetalleAnual, conceptoInfo(0), conceptoInfo(1), conceptoInfo(2), conceptoInfo(3), cmd, idInsertado, IdEmpresa)
                        End If
                    End If
                    cntConcepto += 1
                Next
            End If
            tran.Commit()
            ConexionBD.conexion.Close()
        Catch ex As Exception
            Try
                tran.Rollback()
            Catch
            End Try
            ' The message is also written to the console and then returned in place of the id, so
            ' the exception does not propagate.
            msgBack = ex.Message
            Console.WriteLine(ex.Message)
            ConexionBD.conexion.Close()
            Return msgBack
        End Try
        Return idInsertado.ToString
    End Function
    ''' <summary>
    ''' Inserts one detail line through AgregarDetalleDyPAnuales using the caller's command, which
    ''' must already carry the open connection and transaction. It replaces the command's text, type
    ''' and parameters. It returns 1 whenever the call completes; a procedure error surfaces as an
    ''' exception instead.
    ''' </summary>
    Public Shared Function AgregarDetalleAnuales(Concepto As String, ImpuestoACargo As Decimal, CantidadACargo As Decimal, CantidadAPagar As Decimal, cmd As SqlClient.SqlCommand, idAnual As Integer, idEmpresa As Integer)
        cmd.CommandText = "AgregarDetalleDyPAnuales"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Clear()
        cmd.Parameters.Add("@IdAnual", SqlDbType.NVarChar).Value = idAnual
        cmd.Parameters.Add("@Concepto", SqlDbType.NVarChar).Value = Concepto
        cmd.Parameters.Add("@IdEmpresa", SqlDbType.Int).Value = idEmpresa
        cmd.Parameters.Add("@ImpuestoACargo", SqlDbType.Decimal).Value = ImpuestoACargo
        cmd.Parameters.Add("@CantidadACargo", SqlDbType.Decimal).Value = CantidadACargo
        cmd.Parameters.Add("@CantidadAPagar", SqlDbType.Decimal).Value = CantidadAPagar
        cmd.ExecuteNonQuery()
        Return 1
    End Function
    ''' <summary>
    ''' Follows the same pattern as AgregarDetalleAnuales, but calls ModificarDetalleAnuales for the
    ''' row identified by idDetalle and also sends idAnual and idEmpresa.
    ''' </summary>
    Public Shared Function ModificarDetalleAnuales(idDetalle As Integer, Concepto As String, ImpuestoACargo As Decimal, CantidadACargo As Decimal, CantidadAPagar As Decimal, cmd As SqlClient.SqlCommand, idAnual As Integer, idEmpresa As Integer)
        cmd.CommandText = "ModificarDetalleAnuales"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Clear()
        cmd.Parameters.Add("@IdDetalle", SqlDbType.Int).Value = idDetalle
        cmd.Parameters.Add("@IdAnual", SqlDbType.NVarChar).Value = idAnual
        cmd.Parameters.Add("@Concepto", SqlDbType.NVarChar).Value = Concepto
        cmd.Parameters.Add("@IdEmpresa", SqlDbType.Int).Value = idEmpresa
        cmd.Parameters.Add("@ImpuestoACargo", SqlDbType.Decimal).Value = ImpuestoACargo
        cmd.Parameters.Add("@CantidadACargo", SqlDbType.Decimal).Value = CantidadACargo
        cmd.Parameters.Add("@CantidadAPagar", SqlDbType.Decimal).Value = CantidadAPagar
        cmd.ExecuteNonQuery()
        Return 1
    End Function

    ''' <summary>
    ''' Updates the header fields through ModificarDyPAnuales without a transaction and without
    ''' touching detail lines. IdEmpresa and the file name are not sent. It returns 1 on success; on
    ''' failure it closes the connection and rethrows.
    ''' </summary>
    Public Shared Function ModificarAnual(idAnual As Integer, RFC As String, RazonSocial As String, Ejercicio As String, TipoComplementaria As String, Periodo As String, NumeroOperacion As String, TipoDeclaracion As String, FechaHoraPresentacion As Date, VencimientoObligacion As Date, LineaCaptura As String, ImportePagar As Decimal)
        Dim cmd As New SqlClient.SqlCommand()
        ConexionBD.conexion.Open()
        Try
            cmd.Connection = ConexionBD.conexion
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "ModificarDyPAnuales"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@IdAnual", SqlDbType.Int).Value = idAnual
            cmd.Parameters.Add("@RFC", SqlDbType.NVarChar).Value = RFC
            cmd.Parameters.Add("@RazonSocial", SqlDbType.NVarChar).Value = RazonSocial
            cmd.Parameters.Add("@Periodo", SqlDbType.NVarChar).Value = Periodo
            cmd.Parameters.Add("@NumeroOperacion", SqlDbType.NVarChar).Value = NumeroOperacion
            cmd.Parameters.Add("@TipoDeclaracion", SqlDbType.NVarChar).Value = TipoDeclaracion
            cmd.Parameters.Add("@LineaCaptura", SqlDbType.NVarChar).Value = LineaCaptura
            cmd.Parameters.Add("@Ejercicio", SqlDbType.NVarChar).Value = Ejercicio
            cmd.Parameters.Add("@TipoComplementaria", SqlDbType.NVarChar).Value = TipoComplementaria
            cmd.Parameters.Add("@FechaPresentacion", SqlDbType.DateTime).Value = FechaHoraPresentacion
            cmd.Parameters.Add("@VencimientoObligacion", SqlDbType.DateTime).Value = VencimientoObligacion
            cmd.Parameters.Add("@ImportePagar", SqlDbType.Decimal).Value = ImportePagar
            cmd.ExecuteNonQuery()
            ConexionBD.conexion.Close()
        Catch ex As Exception
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Runs the EliminarAnual procedure for one header. The command is bound to the shared
    ''' connection before that connection is opened, which works because only execution needs it
    ''' open. Any effect on detail rows depends on the procedure.
    ''' </summary>
    Public Shared Function EliminarAnual(idAnual As Integer)
        Dim cmd As New SqlClient.SqlCommand("EliminarAnual", ConexionBD.conexion)
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@IdAnual", SqlDbType.Int).Value = idAnual
        Try
            ConexionBD.conexion.Open()
            cmd.ExecuteNonQuery()
            ConexionBD.conexion.Close()
        Catch ex As Exception
            ConexionBD.conexion.Close()
            Throw ex
        End Try
        Return 1
    End Function

End Class
