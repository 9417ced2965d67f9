''' <summary>
''' Reads and writes fiscal-status certificate rows in SQL Server: three methods call stored
''' procedures inside a transaction, and two run plain SELECT statements into a DataTable. Every
''' method uses the one shared ConexionBD.conexion. Each opens it at the start and closes it on both
''' success and failure, so calls must not overlap, and the connection must be closed whenever one
''' of them starts. The add and modify paths derive the person type from the length of the trimmed
''' RFC, null the name fields that do not apply to that type, and turn empty optional strings into
''' database NULLs. On failure the write methods roll back, close and rethrow.
''' </summary>
Public NotInheritable Class ConstanciaFiscalSAT
    ''' <summary>
    ''' Private, so the class is never instantiated and every member is reached through the class
    ''' name as a Shared call.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Inserts a record through the AgregarConstanciaFiscal procedure and returns the integer taken
    ''' from the first column of the first row the procedure yields. The RFC check runs before the
    ''' connection is opened, so a malformed RFC throws without touching the database.
    ''' </summary>
    Public Shared Function AgregarConstanciaFiscal(ByVal LugarFechaEmision As String,
                                                  ByVal RFC As String,
                                                  Optional ByVal CURP As String = "",
                                                  Optional ByVal Nombres As String = "",
                                                  Optional ByVal PrimerApellido As String = "",
                                                  Optional ByVal SegundoApellido As String = "",
                                                  Optional ByVal RazonSocial As String = "",
                                                  Optional ByVal RegimenCapital As String = "",
                                                  Optional ByVal NombreComercial As String = "",
                                                  Optional ByVal FechaInicioOperaciones As String = "",
                                                  Optional ByVal EstatusPadron As String = "",
                                                  Optional ByVal FechaUltimoCambioEstado As String = "",
                                                  Optional ByVal CodigoPostal As String = "",
                                                  Optional ByVal TipoVialidad As String = "",
                                                  Optional ByVal NombreVialidad As String = "",
                                                  Optional ByVal NumeroExterior As String = "",
                                                  Optional ByVal NumeroInterior As String = "",
                                                  Optional ByVal NombreColonia As String = "",
                                                  Optional ByVal NombreLocalidad As String = "",
                                                  Optional ByVal MunicipioDemarcacion As String = "",
                                                  Optional ByVal EntidadFederativa As String = "",
                                                  Optional ByVal EntreCalle As String = "",
                                                  Optional ByVal YCalle As String = "",
                                                  Optional ByVal ActividadesEconomicas As String = "",
                                                  Optional ByVal RegimenesFiscales As String = "",
                                                  Optional ByVal IdEmpresa As Integer = 0,
                                                  Optional ByVal IdUsuarioAlta As Integer = 0)
        Dim resultado As Integer = 0
        Dim TipoPersona As String = ""

        ' Trimming before measuring keeps surrounding spaces from changing the outcome: a
        ' 12-character RFC typed with a trailing space trims to 12 and becomes MORAL instead of
        ' failing. A Nothing RFC throws NullReferenceException here, also before any connection
        ' work.
        Dim RFCAux As String = RFC.Trim()

        ' 13 characters means FISICA and 12 means MORAL. Every other length, including an empty or
        ' all-space RFC (length 0 after Trim), throws, and no cleanup is needed because nothing is
        ' open yet.
        If (RFCAux.Length = 13) Then
            TipoPersona = "FISICA"
        ElseIf (RFCAux.Length = 12) Then
            TipoPersona = "MORAL"
        Else
            Throw New Exception("El formato del RFC no es válido. Debe tener 12 o 13 caracteres.")
        End If

        ' Open must come before BeginTransaction. SqlConnection.Open throws
        ' InvalidOperationException if the shared connection is already open, so an earlier caller
        ' that left it open makes this call fail here, outside the Try.
        ConexionBD.conexion.Open()
        Dim transa As SqlClient.SqlTransaction = ConexionBD.conexion.BeginTransaction()

        Try
            Dim _comando As New SqlClient.SqlCommand
            ' SqlClient requires a command on a connection with a pending local transaction to
            ' carry that transaction; without this assignment ExecuteScalar would throw instead of
            ' running.
            _comando.Transaction = transa
            _comando.Connection = ConexionBD.conexion
            _comando.CommandType = CommandType.StoredProcedure
            _comando.CommandText = "AgregarConstanciaFiscal"

            ' Limpiar la colección de parámetros antes de agregarlos
            _comando.Parameters.Clear()

            _comando.Parameters.Add("@LugarFechaEmision", SqlDbType.NVarChar).Value = LugarFechaEmision
            _comando.Parameters.Add("@RFC", SqlDbType.NVarChar).Value = RFCAux
            ' Only the add path sends the derived type to the procedure; the modify path keeps it
            ' local.
            _comando.Parameters.Add("@TipoPersona", SqlDbType.NVarChar).Value = TipoPersona

            ' Physical-person branch: the four personal fields map Nothing or "" to NULL, and the
            ' two company fields are forced to NULL whatever the caller passed. For example, a
            ' RazonSocial supplied with a 13-character RFC is discarded.
            If (TipoPersona = "FISICA") Then
                _comando.Parameters.Add("@CURP", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(CURP), DBNull.Value, CURP)
                _comando.Parameters.Add("@Nombres", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(Nombres), DBNull.Value, Nombres)
                _comando.Parameters.Add("@PrimerApellido", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(PrimerApellido), DBNull.Value, PrimerApellido)
                _comando.Parameters.Add("@SegundoApellido", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(SegundoApellido), DBNull.Value, SegundoApellido)
                _comando.Parameters.Add("@RazonSocial", SqlDbType.NVarChar).Value = DBNull.Value
                _comando.Parameters.Add("@RegimenCapital", SqlDbType.NVarChar).Value = DBNull.Value
            Else
                ' Mirror of the branch above for a 12-character RFC: personal fields are forced to
                ' NULL and only the company fields carry caller data.
                _comando.Parameters.Add("@CURP", SqlDbType.NVarChar).Value = DBNull.Value
                _comando.Parameters.Add("@Nombres", SqlDbType.NVarChar).Value = DBNull.Value
                _comando.Parameters.Add("@PrimerApellido", SqlDbType.NVarChar).Value = DBNull.Value
                _comando.Parameters.Add("@SegundoApellido", SqlDbType.NVarChar).Value = DBNull.Value
                _comando.Parameters.Add("@RazonSocial", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(RazonSocial), DBNull.Value, RazonSocial)
                _comando.Parameters.Add("@RegimenCapital", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(RegimenCapital), DBNull.Value, RegimenCapital)
            End If

            ' String.IsNullOrEmpty treats Nothing and "" alike, so both reach the procedure as
            ' DBNull. A whitespace-only value such as "  " is not empty and is sent unchanged,
            ' because only the RFC is trimmed.
            _comando.Parameters.Add("@NombreComercial", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NombreComercial), DBNull.Value, NombreComercial)
            _comando.Parameters.Add("@FechaInicioOperaciones", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(FechaInicioOperaciones), DBNull.Value, FechaInicioOperaciones)
            _comando.Parameters.Add("@EstatusPadron", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(EstatusPadron), DBNull.Value, EstatusPadron)
            _comando.Parameters.Add("@FechaUltimoCambioEstado", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(FechaUltimoCambioEstado), DBNull.Value, FechaUltimoCambioEstado)
            _comando.Parameters.Add("@CodigoPostal", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(CodigoPostal), DBNull.Value, CodigoPostal)
            _comando.Parameters.Add("@TipoVialidad", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(TipoVialidad), DBNull.Value, TipoVialidad)
            _comando.Parameters.Add("@NombreVialidad", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NombreVialidad), DBNull.Value, NombreVialidad)
            _comando.Parameters.Add("@NumeroExterior", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NumeroExterior), DBNull.Value, NumeroExterior)
            _comando.Parameters.Add("@NumeroInterior", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NumeroInterior), DBNull.Value, NumeroInterior)
            _comando.Parameters.Add("@NombreColonia", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NombreColonia), DBNull.Value, NombreColonia)
            _comando.Parameters.Add("@NombreLocalidad", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NombreLocalidad), DBNull.Value, NombreLocalidad)
            _comando.Parameters.Add("@MunicipioDemarcacion", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(MunicipioDemarcacion), DBNull.Value, MunicipioDemarcacion)
            _comando.Parameters.Add("@EntidadFederativa", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(EntidadFederativa), DBNull.Value, EntidadFederativa)
            _comando.Parameters.Add("@EntreCalle", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(EntreCalle), DBNull.Value, EntreCalle)
            _comando.Parameters.Add("@YCalle", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(YCalle), DBNull.Value, YCalle)

            ' These two are sent without the NULL mapping, so their default "" arrives as an empty
            ' string rather than NULL.
            _comando.Parameters.Add("@ActividadesEconomicas", SqlDbType.NVarChar).Value = ActividadesEconomicas
            _comando.Parameters.Add("@RegimenesFiscales", SqlDbType.NVarChar).Value = RegimenesFiscales

            ' Unlike the optional strings, an omitted id is sent as 0, not NULL.
            _comando.Parameters.Add("@IdEmpresa", SqlDbType.Int).Value = IdEmpresa
            _comando.Parameters.Add("@IdUsuarioAlta", SqlDbType.Int).Value = IdUsuarioAlta

            ' ExecuteScalar yields the first column of the first row. Convert.ToInt32 turns
            ' Nothing (no rows) into 0, converts numeric types (a decimal 42 becomes 42), and
            ' throws InvalidCastException on DBNull, which then goes through the rollback path.
            resultado = Convert.ToInt32(_comando.ExecuteScalar())

            ' Close runs only after Commit succeeds; if Commit itself throws, control moves to the
            ' Catch, which still attempts the rollback and closes.
            transa.Commit()
            ConexionBD.conexion.Close()
        Catch ex As Exception
            ' Rollback sits in its own Try so that an error from it (for example when the
            ' connection has already broken) is swallowed. That way the original exception is the
            ' one rethrown and the connection close below still runs.
            Try
                transa.Rollback()
            Catch
            End Try
            ' Closing on failure leaves the shared connection closed, so the next call's Open does
            ' not throw.
            ConexionBD.conexion.Close()
            Throw ex
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Updates an existing record through the ModificarConstanciaFiscal procedure, with the same
    ''' NULL mapping and person-type branching as the add path. It differs in sending IdConstancia
    ''' and IdUsuarioCambio, sending neither IdEmpresa nor the person type, and returning the
    ''' ExecuteNonQuery count.
    ''' </summary>
    Public Shared Function ModificarConstanciaFiscal(ByVal IdConstancia As Integer,
                                                   ByVal LugarFechaEmision As String,
                                                   ByVal RFC As String,
                                                   Optional ByVal CURP As String = "",
                                                   Optional ByVal Nombres As String = "",
                                                   Optional ByVal PrimerApellido As String = "",
                                                   Optional ByVal SegundoApellido As String = "",
                                                   Optional ByVal RazonSocial As String = "",
                                                   Optional ByVal RegimenCapital As String = "",
                                                   Optional ByVal NombreComercial As String = "",
                                                   Optional ByVal FechaInicioOperaciones As String = "",
                                                   Optional ByVal EstatusPadron As String = "",
                                                   Optional ByVal FechaUltimoCambioEstado As String = "",
                                                   Optional ByVal CodigoPostal As String = "",
                                                   Optional ByVal TipoVialidad As String = "",
                                                   Optional ByVal NombreVialidad As String = "",
                                                   Optional ByVal NumeroExterior As String = "",
                                                   Optional ByVal NumeroInterior As String = "",
                                                   Optional ByVal NombreColonia As String = "",
                                                   Optional ByVal NombreLocalidad As String = "",
                                                   Optional ByVal MunicipioDemarcacion As String = "",
                                                   Optional ByVal EntidadFederativa As String = "",
                                                   Optional ByVal EntreCalle As String = "",
                                                   Optional ByVal YCalle As String = "",
                                                   Optional ByVal ActividadesEconomicas As String = "",
                                                   Optional ByVal RegimenesFiscales As String = "",
                                                   Optional ByVal IdUsuarioCambio As Integer = 0)
        Dim resultado As Integer = 0

        Dim _RFC As String = RFC.Trim()
        ' As in the add path, a trimmed RFC of 13 characters is FISICA and one of 12 is MORAL;
        ' any other length throws before the connection is opened. TipoPersona is not sent to the
        ' procedure, so it only decides which name fields are nulled.
        If (_RFC.Length <> 12 AndAlso _RFC.Length <> 13) Then
            Throw New Exception("El formato del RFC no es válido. Debe tener 12 o 13 caracteres.")
        End If
        ' The check above guarantees a length of 12 or 13, so a two-way choice covers every case
        ' that reaches here.
        Dim _tipo_persona As String = If(_RFC.Length = 13, "FISICA", "MORAL")

        ConexionBD.conexion.Open()
        Dim transa As SqlClient.SqlTransaction = ConexionBD.conexion.BeginTransaction()

        Try
            Dim _comando As New SqlClient.SqlCommand
            _comando.Transaction = transa
            _comando.Connection = ConexionBD.conexion
            _comando.CommandType = CommandType.StoredProcedure
            _comando.CommandText = "ModificarConstanciaFiscal"

            ' Limpiar la colección de parámetros antes de agregarlos
            _comando.Parameters.Clear()

            _comando.Parameters.Add("@IdConstancia", SqlDbType.Int).Value = IdConstancia
            _comando.Parameters.Add("@LugarFechaEmision", SqlDbType.NVarChar).Value = LugarFechaEmision
            _comando.Parameters.Add("@RFC", SqlDbType.NVarChar).Value = _RFC

            ' Same field nulling as the add path: the personal fields survive only for FISICA, and
            ' RazonSocial and RegimenCapital survive only for MORAL.
            If (_tipo_persona = "FISICA") Then
                _comando.Parameters.Add("@CURP", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(CURP), DBNull.Value, CURP)
                _comando.Parameters.Add("@Nombres", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(Nombres), DBNull.Value, Nombres)
                _comando.Parameters.Add("@PrimerApellido", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(PrimerApellido), DBNull.Value, PrimerApellido)
                _comando.Parameters.Add("@SegundoApellido", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(SegundoApellido), DBNull.Value, SegundoApellido)
                _comando.Parameters.Add("@RazonSocial", SqlDbType.NVarChar).Value = DBNull.Value
                _comando.Parameters.Add("@RegimenCapital", SqlDbType.NVarChar).Value = DBNull.Value
            Else
                _comando.Parameters.Add("@CURP", SqlDbType.NVarChar).Value = DBNull.Value
                _comando.Parameters.Add("@Nombres", SqlDbType.NVarChar).Value = DBNull.Value
                _comando.Parameters.Add("@PrimerApellido", SqlDbType.NVarChar).Value = DBNull.Value
                _comando.Parameters.Add("@SegundoApellido", SqlDbType.NVarChar).Value = DBNull.Value
                _comando.Parameters.Add("@RazonSocial", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(RazonSocial), DBNull.Value, RazonSocial)
                _comando.Parameters.Add("@RegimenCapital", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(RegimenCapital), DBNull.Value, RegimenCapital)
            End If

            _comando.Parameters.Add("@NombreComercial", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NombreComercial), DBNull.Value, NombreComercial)
            _comando.Parameters.Add("@FechaInicioOperaciones", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(FechaInicioOperaciones), DBNull.Value, FechaInicioOperaciones)
            _comando.Parameters.Add("@EstatusPadron", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(EstatusPadron), DBNull.Value, EstatusPadron)
            _comando.Parameters.Add("@FechaUltimoCambioEstado", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(FechaUltimoCambioEstado), DBNull.Value, FechaUltimoCambioEstado)
            _comando.Parameters.Add("@CodigoPostal", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(CodigoPostal), DBNull.Value, CodigoPostal)
            _comando.Parameters.Add("@TipoVialidad", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(TipoVialidad), DBNull.Value, TipoVialidad)
            _comando.Parameters.Add("@NombreVialidad", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NombreVialidad), DBNull.Value, NombreVialidad)
            _comando.Parameters.Add("@NumeroExterior", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NumeroExterior), DBNull.Value, NumeroExterior)
            _comando.Parameters.Add("@NumeroInterior", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NumeroInterior), DBNull.Value, NumeroInterior)
            _comando.Parameters.Add("@NombreColonia", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NombreColonia), DBNull.Value, NombreColonia)
            _comando.Parameters.Add("@NombreLocalidad", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(NombreLocalidad), DBNull.Value, NombreLocalidad)
            _comando.Parameters.Add("@MunicipioDemarcacion", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(MunicipioDemarcacion), DBNull.Value, MunicipioDemarcacion)
            _comando.Parameters.Add("@EntidadFederativa", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(EntidadFederativa), DBNull.Value, EntidadFederativa)
            _comando.Parameters.Add("@EntreCalle", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(EntreCalle), DBNull.Value, EntreCalle)
            _comando.Parameters.Add("@YCalle", SqlDbType.NVarChar).Value = If(String.IsNullOrEmpty(YCalle), DBNull.Value, YCalle)

            ' Passed as-is, so an omitted argument reaches the procedure as an empty string, not
            ' NULL.
            _comando.Parameters.Add("@ActividadesEconomicas", SqlDbType.NVarChar).Value = ActividadesEconomicas
            _comando.Parameters.Add("@RegimenesFiscales", SqlDbType.NVarChar).Value = RegimenesFiscales

            _comando.Parameters.Add("@IdUsuarioCambio", SqlDbType.Int).Value = IdUsuarioCambio

            ' ExecuteNonQuery returns the rows affected by the procedure's statements, or -1 when
            ' the procedure suppresses row counts with SET NOCOUNT ON. Callers therefore cannot
            ' read 0 and -1 the same way.
            resultado = _comando.ExecuteNonQuery()

            transa.Commit()
            ConexionBD.conexion.Close()
        Catch ex As Exception
            Try
                transa.Rollback()
            Catch
            End Try
            ConexionBD.conexion.Close()
            Throw ex
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Declared without an As clause, so the Integer from ExecuteNonQuery comes back boxed as
    ''' Object. Because the command type is StoredProcedure, the parameters bind by name, and the
    ''' order of the two Add calls does not have to match the signature.
    ''' </summary>
    Public Shared Function BajaConstanciaFiscal(ByVal IdUsuarioCambio As Integer, ByVal IdConstancia As Integer)
        Dim resultado As Integer = 0

        ' Same open-then-begin order as the other write methods, with the same requirement that
        ' the shared connection be closed on entry.
        ConexionBD.conexion.Open()
        Dim transa As SqlClient.SqlTransaction = ConexionBD.conexion.BeginTransaction()

        Try
            Dim _comando As New SqlClient.SqlCommand
            _comando.Transaction = transa
            _comando.Connection = ConexionBD.conexion
            _comando.CommandType = CommandType.StoredProcedure
            _comando.CommandText = "BajaConstanciaFiscal"

            ' Limpiar la colección de parámetros antes de agregarlos
            _comando.Parameters.Clear()

            _comando.Parameters.Add("@IdConstancia", SqlDbType.Int).Value = IdConstancia
            _comando.Parameters.Add("@IdUsuarioCambio", SqlDbType.Int).Value = IdUsuarioCambio
            resultado = _comando.ExecuteNonQuery()

            transa.Commit()
            ConexionBD.conexion.Close()
        Catch ex As Exception
            ' The rollback failure is swallowed so the original exception is rethrown after the
            ' connection is closed.
            Try
                transa.Rollback()
            Catch
            End Try
            ConexionBD.conexion.Close()
            Throw ex
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Returns all rows for one company whose creation timestamp falls in the range. With IdEmpresa
    ''' at 0 or below, the CASE yields the column itself, so every company matches; rows whose
    ''' IdEmpresa is NULL do not satisfy that comparison and are left out.
    ''' </summary>
    Public Shared Function Obtener(ByVal IdEmpresa As Integer, FechaInicio As Date, FechaFin As Date)
        ' BETWEEN includes both ends. A FechaFin at midnight of a day therefore excludes rows
        ' stamped later that same day, and a FechaInicio after FechaFin returns no rows.
        Dim _comando As New SqlClient.SqlCommand("SELECT * FROM ConstanciaFiscalSAT WHERE IdEmpresa = CASE WHEN @IdEmpresa > 0 THEN @IdEmpresa ELSE IdEmpresa END AND (FechaHoraAlta BETWEEN @FechaInicio AND @FechaFin)", ConexionBD.conexion)

        _comando.CommandType = CommandType.Text
        _comando.Parameters.Add("@IdEmpresa", SqlDbType.Int).Value = IdEmpresa
        _comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        _comando.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin

        ' Created before the Try, so a failed Fill never hands back a partial table; the exception
        ' is rethrown instead.
        Dim resultado As New DataTable

        Try
            Dim adaptador As New SqlClient.SqlDataAdapter(_comando)

            ' Fill opens and closes a closed connection on its own, but leaves an already-open one
            ' open. Because the connection is opened explicitly here, the Close below is what
            ' releases it.
            ConexionBD.conexion.Open()

            adaptador.Fill(resultado)

            ConexionBD.conexion.Close()
        Catch ex As Exception
            ' Closed on failure too, so a later call's Open does not throw on an already-open
            ' connection.
            ConexionBD.conexion.Close()
            Throw ex
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Looks up one record by id and returns a DataTable in every successful case: one row when the
    ''' id exists and an empty table when it does not, never Nothing.
    ''' </summary>
    Public Shared Function ObtenerPorIdConstancia(ByVal IdConstancia As Integer)
        Dim _comando As New SqlClient.SqlCommand("SELECT * FROM ConstanciaFiscalSAT WHERE IdConstancia = @IdConstancia", ConexionBD.conexion)

        _comando.CommandType = CommandType.Text
        _comando.Parameters.Add("@IdConstancia", SqlDbType.Int).Value = IdConstancia

        Dim resultado As New DataTable

        Try
            Dim adaptador As New SqlClient.SqlDataAdapter(_comando)

            ' Same explicit open as in Obtener, which makes Fill keep the connection open until
            ' the Close below.
            ConexionBD.conexion.Open()

            adaptador.Fill(resultado)

            ConexionBD.conexion.Close()
        Catch ex As Exception
            ' Closed before rethrowing, so the shared connection is left closed for the next
            ' caller.
            ConexionBD.conexion.Close()
            Throw ex
        End Try

        Return resultado
    End Function
End Class
