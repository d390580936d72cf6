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


-- == issue 5 conciliación ==

-- == issue 6 cobranza ==

-- == issue 7 reportes, timbrado y correo ==

-- == issue 8 compensación ==

-- == issue 9 rebates ==

-- == issue 10 pólizas de rebate ==

-- == issue 11 comisiones ==

-- == issue 12 carta porte ==

