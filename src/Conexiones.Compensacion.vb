Imports System.Data.SqlClient

''' <summary>
''' Data functions of frmRegistroCompensasion (compensations: a customer's balance settled against
''' a supplier's purchase orders) and its dialogs.
''' </summary>
Partial Module Conexiones

    Private Function LeerTablaComp(ByVal Sql As String, ParamArray Valores() As Object) As DataTable
        Dim Cmd As New SqlCommand(Sql, Glb_cnnServer)
        For i As Integer = 0 To Valores.Length - 1
            Cmd.Parameters.AddWithValue("@p" & i, Valores(i))
        Next
        Dim Dt As New DataTable
        Using Da As New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
        End Using
        Return Dt
    End Function

    ''' <summary>
    ''' The company's branches of every type; Todas puts "TODAS" first. Every branch serves every
    ''' group of users (no table relates them), so Grupo selects nothing.
    ''' </summary>
    Public Sub pubRellenarCboSucursales(ByVal cbo As ComboBox, ByVal Empresa As String, ByVal Grupo As String, ByVal Todas As Boolean)
        pubRellenarCboSucursales(cbo, Todas, "")
    End Sub

    ''' <summary>
    ''' The company's bank accounts: value Id_Cuenta, text account number and name. Todas puts
    ''' "TODAS" (value 0) first. The callers always pass an empty Filtro.
    ''' </summary>
    Public Sub CargarCuentaBancarias(ByVal cbo As ComboBox, ByVal Empresa As String, ByVal Filtro As String, ByVal Todas As Boolean)
        Dim Dt As DataTable = LeerTablaComp("SELECT Id_Cuenta, Cuenta + ' ' + Nombre AS Descripcion FROM CtaBancos WHERE Id_Empresa = @p0 ORDER BY Id_Cuenta", Empresa)
        If Todas Then
            Dim r As DataRow = Dt.NewRow
            r("Id_Cuenta") = 0
            r("Descripcion") = "TODAS"
            Dt.Rows.InsertAt(r, 0)
        End If
        cbo.DataSource = Dt
        cbo.DisplayMember = "Descripcion"
        cbo.ValueMember = "Id_Cuenta"
    End Sub

    ''' <summary>
    ''' The payment forms (SAT c_FormaPago) a kind of movement may take: catalog
    ''' METODOPAGO_&lt;Tipo&gt;, value the key.
    ''' </summary>
    Public Sub pubRellenarCboMetodoPago(ByVal cbo As ComboBox, ByVal Tipo As String)
        cbo.DataSource = LeerTablaComp("SELECT Clave, Clave + ' ' + Descripcion AS Descripcion FROM Catalogos WHERE Catalogo = @p0 ORDER BY Clave", "METODOPAGO_" & Tipo.Trim.ToUpper)
        cbo.DisplayMember = "Descripcion"
        cbo.ValueMember = "Clave"
    End Sub

    ''' <summary>
    ''' The names of the company's voucher assistants of one kind (Depositos…). The callers always
    ''' pass an empty Filtro.
    ''' </summary>
    Public Sub CargarAsistentePolizas(ByVal cbo As ComboBox, ByVal Tipo As String, ByVal Filtro As String)
        cbo.Items.Clear()
        For Each r As DataRow In LeerTablaComp("SELECT DISTINCT Asistente FROM AsistentesPolizas WHERE Id_Empresa = @p0 AND Tipo = @p1 ORDER BY Asistente", Glb_Id_Empresa, Tipo).Rows
            cbo.Items.Add(r(0).ToString.Trim)
        Next
    End Sub

    ''' <summary>
    ''' The voucher lines the assistant gives for an amount: each template line puts the whole
    ''' amount in Debe (D) or Haber (H) of its ledger account; the account BANCO stands for the
    ''' ledger account of bank account Cuenta. Columns: renglon, id_cuentactb, nomcuenta, debe,
    ''' haber, referencia, concepto.
    ''' </summary>
    Public Function Rellena_Asistente(ByVal Asistente As String, ByVal Cuenta As Integer, ByVal Importe As Decimal) As DataTable
        Dim Cta As String = "CASE WHEN A.Id_CuentaCtb = 'BANCO' THEN B.Id_CuentaCtb ELSE A.Id_CuentaCtb END"
        Dim Sql As String = "SELECT A.Renglon AS renglon, " & Cta & " AS id_cuentactb, COALESCE(C.Nombre, '') AS nomcuenta," &
            " CASE WHEN A.Movimiento = 'D' THEN @p3 ELSE 0 END AS debe, CASE WHEN A.Movimiento = 'H' THEN @p3 ELSE 0 END AS haber," &
            " '' AS referencia, A.Concepto AS concepto FROM AsistentesPolizas A LEFT JOIN CtaBancos B ON B.Id_Cuenta = @p2" &
            " LEFT JOIN CuentasCtb C ON C.Id_Empresa = A.Id_Empresa AND C.Id_CuentaCtb = " & Cta &
            " WHERE A.Id_Empresa = @p0 AND A.Asistente = @p1 ORDER BY A.Renglon"
        Return LeerTablaComp(Sql, Glb_Id_Empresa, Asistente, Cuenta, Importe)
    End Function

    ''' <summary>
    ''' (0) "0" when the customer doesn't exist, "1" when it does; (1) name, (2) RFC, (3) status;
    ''' sets Glb_NombreCliente. The other arguments of the callers select nothing.
    ''' </summary>
    Public Function TraeDatosCliente(ByVal Cliente As String, Optional ByVal Moneda As String = "", Optional ByVal Sucursal As String = "",
                                     Optional ByVal Opcion As Integer = 0, Optional ByVal Extra1 As String = "", Optional ByVal Extra2 As String = "") As String()
        Return CLI_SP_TraerDatosxCliente(Cliente)
    End Function

    ''' <summary>
    ''' The supplier's name ("" when it doesn't exist); sets Glb_CtaPro1, Glb_CtaPro2 (its ledger
    ''' accounts) and Glb_EstatusProveedor. The other arguments of the callers select nothing here.
    ''' </summary>
    Public Function TraeProveedor(ByVal Proveedor As String, ByVal Sucursal As String, ByVal Tipo As String) As String
        Glb_CtaPro1 = ""
        Glb_CtaPro2 = ""
        Glb_EstatusProveedor = ""
        If Not IsNumeric(Proveedor) Then Return ""
        Dim Dt As DataTable = LeerTablaComp("SELECT Nombre, CtaPro1, CtaPro2, Estatus FROM Proveedores WHERE Id_Proveedor = @p0", CInt(Proveedor))
        If Dt.Rows.Count = 0 Then Return ""
        Glb_CtaPro1 = Dt.Rows(0)("CtaPro1").ToString.Trim
        Glb_CtaPro2 = Dt.Rows(0)("CtaPro2").ToString.Trim
        Glb_EstatusProveedor = Dt.Rows(0)("Estatus").ToString.Trim
        Return Dt.Rows(0)("Nombre").ToString.Trim
    End Function

    ''' <summary>
    ''' Saves a new compensation in CAPTURA (serie COMP) with its capture voucher (as a payment's)
    ''' and the purchase orders listed (each item
    ''' "OC : &lt;order&gt; Total : …" with its total as value). Valores: (0) company, (1) branch,
    ''' (2) customer, (3) concept, (4) date, (5) currency, (6) exchange rate, (7) total pesos,
    ''' (8) total dollars, (9) reference, (10) bank account. Returns (0) the new key, (1) the error
    ''' message, (2) "0" saved or "1" not saved.
    ''' </summary>
    Public Function CLI_SP_InsertaRegistroCompensacion(ByVal Valores() As String, ByVal ListaOC As ListBox) As String()
        Dim Transa As SqlTransaction = Glb_cnnServer.BeginTransaction
        Try
            Dim Cmd As New SqlCommand("SELECT COALESCE(MAX(CAST(SUBSTRING(Cve_Documento, 5, 15) AS int)), 0) + 1 FROM CLI_EdoCta WHERE Serie = 'COMP' AND Cve_Documento LIKE 'COMP%'", Glb_cnnServer, Transa)
            Dim Clave As String = "COMP" & Format(CInt(Cmd.ExecuteScalar), "000000")
            Dim Pesos As Decimal = CDec(Valores(7))
            Dim Dolares As Decimal = If(Valores(8).Trim = "", 0D, CDec(Valores(8)))
            Dim Dolar As Boolean = Valores(5).Trim.ToUpper = "DOLARES"
            Cmd = New SqlCommand("INSERT INTO CLI_EdoCta (Cve_Documento, Id_Empresa, Serie, Id_Sucursal, Id_Cliente, TipoDoc, Fecha, sEstatus, Concepto, Moneda, c_Moneda, TCambio," &
                " Total, Total_MN, Total_Ext, Referencia, c_FormaPago, MetodoPago, Id_CuentaBancos, Poliza, FechaPoliza, Id_Usuario, Fum) VALUES (@Clave, @Empresa, 'COMP', @Sucursal, @Cliente, 'COMPENSACION'," &
                " @Fecha, 'CAPTURA', @Concepto, @Moneda, @cMoneda, @TC, @Total, @Pesos, @Dolares, @Referencia, '17', '17', @Cuenta, @Clave, @Fecha, @Usuario, getdate())", Glb_cnnServer, Transa)
            Cmd.Parameters.AddWithValue("@Clave", Clave)
            Cmd.Parameters.AddWithValue("@Empresa", Valores(0))
            Cmd.Parameters.AddWithValue("@Sucursal", Valores(1))
            Cmd.Parameters.AddWithValue("@Cliente", Valores(2))
            Cmd.Parameters.AddWithValue("@Fecha", CDate(Valores(4)))
            Cmd.Parameters.AddWithValue("@Concepto", Valores(3))
            Cmd.Parameters.AddWithValue("@Moneda", Valores(5))
            Cmd.Parameters.AddWithValue("@cMoneda", If(Dolar, "USD", "MXN"))
            Cmd.Parameters.AddWithValue("@TC", CDec(Valores(6)))
            Cmd.Parameters.AddWithValue("@Total", If(Dolar, Dolares, Pesos))
            Cmd.Parameters.AddWithValue("@Pesos", Pesos)
            Cmd.Parameters.AddWithValue("@Dolares", Dolares)
            Cmd.Parameters.AddWithValue("@Referencia", Valores(9))
            Cmd.Parameters.AddWithValue("@Cuenta", CInt(Valores(10)))
            Cmd.Parameters.AddWithValue("@Usuario", Glb_Usuario)
            Cmd.ExecuteNonQuery()
            CobPolizaCaptura(Clave, Transa)
            For Each Item As DataRowView In ListaOC.Items
                Dim Texto As String = Item(0).ToString
                Dim OC As String = Texto.Substring(5, Texto.IndexOf(" Total : ") - 5).Trim
                Cmd = New SqlCommand("INSERT INTO CLI_CompensacionOC (Cve_Documento, Id_Empresa, Id_OC, Total) VALUES (@Clave, @Empresa, @OC, @Total)", Glb_cnnServer, Transa)
                Cmd.Parameters.AddWithValue("@Clave", Clave)
                Cmd.Parameters.AddWithValue("@Empresa", Valores(0))
                Cmd.Parameters.AddWithValue("@OC", OC)
                Cmd.Parameters.AddWithValue("@Total", CDec(Item(1)))
                Cmd.ExecuteNonQuery()
            Next
            Transa.Commit()
            Return New String() {Clave, "", "0"}
        Catch ex As Exception
            Transa.Rollback()
            Return New String() {"", ex.Message, "1"}
        End Try
    End Function
End Module
