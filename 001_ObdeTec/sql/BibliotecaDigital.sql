-- BibliotecaDigital: the tables and stored procedures that ObdeTec's data classes call
-- (BuzonSAT, BuzonIMSS, ConstanciaFiscalSAT, DIOT, DyPAnual, OpinionCumplimiento, Metadata).
-- Plain T-SQL: every statement ends in ';', batches are separated by GO. EmpresasReceptoras keeps
-- only the columns the joins read, so the callers' unqualified column names stay unambiguous.
-- The Baja procedures retire a row (Activo = 0); the Agregar procedures select the new id.

CREATE TABLE EmpresasReceptoras (
    IdEmpresaReceptora INT IDENTITY(1,1) PRIMARY KEY,
    Nombre NVARCHAR(250) NOT NULL
);
GO

CREATE TABLE Facturas (
    IdFactura INT IDENTITY(1,1) PRIMARY KEY,
    Uuid NVARCHAR(50) NOT NULL,
    Estatus NVARCHAR(20) NULL,
    FechaCancelacion DATETIME NULL,
    FechaHoraAlta DATETIME NOT NULL DEFAULT GETDATE()
);
GO

CREATE TABLE BuzonSAT (
    IdDocumento INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(13) NULL,
    Folio NVARCHAR(100) NULL,
    AutoridadEmisora NVARCHAR(250) NULL,
    ActoAdministrativo NVARCHAR(500) NULL,
    FechaHoraAviso DATETIME NULL,
    Tipo NVARCHAR(100) NULL,
    IdEmpresaReceptora INT NOT NULL,
    NombreArchivo NVARCHAR(260) NULL,
    Activo BIT NOT NULL DEFAULT 1,
    IdUsuarioAlta INT NULL,
    FechaHoraAlta DATETIME NOT NULL DEFAULT GETDATE(),
    IdUsuarioCambio INT NULL,
    FechaHoraCambio DATETIME NULL
);
GO

CREATE TABLE BuzonIMSS (
    IdDocumento INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(13) NULL,
    Folio NVARCHAR(100) NULL,
    AutoridadEmisora NVARCHAR(250) NULL,
    ActoAdministrativo NVARCHAR(500) NULL,
    FechaHoraAviso DATETIME NULL,
    Tipo NVARCHAR(100) NULL,
    IdEmpresaReceptora INT NOT NULL,
    NombreArchivo NVARCHAR(260) NULL,
    Activo BIT NOT NULL DEFAULT 1,
    IdUsuarioAlta INT NULL,
    FechaHoraAlta DATETIME NOT NULL DEFAULT GETDATE(),
    IdUsuarioCambio INT NULL,
    FechaHoraCambio DATETIME NULL
);
GO

CREATE TABLE ConstanciaFiscalSAT (
    IdConstancia INT IDENTITY(1,1) PRIMARY KEY,
    LugarFechaEmision NVARCHAR(250) NULL,
    RFC NVARCHAR(13) NOT NULL,
    TipoPersona NVARCHAR(10) NOT NULL,
    CURP NVARCHAR(18) NULL,
    Nombres NVARCHAR(150) NULL,
    PrimerApellido NVARCHAR(100) NULL,
    SegundoApellido NVARCHAR(100) NULL,
    RazonSocial NVARCHAR(250) NULL,
    RegimenCapital NVARCHAR(150) NULL,
    NombreComercial NVARCHAR(250) NULL,
    FechaInicioOperaciones NVARCHAR(50) NULL,
    EstatusPadron NVARCHAR(50) NULL,
    FechaUltimoCambioEstado NVARCHAR(50) NULL,
    CodigoPostal NVARCHAR(10) NULL,
    TipoVialidad NVARCHAR(100) NULL,
    NombreVialidad NVARCHAR(150) NULL,
    NumeroExterior NVARCHAR(50) NULL,
    NumeroInterior NVARCHAR(50) NULL,
    NombreColonia NVARCHAR(150) NULL,
    NombreLocalidad NVARCHAR(150) NULL,
    MunicipioDemarcacion NVARCHAR(150) NULL,
    EntidadFederativa NVARCHAR(100) NULL,
    EntreCalle NVARCHAR(150) NULL,
    YCalle NVARCHAR(150) NULL,
    ActividadesEconomicas NVARCHAR(4000) NULL,
    RegimenesFiscales NVARCHAR(4000) NULL,
    IdEmpresa INT NOT NULL,
    Activo BIT NOT NULL DEFAULT 1,
    IdUsuarioAlta INT NULL,
    FechaHoraAlta DATETIME NOT NULL DEFAULT GETDATE(),
    IdUsuarioCambio INT NULL,
    FechaHoraCambio DATETIME NULL
);
GO

CREATE TABLE DIOT (
    IdDocumento INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(13) NULL,
    RazonSocial NVARCHAR(250) NULL,
    TipoDeclaracion NVARCHAR(50) NULL,
    Periodicidad NVARCHAR(50) NULL,
    Ejercicio NVARCHAR(4) NULL,
    PeriodoDeclaracion NVARCHAR(50) NULL,
    FechaHoraPresentacion DATETIME NULL,
    NumeroOperacion NVARCHAR(50) NULL,
    TipoComplementaria NVARCHAR(50) NULL,
    IdEmpresaReceptora INT NOT NULL,
    NombreArchivo NVARCHAR(260) NULL,
    Activo BIT NOT NULL DEFAULT 1,
    IdUsuarioAlta INT NULL,
    FechaHoraAlta DATETIME NOT NULL DEFAULT GETDATE(),
    IdUsuarioCambio INT NULL,
    FechaHoraCambio DATETIME NULL
);
GO

CREATE TABLE DyPAnuales (
    IdAnual INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(13) NULL,
    IdEmpresa INT NOT NULL,
    RazonSocial NVARCHAR(250) NULL,
    Ejercicio NVARCHAR(4) NULL,
    TipoComplementaria NVARCHAR(50) NULL,
    Periodo NVARCHAR(50) NULL,
    NumeroOperacion NVARCHAR(50) NULL,
    TipoDeclaracion NVARCHAR(50) NULL,
    FechaHoraPresentacion DATETIME NULL,
    VencimientoObligacion DATETIME NULL,
    LineaCaptura NVARCHAR(50) NULL,
    ImportePagar DECIMAL(18,2) NULL,
    NombreArchivo NVARCHAR(260) NULL,
    FechaHoraAlta DATETIME NOT NULL DEFAULT GETDATE()
);
GO

CREATE TABLE DetallesAnuales (
    IdDetalleAnuales INT IDENTITY(1,1) PRIMARY KEY,
    IdAnual INT NOT NULL,
    IdEmpresa INT NOT NULL,
    Concepto NVARCHAR(500) NULL,
    ImpuestoACargo DECIMAL(18,2) NULL,
    CantidadACargo DECIMAL(18,2) NULL,
    CantidadAPagar DECIMAL(18,2) NULL,
    FechaHoraAlta DATETIME NOT NULL DEFAULT GETDATE()
);
GO

CREATE TABLE OpinionCumplimiento (
    IdDocumento INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(13) NULL,
    RazonSocial NVARCHAR(250) NULL,
    Sentido NVARCHAR(50) NULL,
    FechaHoraEmision DATETIME NULL,
    CumplimientoObligaciones NVARCHAR(500) NULL,
    DeclaracionAnualISR NVARCHAR(500) NULL,
    Folio NVARCHAR(100) NULL,
    NombreArchivo NVARCHAR(260) NULL,
    IdEmpresaReceptora INT NOT NULL,
    Activo BIT NOT NULL DEFAULT 1,
    IdUsuarioAlta INT NULL,
    FechaHoraAlta DATETIME NOT NULL DEFAULT GETDATE(),
    IdUsuarioCambio INT NULL,
    FechaHoraCambio DATETIME NULL
);
GO

CREATE PROCEDURE AgregarBuzonSAT
    @RFC NVARCHAR(13), @Folio NVARCHAR(100), @AutoridadEmisora NVARCHAR(250), @ActoAdministrativo NVARCHAR(500),
    @FechaHoraAviso DATETIME, @Tipo NVARCHAR(100), @IdEmpresaReceptora INT, @NombreArchivo NVARCHAR(260), @IdUsuarioAlta INT
AS
BEGIN
    INSERT INTO BuzonSAT (RFC, Folio, AutoridadEmisora, ActoAdministrativo, FechaHoraAviso, Tipo, IdEmpresaReceptora, NombreArchivo, IdUsuarioAlta)
    VALUES (@RFC, @Folio, @AutoridadEmisora, @ActoAdministrativo, @FechaHoraAviso, @Tipo, @IdEmpresaReceptora, @NombreArchivo, @IdUsuarioAlta);
    SELECT SCOPE_IDENTITY() AS IdDocumento;
END
GO

CREATE PROCEDURE ModificarBuzonSAT
    @IdDocumento INT, @RFC NVARCHAR(13), @Folio NVARCHAR(100), @AutoridadEmisora NVARCHAR(250), @ActoAdministrativo NVARCHAR(500),
    @FechaHoraAviso DATETIME, @Tipo NVARCHAR(100), @IdEmpresaReceptora INT, @NombreArchivo NVARCHAR(260), @IdUsuarioCambio INT
AS
BEGIN
    UPDATE BuzonSAT SET RFC = @RFC, Folio = @Folio, AutoridadEmisora = @AutoridadEmisora, ActoAdministrativo = @ActoAdministrativo,
        FechaHoraAviso = @FechaHoraAviso, Tipo = @Tipo, IdEmpresaReceptora = @IdEmpresaReceptora, NombreArchivo = @NombreArchivo,
        IdUsuarioCambio = @IdUsuarioCambio, FechaHoraCambio = GETDATE()
    WHERE IdDocumento = @IdDocumento;
END
GO

CREATE PROCEDURE BajaBuzonSAT
    @IdDocumento INT, @IdUsuarioCambio INT
AS
BEGIN
    UPDATE BuzonSAT SET Activo = 0, IdUsuarioCambio = @IdUsuarioCambio, FechaHoraCambio = GETDATE() WHERE IdDocumento = @IdDocumento;
END
GO

CREATE PROCEDURE AgregarBuzonIMSS
    @RFC NVARCHAR(13), @Folio NVARCHAR(100), @AutoridadEmisora NVARCHAR(250), @ActoAdministrativo NVARCHAR(500),
    @FechaHoraAviso DATETIME, @Tipo NVARCHAR(100), @IdEmpresaReceptora INT, @NombreArchivo NVARCHAR(260), @IdUsuarioAlta INT
AS
BEGIN
    INSERT INTO BuzonIMSS (RFC, Folio, AutoridadEmisora, ActoAdministrativo, FechaHoraAviso, Tipo, IdEmpresaReceptora, NombreArchivo, IdUsuarioAlta)
    VALUES (@RFC, @Folio, @AutoridadEmisora, @ActoAdministrativo, @FechaHoraAviso, @Tipo, @IdEmpresaReceptora, @NombreArchivo, @IdUsuarioAlta);
    SELECT SCOPE_IDENTITY() AS IdDocumento;
END
GO

CREATE PROCEDURE ModificarBuzonIMSS
    @IdDocumento INT, @RFC NVARCHAR(13), @Folio NVARCHAR(100), @AutoridadEmisora NVARCHAR(250), @ActoAdministrativo NVARCHAR(500),
    @FechaHoraAviso DATETIME, @Tipo NVARCHAR(100), @IdEmpresaReceptora INT, @NombreArchivo NVARCHAR(260), @IdUsuarioCambio INT
AS
BEGIN
    UPDATE BuzonIMSS SET RFC = @RFC, Folio = @Folio, AutoridadEmisora = @AutoridadEmisora, ActoAdministrativo = @ActoAdministrativo,
        FechaHoraAviso = @FechaHoraAviso, Tipo = @Tipo, IdEmpresaReceptora = @IdEmpresaReceptora, NombreArchivo = @NombreArchivo,
        IdUsuarioCambio = @IdUsuarioCambio, FechaHoraCambio = GETDATE()
    WHERE IdDocumento = @IdDocumento;
END
GO

CREATE PROCEDURE BajaBuzonIMSS
    @IdDocumento INT, @IdUsuarioCambio INT
AS
BEGIN
    UPDATE BuzonIMSS SET Activo = 0, IdUsuarioCambio = @IdUsuarioCambio, FechaHoraCambio = GETDATE() WHERE IdDocumento = @IdDocumento;
END
GO

CREATE PROCEDURE AgregarConstanciaFiscal
    @LugarFechaEmision NVARCHAR(250), @RFC NVARCHAR(13), @TipoPersona NVARCHAR(10), @CURP NVARCHAR(18), @Nombres NVARCHAR(150),
    @PrimerApellido NVARCHAR(100), @SegundoApellido NVARCHAR(100), @RazonSocial NVARCHAR(250), @RegimenCapital NVARCHAR(150),
    @NombreComercial NVARCHAR(250), @FechaInicioOperaciones NVARCHAR(50), @EstatusPadron NVARCHAR(50), @FechaUltimoCambioEstado NVARCHAR(50),
    @CodigoPostal NVARCHAR(10), @TipoVialidad NVARCHAR(100), @NombreVialidad NVARCHAR(150), @NumeroExterior NVARCHAR(50),
    @NumeroInterior NVARCHAR(50), @NombreColonia NVARCHAR(150), @NombreLocalidad NVARCHAR(150), @MunicipioDemarcacion NVARCHAR(150),
    @EntidadFederativa NVARCHAR(100), @EntreCalle NVARCHAR(150), @YCalle NVARCHAR(150), @ActividadesEconomicas NVARCHAR(4000),
    @RegimenesFiscales NVARCHAR(4000), @IdEmpresa INT, @IdUsuarioAlta INT
AS
BEGIN
    INSERT INTO ConstanciaFiscalSAT (LugarFechaEmision, RFC, TipoPersona, CURP, Nombres, PrimerApellido, SegundoApellido, RazonSocial,
        RegimenCapital, NombreComercial, FechaInicioOperaciones, EstatusPadron, FechaUltimoCambioEstado, CodigoPostal, TipoVialidad,
        NombreVialidad, NumeroExterior, NumeroInterior, NombreColonia, NombreLocalidad, MunicipioDemarcacion, EntidadFederativa,
        EntreCalle, YCalle, ActividadesEconomicas, RegimenesFiscales, IdEmpresa, IdUsuarioAlta)
    VALUES (@LugarFechaEmision, @RFC, @TipoPersona, @CURP, @Nombres, @PrimerApellido, @SegundoApellido, @RazonSocial,
        @RegimenCapital, @NombreComercial, @FechaInicioOperaciones, @EstatusPadron, @FechaUltimoCambioEstado, @CodigoPostal, @TipoVialidad,
        @NombreVialidad, @NumeroExterior, @NumeroInterior, @NombreColonia, @NombreLocalidad, @MunicipioDemarcacion, @EntidadFederativa,
        @EntreCalle, @YCalle, @ActividadesEconomicas, @RegimenesFiscales, @IdEmpresa, @IdUsuarioAlta);
    SELECT SCOPE_IDENTITY() AS IdConstancia;
END
GO

CREATE PROCEDURE ModificarConstanciaFiscal
    @IdConstancia INT, @LugarFechaEmision NVARCHAR(250), @RFC NVARCHAR(13), @CURP NVARCHAR(18), @Nombres NVARCHAR(150),
    @PrimerApellido NVARCHAR(100), @SegundoApellido NVARCHAR(100), @RazonSocial NVARCHAR(250), @RegimenCapital NVARCHAR(150),
    @NombreComercial NVARCHAR(250), @FechaInicioOperaciones NVARCHAR(50), @EstatusPadron NVARCHAR(50), @FechaUltimoCambioEstado NVARCHAR(50),
    @CodigoPostal NVARCHAR(10), @TipoVialidad NVARCHAR(100), @NombreVialidad NVARCHAR(150), @NumeroExterior NVARCHAR(50),
    @NumeroInterior NVARCHAR(50), @NombreColonia NVARCHAR(150), @NombreLocalidad NVARCHAR(150), @MunicipioDemarcacion NVARCHAR(150),
    @EntidadFederativa NVARCHAR(100), @EntreCalle NVARCHAR(150), @YCalle NVARCHAR(150), @ActividadesEconomicas NVARCHAR(4000),
    @RegimenesFiscales NVARCHAR(4000), @IdUsuarioCambio INT
AS
BEGIN
    UPDATE ConstanciaFiscalSAT SET LugarFechaEmision = @LugarFechaEmision, RFC = @RFC, CURP = @CURP, Nombres = @Nombres,
        PrimerApellido = @PrimerApellido, SegundoApellido = @SegundoApellido, RazonSocial = @RazonSocial, RegimenCapital = @RegimenCapital,
        NombreComercial = @NombreComercial, FechaInicioOperaciones = @FechaInicioOperaciones, EstatusPadron = @EstatusPadron,
        FechaUltimoCambioEstado = @FechaUltimoCambioEstado, CodigoPostal = @CodigoPostal, TipoVialidad = @TipoVialidad,
        NombreVialidad = @NombreVialidad, NumeroExterior = @NumeroExterior, NumeroInterior = @NumeroInterior, NombreColonia = @NombreColonia,
        NombreLocalidad = @NombreLocalidad, MunicipioDemarcacion = @MunicipioDemarcacion, EntidadFederativa = @EntidadFederativa,
        EntreCalle = @EntreCalle, YCalle = @YCalle, ActividadesEconomicas = @ActividadesEconomicas, RegimenesFiscales = @RegimenesFiscales,
        IdUsuarioCambio = @IdUsuarioCambio, FechaHoraCambio = GETDATE()
    WHERE IdConstancia = @IdConstancia;
END
GO

CREATE PROCEDURE BajaConstanciaFiscal
    @IdConstancia INT, @IdUsuarioCambio INT
AS
BEGIN
    UPDATE ConstanciaFiscalSAT SET Activo = 0, IdUsuarioCambio = @IdUsuarioCambio, FechaHoraCambio = GETDATE() WHERE IdConstancia = @IdConstancia;
END
GO

CREATE PROCEDURE AgregarDIOT
    @RFC NVARCHAR(13), @RazonSocial NVARCHAR(250), @TipoDeclaracion NVARCHAR(50), @Periodicidad NVARCHAR(50), @Ejercicio NVARCHAR(4),
    @PeriodoDeclaracion NVARCHAR(50), @FechaHoraPresentacion DATETIME, @NumeroOperacion NVARCHAR(50), @TipoComplementaria NVARCHAR(50),
    @IdEmpresaReceptora INT, @NombreArchivo NVARCHAR(260), @IdUsuarioAlta INT
AS
BEGIN
    INSERT INTO DIOT (RFC, RazonSocial, TipoDeclaracion, Periodicidad, Ejercicio, PeriodoDeclaracion, FechaHoraPresentacion,
        NumeroOperacion, TipoComplementaria, IdEmpresaReceptora, NombreArchivo, IdUsuarioAlta)
    VALUES (@RFC, @RazonSocial, @TipoDeclaracion, @Periodicidad, @Ejercicio, @PeriodoDeclaracion, @FechaHoraPresentacion,
        @NumeroOperacion, @TipoComplementaria, @IdEmpresaReceptora, @NombreArchivo, @IdUsuarioAlta);
    SELECT SCOPE_IDENTITY() AS IdDocumento;
END
GO

CREATE PROCEDURE ModificarDIOT
    @IdDocumento INT, @RFC NVARCHAR(13), @RazonSocial NVARCHAR(250), @TipoDeclaracion NVARCHAR(50), @Periodicidad NVARCHAR(50),
    @Ejercicio NVARCHAR(4), @PeriodoDeclaracion NVARCHAR(50), @FechaHoraPresentacion DATETIME, @NumeroOperacion NVARCHAR(50),
    @TipoComplementaria NVARCHAR(50), @IdEmpresaReceptora INT, @NombreArchivo NVARCHAR(260), @IdUsuarioCambio INT
AS
BEGIN
    UPDATE DIOT SET RFC = @RFC, RazonSocial = @RazonSocial, TipoDeclaracion = @TipoDeclaracion, Periodicidad = @Periodicidad,
        Ejercicio = @Ejercicio, PeriodoDeclaracion = @PeriodoDeclaracion, FechaHoraPresentacion = @FechaHoraPresentacion,
        NumeroOperacion = @NumeroOperacion, TipoComplementaria = @TipoComplementaria, IdEmpresaReceptora = @IdEmpresaReceptora,
        NombreArchivo = @NombreArchivo, IdUsuarioCambio = @IdUsuarioCambio, FechaHoraCambio = GETDATE()
    WHERE IdDocumento = @IdDocumento;
END
GO

CREATE PROCEDURE BajaDIOT
    @IdDocumento INT, @IdUsuarioCambio INT
AS
BEGIN
    UPDATE DIOT SET Activo = 0, IdUsuarioCambio = @IdUsuarioCambio, FechaHoraCambio = GETDATE() WHERE IdDocumento = @IdDocumento;
END
GO

CREATE PROCEDURE AgregarOpinionCumplimiento
    @RFC NVARCHAR(13), @RazonSocial NVARCHAR(250), @Sentido NVARCHAR(50), @FechaHoraEmision DATETIME, @CumplimientoObligaciones NVARCHAR(500),
    @DeclaracionAnualISR NVARCHAR(500), @Folio NVARCHAR(100), @NombreArchivo NVARCHAR(260), @IdEmpresaReceptora INT, @IdUsuarioAlta INT
AS
BEGIN
    INSERT INTO OpinionCumplimiento (RFC, RazonSocial, Sentido, FechaHoraEmision, CumplimientoObligaciones, DeclaracionAnualISR, Folio,
        NombreArchivo, IdEmpresaReceptora, IdUsuarioAlta)
    VALUES (@RFC, @RazonSocial, @Sentido, @FechaHoraEmision, @CumplimientoObligaciones, @DeclaracionAnualISR, @Folio,
        @NombreArchivo, @IdEmpresaReceptora, @IdUsuarioAlta);
    SELECT SCOPE_IDENTITY() AS IdDocumento;
END
GO

CREATE PROCEDURE ModificarOpinionCumplimiento
    @IdDocumento INT, @RFC NVARCHAR(13), @RazonSocial NVARCHAR(250), @Sentido NVARCHAR(50), @FechaHoraEmision DATETIME,
    @CumplimientoObligaciones NVARCHAR(500), @DeclaracionAnualISR NVARCHAR(500), @Folio NVARCHAR(100), @NombreArchivo NVARCHAR(260),
    @IdEmpresaReceptora INT, @IdUsuarioCambio INT
AS
BEGIN
    UPDATE OpinionCumplimiento SET RFC = @RFC, RazonSocial = @RazonSocial, Sentido = @Sentido, FechaHoraEmision = @FechaHoraEmision,
        CumplimientoObligaciones = @CumplimientoObligaciones, DeclaracionAnualISR = @DeclaracionAnualISR, Folio = @Folio,
        NombreArchivo = @NombreArchivo, IdEmpresaReceptora = @IdEmpresaReceptora, IdUsuarioCambio = @IdUsuarioCambio, FechaHoraCambio = GETDATE()
    WHERE IdDocumento = @IdDocumento;
END
GO

CREATE PROCEDURE BajaOpinionCumplimiento
    @IdDocumento INT, @IdUsuarioCambio INT
AS
BEGIN
    UPDATE OpinionCumplimiento SET Activo = 0, IdUsuarioCambio = @IdUsuarioCambio, FechaHoraCambio = GETDATE() WHERE IdDocumento = @IdDocumento;
END
GO

CREATE PROCEDURE AgregarDyPAnuales
    @RFC NVARCHAR(13), @IdEmpresa INT, @RazonSocial NVARCHAR(250), @Periodo NVARCHAR(50), @NumeroOperacion NVARCHAR(50),
    @TipoDeclaracion NVARCHAR(50), @LineaCaptura NVARCHAR(50), @Ejercicio NVARCHAR(4), @TipoComplementaria NVARCHAR(50),
    @FechaPresentacion DATETIME, @VencimientoObligacion DATETIME, @ImportePagar DECIMAL(18,2), @NombreArchivo NVARCHAR(260)
AS
BEGIN
    INSERT INTO DyPAnuales (RFC, IdEmpresa, RazonSocial, Periodo, NumeroOperacion, TipoDeclaracion, LineaCaptura, Ejercicio,
        TipoComplementaria, FechaHoraPresentacion, VencimientoObligacion, ImportePagar, NombreArchivo)
    VALUES (@RFC, @IdEmpresa, @RazonSocial, @Periodo, @NumeroOperacion, @TipoDeclaracion, @LineaCaptura, @Ejercicio,
        @TipoComplementaria, @FechaPresentacion, @VencimientoObligacion, @ImportePagar, @NombreArchivo);
    SELECT SCOPE_IDENTITY() AS IdAnual;
END
GO

CREATE PROCEDURE AgregarDetalleDyPAnuales
    @IdAnual INT, @Concepto NVARCHAR(500), @IdEmpresa INT, @ImpuestoACargo DECIMAL(18,2), @CantidadACargo DECIMAL(18,2), @CantidadAPagar DECIMAL(18,2)
AS
BEGIN
    INSERT INTO DetallesAnuales (IdAnual, Concepto, IdEmpresa, ImpuestoACargo, CantidadACargo, CantidadAPagar)
    VALUES (@IdAnual, @Concepto, @IdEmpresa, @ImpuestoACargo, @CantidadACargo, @CantidadAPagar);
END
GO

CREATE PROCEDURE ModificarDetalleAnuales
    @IdDetalle INT, @IdAnual INT, @Concepto NVARCHAR(500), @IdEmpresa INT, @ImpuestoACargo DECIMAL(18,2), @CantidadACargo DECIMAL(18,2), @CantidadAPagar DECIMAL(18,2)
AS
BEGIN
    UPDATE DetallesAnuales SET IdAnual = @IdAnual, Concepto = @Concepto, IdEmpresa = @IdEmpresa, ImpuestoACargo = @ImpuestoACargo,
        CantidadACargo = @CantidadACargo, CantidadAPagar = @CantidadAPagar
    WHERE IdDetalleAnuales = @IdDetalle;
END
GO

CREATE PROCEDURE ModificarDyPAnuales
    @IdAnual INT, @RFC NVARCHAR(13), @RazonSocial NVARCHAR(250), @Periodo NVARCHAR(50), @NumeroOperacion NVARCHAR(50),
    @TipoDeclaracion NVARCHAR(50), @LineaCaptura NVARCHAR(50), @Ejercicio NVARCHAR(4), @TipoComplementaria NVARCHAR(50),
    @FechaPresentacion DATETIME, @VencimientoObligacion DATETIME, @ImportePagar DECIMAL(18,2)
AS
BEGIN
    UPDATE DyPAnuales SET RFC = @RFC, RazonSocial = @RazonSocial, Periodo = @Periodo, NumeroOperacion = @NumeroOperacion,
        TipoDeclaracion = @TipoDeclaracion, LineaCaptura = @LineaCaptura, Ejercicio = @Ejercicio, TipoComplementaria = @TipoComplementaria,
        FechaHoraPresentacion = @FechaPresentacion, VencimientoObligacion = @VencimientoObligacion, ImportePagar = @ImportePagar
    WHERE IdAnual = @IdAnual;
END
GO

CREATE PROCEDURE EliminarAnual
    @IdAnual INT
AS
BEGIN
    DELETE FROM DetallesAnuales WHERE IdAnual = @IdAnual;
    DELETE FROM DyPAnuales WHERE IdAnual = @IdAnual;
END
GO

CREATE PROCEDURE ActualizarEstatusFacturaMetadata
    @Uuid NVARCHAR(50), @Estatus NVARCHAR(20), @FechaCancelacion DATETIME
AS
BEGIN
    UPDATE Facturas SET Estatus = @Estatus, FechaCancelacion = @FechaCancelacion WHERE Uuid = @Uuid;
    RETURN COALESCE((SELECT MAX(IdFactura) FROM Facturas WHERE Uuid = @Uuid), 0);
END
GO
