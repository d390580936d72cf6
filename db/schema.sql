-- torreVio database (PostgreSQL 15), reached through the SQL Server stand-in (stubs/SqlServer).
-- dbo tables are unqualified (search_path = dbo, public); rbt.* and com.* are qualified.
CREATE SCHEMA dbo; CREATE SCHEMA rbt; CREATE SCHEMA com; SET search_path = dbo, public;

-- ---------------------------------------------------------------------------------------------
-- Helper functions that give T-SQL names their meaning
-- ---------------------------------------------------------------------------------------------
CREATE FUNCTION len(s text) RETURNS int LANGUAGE sql IMMUTABLE
  AS $$ SELECT length(rtrim(s, ' ')) $$;

CREATE FUNCTION replicate(s text, n int) RETURNS text LANGUAGE sql IMMUTABLE
  AS $$ SELECT CASE WHEN n < 0 THEN NULL ELSE repeat(s, n) END $$;

CREATE FUNCTION getdate() RETURNS timestamp LANGUAGE sql STABLE
  AS $$ SELECT localtimestamp $$;

CREATE FUNCTION year(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE
  AS $$ SELECT extract(year FROM d)::int $$;
CREATE FUNCTION month(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE
  AS $$ SELECT extract(month FROM d)::int $$;
CREATE FUNCTION day(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE
  AS $$ SELECT extract(day FROM d)::int $$;

-- Counts the boundaries crossed, as SQL Server does (31 Dec -> 1 Jan is one year).
CREATE FUNCTION datediff(parte text, inicio timestamp, fin timestamp) RETURNS int LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN
  CASE lower(parte)
    WHEN 'year', 'yy', 'yyyy' THEN
      RETURN extract(year FROM fin)::int - extract(year FROM inicio)::int;
    WHEN 'month', 'mm', 'm' THEN
      RETURN (extract(year FROM fin)::int - extract(year FROM inicio)::int) * 12
           + extract(month FROM fin)::int - extract(month FROM inicio)::int;
    WHEN 'day', 'dd', 'd' THEN
      RETURN fin::date - inicio::date;
    WHEN 'hour', 'hh' THEN
      RETURN (extract(epoch FROM date_trunc('hour', fin) - date_trunc('hour', inicio)) / 3600)::int;
    WHEN 'minute', 'mi', 'n' THEN
      RETURN (extract(epoch FROM date_trunc('minute', fin) - date_trunc('minute', inicio)) / 60)::int;
    WHEN 'second', 'ss', 's' THEN
      RETURN extract(epoch FROM date_trunc('second', fin) - date_trunc('second', inicio))::int;
    ELSE
      RAISE EXCEPTION 'datediff: parte de fecha no reconocida %', parte;
  END CASE;
END $$;

CREATE FUNCTION dateadd(parte text, n int, d timestamp) RETURNS timestamp LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN
  CASE lower(parte)
    WHEN 'year', 'yy', 'yyyy' THEN RETURN d + make_interval(years => n);
    WHEN 'month', 'mm', 'm' THEN RETURN d + make_interval(months => n);
    WHEN 'day', 'dd', 'd' THEN RETURN d + make_interval(days => n);
    WHEN 'hour', 'hh' THEN RETURN d + make_interval(hours => n);
    WHEN 'minute', 'mi', 'n' THEN RETURN d + make_interval(mins => n);
    WHEN 'second', 'ss', 's' THEN RETURN d + make_interval(secs => n);
    ELSE RAISE EXCEPTION 'dateadd: parte de fecha no reconocida %', parte;
  END CASE;
END $$;

CREATE FUNCTION isnull(valor anycompatible, sustituto anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE
  AS $$ SELECT coalesce(valor, sustituto) $$;

CREATE FUNCTION charindex(buscar text, en text) RETURNS int LANGUAGE sql IMMUTABLE
  AS $$ SELECT strpos(en, buscar) $$;

-- 'a' + 'b' concatenates as in T-SQL (varchar reaches it through its implicit cast to text).
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);

-- ---------------------------------------------------------------------------------------------
-- Session, catalogs and permissions: start (MdiPrincipal, NetVariables) and every screen's combos
-- ---------------------------------------------------------------------------------------------
CREATE TABLE Empresas (
  Id_Empresa    varchar(15) PRIMARY KEY,
  Nombre        varchar(150) NOT NULL DEFAULT '',
  RFC           varchar(13) NOT NULL DEFAULT '',
  RegimenFiscal varchar(3) NOT NULL DEFAULT '',
  CodigoPostal  varchar(5) NOT NULL DEFAULT '',
  Direccion     varchar(250) NOT NULL DEFAULT '',
  Telefono      varchar(30) NOT NULL DEFAULT ''
);

CREATE TABLE Usuarios (
  Id_Usuario varchar(25) PRIMARY KEY,
  Nombre     varchar(100) NOT NULL DEFAULT '',
  TipoPerfil varchar(20) NOT NULL DEFAULT '',
  Grupo      varchar(20) NOT NULL DEFAULT '',
  Mail       varchar(100) NOT NULL DEFAULT '',
  Password   varchar(100) NOT NULL DEFAULT '',
  Id_Empresa varchar(15) NOT NULL DEFAULT ''
);

CREATE TABLE PermisosUsuarios (
  Id_Usuario varchar(25),
  Permiso    varchar(60),
  PRIMARY KEY (Id_Usuario, Permiso)
);

-- PubParametro(Parametro, _, Llave1, Llave2, Llave3, …) / PubParametroAuto(Parametro, Llave1, Llave2, Llave3, Modulo, Descripcion, Defecto)
CREATE TABLE Parametros (
  Parametro   varchar(50),
  Llave1      varchar(30) NOT NULL DEFAULT '',
  Llave2      varchar(30) NOT NULL DEFAULT '',
  Llave3      varchar(30) NOT NULL DEFAULT '',
  Modulo      varchar(30) NOT NULL DEFAULT '',
  Descripcion varchar(200) NOT NULL DEFAULT '',
  Valor       varchar(500) NOT NULL DEFAULT '',
  PRIMARY KEY (Parametro, Llave1, Llave2, Llave3)
);

-- USO_CFDI_PAGO, FORMAPAGO, MONEDA, TIPO_RELACION_CFDI_PAGO (pubRellenarCboCatalogos)
CREATE TABLE Catalogos (
  Catalogo    varchar(40),
  Clave       varchar(10),
  Descripcion varchar(150) NOT NULL DEFAULT '',
  PRIMARY KEY (Catalogo, Clave)
);

CREATE TABLE Sucursales (
  Id_Sucursal varchar(10) PRIMARY KEY,
  Id_Empresa  varchar(15) NOT NULL DEFAULT '',
  Nombre      varchar(100) NOT NULL DEFAULT '',
  Tipo        varchar(20) NOT NULL DEFAULT 'CLIENTES',
  Estatus     varchar(10) NOT NULL DEFAULT 'ACTIVO'
);

-- ---------------------------------------------------------------------------------------------
-- Banks and accounts: frmRegistroCobranza, frmRegistroCompensasion, frmConciliacionManual, frmMovConciliados
-- ---------------------------------------------------------------------------------------------
CREATE TABLE Bancos (
  Id_Banco varchar(10) PRIMARY KEY,
  Nombre   varchar(100) NOT NULL DEFAULT '',
  RFC      varchar(13) NOT NULL DEFAULT ''
);

CREATE TABLE CtaBancos (
  Id_Cuenta    int PRIMARY KEY,
  Id_Empresa   varchar(15) NOT NULL DEFAULT '',
  Id_Sucursal  varchar(10) NOT NULL DEFAULT '',
  Id_Banco     varchar(10) NOT NULL DEFAULT '',
  Cuenta       varchar(30) NOT NULL DEFAULT '',
  Nombre       varchar(100) NOT NULL DEFAULT '',
  Moneda       varchar(3) NOT NULL DEFAULT 'MXN',
  Id_CuentaCtb varchar(30) NOT NULL DEFAULT ''
);

CREATE TABLE GruposCtas (
  Id_Usuario varchar(25),
  Id_Cuenta  int,
  PRIMARY KEY (Id_Usuario, Id_Cuenta)
);

-- ---------------------------------------------------------------------------------------------
-- Customers, invoices and their statement: frmRegistroCobranza, frmRegistroCompensasion, rebates
-- ---------------------------------------------------------------------------------------------
CREATE TABLE Clientes (
  Id_Cliente    varchar(15) PRIMARY KEY,
  Id_Sucursal   varchar(10) NOT NULL DEFAULT '',
  Nombre        varchar(150) NOT NULL DEFAULT '',
  RFC           varchar(13) NOT NULL DEFAULT '',
  Estatus       varchar(10) NOT NULL DEFAULT 'ACTIVO',
  c_FormaPago   varchar(2) NOT NULL DEFAULT '99',
  c_MetodoPago  varchar(3) NOT NULL DEFAULT 'PPD',
  RegimenFiscal varchar(3) NOT NULL DEFAULT '',
  CodigoPostal  varchar(5) NOT NULL DEFAULT '',
  Direccion     varchar(250) NOT NULL DEFAULT '',
  Colonia       varchar(100) NOT NULL DEFAULT '',
  Ciudad        varchar(100) NOT NULL DEFAULT '',
  Estado        varchar(50) NOT NULL DEFAULT '',
  Pais          varchar(50) NOT NULL DEFAULT 'MEXICO'
);

CREATE TABLE Facturas (
  Movimiento  varchar(20) PRIMARY KEY,
  Id_Empresa  varchar(15) NOT NULL DEFAULT '',
  Id_Sucursal varchar(10) NOT NULL DEFAULT '',
  Folio       varchar(20) NOT NULL DEFAULT '',
  Fecha       timestamp NOT NULL DEFAULT localtimestamp,
  Id_Cliente  varchar(15) NOT NULL DEFAULT '',
  NomFac      varchar(150) NOT NULL DEFAULT '',
  Total       numeric(18,2) NOT NULL DEFAULT 0
);

-- Signed-invoice pictures kept in blob storage (frmAbcRebates)
CREATE TABLE Facturas_Evidencias (
  Movimiento  varchar(20) NOT NULL,
  RutaArchivo varchar(500),
  Fum         timestamp NOT NULL DEFAULT localtimestamp
);

-- Payments (SERIE 'TESO'), compensations (SERIE 'COMP') and the documents they apply to
CREATE TABLE CLI_EdoCta (
  Cve_Documento      varchar(20) PRIMARY KEY,
  Id_Empresa         varchar(15) NOT NULL DEFAULT '',
  Serie              varchar(10) NOT NULL DEFAULT '',
  Id_Sucursal        varchar(10) NOT NULL DEFAULT '',
  Id_Cliente         varchar(15) NOT NULL DEFAULT '',
  TipoDoc            varchar(20) NOT NULL DEFAULT '',
  Fecha              timestamp NOT NULL DEFAULT localtimestamp,
  FechaPoliza        timestamp DEFAULT localtimestamp,
  FechaVence         timestamp,
  FechaPago          timestamp,
  sEstatus           varchar(10) NOT NULL DEFAULT 'CAPTURA',
  Concepto           varchar(250) DEFAULT '',
  Moneda             varchar(20) DEFAULT 'PESOS',
  c_Moneda           varchar(3) DEFAULT 'MXN',
  TCambio            numeric(18,4) NOT NULL DEFAULT 1,
  Total              numeric(18,2) NOT NULL DEFAULT 0,
  Total_MN           numeric(18,2) DEFAULT 0,
  Total_Ext          numeric(18,2) DEFAULT 0,
  IVA                numeric(18,2) DEFAULT 0,
  Saldo              numeric(18,2) DEFAULT 0,
  TipoCartera        varchar(20) DEFAULT '',
  Apl_Contable       varchar(50) DEFAULT '',
  Poliza             varchar(20) DEFAULT '',
  PolizaCancelacion  varchar(20) DEFAULT '',
  Referencia         varchar(100) DEFAULT '',
  c_FormaPago        varchar(2) DEFAULT '99',
  MetodoPago         varchar(3) DEFAULT '',
  c_UsoCFDI          varchar(4) DEFAULT '',
  c_ClaveProdServ    varchar(10) DEFAULT '',
  c_ClaveUnidad      varchar(10) DEFAULT '',
  NoCtaPago          varchar(50) DEFAULT '',
  BancoOrigen        varchar(100) DEFAULT '',
  RfcBancoOrigen     varchar(13) DEFAULT '',
  Operacion          varchar(100) DEFAULT '',
  ChkPagoDls         int DEFAULT 0,
  Id_CuentaBancos    int,
  CFDI_UUID          varchar(40) DEFAULT '',
  CFDI_Canc_Acuse    text DEFAULT '',
  c_ClaveCancelacion varchar(2) DEFAULT '',
  RazonCancelacion   varchar(250) DEFAULT '',
  TempAccion         varchar(20) DEFAULT '',
  TempAutorizado     varchar(20) DEFAULT '',
  Id_Usuario         varchar(25) DEFAULT '',
  Fum                timestamp NOT NULL DEFAULT localtimestamp
);

-- Applications of a payment (cve_aplico) to a document (cve_documento); estatus 1 ACTUALIZAD, 0 CANCELADO
CREATE TABLE CliAplicacion (
  Cve_Movimiento   varchar(20),
  Numero           int,
  Id_Empresa       varchar(15) NOT NULL DEFAULT '',
  Cve_Documento    varchar(20) NOT NULL,
  Cve_Aplico       varchar(20) NOT NULL,
  Fecha_Documento  timestamp,
  Fecha_Aplicacion timestamp NOT NULL DEFAULT localtimestamp,
  Parcialidad      int NOT NULL DEFAULT 1,
  Cargo            numeric(18,2) NOT NULL DEFAULT 0,
  Abono            numeric(18,2) NOT NULL DEFAULT 0,
  Estatus          int NOT NULL DEFAULT 1,
  Id_Usuario       varchar(25) NOT NULL DEFAULT '',
  Fum              timestamp NOT NULL DEFAULT localtimestamp,
  PRIMARY KEY (Cve_Movimiento, Numero)
);

-- Related CFDI: UUID is the uuid of Cve_Documento, UUID_Rel the uuid of Cve_Documento_Rel
CREATE TABLE CLI_CFDI_Relacionados (
  Cve_Documento     varchar(20),
  Cve_Documento_Rel varchar(20),
  UUID              varchar(40) NOT NULL DEFAULT '',
  UUID_Rel          varchar(40) NOT NULL DEFAULT '',
  c_TipoRelacion    varchar(2) NOT NULL DEFAULT '04',
  Estatus           int NOT NULL DEFAULT 1,
  PRIMARY KEY (Cve_Documento, Cve_Documento_Rel)
);

-- ---------------------------------------------------------------------------------------------
-- Accounting vouchers: frmRegistroCobranza, frmRegistroCompensasion (voucher grid and report)
-- ---------------------------------------------------------------------------------------------
CREATE TABLE CuentasCtb (
  Id_Empresa   varchar(15),
  Id_CuentaCtb varchar(30),
  Nombre       varchar(150) NOT NULL DEFAULT '',
  PRIMARY KEY (Id_Empresa, Id_CuentaCtb)
);

CREATE TABLE Series (
  Id_Empresa varchar(15),
  Serie      varchar(10),
  Nombre     varchar(100) NOT NULL DEFAULT '',
  PRIMARY KEY (Id_Empresa, Serie)
);

CREATE TABLE Polizas (
  Id_Empresa       varchar(15),
  Poliza           varchar(20),
  Serie            varchar(10) NOT NULL DEFAULT '',
  Numero           int NOT NULL DEFAULT 0,
  Fecha            timestamp NOT NULL DEFAULT localtimestamp,
  FechaCap         timestamp NOT NULL DEFAULT localtimestamp,
  Estatus          varchar(10) NOT NULL DEFAULT 'ACTUALIZAD',
  NomCheque        varchar(150) NOT NULL DEFAULT '',
  ImpCheque        numeric(18,2) NOT NULL DEFAULT 0,
  Cifra            numeric(18,2) NOT NULL DEFAULT 0,
  Concepto         varchar(250) NOT NULL DEFAULT '',
  Referencia       varchar(100) NOT NULL DEFAULT '',
  AutoNumSuc       varchar(20) NOT NULL DEFAULT '',
  Folio_Aclaracion varchar(30) NOT NULL DEFAULT '',
  Usuario          varchar(25) NOT NULL DEFAULT '',
  PRIMARY KEY (Id_Empresa, Poliza)
);

-- read through PD.*: fecha, serie, numero and poliza come from here in the report
CREATE TABLE PolizasDet (
  Id_Empresa   varchar(15),
  Poliza       varchar(20),
  Renglon      int,
  Id_Sucursal  varchar(10) NOT NULL DEFAULT '',
  Fecha        timestamp NOT NULL DEFAULT localtimestamp,
  Serie        varchar(10) NOT NULL DEFAULT '',
  Numero       int NOT NULL DEFAULT 0,
  Id_CuentaCtb varchar(30) NOT NULL DEFAULT '',
  Concepto     varchar(250) NOT NULL DEFAULT '',
  Referencia   varchar(100) NOT NULL DEFAULT '',
  Debe         numeric(18,2) NOT NULL DEFAULT 0,
  Haber        numeric(18,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (Id_Empresa, Poliza, Renglon)
);

-- Voucher of a document still in CAPTURA (read with Select *, so nomcuenta lives here)
CREATE TABLE PolizasCapturaDet (
  Poliza       varchar(20),
  Renglon      int,
  Id_Empresa   varchar(15) NOT NULL DEFAULT '',
  Id_Sucursal  varchar(10) NOT NULL DEFAULT '',
  Id_CuentaCtb varchar(30) NOT NULL DEFAULT '',
  NomCuenta    varchar(150) NOT NULL DEFAULT '',
  Concepto     varchar(250) NOT NULL DEFAULT '',
  Referencia   varchar(100) NOT NULL DEFAULT '',
  Debe         numeric(18,2) NOT NULL DEFAULT 0,
  Haber        numeric(18,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (Poliza, Renglon)
);

-- ---------------------------------------------------------------------------------------------
-- Bank conciliation (books and bank statement): frmConciliacionManual, frmMovConciliados
-- ---------------------------------------------------------------------------------------------
CREATE TABLE TesMovLibros (
  Id_Empresa           varchar(15) NOT NULL DEFAULT '',
  Id_Cuenta            int,
  Movimiento           varchar(20),
  AutoNumSuc           varchar(20) DEFAULT '',
  Fecha                timestamp NOT NULL DEFAULT localtimestamp,
  Periodo              varchar(6) DEFAULT '',
  Clave                varchar(20) DEFAULT '',
  Sistema              varchar(20) DEFAULT '',
  Referencia           varchar(100) DEFAULT '',
  Cargo                numeric(18,2) NOT NULL DEFAULT 0,
  Abono                numeric(18,2) NOT NULL DEFAULT 0,
  Saldo                numeric(18,2) DEFAULT 0,
  Concepto             varchar(250) DEFAULT '',
  Nombre               varchar(150) DEFAULT '',
  Periodo_Conc         varchar(6) DEFAULT '',
  Folio_Conc           varchar(20) NOT NULL DEFAULT '-',
  Fecha_Conc           timestamp,
  Poliza               varchar(20) DEFAULT '',
  Fecha_Poliza         timestamp,
  Folio_Aclaracion     varchar(30) DEFAULT '',
  Fecha_Banco          timestamp,
  Fum_Conciliacion     timestamp,
  Usuario_Conciliacion varchar(25) DEFAULT '',
  Tipo_Conciliacion    varchar(20) DEFAULT '',
  Id_Usuario           varchar(25) DEFAULT '',
  Fum                  timestamp NOT NULL DEFAULT localtimestamp,
  PRIMARY KEY (Id_Cuenta, Movimiento)
);

-- The bank statement has the books' columns.
CREATE TABLE TesMovBancos (LIKE TesMovLibros INCLUDING ALL);

-- ---------------------------------------------------------------------------------------------
-- Rebates: frmAbcRebates, frmPolizasRebates
-- ---------------------------------------------------------------------------------------------
CREATE TABLE rbt.RbtRebates (
  NumeroContrato varchar(25) PRIMARY KEY,
  Id_Empresa     varchar(15) NOT NULL DEFAULT '',
  NombreContrato varchar(150) NOT NULL DEFAULT '',
  TipoRebate     varchar(30) NOT NULL DEFAULT '',
  FechaInicio    timestamp NOT NULL,
  FechaFin       timestamp NOT NULL,
  Estatus        varchar(15) NOT NULL DEFAULT 'CAPTURA',
  Id_Usuario     varchar(25) NOT NULL DEFAULT '',
  Nota           int,
  Poliza         varchar(20) DEFAULT '',
  CPoliza        varchar(20) DEFAULT '',
  PolizaNCR      varchar(20) DEFAULT '',
  Fum            timestamp NOT NULL DEFAULT localtimestamp
);

CREATE TABLE rbt.RbtRebatesDet (
  NumeroContrato     varchar(25) NOT NULL,
  Articulo_Proveedor varchar(30) NOT NULL DEFAULT '',
  Articulo_Interno   varchar(30) NOT NULL DEFAULT '',
  Descripcion        varchar(200) NOT NULL DEFAULT '',
  Unidad_Proveedor   varchar(10) NOT NULL DEFAULT '',
  Cantidad_Proveedor numeric(18,4) NOT NULL DEFAULT 0,
  Unidad_Interno     varchar(10) NOT NULL DEFAULT '',
  Cantidad_Interno   numeric(18,4) NOT NULL DEFAULT 0,
  Rebate             numeric(18,4) NOT NULL DEFAULT 0
);

-- EstableceSqlAplicaRebate reads rbt.RebatesDet (articulo = internal article of RbtRebatesDet)
CREATE VIEW rbt.RebatesDet AS
  SELECT NumeroContrato, Articulo_Interno AS Articulo, Articulo_Proveedor, Descripcion,
         Unidad_Proveedor, Cantidad_Proveedor, Unidad_Interno, Cantidad_Interno, Rebate
  FROM rbt.RbtRebatesDet;

CREATE TABLE rbt.RbtConfiguracionRebate (
  NumeroContrato varchar(25) NOT NULL,
  Id_Sucursal    varchar(10) NOT NULL DEFAULT '',
  Id_Cliente     varchar(15) NOT NULL DEFAULT '',
  Nombre         varchar(150) NOT NULL DEFAULT ''
);

CREATE TABLE rbt.RbtAutorizacionesRebate (
  NumeroContrato      varchar(25) NOT NULL,
  UsuarioAutoriza     varchar(25) NOT NULL DEFAULT '',
  Autoriza            varchar(100) NOT NULL DEFAULT '',
  FechaSolcitud       timestamp NOT NULL DEFAULT localtimestamp,
  EstatusAutorizacion varchar(15) NOT NULL DEFAULT 'AUTORIZADO'
);

-- Invoice lines of a contract and what is still to apply
CREATE TABLE rbt.RbtAplicaRebate (
  NumeroContrato   varchar(25) NOT NULL,
  Factura          varchar(20) NOT NULL,
  Articulo         varchar(30) NOT NULL DEFAULT '',
  CantidadFactura  numeric(18,4) NOT NULL DEFAULT 0,
  CantidadAplica   numeric(18,4) NOT NULL DEFAULT 0,
  CantidadRestante numeric(18,4) NOT NULL DEFAULT 0
);

-- Claimed lines per invoice and period (yyyyMM); FacturaFirmada holds the signed invoice's picture
CREATE TABLE rbt.RbtRebateReclamado (
  NumeroContrato     varchar(25) NOT NULL,
  Factura            varchar(20) NOT NULL,
  Periodo            varchar(6) NOT NULL DEFAULT '',
  Articulo_Proveedor varchar(30) NOT NULL DEFAULT '',
  Articulo_Interno   varchar(30) NOT NULL DEFAULT '',
  Descripcion        varchar(200) NOT NULL DEFAULT '',
  Dscto              numeric(18,4) NOT NULL DEFAULT 0,
  Dscto_Interno      numeric(18,4) NOT NULL DEFAULT 0,
  Cantidad_Interno   numeric(18,4) NOT NULL DEFAULT 0,
  Facturado          numeric(18,4) NOT NULL DEFAULT 0,
  Reclamado          numeric(18,4) NOT NULL DEFAULT 0,
  Importe            numeric(18,2) NOT NULL DEFAULT 0,
  IVA                numeric(18,2) NOT NULL DEFAULT 0,
  Total              numeric(18,2) NOT NULL DEFAULT 0,
  FacturaFirmada     bytea,
  Fum                timestamp NOT NULL DEFAULT localtimestamp
);

-- Supplier credit notes (NCR) imported per contract
CREATE TABLE rbt.RbtNotasRebate (
  NumeroContrato varchar(25) NOT NULL,
  Nota           varchar(30) NOT NULL DEFAULT '',
  CFDI_UUID      varchar(40) NOT NULL DEFAULT '',
  Id_Empresa     varchar(15) NOT NULL DEFAULT '',
  Xml            text,
  Id_Usuario     varchar(25) NOT NULL DEFAULT '',
  Fum            timestamp NOT NULL DEFAULT localtimestamp
);

-- == conciliación ==
-- frmMovConciliados unions TesMovLibros.Fecha_Banco with '' (SQL Server turns '' into a date,
-- PostgreSQL refuses it for timestamp): the column holds the bank date as text.
ALTER TABLE TesMovLibros ALTER COLUMN Fecha_Banco TYPE varchar(30);

-- == cobranza ==
-- Action buttons each user may use per screen (VOficina.EvaluarAcciones): NUEVO, MODIFICAR,
-- CONSULTAR, ELIMINAR.
CREATE TABLE UsuariosAcciones (
  Id_Usuario varchar(25),
  Pantalla   varchar(60),
  Accion     varchar(20),
  PRIMARY KEY (Id_Usuario, Pantalla, Accion)
);

-- Authorization requests on customer documents (FrmCliSolicitaAutorizacion), PENDIENTE until used.
CREATE TABLE CLI_SolicitudAutorizacion (
  Id_Solicitud     serial PRIMARY KEY,
  Id_Empresa       varchar(15) NOT NULL DEFAULT '',
  Tabla            varchar(30) NOT NULL DEFAULT '',
  Movimiento       varchar(20) NOT NULL,
  TipoAutorizacion varchar(20) NOT NULL DEFAULT '',
  Documento        varchar(20) NOT NULL DEFAULT '',
  Id_Cliente       varchar(15) NOT NULL DEFAULT '',
  Id_Sucursal      varchar(10) NOT NULL DEFAULT '',
  Total            numeric(18,2) NOT NULL DEFAULT 0,
  Concepto         varchar(250) NOT NULL DEFAULT '',
  c_Motivo         varchar(2) NOT NULL DEFAULT '',
  Razon            varchar(200) NOT NULL DEFAULT '',
  FechaSolicitud   timestamp NOT NULL DEFAULT localtimestamp,
  Id_Usuario       varchar(25) NOT NULL DEFAULT '',
  Estatus          varchar(15) NOT NULL DEFAULT 'PENDIENTE'
);

-- == reportes, timbrado y correo ==
-- The stamped CFDI of a payment: XML as the PAC returned it and its stamp (TimbreFiscalDigital).
ALTER TABLE CLI_EdoCta ADD COLUMN CFDI_XML text DEFAULT '';
ALTER TABLE CLI_EdoCta ADD COLUMN CFDI_FechaTimbrado timestamp;
ALTER TABLE CLI_EdoCta ADD COLUMN CFDI_SelloCFD text DEFAULT '';
ALTER TABLE CLI_EdoCta ADD COLUMN CFDI_SelloSAT text DEFAULT '';
ALTER TABLE CLI_EdoCta ADD COLUMN CFDI_NoCertificadoSAT varchar(20) DEFAULT '';
ALTER TABLE CLI_EdoCta ADD COLUMN CFDI_CadenaSAT text DEFAULT '';
-- Contacts of customers (Tipo 'C') and suppliers (Tipo 'P') that mail goes to (FrmSelContactos).
CREATE TABLE Contactos (
  Tipo   varchar(1),
  Codigo varchar(15),
  Numero int,
  Nombre varchar(100) NOT NULL DEFAULT '',
  Email  varchar(100) NOT NULL DEFAULT '',
  PRIMARY KEY (Tipo, Codigo, Numero)
);

-- == compensación ==
-- Suppliers (compensación: TraeProveedor, frmSelProveedor); Estatus NORMAL lets them be compensated
CREATE TABLE Proveedores (
  Id_Proveedor int PRIMARY KEY,
  Nombre       varchar(150) NOT NULL DEFAULT '',
  CtaPro1      varchar(30) NOT NULL DEFAULT '',
  CtaPro2      varchar(30) NOT NULL DEFAULT '',
  Estatus      varchar(10) NOT NULL DEFAULT 'NORMAL'
);

-- Purchase orders, PENDIENTE until received (frmSelOC_Compensacion)
CREATE TABLE OrdenesCompra (
  Id_Empresa   varchar(15),
  Id_OC        varchar(20),
  Id_Sucursal  varchar(10) NOT NULL DEFAULT '',
  Id_Proveedor int NOT NULL,
  Fecha        timestamp NOT NULL DEFAULT localtimestamp,
  Total        numeric(18,2) NOT NULL DEFAULT 0,
  Estatus      varchar(10) NOT NULL DEFAULT 'PENDIENTE',
  PRIMARY KEY (Id_Empresa, Id_OC)
);

-- Purchase orders a compensation (CLI_EdoCta, serie COMP) settles
CREATE TABLE CLI_CompensacionOC (
  Cve_Documento varchar(20),
  Id_OC         varchar(20),
  Id_Empresa    varchar(15) NOT NULL DEFAULT '',
  Total         numeric(18,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (Cve_Documento, Id_OC)
);

-- Voucher assistants (CargarAsistentePolizas, Rellena_Asistente): each line puts the amount in the
-- Debe (D) or Haber (H) of its ledger account; BANCO stands for the bank account's ledger account
CREATE TABLE AsistentesPolizas (
  Id_Empresa   varchar(15),
  Asistente    varchar(50),
  Renglon      int,
  Tipo         varchar(20) NOT NULL DEFAULT '',
  Id_CuentaCtb varchar(30) NOT NULL DEFAULT '',
  Movimiento   varchar(1) NOT NULL DEFAULT 'D',
  Concepto     varchar(250) NOT NULL DEFAULT '',
  PRIMARY KEY (Id_Empresa, Asistente, Renglon)
);

-- == rebates ==
-- The invoice's CFDI XML (rbt_GetXMLRebate). RBT_CalcularCobroRebate claims the lines of FacturasDet (carta porte section).
ALTER TABLE Facturas ADD COLUMN Xml text;

-- == pólizas de rebate ==
-- Total of an imported credit note (the CFDI's Total)
ALTER TABLE rbt.RbtNotasRebate ADD COLUMN Total numeric(18,2) NOT NULL DEFAULT 0;

-- rbt.Registrar_XML_NCR (called by name, see stubs/SqlServer): registers the supplier's credit
-- note CFDI for a contract: its UUID (TimbreFiscalDigital), Serie+Folio as the note, its Total and
-- the XML. iError 1: the UUID is already registered; 2: the XML has no stamp (UUID).
CREATE FUNCTION rbt.Registrar_XML_NCR(id_empresa text, sxml text, numerocontrato text, id_usuario text,
                                      OUT ierror int, OUT msg text) LANGUAGE plpgsql AS $$
DECLARE
  x xml := xmlparse(DOCUMENT sxml);
  vUUID text := upper((xpath('//*[local-name()="TimbreFiscalDigital"]/@UUID', x))[1]::text);
  vNota text := coalesce((xpath('/*/@Serie', x))[1]::text, '') || coalesce((xpath('/*/@Folio', x))[1]::text, '');
  vTotal numeric := coalesce((xpath('/*/@Total', x))[1]::text, '0')::numeric;
BEGIN
  ierror := 0; msg := '';
  IF vUUID IS NULL THEN
    ierror := 2; msg := 'El XML de la nota ' || vNota || ' no esta timbrado (no tiene UUID)';
  ELSIF EXISTS (SELECT 1 FROM rbt.RbtNotasRebate N WHERE upper(N.CFDI_UUID) = vUUID) THEN
    ierror := 1; msg := 'La nota de credito ' || vNota || ' con UUID ' || vUUID || ' ya esta registrada';
  ELSE
    INSERT INTO rbt.RbtNotasRebate (NumeroContrato, Nota, CFDI_UUID, Id_Empresa, Xml, Id_Usuario, Total)
    VALUES (registrar_xml_ncr.numerocontrato, vNota, vUUID, registrar_xml_ncr.id_empresa, sxml, registrar_xml_ncr.id_usuario, vTotal);
  END IF;
END $$;

-- rbt.spr_GetXML_NCR: the stored XML of a contract's credit note by its UUID (NULL when none).
CREATE FUNCTION rbt.spr_GetXML_NCR(numerocontrato text, uuid text, OUT sxml text, OUT ierror int, OUT msg text)
  LANGUAGE sql AS $$
  SELECT (SELECT N.Xml FROM rbt.RbtNotasRebate N WHERE N.NumeroContrato = $1 AND upper(N.CFDI_UUID) = upper($2) LIMIT 1), 0, ''
$$;


-- == comisiones ==
-- frmComisiones: the salesperson of each invoice, salespeople with their region (NORTE, OCCIDENTE,
-- GENERAL), the three factor tables, the litre objectives and the lists of what earns no
-- commission. The litres and cost of each invoice line are added to FacturasDet after the carta
-- porte section creates it further down.
ALTER TABLE Facturas ADD COLUMN Id_Vendedor varchar(15) NOT NULL DEFAULT '';
CREATE TABLE com.Vendedores (
  Id_Vendedor varchar(15) PRIMARY KEY,
  Nombre      varchar(150) NOT NULL DEFAULT '',
  Region      varchar(20) NOT NULL DEFAULT 'GENERAL'
);
CREATE TABLE com.MargBruto (Ubta numeric(9,2) NOT NULL, Factor numeric(9,4) NOT NULL, Escala varchar(20) NOT NULL DEFAULT '');
CREATE TABLE com.EscVolVendido (Volumen numeric(9,2) NOT NULL, Factor numeric(9,4) NOT NULL);
CREATE TABLE com.DiasCartera (Cartera varchar(20) NOT NULL DEFAULT '', Dias int NOT NULL, Factor numeric(9,4) NOT NULL);
CREATE TABLE com.ObjetivosVendedor (
  Empresa     varchar(15) NOT NULL DEFAULT '',
  Id_Region   varchar(20) NOT NULL DEFAULT '',
  Id_Vendedor varchar(15) NOT NULL,
  Vendedor    varchar(150) NOT NULL DEFAULT '',
  Ejercicio   int NOT NULL,
  Periodo     int NOT NULL,
  Litros      numeric(18,2) NOT NULL DEFAULT 0,
  UsuarioAlta varchar(25) NOT NULL DEFAULT '',
  FechaAlta   timestamp NOT NULL DEFAULT localtimestamp,
  PRIMARY KEY (Ejercicio, Periodo, Id_Vendedor)
);
CREATE TABLE com.VendedoresSCOM (Id_Vendedor varchar(15) PRIMARY KEY, Nombre varchar(150) NOT NULL DEFAULT '', UsuarioAlta varchar(25) NOT NULL DEFAULT '', FechaAlta timestamp NOT NULL DEFAULT localtimestamp);
CREATE TABLE com.ClientesSCOM (Id_Cliente varchar(15) PRIMARY KEY, Nombre varchar(150) NOT NULL DEFAULT '', UsuarioAlta varchar(25) NOT NULL DEFAULT '', FechaAlta timestamp NOT NULL DEFAULT localtimestamp);
CREATE TABLE com.ArticulosSCOM (Articulo varchar(30) PRIMARY KEY, Nombre varchar(150) NOT NULL DEFAULT '', UsuarioAlta varchar(25) NOT NULL DEFAULT '', FechaAlta timestamp NOT NULL DEFAULT localtimestamp);

-- == carta porte ==
-- Invoice lines: the goods a carta porte takes from its invoice (Facturas.Movimiento)
CREATE TABLE FacturasDet (
  Movimiento    varchar(20),
  Renglon       int,
  Articulo      varchar(30) NOT NULL DEFAULT '',
  Descripcion   varchar(1000) NOT NULL DEFAULT '',
  Cantidad      numeric(18,4) NOT NULL DEFAULT 0,
  Precio        numeric(18,4) NOT NULL DEFAULT 0,
  Importe       numeric(18,2) NOT NULL DEFAULT 0,
  ClaveProdServ varchar(10) NOT NULL DEFAULT '',
  ClaveUnidad   varchar(5) NOT NULL DEFAULT '',
  Unidad        varchar(20) NOT NULL DEFAULT '',
  PesoKg        numeric(18,3) NOT NULL DEFAULT 0,
  PRIMARY KEY (Movimiento, Renglon)
);

-- A carta porte (CFDI traslado with the CartaPorte complement) made from an invoice.
-- Estatus PENDIENTE, TIMBRADA, TERMINADA; XmlSinTimbrar is the XML to stamp, XmlSellado the stamped one.
CREATE TABLE CartaPorte (
  LlaveCartaPorte varchar(36) PRIMARY KEY,
  Id_Empresa      varchar(15) NOT NULL,
  Id_Sucursal     varchar(10) NOT NULL,
  Factura         varchar(20) NOT NULL,
  Estatus         varchar(10) NOT NULL DEFAULT 'PENDIENTE',
  Usuario         varchar(25) NOT NULL DEFAULT '',
  FechaCreacion   timestamp NOT NULL DEFAULT localtimestamp,
  XmlSinTimbrar   text,
  XmlSellado      text,
  TimbreFiscal    text,
  Uuid            varchar(40),
  FechaTimbrado   timestamp,
  FechaTerminado  timestamp
);

-- Its goods: DescripcionInterna as on the invoice, Descripcion as cleaned for the XML
CREATE TABLE CartaPorteMercancias (
  IdInterno          serial PRIMARY KEY,
  LlaveCartaPorte    varchar(36) NOT NULL,
  Renglon            int NOT NULL DEFAULT 0,
  Articulo           varchar(30) NOT NULL DEFAULT '',
  DescripcionInterna varchar(1000) NOT NULL DEFAULT '',
  Descripcion        varchar(1000) NOT NULL DEFAULT '',
  ClaveProdServ      varchar(10) NOT NULL DEFAULT '',
  ClaveUnidad        varchar(5) NOT NULL DEFAULT '',
  Unidad             varchar(20) NOT NULL DEFAULT '',
  Cantidad           numeric(18,4) NOT NULL DEFAULT 0,
  PesoKg             numeric(18,3) NOT NULL DEFAULT 0,
  Precio             numeric(18,4) NOT NULL DEFAULT 0,
  Importe            numeric(18,2) NOT NULL DEFAULT 0
);

-- Comisiones: what the commission reads of each invoice line (FacturasDet is created just above).
ALTER TABLE FacturasDet ADD COLUMN Litros numeric(18,4) NOT NULL DEFAULT 0, ADD COLUMN Costo numeric(18,2) NOT NULL DEFAULT 0;
