Imports System.Configuration
Imports System.Data.SqlClient
Imports ObdeTec

''' <summary>
''' ObdeTec's data classes against the SQL Server stand-in (tests/run starts it). Each test makes its
''' own company, so the searches by company see only that test's rows.
''' </summary>
Public Class DatosTests
    ''' <summary>
    ''' Notice date-time written into every record. Its Date part (2 March, 00:00) and the next day
    ''' bracket 10:30, so a search over that one-day range must return the row.
    ''' </summary>
    Private Shared ReadOnly Aviso As New Date(2026, 3, 2, 10, 30, 0)
    ''' <summary>
    ''' Used for both ends of whichever date pair a search should not narrow. The tests still expect
    ''' their row back, so a Nunca–Nunca pair does not filter that row out.
    ''' </summary>
    Private Shared ReadOnly Nunca As New Date(2000, 1, 1)

    ''' <summary>A plain parameterised query (@p0, @p1…) on its own connection.</summary>
    Private Shared Function Escalar(sql As String, ParamArray valores() As Object) As Object
        ' Runs on its own connection, built from the BaseDatos app setting, so these helper
        ' queries never open or close ObdeTec's shared ConexionBD.conexion, whose state some tests
        ' check.
        Using cn As New SqlConnection(ConfigurationManager.AppSettings("BaseDatos")), cmd As New SqlCommand(sql, cn)
            For i = 0 To valores.Length - 1
                ' Names follow the array index: the first value binds to @p0 and the second to
                ' @p1. AddWithValue infers each parameter's SQL type from the value's .NET type.
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            cn.Open()
            ' ExecuteScalar returns the first column of the first row produced. After an INSERT
            ' batch, that is the value of the trailing SELECT.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>No ObdeTec call adds a company, so the joins' EmpresasReceptoras row is made here.</summary>
    Private Shared Function Empresa() As Integer
        ' SCOPE_IDENTITY gives the identity made by this batch's own INSERT and comes back as a
        ' decimal, hence the CInt. Every call adds a new company row.
        Return CInt(Escalar("INSERT INTO EmpresasReceptoras (Nombre) VALUES (@p0); SELECT SCOPE_IDENTITY()", "Empresa de prueba"))
    End Function

    ''' <summary>
    ''' Checks a search by company: exactly one row, the given column equal to valor, and the
    ''' company name Empresa inserts, which shows the row came back joined to its company.
    ''' </summary>
    Private Shared Sub UnaFilaConEmpresa(tabla As DataTable, columna As String, valor As Object)
        Assert.Equal(1, tabla.Rows.Count)
        ' Assert.Equal on two Objects compares with Equals, so valor must have the column's .NET
        ' type: a Date for FechaHoraAviso, a String for Folio.
        Assert.Equal(valor, tabla.Rows(0)(columna))
        Assert.Equal("Empresa de prueba", tabla.Rows(0)("NombreEmpresa"))
    End Sub

    <Fact>
    Public Sub BuzonSAT_AgregaLeeModificaYDaDeBaja()
        Dim emp = Empresa()
        ' Agregar returns the new row's id. Obtener then has two forms: by that id, and by company
        ' with two date pairs, where the first pair here brackets Aviso.
        Dim id As Integer = BuzonSAT.Agregar(1, "AAA010101AA1", "F-1", "SAT", "Requerimiento", Aviso, "Notificación", emp, "buzon_sat_1.txt")
        Assert.Equal("Requerimiento", BuzonSAT.Obtener(id).Rows(0)("ActoAdministrativo"))
        UnaFilaConEmpresa(BuzonSAT.Obtener(emp, Aviso.Date, Aviso.Date.AddDays(1), Nunca, Nunca), "FechaHoraAviso", Aviso)
        BuzonSAT.Modificar(2, id, "AAA010101AA1", "F-1", "SAT", "Atendido", Aviso, "Notificación", emp, "buzon_sat_1.txt")
        Assert.Equal("Atendido", BuzonSAT.Obtener(id).Rows(0)("ActoAdministrativo"))
        BuzonSAT.Baja(3, id)
        ' Baja keeps the row: it is still read by id, only with Activo False.
        Assert.Equal(False, BuzonSAT.Obtener(id).Rows(0)("Activo"))
    End Sub

    <Fact>
    Public Sub BuzonIMSS_AgregaLeeModificaYDaDeBaja()
        Dim emp = Empresa()
        Dim id As Integer = BuzonIMSS.Agregar(1, "AAA010101AA1", "I-1", "IMSS", "Invitación", Aviso, "Aviso", emp, "buzon_imss_1.txt")
        Assert.Equal("Invitación", BuzonIMSS.Obtener(id).Rows(0)("ActoAdministrativo"))
        ' Unlike the SAT search, the first pair is Nunca and the second brackets today, the day
        ' the row is written, and the row is still found.
        UnaFilaConEmpresa(BuzonIMSS.Obtener(emp, Nunca, Nunca, Date.Today, Date.Today.AddDays(1)), "Folio", "I-1")
        BuzonIMSS.Modificar(2, id, "AAA010101AA1", "I-2", "IMSS", "Invitación", Aviso, "Aviso", emp, "buzon_imss_1.txt")
        Assert.Equal("I-2", BuzonIMSS.Obtener(id).Rows(0)("Folio"))
        BuzonIMSS.Baja(3, id)
        Assert.Equal(False, BuzonIMSS.Obtener(id).Rows(0)("Activo"))
    End Sub

    <Fact>
    Public Sub DIOT_AgregaLeeModificaYDaDeBaja()
        Dim emp = Empresa()
        Dim id As Integer = DIOT.Agregar(1, "AAA010101AA1", "Empresa SA", "Normal", "Mensual", "2026", "Enero", Aviso, "123", "", emp, "DIOT_1.pdf")
        Assert.Equal("Enero", DIOT.Obtener(id).Rows(0)("PeriodoDeclaracion"))
        UnaFilaConEmpresa(DIOT.Obtener(emp, Aviso.Date, Aviso.Date.AddDays(1), Nunca, Nunca), "NumeroOperacion", "123")
        ' Modificar takes every field again, so unchanged values are passed as before and only the
        ' type, operation number and the empty text differ.
        DIOT.Modificar(2, id, "AAA010101AA1", "Empresa SA", "Complementaria", "Mensual", "2026", "Enero", Aviso, "124", "Modificación", emp, "DIOT_1.pdf")
        Assert.Equal("124", DIOT.Obtener(id).Rows(0)("NumeroOperacion"))
        DIOT.Baja(3, id)
        Assert.Equal(False, DIOT.Obtener(id).Rows(0)("Activo"))
    End Sub

    <Fact>
    Public Sub OpinionCumplimiento_AgregaLeeModificaYDaDeBaja()
        Dim emp = Empresa()
        Dim id As Integer = OpinionCumplimiento.Agregar(1, "AAA010101AA1", "Empresa SA", "Positivo", Aviso, "Al corriente", "Presentada", "OP-1", emp, "OP_1.pdf")
        Assert.Equal("Positivo", OpinionCumplimiento.Obtener(id).Rows(0)("Sentido"))
        UnaFilaConEmpresa(OpinionCumplimiento.Obtener(emp, Aviso.Date, Aviso.Date.AddDays(1), Nunca, Nunca), "Folio", "OP-1")
        ' Only Sentido and the text after the date change; the rest repeats what Agregar stored.
        OpinionCumplimiento.Modificar(2, id, "AAA010101AA1", "Empresa SA", "Negativo", Aviso, "Con adeudos", "Presentada", "OP-1", emp, "OP_1.pdf")
        Assert.Equal("Negativo", OpinionCumplimiento.Obtener(id).Rows(0)("Sentido"))
        OpinionCumplimiento.Baja(3, id)
        Assert.Equal(False, OpinionCumplimiento.Obtener(id).Rows(0)("Activo"))
    End Sub

    <Fact>
    Public Sub ConstanciaFiscal_AgregaFisicaLeeModificaYDaDeBaja()
        Dim emp = Empresa()
        ' A 13-character RFC is a FISICA: the RazonSocial passed along is stored as NULL.
        Dim id As Integer = ConstanciaFiscalSAT.AgregarConstanciaFiscal("CDMX, 2 de marzo de 2026", " PEGJ800101AB1 ", CURP:="PEGJ800101HDFRRN01", Nombres:="Juan", RazonSocial:="Ignorada", ActividadesEconomicas:="Comercio", IdEmpresa:=emp, IdUsuarioAlta:=1)
        ' The RFC was passed as " PEGJ800101AB1 " (15 characters) and is read back trimmed to 13.
        ' Trimming therefore happens before the length decides FISICA, or the call would be
        ' refused.
        Dim fila As DataRow = ConstanciaFiscalSAT.ObtenerPorIdConstancia(id).Rows(0)
        Assert.Equal({"PEGJ800101AB1", "FISICA", "Juan"}, {fila("RFC"), fila("TipoPersona"), fila("Nombres")})
        Assert.Equal(DBNull.Value, fila("RazonSocial"))
        ' This three-argument search brackets today, the day of the insert, not the emission text
        ' passed in.
        Assert.Equal(1, ConstanciaFiscalSAT.Obtener(emp, Date.Today, Date.Today.AddDays(1)).Rows.Count)
        ' Returns the number of rows changed. Only the named arguments are given here.
        Assert.Equal(1, ConstanciaFiscalSAT.ModificarConstanciaFiscal(id, "CDMX", "PEGJ800101AB1", Nombres:="Juan Carlos", IdUsuarioCambio:=2))
        Assert.Equal("Juan Carlos", ConstanciaFiscalSAT.ObtenerPorIdConstancia(id).Rows(0)("Nombres"))
        ' Returns 1 and, as with the Baja methods, keeps the row with Activo False.
        Assert.Equal(1, ConstanciaFiscalSAT.BajaConstanciaFiscal(3, id))
        Assert.Equal(False, ConstanciaFiscalSAT.ObtenerPorIdConstancia(id).Rows(0)("Activo"))
    End Sub

    <Fact>
    Public Sub ConstanciaFiscal_RFCDe12EsMoralYDe11SeRechazaSinEscribir()
        Dim emp = Empresa()
        ' The mirror of the FISICA case: a 12-character RFC gives MORAL, keeps RazonSocial, and
        ' stores the person fields passed along (CURP, Nombres, PrimerApellido) as NULL.
        Dim id As Integer = ConstanciaFiscalSAT.AgregarConstanciaFiscal("CDMX", "EMP010101AB1", CURP:="X", Nombres:="Juan", PrimerApellido:="Pérez", RazonSocial:="Empresa SA", IdEmpresa:=emp)
        Dim fila As DataRow = ConstanciaFiscalSAT.ObtenerPorIdConstancia(id).Rows(0)
        Assert.Equal({"MORAL", "Empresa SA"}, {fila("TipoPersona"), fila("RazonSocial")})
        Assert.All({"CURP", "Nombres", "PrimerApellido", "SegundoApellido"}, Sub(c) Assert.Equal(DBNull.Value, fila(c)))

        ' An 11-character RFC is refused with a plain Exception whose message names the allowed
        ' lengths.
        Dim ex = Assert.Throws(Of Exception)(Sub() ConstanciaFiscalSAT.AgregarConstanciaFiscal("CDMX", "EMP010101AB", RazonSocial:="Otra SA", IdEmpresa:=emp))
        Assert.Contains("12 o 13 caracteres", ex.Message)
        ' After the refusal the shared connection is closed, and the company still has only its
        ' first constancia, so nothing was written.
        Assert.Equal(ConnectionState.Closed, ConexionBD.conexion.State)
        Assert.Equal(1, ConstanciaFiscalSAT.Obtener(emp, Date.Today, Date.Today.AddDays(1)).Rows.Count)

        ' The update refuses the same RFC and leaves the stored row as it was.
        ex = Assert.Throws(Of Exception)(Sub() ConstanciaFiscalSAT.ModificarConstanciaFiscal(id, "CDMX", "EMP010101AB", RazonSocial:="Otra SA"))
        Assert.Contains("12 o 13 caracteres", ex.Message)
        ' The stored RFC is still the 12-character one.
        Assert.Equal("EMP010101AB1", ConstanciaFiscalSAT.ObtenerPorIdConstancia(id).Rows(0)("RFC"))
    End Sub

    <Fact>
    Public Sub DyPAnual_AgregaConDetallesLeeModificaYElimina()
        Dim emp = Empresa()
        ' AgregarAnual returns a String: the new id on success, hence CInt. Each detail is split
        ' on '#' into concept, tax, amount owed and amount to pay, and "B", with no amounts, is
        ' stored with zeros.
        Dim id = CInt(DyPAnual.AgregarAnual("AAA010101AA1", emp, "Empresa SA", "2025", "", "Anual", "555", "Normal", Aviso, Aviso.AddDays(30), "LC-1", 1300D, {"A#1500.00#200.00#1300.00", "B"}, "ADyP_1.pdf"))
        Dim detalles As DataTable = DyPAnual.ObtenerDetallesAnuales(id)
        ' Details come back in the order given.
        Assert.Equal({"A", "B"}, detalles.Rows.Cast(Of DataRow).Select(Function(f) f("Concepto")))
        Assert.Equal({1500D, 200D, 1300D}, {detalles.Rows(0)("ImpuestoACargo"), detalles.Rows(0)("CantidadACargo"), detalles.Rows(0)("CantidadAPagar")})
        Assert.Equal({0D, 0D, 0D}, {detalles.Rows(1)("ImpuestoACargo"), detalles.Rows(1)("CantidadACargo"), detalles.Rows(1)("CantidadAPagar")})
        ' The first pair is Nunca; the second brackets Aviso's day, the date passed just before
        ' the due date.
        Assert.Equal(1, DyPAnual.ObtenerTodosAnuales(emp, Nunca, Nunca, Aviso.Date, Aviso.Date.AddDays(1)).Rows.Count)

        ' ModificarAnual takes no details. NumeroOperacion changes 555→556 and ImportePagar
        ' 1300→1400.5.
        DyPAnual.ModificarAnual(id, "AAA010101AA1", "Empresa SA", "2025", "", "Anual", "556", "Normal", Aviso, Aviso.AddDays(30), "LC-1", 1400.5D)
        Assert.Equal({"556", 1400.5D}, {DyPAnual.ObtenerAnualPorId(id).Rows(0)("NumeroOperacion"), DyPAnual.ObtenerAnualPorId(id).Rows(0)("ImportePagar")})
        ' Unlike Baja elsewhere, this removes the row and its details; both reads return no rows.
        DyPAnual.EliminarAnual(id)
        Assert.Equal(0, DyPAnual.ObtenerAnualPorId(id).Rows.Count)
        Assert.Equal(0, DyPAnual.ObtenerDetallesAnuales(id).Rows.Count)
    End Sub

    <Fact>
    Public Sub DyPAnual_ConceptoDeDosCamposDevuelveElMensajeYNoGuardaNada()
        Dim emp = Empresa()
        ' "B#100" has two fields instead of one or four. The call returns a message instead of an
        ' id and stores nothing, not even the header or the valid detail "A".
        Dim resultado As String = DyPAnual.AgregarAnual("AAA010101AA1", emp, "Empresa SA", "2025", "", "Anual", "557", "Normal", Aviso, Aviso, "LC-2", 10D, {"A#1500.00#200.00#1300.00", "B#100"}, "ADyP_2.pdf")
        Assert.False(Integer.TryParse(resultado, Nothing))
        Assert.NotEmpty(resultado)
        ' Both ranges bracket the days involved, so any stored header would be found.
        Assert.Equal(0, DyPAnual.ObtenerTodosAnuales(emp, Date.Today, Date.Today.AddDays(1), Aviso.Date, Aviso.Date.AddDays(1)).Rows.Count)
    End Sub

    <Fact>
    Public Sub Metadata_DevuelveElIdDeLaFacturaOCeroSiNoExiste()
        Dim uuid = Guid.NewGuid().ToString()
        ' The invoice is written directly with status Vigente; no ObdeTec call creates one.
        Dim idFactura = CInt(Escalar("INSERT INTO Facturas (Uuid, Estatus) VALUES (@p0, 'Vigente'); SELECT SCOPE_IDENTITY()", uuid))
        ' Returns the id of the updated invoice. The date argument is an Object, taking a Date
        ' here and DBNull.Value below.
        Assert.Equal(idFactura, Metadata.ActualizarEstatusFacturaMetadata(uuid, "Cancelado", Aviso))
        Assert.Equal("Cancelado", Escalar("SELECT Estatus FROM Facturas WHERE IdFactura = @p0", idFactura))
        ' An unknown UUID gives 0 rather than an exception.
        Assert.Equal(0, Metadata.ActualizarEstatusFacturaMetadata(Guid.NewGuid().ToString(), "Cancelado", DBNull.Value))
    End Sub

    <Fact>
    Public Sub UnaLlamadaQueFallaDejaLaConexionCerradaYLaSiguienteFunciona()
        Dim emp = Empresa()
        ' An RFC of Nothing is not sent, so the procedure refuses the call and it is rolled back.
        Assert.Throws(Of SqlException)(Sub() BuzonSAT.Agregar(1, Nothing, "F-9", "SAT", "Requerimiento", Aviso, "Notificación", emp, "buzon_sat_9.txt"))
        ' The failed call leaves the shared connection closed, so the next call can open it again
        ' and find no row written.
        Assert.Equal(ConnectionState.Closed, ConexionBD.conexion.State)
        Assert.Equal(0, BuzonSAT.Obtener(emp, Aviso.Date, Aviso.Date.AddDays(1), Nunca, Nunca).Rows.Count)
    End Sub
End Class
