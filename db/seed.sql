-- Catalog rows the program needs to start (loaded after schema.sql).
SET search_path = dbo, public;

INSERT INTO Empresas (Id_Empresa, Nombre, RFC, RegimenFiscal, CodigoPostal, Direccion, Telefono) VALUES
  ('1', 'ESCUELA KEMPER URGATE', 'EKU9003173C9', '601', '26015', 'AV. PRINCIPAL 100', '8711234567');

INSERT INTO Usuarios (Id_Usuario, Nombre, TipoPerfil, Grupo, Mail, Password, Id_Empresa) VALUES
  ('1', 'ADMINISTRADOR', 'ADMINISTRADOR', 'ADMINISTRADORES', 'admin@127.0.0.1', '', '1');

INSERT INTO Catalogos (Catalogo, Clave, Descripcion) VALUES
  ('MONEDA', 'MXN', 'PESOS'),
  ('MONEDA', 'USD', 'DOLARES'),
  ('FORMAPAGO', '01', 'Efectivo'),
  ('FORMAPAGO', '02', 'Cheque nominativo'),
  ('FORMAPAGO', '03', 'Transferencia electrónica de fondos'),
  ('FORMAPAGO', '04', 'Tarjeta de crédito'),
  ('FORMAPAGO', '17', 'Compensación'),
  ('FORMAPAGO', '28', 'Tarjeta de débito'),
  ('FORMAPAGO', '99', 'Por definir'),
  ('USO_CFDI_PAGO', 'CP01', 'Pagos'),
  ('USO_CFDI_PAGO', 'G03', 'Gastos en general'),
  ('TIPO_RELACION_CFDI_PAGO', '04', 'Sustitución de los CFDI previos');

INSERT INTO Sucursales (Id_Sucursal, Id_Empresa, Nombre, Tipo) VALUES
  ('01', '1', 'MATRIZ', 'CLIENTES'),
  ('02', '1', 'SUCURSAL NORTE', 'CLIENTES');

INSERT INTO Bancos (Id_Banco, Nombre, RFC) VALUES
  ('BANAMEX', 'BANCO NACIONAL DE MEXICO', 'BNM840515VB1'),
  ('BBVA', 'BBVA MEXICO', 'BBA830831LJ2');

INSERT INTO CtaBancos (Id_Cuenta, Id_Empresa, Id_Sucursal, Id_Banco, Cuenta, Nombre, Moneda) VALUES
  (1, '1', '01', 'BANAMEX', '0123456789', 'BANAMEX PESOS', 'MXN'),
  (2, '1', '01', 'BBVA', '0987654321', 'BBVA DOLARES', 'USD');

INSERT INTO GruposCtas (Id_Usuario, Id_Cuenta) VALUES ('1', 1), ('1', 2);

-- Llave1 of the conciliation parameters is the account as Format(Id_Cuenta, "0000")
INSERT INTO Parametros (Parametro, Llave1, Modulo, Descripcion, Valor) VALUES
  ('CONCILIACION_FORZADA', '0001', 'TESORERIA', 'Permite conciliar movimientos con diferencia', 'NO'),
  ('CONCILIACION_FORZADA', '0002', 'TESORERIA', 'Permite conciliar movimientos con diferencia', 'NO'),
  ('CONCILIAR_ENTREGADO', '0001', 'TESORERIA', 'Cheques de libros se concilian solo ya entregados', 'NO'),
  ('CONCILIAR_ENTREGADO', '0002', 'TESORERIA', 'Cheques de libros se concilian solo ya entregados', 'NO'),
  ('ARTICULO_ACTIVIDAD', 'CVEPRODSERV', 'CLIENTES', 'Clave producto/servicio de los pagos', '84111506'),
  ('ARTICULO_ACTIVIDAD', 'DESCRIPCION', 'CLIENTES', 'Descripción del concepto de los pagos', 'Pago'),
  ('ARTICULO_ACTIVIDAD', 'UNIDAD', 'CLIENTES', 'Clave de unidad de los pagos', 'ACT');


-- == cobranza ==
-- Ledger accounts of the payments' vouchers: each bank account's and the customers' one.
INSERT INTO CuentasCtb (Id_Empresa, Id_CuentaCtb, Nombre) VALUES
  ('1', '1102-001', 'BANCOS BANAMEX PESOS'),
  ('1', '1102-002', 'BANCOS BBVA DOLARES'),
  ('1', '1105-001', 'CLIENTES NACIONALES') ON CONFLICT DO NOTHING;
UPDATE CtaBancos SET Id_CuentaCtb = '1102-001' WHERE Id_Cuenta = 1 AND Id_CuentaCtb = '';
UPDATE CtaBancos SET Id_CuentaCtb = '1102-002' WHERE Id_Cuenta = 2 AND Id_CuentaCtb = '';
INSERT INTO Parametros (Parametro, Modulo, Descripcion, Valor) VALUES
  ('CUENTA_CLIENTES', 'CLIENTES', 'Cuenta contable de clientes de las pólizas de cobranza', '1105-001') ON CONFLICT DO NOTHING;
-- Series of the payments (SERIE 'TESO') and their vouchers.
INSERT INTO Series (Id_Empresa, Serie, Nombre) VALUES ('1', 'TESO', 'COBRANZA') ON CONFLICT DO NOTHING;

-- == compensación ==
INSERT INTO Catalogos (Catalogo, Clave, Descripcion) VALUES ('METODOPAGO_COMPENSACION', '17', 'Compensación');

-- The dollar assistant credits foreign customers (the bank accounts' ledger accounts are in the cobranza section)
INSERT INTO CuentasCtb (Id_Empresa, Id_CuentaCtb, Nombre) VALUES ('1', '1105-002', 'CLIENTES EXTRANJEROS') ON CONFLICT DO NOTHING;

INSERT INTO AsistentesPolizas (Id_Empresa, Asistente, Renglon, Tipo, Id_CuentaCtb, Movimiento, Concepto) VALUES
  ('1', 'COMP_PESOS', 1, 'Depositos', 'BANCO', 'D', 'COMPENSACION'),
  ('1', 'COMP_PESOS', 2, 'Depositos', '1105-001', 'H', 'COMPENSACION CLIENTE'),
  ('1', 'COMP_DLLS', 1, 'Depositos', 'BANCO', 'D', 'COMPENSACION'),
  ('1', 'COMP_DLLS', 2, 'Depositos', '1105-002', 'H', 'COMPENSACION CLIENTE');

-- == pólizas de rebate ==
-- Accounts of the rebate provision voucher (RBT_Genera_Nota_Provision)
INSERT INTO CuentasCtb (Id_Empresa, Id_CuentaCtb, Nombre) VALUES
  ('1', '1150-001', 'REBATES POR COBRAR'),
  ('1', '4150-001', 'INGRESOS POR REBATES'),
  ('1', '2160-001', 'IVA PENDIENTE DE TRASLADAR');
INSERT INTO Parametros (Parametro, Llave1, Modulo, Descripcion, Valor) VALUES
  ('CTA_REBATE', 'POR_COBRAR', 'REBATES', 'Cuenta de rebates por cobrar (cargo de la provision)', '1150-001'),
  ('CTA_REBATE', 'INGRESO', 'REBATES', 'Cuenta de ingresos por rebates (abono de la provision)', '4150-001'),
  ('CTA_REBATE', 'IVA', 'REBATES', 'Cuenta de IVA pendiente del rebate (abono de la provision)', '2160-001');


-- == carta porte ==

INSERT INTO Catalogos (Catalogo, Clave, Descripcion) VALUES
  ('ESTATUS_CARTAPORTE', 'PENDIENTE', 'Importada de la factura, por timbrar'),
  ('ESTATUS_CARTAPORTE', 'TIMBRADA', 'Timbrada'),
  ('ESTATUS_CARTAPORTE', 'TERMINADA', 'Terminada'),
  ('REGIMEN_FISCAL', '601', 'General de Ley Personas Morales');

-- Companies that generate carta porte (Llave1 company), the clean-up pattern of the goods'
-- descriptions, the actions each status allows (Llave1 status, Llave2 action) and what the PDF
-- reads (Llave1 column: patterns on the stamped XML, format templates, fixed texts).
INSERT INTO Parametros (Parametro, Llave1, Llave2, Modulo, Descripcion, Valor) VALUES
  ('CARTAPORTE_EMPRESA', '1', '', 'CARTAPORTE', 'La empresa genera carta porte', 'SI'),
  ('CARTAPORTE_LIMPIEZA', '', '', 'CARTAPORTE', 'Caracteres que se quitan de la descripción de las mercancías', '[|"''*#~^]'),
  ('CARTAPORTE_ACCESO', 'PENDIENTE', 'EXPORTAR', 'CARTAPORTE', '', 'SI'),
  ('CARTAPORTE_ACCESO', 'PENDIENTE', 'REGENERAR', 'CARTAPORTE', '', 'SI'),
  ('CARTAPORTE_ACCESO', 'PENDIENTE', 'TIMBRAR', 'CARTAPORTE', '', 'SI'),
  ('CARTAPORTE_ACCESO', 'TIMBRADA', 'EXPORTAR', 'CARTAPORTE', '', 'SI'),
  ('CARTAPORTE_ACCESO', 'TIMBRADA', 'PDF', 'CARTAPORTE', '', 'SI'),
  ('CARTAPORTE_ACCESO', 'TIMBRADA', 'TERMINAR', 'CARTAPORTE', '', 'SI'),
  ('CARTAPORTE_ACCESO', 'TERMINADA', 'EXPORTAR', 'CARTAPORTE', '', 'SI'),
  ('CARTAPORTE_ACCESO', 'TERMINADA', 'PDF', 'CARTAPORTE', '', 'SI'),
  ('CARTAPORTE_PDF', 'regExpExtraccion', '', 'CARTAPORTE', 'Valor entre comillas del atributo hallado', '"[^"]*"'),
  ('CARTAPORTE_PDF', 'regExpCertificado', '', 'CARTAPORTE', 'Certificado del emisor', '\sCertificado="[^"]*"'),
  ('CARTAPORTE_PDF', 'noCertificado', '', 'CARTAPORTE', 'Número de certificado del emisor', '\sNoCertificado="[^"]*"'),
  ('CARTAPORTE_PDF', 'regExpSelloCFDI', '', 'CARTAPORTE', 'Sello del CFDI', '\sSello="[^"]*"'),
  ('CARTAPORTE_PDF', 'regExpSelloSAT', '', 'CARTAPORTE', 'Sello del SAT', '\sSelloSAT="[^"]*"'),
  ('CARTAPORTE_PDF', 'regExpFechaTimbrado', '', 'CARTAPORTE', 'Fecha de timbrado', '\sFechaTimbrado="[^"]*"'),
  ('CARTAPORTE_PDF', 'regExpCertificadoSAT', '', 'CARTAPORTE', 'Número de certificado del SAT', '\sNoCertificadoSAT="[^"]*"'),
  ('CARTAPORTE_PDF', 'regExpUuid', '', 'CARTAPORTE', 'Folio fiscal', '\sUUID="[^"]*"'),
  ('CARTAPORTE_PDF', 'qr', '', 'CARTAPORTE', '{0} uuid, {1} RFC emisor, {2} RFC receptor, {3} total, {4} últimos 8 del sello',
   'https://verificacfdi.facturaelectronica.sat.gob.mx/default.aspx?id={0}&re={1}&rr={2}&tt={3}&fe={4}'),
  ('CARTAPORTE_PDF', 'cadenaComplementoSellos', '', 'CARTAPORTE', '{0} certificado SAT, {1} sello CFDI, {2} sello SAT',
   'No. de serie del certificado del SAT: {0} | Sello digital del CFDI: {1} | Sello del SAT: {2}'),
  ('CARTAPORTE_PDF', 'informacionPie', '', 'CARTAPORTE', '{0} uuid, {1} fecha timbrado, {2} y {3} certificados, {4} régimen, {5} lugar',
   'Folio fiscal: {0} | Fecha de certificación: {1} | No. de certificado del emisor: {2} | No. de certificado del SAT: {3} | Régimen fiscal: {4} | Lugar de expedición: {5}'),
  ('CARTAPORTE_PDF', 'finalPagina', '', 'CARTAPORTE', 'Leyenda final', 'Este documento es una representación impresa de un CFDI de traslado con complemento Carta Porte'),
  ('CARTAPORTE_PDF', 'versionComplemento', '', 'CARTAPORTE', 'Versión del complemento Carta Porte', '3.1'),
  ('CARTAPORTE_PDF', 'versionTraslado', '', 'CARTAPORTE', 'Versión del CFDI de traslado', '4.0'),
  ('CARTAPORTE_PDF', 'totalEnLetras', '', 'CARTAPORTE', 'Total de un traslado (siempre cero)', 'CERO PESOS 00/100 M.N.');
