Imports System.Data.SqlClient

''' <summary>
''' Collections (cobranza): catalogs of the capture screens, customer look-ups, and the life of a
''' payment in CLI_EdoCta (SERIE 'TESO', TipoDoc 'PAGO'): capture with its voucher lines in
''' PolizasCapturaDet, posting to Polizas/PolizasDet and the bank books (TesMovLibros),
''' cancellation, and undoing an application to an invoice (CLIAPLICACION).
''' </summary>
Partial Module Conexiones

#Region "Ayudas de cobranza"
    Private Function CobComando(ByVal Sql As String, ByVal Trans As SqlTransaction, ByVal ParamArray Valores() As Object) As SqlCommand
        Dim Cmd As New SqlCommand(Sql, If(Trans Is Nothing, Glb_cnnServer, Trans.Connection), Trans)
        For i As Integer = 0 To Valores.Length - 1
            Cmd.Parameters.AddWithValue("@p" & i, If(Valores(i), DBNull.Value))
        Next
        Return Cmd
    End Function

    Private Function CobTabla(ByVal Sql As String, ByVal Trans As SqlTransaction, ByVal ParamArray Valores() As Object) As DataTable
        Dim dt As New DataTable
        Using dr As SqlDataReader = CobComando(Sql, Trans, Valores).ExecuteReader
            dt.Load(dr)
        End Using
        Return dt
    End Function

    Private Function CobEjecutar(ByVal Sql As String, ByVal Trans As SqlTransaction, ByVal ParamArray Valores() As Object) As Integer
        Return CobComando(Sql, Trans, Valores).ExecuteNonQuery
    End Function

    ''' <summary>An amount as the screens show it ("$1,850.00", "1850"); 0 when empty.</summary>
    Private Function CobImporte(ByVal Texto As String) As Decimal
        If IsNumeric(Texto) Then Return CDec(Texto)
        Return 0
    End Function

    ''' <summary>Fills a combo from a table with columns Clave and Texto.</summary>
    Private Sub CobLlenarCombo(ByVal Cbo As ComboBox, ByVal dt As DataTable)
        Cbo.DataSource = Nothing
        Cbo.Items.Clear()
        Cbo.DisplayMember = "Texto"
        Cbo.ValueMember = "Clave"
        Cbo.DataSource = dt
    End Sub
#End Region

#Region "Catálogos"
    ''' <summary>Shows the refresh button of a list.</summary>
    Public Sub btnMostrar(ByVal Boton As Button)
        Boton.Visible = True
        Boton.Enabled = True
    End Sub

    ''' <summary>Banks: text and value Id_Banco (the name BancoOrigen keeps).</summary>
    Public Sub CargarBancos(ByVal Cbo As ComboBox)
        CobLlenarCombo(Cbo, CobTabla("SELECT Id_Banco AS Clave, Id_Banco AS Texto FROM Bancos ORDER BY Id_Banco", Nothing))
    End Sub

    ''' <summary>RFC of a bank; "" when unknown.</summary>
    Public Function TraeRFCBanco(ByVal Banco As Object) As String
        Dim Rfc As Object = CobComando("SELECT Rfc FROM Bancos WHERE Id_Banco = @p0", Nothing, If(Banco, "").ToString.Trim).ExecuteScalar
        If Rfc Is Nothing OrElse IsDBNull(Rfc) Then Return ""
        Return Rfc.ToString.Trim
    End Function

    ''' <summary>
    ''' SAT catalogs of the payment CFDI (Catalogos): USO_CFDI_PAGO, FORMAPAGO, MONEDA (value the
    ''' code MXN, USD…, text the currency's name) and TIPO_RELACION_CFDI_PAGO. Todos puts "TODOS"
    ''' (value "") first.
    ''' </summary>
    Public Sub pubRellenarCboCatalogos(ByVal Cbo As ComboBox, ByVal Catalogo As String, ByVal Todos As Boolean)
        Dim Texto As String = If(UCase(Catalogo) = "MONEDA", "Descripcion", "Clave + ' - ' + Descripcion")
        Dim dt As DataTable = CobTabla("SELECT Clave, " & Texto & " AS Texto FROM Catalogos WHERE Catalogo = @p0 ORDER BY Clave", Nothing, UCase(Catalogo))
        If Todos Then
            Dim Fila As DataRow = dt.NewRow
            Fila("Clave") = ""
            Fila("Texto") = "TODOS"
            dt.Rows.InsertAt(Fila, 0)
        End If
        CobLlenarCombo(Cbo, dt)
    End Sub

    ''' <summary>
    ''' The company's branches of a type (all types when Tipo is empty); text and value
    ''' Id_Sucursal. Todas puts "TODAS" first.
    ''' </summary>
    Public Sub pubRellenarCboSucursales(ByVal Cbo As ComboBox, ByVal Todas As Boolean, ByVal Tipo As String)
        Dim dt As DataTable = CobTabla("SELECT Id_Sucursal AS Clave, Id_Sucursal AS Texto FROM Sucursales WHERE Id_Empresa = @p0 AND (@p1 = '' OR Tipo = @p1) ORDER BY Id_Sucursal", Nothing, Glb_Id_Empresa.Trim, If(Tipo, "").Trim)
        If Todas Then
            Dim Fila As DataRow = dt.NewRow
            Fila("Clave") = "TODAS"
            Fila("Texto") = "TODAS"
            dt.Rows.InsertAt(Fila, 0)
        End If
        CobLlenarCombo(Cbo, dt)
    End Sub

    ''' <summary>
    ''' The concept every payment CFDI carries (parameters ARTICULO_ACTIVIDAD): (0) product/service
    ''' key, (1) description, (2) unit key.
    ''' </summary>
    Public Function pubTraerArticuloActividad() As String()
        Dim Articulo(2) As String
        Dim Llaves() As String = {"CVEPRODSERV", "DESCRIPCION", "UNIDAD"}
        For i As Integer = 0 To 2
            Articulo(i) = If(CobComando("SELECT Valor FROM Parametros WHERE Parametro = 'ARTICULO_ACTIVIDAD' AND Llave1 = @p0", Nothing, Llaves(i)).ExecuteScalar, "").ToString.Trim
        Next
        Return Articulo
    End Function

    ''' <summary>A date as text for the data functions: Opcion 0 date and time, otherwise the date.</summary>
    Public Function Pub_FechayHora_Str(ByVal Fecha As Date, ByVal Opcion As Integer) As String
        If Opcion = 0 Then Return Format(Fecha, "yyyy-MM-dd HH:mm:ss")
        Return Format(Fecha, "yyyy-MM-dd")
    End Function
#End Region

#Region "Clientes"
    ''' <summary>
    ''' Loads the customer (of the branch, when given) into the NetVariables customer globals;
    ''' Glb_iExisteCliente 1 when found, 0 and empty globals when not.
    ''' </summary>
    Private Function CobCargaCliente(ByVal Cliente As String, ByVal Sucursal As String) As Boolean
        Dim dt As DataTable = CobTabla("SELECT Id_Cliente, Nombre, Rfc, Estatus, c_FormaPago, c_MetodoPago FROM Clientes WHERE Id_Cliente = @p0 AND (@p1 = '' OR Id_Sucursal = @p1)", Nothing, If(Cliente, "").Trim, If(Sucursal, "").Trim)
        Dim Existe As Boolean = dt.Rows.Count > 0
        Dim Campo = Function(Nombre As String) If(Existe, dt.Rows(0)(Nombre).ToString.Trim, "")
        Glb_iExisteCliente = If(Existe, 1, 0)
        Glb_IdCliente = Campo("Id_Cliente")
        Glb_NombreCliente = Campo("Nombre")
        Glb_RfcCliente = Campo("Rfc")
        Glb_EstatusCliente = Campo("Estatus")
        Glb_c_FormaDePagoCliente = Campo("c_FormaPago")
        Glb_c_MetodoDePagoCliente = Campo("c_MetodoPago")
        Return Existe
    End Function

    Public Sub CLI_SP_TraerDatosxClientexSucursal(ByVal Sucursal As String, ByVal Cliente As String)
        CobCargaCliente(Cliente, Sucursal)
    End Sub

    ''' <summary>The customer's data: (0) "1" found / "0" not, (1) name, (2) RFC, (3) status.</summary>
    Public Function CLI_SP_TraerDatosxCliente(ByVal Cliente As String) As String()
        Dim Existe As Boolean = CobCargaCliente(Cliente, "")
        Return New String() {If(Existe, "1", "0"), Glb_NombreCliente, Glb_RfcCliente, Glb_EstatusCliente}
    End Function
#End Region

#Region "Pagos"
    ''' <summary>
    ''' A document of the company in CLI_EdoCta: (0) "0" when not found ("1" when found),
    ''' (1) status, (2) document type ("PAGO" for payments), (3) authorization flag (TempAutorizado),
    ''' (4) pending action (TempAccion), (5) customer.
    ''' </summary>
    Public Function DameEstatusCLI_EdoCta(ByVal Movimiento As String) As String()
        Dim Datos() As String = {"0", "", "", "", "", ""}
        Dim dt As DataTable = CobTabla("SELECT sEstatus, TipoDoc, Coalesce(TempAutorizado,'') AS Autorizado, Coalesce(TempAccion,'') AS Accion, Id_Cliente FROM CLI_EdoCta WHERE Id_Empresa = @p0 AND Cve_Documento = @p1", Nothing, Glb_Id_Empresa.Trim, If(Movimiento, "").Trim)
        If dt.Rows.Count > 0 Then
            Datos(0) = "1"
            For i As Integer = 0 To 4
                Datos(i + 1) = dt.Rows(0)(i).ToString.Trim
            Next
        End If
        Return Datos
    End Function

    ''' <summary>
    ''' Rewrites the capture voucher lines of a payment: the bank account's ledger account takes
    ''' the amount in pesos as a debit, the customers' account (parameter CUENTA_CLIENTES) as a
    ''' credit.
    ''' </summary>
    Private Sub CobPolizaCaptura(ByVal Movimiento As String, ByVal Trans As SqlTransaction)
        Dim P As DataRow = CobTabla("SELECT S.Id_Empresa, S.Id_Sucursal, S.Poliza, S.Concepto, S.Total_MN, B.Id_CuentaCtb AS CtaBanco, " &
            " Coalesce((SELECT Valor FROM Parametros WHERE Parametro = 'CUENTA_CLIENTES'), '') AS CtaCliente " &
            " FROM CLI_EdoCta S INNER JOIN CtaBancos B ON B.Id_Cuenta = S.Id_CuentaBancos WHERE S.Cve_Documento = @p0", Trans, Movimiento).Rows(0)
        CobEjecutar("DELETE FROM PolizasCapturaDet WHERE Poliza = @p0", Trans, P("Poliza"))
        Dim Renglon As Integer = 0
        For Each Linea In {New With {.Cuenta = P("CtaBanco"), .Debe = CDec(P("Total_MN")), .Haber = 0D},
                           New With {.Cuenta = P("CtaCliente"), .Debe = 0D, .Haber = CDec(P("Total_MN"))}}
            Renglon += 1
            CobEjecutar("INSERT INTO PolizasCapturaDet (Id_Empresa, Poliza, Id_Sucursal, Renglon, Id_CuentaCtb, NomCuenta, Debe, Haber, Referencia, Concepto) " &
                " SELECT @p0, @p1, @p2, @p3, @p4, Coalesce((SELECT Nombre FROM CuentasCtb WHERE Id_Empresa = @p0 AND Id_CuentaCtb = @p4), ''), @p5, @p6, @p7, @p8", Trans,
                P("Id_Empresa"), P("Poliza"), P("Id_Sucursal"), Renglon, Linea.Cuenta, Linea.Debe, Linea.Haber, Movimiento, P("Concepto"))
        Next
    End Sub

    ''' <summary>Code of a currency given as code or name ("USD" or "DOLARES").</summary>
    Private Function CobMoneda(ByVal Moneda As String, ByVal Trans As SqlTransaction) As String
        Dim Clave As Object = CobComando("SELECT Clave FROM Catalogos WHERE Catalogo = 'MONEDA' AND (Clave = @p0 OR Descripcion = @p0)", Trans, If(Moneda, "").Trim).ExecuteScalar
        Return If(Clave Is Nothing, If(Moneda, "").Trim, Clave.ToString.Trim)
    End Function

    ''' <summary>
    ''' Saves a new payment in CAPTURA with its capture voucher. Datos: (0) company, (1) branch,
    ''' (2) date, (3) customer, (4) concept, (5) origin bank, (6) origin account, (7) operation,
    ''' (8) bank account, (9) CFDI use, (10) product key, (11) payment form, (12) unit,
    ''' (13) currency, (14) exchange rate, (15) pesos, (16) dollars, (18) accounting date,
    ''' (19) paid in dollars. Returns (0) the new key, (1) its voucher, (2) "0" on success,
    ''' (3) the error.
    ''' </summary>
    Public Function CLI_SP_InsertaRegistroPago(ByVal Datos() As String) As String()
        Dim Resultado() As String = {"", "", "1", "", ""}
        Dim Trans As SqlTransaction = Nothing
        Try
            Trans = Glb_cnnServer.BeginTransaction
            Dim Numero As Integer = CInt(CobComando("SELECT Count(*) FROM CLI_EdoCta WHERE Serie = 'TESO'", Trans).ExecuteScalar)
            Dim Clave As String
            Do
                Numero += 1
                Clave = "TESO" & Format(Numero, "000000")
            Loop While CInt(CobComando("SELECT Count(*) FROM CLI_EdoCta WHERE Cve_Documento = @p0", Trans, Clave).ExecuteScalar) > 0
            Dim Moneda As String = CobMoneda(Datos(13), Trans)
            Dim Pesos As Decimal = CobImporte(Datos(15))
            Dim Dolares As Decimal = CobImporte(Datos(16))
            CobEjecutar("INSERT INTO CLI_EdoCta (Id_Empresa, Cve_Documento, Serie, Id_Sucursal, Id_Cliente, Fecha, FechaPoliza, TipoDoc, sEstatus, Concepto, " &
                " BancoOrigen, RfcBancoOrigen, NoCtaPago, Operacion, Referencia, Id_CuentaBancos, c_UsoCFDI, c_ClaveProdServ, c_FormaPago, c_ClaveUnidad, c_Moneda, Moneda, " &
                " TCambio, Total, Total_MN, Total_Ext, ChkPagoDls, Poliza, Id_Usuario, Fum) " &
                " SELECT @p0, @p1, @p2, @p3, @p4, @p5, @p6, 'PAGO', 'CAPTURA', @p7, @p8, Coalesce((SELECT Rfc FROM Bancos WHERE Id_Banco = @p8), ''), @p9, @p10, @p10, @p11, " &
                " @p12, @p13, @p14, @p15, @p16, Coalesce((SELECT Descripcion FROM Catalogos WHERE Catalogo = 'MONEDA' AND Clave = @p16), @p16), @p17, @p18, @p19, @p20, @p21, @p1, @p22, getdate()", Trans,
                Datos(0), Clave, "TESO", Datos(1), Datos(3), CDate(Datos(2)), CDate(Datos(18)), Datos(4), If(Datos(5), ""), If(Datos(6), ""), If(Datos(7), ""),
                CInt(Val(Datos(8))), If(Datos(9), "CP01"), Datos(10), Datos(11), Datos(12), Moneda, CDec(Val(If(Datos(14), "1"))),
                If(Moneda = "MXN", Pesos, Dolares), Pesos, Dolares, CInt(Val(Datos(19))), Glb_Usuario.Trim)
            CobPolizaCaptura(Clave, Trans)
            Trans.Commit()
            Resultado(0) = Clave
            Resultado(1) = Clave
            Resultado(2) = "0"
        Catch ex As Exception
            If Trans IsNot Nothing Then Trans.Rollback()
            Resultado(3) = ex.Message
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( CLI_SP_InsertaRegistroPago )")
        End Try
        Return Resultado
    End Function

    ''' <summary>
    ''' Changes a payment still in CAPTURA and rewrites its capture voucher. Datos: (0) company,
    ''' (1) key, (2) bank account, (3) concept, (4) date, (5) currency, (6) exchange rate,
    ''' (7) pesos, (8) payment form, (9) origin account, (10) origin bank, (13) dollars; cobranza
    ''' sends 16 values ((11) bank RFC, (14) accounting date, (15) paid in dollars), compensación
    ''' 14 ((11) reference). Returns (0) "0" on success, (1) the error.
    ''' </summary>
    Public Function CLI_SP_ModificaRegistroPago(ByVal Datos() As String) As String()
        Dim Resultado() As String = {"1", "", ""}
        Dim Trans As SqlTransaction = Nothing
        Try
            Trans = Glb_cnnServer.BeginTransaction
            Dim Moneda As String = CobMoneda(Datos(5), Trans)
            Dim Pesos As Decimal = CobImporte(Datos(7))
            Dim Dolares As Decimal = CobImporte(Datos(13))
            Dim Cambios As Integer = CobEjecutar("UPDATE CLI_EdoCta SET Id_CuentaBancos = @p2, Concepto = @p3, Fecha = @p4, c_Moneda = @p5, " &
                " Moneda = Coalesce((SELECT Descripcion FROM Catalogos WHERE Catalogo = 'MONEDA' AND Clave = @p5), @p5), TCambio = @p6, Total = @p7, Total_MN = @p8, Total_Ext = @p9, " &
                " c_FormaPago = @p10, NoCtaPago = @p11, BancoOrigen = @p12, Id_Usuario = @p13, Fum = getdate() " &
                " WHERE Id_Empresa = @p0 AND Cve_Documento = @p1 AND sEstatus = 'CAPTURA'", Trans,
                Datos(0), Datos(1), CInt(Val(Datos(2))), Datos(3), CDate(Datos(4)), Moneda, CDec(Val(If(Datos(6), "1"))),
                If(Moneda = "MXN", Pesos, Dolares), Pesos, Dolares, Datos(8), If(Datos(9), ""), If(Datos(10), ""), Glb_Usuario.Trim)
            If Cambios = 0 Then Throw New ApplicationException("El registro " & Datos(1) & " no existe o no esta en CAPTURA")
            If Datos.Length > 15 Then
                CobEjecutar("UPDATE CLI_EdoCta SET RfcBancoOrigen = @p1, FechaPoliza = @p2, ChkPagoDls = @p3 WHERE Cve_Documento = @p0", Trans,
                            Datos(1), If(Datos(11), ""), CDate(Datos(14)), CInt(Val(Datos(15))))
            Else
                CobEjecutar("UPDATE CLI_EdoCta SET Referencia = @p1 WHERE Cve_Documento = @p0", Trans, Datos(1), If(Datos(11), ""))
            End If
            CobPolizaCaptura(Datos(1), Trans)
            Trans.Commit()
            Resultado(0) = "0"
        Catch ex As Exception
            If Trans IsNot Nothing Then Trans.Rollback()
            Resultado(1) = ex.Message
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( CLI_SP_ModificaRegistroPago )")
        End Try
        Return Resultado
    End Function

    ''' <summary>
    ''' Corrects the CFDI data of a payment already posted (mode 10): concept, origin bank and
    ''' account, operation, CFDI use, product key, payment form and unit; amounts, accounts and
    ''' dates stay. Datos as in CLI_SP_InsertaRegistroPago with (0) the key. Returns (0) the key,
    ''' (2) "0" on success.
    ''' </summary>
    Public Function CLI_SP_CorrigeIngoCFDI_Pago(ByVal Datos() As String) As String()
        Dim Resultado() As String = {Datos(0), "", "1", "", ""}
        Try
            CobEjecutar("UPDATE CLI_EdoCta SET Concepto = @p2, BancoOrigen = @p3, RfcBancoOrigen = Coalesce((SELECT Rfc FROM Bancos WHERE Id_Banco = @p3), RfcBancoOrigen), " &
                " NoCtaPago = @p4, Operacion = @p5, c_UsoCFDI = Coalesce(@p6, c_UsoCFDI), c_ClaveProdServ = @p7, c_FormaPago = @p8, c_ClaveUnidad = @p9, Id_Usuario = @p10, Fum = getdate() " &
                " WHERE Id_Empresa = @p0 AND Cve_Documento = @p1", Nothing,
                Glb_Id_Empresa.Trim, Datos(0), Datos(4), If(Datos(5), ""), If(Datos(6), ""), If(Datos(7), ""), Datos(9), Datos(10), Datos(11), Datos(12), Glb_Usuario.Trim)
            Resultado(2) = "0"
        Catch ex As Exception
            Resultado(3) = ex.Message
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( CLI_SP_CorrigeIngoCFDI_Pago )")
        End Try
        Return Resultado
    End Function

    ''' <summary>
    ''' Replaces the CFDIs related to a document with the rows of dtRelacionados (Cve_Documento_Rel,
    ''' UUID_Rel) under the relation type. Returns (0) "0" on success, (1) the error.
    ''' </summary>
    Public Function CLI_SP_ActualizaCFDI_Relacionados(ByVal dtRelacionados As DataTable, ByVal Movimiento As String, ByVal TipoRelacion As Object, ByVal dtAplicaciones As DataTable) As String()
        Dim Resultado() As String = {"1", "", ""}
        Dim Trans As SqlTransaction = Nothing
        Try
            Trans = Glb_cnnServer.BeginTransaction
            CobEjecutar("DELETE FROM Cli_CFDI_Relacionados WHERE Cve_Documento = @p0", Trans, Movimiento.Trim)
            For Each Fila As DataRow In dtRelacionados.Rows
                CobEjecutar("INSERT INTO Cli_CFDI_Relacionados (Cve_Documento, Cve_Documento_Rel, UUID_Rel, c_TipoRelacion, Estatus, UUID) " &
                    " SELECT @p0, @p1, @p2, @p3, 1, Coalesce((SELECT CFDI_UUID FROM CLI_EdoCta WHERE Cve_Documento = @p0), '')", Trans,
                    Movimiento.Trim, Fila("Cve_Documento_Rel").ToString.Trim, Fila("UUID_Rel").ToString.Trim, If(TipoRelacion, "04").ToString)
            Next
            Trans.Commit()
            Resultado(0) = "0"
        Catch ex As Exception
            If Trans IsNot Nothing Then Trans.Rollback()
            Resultado(1) = ex.Message
        End Try
        Return Resultado
    End Function

    ''' <summary>
    ''' Posts a payment in CAPTURA: its capture voucher becomes a posted one (Polizas/PolizasDet),
    ''' the deposit enters the bank books (TesMovLibros, Folio_Aclaracion = the payment's key,
    ''' unreconciled) and the payment becomes ACTUALIZAD. Returns (0) "0" on success, (1) the error.
    ''' </summary>
    Public Function CLI_SP_ActualizaRegCobranza(ByVal Movimiento As String) As String()
        Dim Resultado() As String = {"1", ""}
        Dim Trans As SqlTransaction = Nothing
        Try
            Trans = Glb_cnnServer.BeginTransaction
            Dim dt As DataTable = CobTabla("SELECT S.*, C.Nombre AS NombreCliente FROM CLI_EdoCta S INNER JOIN Clientes C ON C.Id_Cliente = S.Id_Cliente " &
                " WHERE S.Id_Empresa = @p0 AND S.Cve_Documento = @p1 AND S.sEstatus = 'CAPTURA'", Trans, Glb_Id_Empresa.Trim, Movimiento.Trim)
            If dt.Rows.Count = 0 Then Throw New ApplicationException("El registro " & Movimiento & " no existe o no esta en CAPTURA")
            Dim P As DataRow = dt.Rows(0)
            CobPolizaCaptura(Movimiento.Trim, Trans)
            CobPolizaDefinitiva(P, P("Poliza").ToString.Trim, False, Trans)
            CobEjecutar("DELETE FROM PolizasCapturaDet WHERE Poliza = @p0", Trans, P("Poliza"))
            CobLibros(P, P("Total"), 0D, P("Poliza"), CDate(P("Fecha")), Trans)
            CobEjecutar("UPDATE CLI_EdoCta SET sEstatus = 'ACTUALIZAD', Id_Usuario = @p1, Fum = getdate() WHERE Cve_Documento = @p0", Trans, Movimiento.Trim, Glb_Usuario.Trim)
            Trans.Commit()
            Resultado(0) = "0"
        Catch ex As Exception
            If Trans IsNot Nothing Then Trans.Rollback()
            Resultado(1) = ex.Message
        End Try
        Return Resultado
    End Function

    ''' <summary>
    ''' Writes a posted voucher of the payment P: the header in Polizas and the lines in PolizasDet,
    ''' taken from the capture lines, or from the posted voucher with debit and credit swapped when
    ''' Reversa (the cancellation voucher).
    ''' </summary>
    Private Sub CobPolizaDefinitiva(ByVal P As DataRow, ByVal Poliza As String, ByVal Reversa As Boolean, ByVal Trans As SqlTransaction)
        Dim Numero As Integer = CInt(Val(Mid(P("Cve_Documento").ToString, 5)))
        Dim Fecha As Date = If(Reversa, Date.Today, CDate(P("FechaPoliza")))
        CobEjecutar("INSERT INTO Polizas (Id_Empresa, Poliza, Serie, Numero, Fecha, FechaCap, Estatus, NomCheque, ImpCheque, Cifra, Concepto, Referencia, AutoNumSuc, Folio_Aclaracion, Usuario) " &
            " VALUES (@p0, @p1, 'TESO', @p2, @p3, getdate(), 'ACTUALIZAD', @p4, @p5, @p5, @p6, @p7, @p8, @p7, @p9)", Trans,
            P("Id_Empresa"), Poliza, Numero, Fecha, P("NombreCliente"), P("Total_MN"),
            If(Reversa, "CANCELACION ", "") & P("Concepto").ToString, P("Cve_Documento"), P("Id_Sucursal"), Glb_Usuario.Trim)
        CobEjecutar("INSERT INTO PolizasDet (Id_Empresa, Poliza, Renglon, Id_Sucursal, Fecha, Serie, Numero, Id_CuentaCtb, Debe, Haber, Referencia, Concepto) " &
            " SELECT @p0, @p1, Renglon, Id_Sucursal, @p3, 'TESO', @p4, Id_CuentaCtb, " & If(Reversa, "Haber, Debe", "Debe, Haber") & ", Referencia, Concepto " &
            If(Reversa, " FROM PolizasDet WHERE Id_Empresa = @p0 AND Poliza = @p2", " FROM PolizasCapturaDet WHERE Poliza = @p2"), Trans,
            P("Id_Empresa"), Poliza, P("Poliza"), Fecha, Numero)
    End Sub

    ''' <summary>
    ''' A movement of the payment P in the bank books of its account (a deposit as Cargo, its
    ''' reversal as Abono), unreconciled (Folio_Conc '-'), Folio_Aclaracion = the payment's key.
    ''' </summary>
    Private Sub CobLibros(ByVal P As DataRow, ByVal Cargo As Decimal, ByVal Abono As Decimal, ByVal Poliza As Object, ByVal Fecha As Date, ByVal Trans As SqlTransaction)
        CobEjecutar("INSERT INTO TesMovLibros (Id_Empresa, Id_Cuenta, Movimiento, AutoNumSuc, Fecha, Periodo, Clave, Sistema, Referencia, Cargo, Abono, Saldo, Concepto, " &
            " Folio_Conc, Poliza, Fecha_Poliza, Folio_Aclaracion, Fum, Id_Usuario, Nombre) " &
            " SELECT @p0, @p1, @p9, @p2, @p3, @p4, 'DEPOSITO', 'CLI', @p5, @p6, @p7, 0, @p8, " &
            " '-', @p9, @p3, @p10, getdate(), @p11, @p12", Trans,
            P("Id_Empresa"), P("Id_CuentaBancos"), P("Id_Sucursal"), Fecha, Format(Fecha, "yyyyMM"), If(P("Operacion").ToString.Trim = "", P("Cve_Documento"), P("Operacion")),
            Cargo, Abono, P("Concepto"), Poliza, P("Cve_Documento"), Glb_Usuario.Trim, P("NombreCliente"))
    End Sub

    ''' <summary>
    ''' Cancels a payment with its reason (kept from the request when empty): its applications are
    ''' undone and the invoices get their balance back. A payment in CAPTURA drops its capture
    ''' voucher; a posted one gets a cancellation voucher (PolizaCancelacion) and the reversal in
    ''' the bank books, and its pending request is closed. True when done.
    ''' </summary>
    Public Function CLI_SP_CancelaRegistroCobranza(ByVal Movimiento As String, ByVal Razon As String) As Boolean
        Dim Trans As SqlTransaction = Nothing
        Try
            Trans = Glb_cnnServer.BeginTransaction
            Dim dt As DataTable = CobTabla("SELECT S.*, C.Nombre AS NombreCliente FROM CLI_EdoCta S INNER JOIN Clientes C ON C.Id_Cliente = S.Id_Cliente " &
                " WHERE S.Id_Empresa = @p0 AND S.Cve_Documento = @p1 AND S.sEstatus IN ('CAPTURA', 'ACTUALIZAD')", Trans, Glb_Id_Empresa.Trim, Movimiento.Trim)
            If dt.Rows.Count = 0 Then Throw New ApplicationException("El movimiento " & Movimiento & " no existe o ya esta cancelado")
            Dim P As DataRow = dt.Rows(0)
            For Each A As DataRow In CobTabla("SELECT Cve_Movimiento, Numero FROM CLIAPLICACION WHERE Cve_Aplico = @p0 AND Estatus = 1", Trans, Movimiento.Trim).Rows
                CobDesaplica(A("Cve_Movimiento").ToString, CInt(A("Numero")), Trans)
            Next
            Dim PolizaCancelacion As Object = DBNull.Value
            If P("sEstatus").ToString.Trim = "CAPTURA" Then
                CobEjecutar("DELETE FROM PolizasCapturaDet WHERE Poliza = @p0", Trans, P("Poliza"))
            Else
                PolizaCancelacion = "C" & P("Poliza").ToString.Trim
                CobPolizaDefinitiva(P, PolizaCancelacion, True, Trans)
                CobLibros(P, 0D, P("Total"), PolizaCancelacion, Date.Today, Trans)
                CobEjecutar("UPDATE CLI_SolicitudAutorizacion SET Estatus = 'APLICADA' WHERE Movimiento = @p0 AND Tabla = 'CLI_EdoCta' AND TipoAutorizacion = 'CANCELAR'", Trans, Movimiento.Trim)
            End If
            CobEjecutar("UPDATE CLI_EdoCta SET sEstatus = 'CANCELADO', PolizaCancelacion = @p1, RazonCancelacion = Coalesce(NullIf(@p2, ''), RazonCancelacion), " &
                " Id_Usuario = @p3, Fum = getdate() WHERE Cve_Documento = @p0", Trans, Movimiento.Trim, PolizaCancelacion, If(Razon, "").Trim, Glb_Usuario.Trim)
            Trans.Commit()
            Return True
        Catch ex As Exception
            If Trans IsNot Nothing Then Trans.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( CLI_SP_CancelaRegistroCobranza )")
            Return False
        End Try
    End Function

    ''' <summary>True when a request of that type for the document is still pending.</summary>
    Public Function ExisteCliSolicitudAutorizacion(ByVal Movimiento As String, ByVal Tabla As String, ByVal TipoAutorizacion As String) As Boolean
        Return CInt(CobComando("SELECT Count(*) FROM CLI_SolicitudAutorizacion WHERE Movimiento = @p0 AND Tabla = @p1 AND TipoAutorizacion = @p2 AND Estatus = 'PENDIENTE'", Nothing,
                               If(Movimiento, "").Trim, Tabla, TipoAutorizacion).ExecuteScalar) > 0
    End Function

    ''' <summary>
    ''' Cancels one application (CANCELADO, estatus 0) and gives its amount back to the invoice's
    ''' balance.
    ''' </summary>
    Private Sub CobDesaplica(ByVal CveMovimiento As String, ByVal Numero As Integer, ByVal Trans As SqlTransaction)
        Dim A As DataRow = CobTabla("SELECT Cve_Documento, Abono FROM CLIAPLICACION WHERE Cve_Movimiento = @p0 AND Numero = @p1 AND Estatus = 1", Trans, CveMovimiento, Numero).Rows(0)
        CobEjecutar("UPDATE CLIAPLICACION SET Estatus = 0, Id_Usuario = @p2, Fum = getdate() WHERE Cve_Movimiento = @p0 AND Numero = @p1", Trans, CveMovimiento, Numero, Glb_Usuario.Trim)
        CobEjecutar("UPDATE CLI_EdoCta SET Saldo = Saldo + @p1, FechaPago = NULL WHERE Cve_Documento = @p0", Trans, A("Cve_Documento"), A("Abono"))
    End Sub

    ''' <summary>Undoes one application of a payment. True when done.</summary>
    Public Function SP_Desaplicar_TesoCaptura(ByVal CveMovimiento As String, ByVal Numero As Integer) As Boolean
        Dim Trans As SqlTransaction = Nothing
        Try
            Trans = Glb_cnnServer.BeginTransaction
            CobDesaplica(CveMovimiento, Numero, Trans)
            Trans.Commit()
            Return True
        Catch ex As Exception
            If Trans IsNot Nothing Then Trans.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( SP_Desaplicar_TesoCaptura )")
            Return False
        End Try
    End Function
#End Region

End Module
