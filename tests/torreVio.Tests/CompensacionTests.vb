Imports OfficeOpenXml

''' <summary>
''' frmRegistroCompensasion as the menu opens it: the list, a new compensation with its purchase
''' orders, modify/consult, dollars and the voucher assistant, posting/cancelling and the voucher
''' viewer. Each test makes its own customer, supplier and orders.
''' </summary>
Public Class CompensacionTests
    ''' <summary>
    ''' One generator shared by every test, so all keys in a run come from a single random sequence.
    ''' </summary>
    Private Shared ReadOnly Azar As New Random

    ''' <summary>
    ''' Gives the prefix plus a six-digit number from 100000 to 999998, since the upper bound of
    ''' Next is exclusive. For example, "OC" becomes something like "OC482913". Repeated runs rarely
    ''' collide, but nothing here guarantees a key is unused.
    ''' </summary>
    Private Shared Function Clave(ByVal Prefijo As String) As String
        Return Prefijo & Azar.Next(100000, 999999)
    End Function

    ''' <summary>Opens the screen from the main window's menu.</summary>
    Private Shared Function Abrir() As frmRegistroCompensasion
        ' Preparar runs before the main window is built, so every test starts from the same setup
        ' before the screen opens.
        Preparar()
        Dim Principal As New MdiPrincipal
        Principal.Show()
        ' The screen is reached through the menu item, as a user would reach it, rather than by
        ' constructing the form directly.
        Principal.mnuRegistroCompensasion.PerformClick()
        Esperar()
        ' Single fails the test if the menu opened no instance of the screen or more than one.
        Return Principal.MdiChildren.OfType(Of frmRegistroCompensasion).Single
    End Function

    Private Shared Function Cliente(ByVal Nombre As String) As String
        Dim Id = Clave("C")
        ' Each customer gets a random "C" key, branch '01' and a fixed RFC. Only the key and the
        ' name vary between tests.
        Ejecutar("INSERT INTO Clientes (Id_Cliente, Id_Sucursal, Nombre, RFC) VALUES (@p0, '01', @p1, 'XAXX010101000')", Id, Nombre)
        Return Id
    End Function

    Private Shared Function Proveedor(ByVal Nombre As String, ByVal Estatus As String) As String
        ' The supplier key is numeric and computed as the current maximum plus one. COALESCE makes
        ' the first key 1 on an empty table. The key is returned as text because the form's
        ' supplier box holds it as text.
        Dim Id As Integer = Escalar("SELECT COALESCE(MAX(Id_Proveedor), 0) + 1 FROM Proveedores")
        ' Both supplier accounts are fixed. Later tests expect '2101-002' in txtCtaPro2 and
        ' "2101-001 2101-002" once the supplier is looked up.
        Ejecutar("INSERT INTO Proveedores (Id_Proveedor, Nombre, CtaPro1, CtaPro2, Estatus) VALUES (@p0, @p1, '2101-001', '2101-002', @p2)", Id, Nombre, Estatus)
        Return Id.ToString
    End Function

    Private Shared Function OrdenCompra(ByVal Prov As String, ByVal Sucursal As String, ByVal Total As Decimal) As String
        Dim Id = Clave("OC")
        ' The supplier key arrives as text and goes back to an integer with CInt. The branch
        ' parameter lets a test create an order outside branch '01' that the order selector must
        ' not list.
        Ejecutar("INSERT INTO OrdenesCompra (Id_Empresa, Id_OC, Id_Sucursal, Id_Proveedor, Total) VALUES ('1', @p0, @p1, @p2, @p3)", Id, Sucursal, CInt(Prov), Total)
        Return Id
    End Function

    Private Shared Function Compensacion(ByVal Cli As String, ByVal Estatus As String, ByVal Total As Decimal, Optional ByVal Dias As Integer = 0) As String
        Dim Id = Clave("COMP")
        ' @p0 fills both Cve_Documento and Poliza, so the voucher of each compensation carries the
        ' document's own key. @p4 fills both Total and Total_MN. Dias shifts the date from today;
        ' the list test uses -40 to place rows outside the shown date range.
        Ejecutar("INSERT INTO CLI_EdoCta (Cve_Documento, Id_Empresa, Serie, Id_Sucursal, Id_Cliente, TipoDoc, Fecha, sEstatus, Concepto, Moneda, Total, Total_MN, MetodoPago, Poliza, Id_CuentaBancos, Id_Usuario)" &
                 " VALUES (@p0, '1', 'COMP', '01', @p1, 'COMPENSACION', @p2, @p3, 'PRUEBA', 'PESOS', @p4, @p4, '17', @p0, 1, '1')", Id, Cli, Date.Today.AddDays(Dias), Estatus, Total)
        Return Id
    End Function

    Private Shared Sub Clic(ByVal f As Form, ByVal Manejador As String)
        ' The handler is given the form as sender and empty event arguments. Handlers that read
        ' their arguments need a dedicated helper such as ClicCelda.
        Llamar(f, Manejador, f, EventArgs.Empty)
    End Sub

    Private Shared Sub ClicCelda(ByVal f As frmRegistroCompensasion, ByVal Columna As String)
        ' The column index comes from the column name and the row from Grid.CurrentCell, so the
        ' caller must select a row first, as Elegir does.
        Llamar(f, "Grid_CellContentClick", f.Grid, New DataGridViewCellEventArgs(f.Grid.Columns(Columna).Index, f.Grid.CurrentCell.RowIndex))
    End Sub

    Private Shared Function Campo(ByVal Mov As String, ByVal Columna As String) As String
        ' Only the value is a parameter; the column name is spliced into the SQL text. The result
        ' is trimmed, so comparisons ignore surrounding spaces.
        Return CStr(Escalar("SELECT " & Columna & " FROM CLI_EdoCta WHERE Cve_Documento = @p0", Mov)).Trim
    End Function

    Private Shared Function Factura(ByVal Cli As String, ByVal Total As Decimal) As String
        Dim Id = Clave("FA")
        ' An already posted invoice whose Saldo equals its Total. It is the open document that the
        ' application and null tests apply amounts against.
        Ejecutar("INSERT INTO CLI_EdoCta (Cve_Documento, Id_Empresa, Serie, Id_Sucursal, Id_Cliente, TipoDoc, FechaVence, sEstatus, Total, Total_MN, Saldo)" &
                 " VALUES (@p0, '1', 'FA', '01', @p1, 'FACTURA', getdate(), 'ACTUALIZAD', @p2, @p2, @p2)", Id, Cli, Total)
        Return Id
    End Function

    Private Shared Sub Elegir(ByVal f As frmRegistroCompensasion, ByVal Movimiento As String)
        f.CboEstatusConsulta.Text = "TODOS"
        Clic(f, "CmdRefrescar_Click")
        Dim Fila = f.Grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("ColMovimiento").Value) = Movimiento)
        ' Setting CurrentCell also makes the grid's CurrentRow that movement, which the form's
        ' buttons and ClicCelda act on.
        f.Grid.CurrentCell = Fila.Cells("ColMovimiento")
    End Sub

    <Fact>
    Public Sub ListaFiltraTotalizaBuscaClienteYExporta()
        Dim f = Abrir()
        Dim Cli = Cliente("CLIENTE LISTA")
        ' Forty days back and still in CAPTURA, so it should be listed despite its date.
        Dim Uno = Compensacion(Cli, "CAPTURA", 100, -40)
        Compensacion(Cli, "ACTUALIZAD", 250.5D)
        ' Also forty days back but ACTUALIZAD, so the date filter excludes it.
        Compensacion(Cli, "ACTUALIZAD", 70, -40)
        Compensacion(Cliente("OTRO"), "CAPTURA", 999)

        f.TxtClienteConsulta.Text = Cli
        ' The lost-focus handler fills the customer's name from the key typed into the box.
        Clic(f, "TxtClienteConsulta_LostFocus")
        Assert.Equal("CLIENTE LISTA", f.TxtNombreClienteConsulta.Text)
        f.CboEstatusConsulta.Text = "TODOS"
        Clic(f, "CmdRefrescar_Click")
        'CAPTURA whatever its date, the rest within the dates; the total row last
        Assert.Equal(3, f.Grid.Rows.Count)
        Assert.Equal(Uno, f.Grid.Rows(0).Cells("ColMovimiento").Value)
        ' A row still in CAPTURA offers ACTUALIZAR as its action, meaning it can be posted.
        Assert.Equal("ACTUALIZAR", f.Grid.Rows(0).Cells("ColAccion").Value)
        ' 100 + 250.50 = 350.50. The 70 from forty days ago and the other customer's 999 are not
        ' in the sum.
        Assert.Equal("350.50", f.Grid.Rows(2).Cells("ColTotal").Value)
        Assert.Empty(Dialogos.Mensajes)

        Dim Ruta = Path.Combine(Path.GetTempPath(), Clave("comp") & ".xlsx")
        ' The path is queued before the click, so the save-file prompt gets its answer without a
        ' user.
        Dialogos.RespuestasArchivo.Enqueue(Ruta)
        Clic(f, "BtnExporta_a_Excel_Click")
        Using p As New ExcelPackage(New FileInfo(Ruta))
            Dim h = p.Workbook.Worksheets(1)
            Assert.Equal("Movimiento", h.Cells(1, 6).Value)
            ' Column 6 holds Movimiento. Row 1 is the header, rows 2 and 3 are the two data rows,
            ' and row 4 is the total row, read in column 15.
            Assert.Equal(Uno, h.Cells(2, 6).Value)
            Assert.Equal("350.50", h.Cells(4, 15).Value)
        End Using
        ' Closing the MDI parent also closes the screen under test, so the next test starts with
        ' fresh windows.
        f.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub NuevaConProveedorYOrdenesDeCompraSeGuarda()
        Dim f = Abrir()
        Dim Cli = Cliente("CLIENTE COMPENSA")
        Dim Nombre = "PROVEEDOR " & Clave("N")
        Dim Prov = Proveedor(Nombre, "NORMAL")
        Dim Oc1 = OrdenCompra(Prov, "01", 1000)
        Dim Oc2 = OrdenCompra(Prov, "01", 500)
        ' An order from branch '02' must not appear. Each selector pass below therefore counts
        ' only Oc1 and Oc2.
        OrdenCompra(Prov, "02", 700)

        Clic(f, "cmdNuevo_Click")
        f.cboSucursal.Text = "01"
        f.TxtCliente.Text = Cli
        Clic(f, "txtCliente_LostFocus")
        Assert.Equal("CLIENTE COMPENSA", f.TxtNombreCliente.Text)
        ' AlAbrir registers what to do with the dialog before the click that opens it, because the
        ' click does not return until the dialog closes.
        AlAbrir(Of frmSelProveedor)(Sub(d)
                                        d.TxtBuscar.Text = Nombre
                                        d.cmdAceptar.PerformClick()
                                    End Sub)
        Clic(f, "BtnBuscarProveedor_Click")
        Assert.Equal(Prov, f.TxtProovedor.Text)
        Assert.Equal(Nombre, f.TxtNombreProveedor.Text)
        Assert.Equal("2101-002", f.txtCtaPro2.Text)

        Dim Pendientes As New List(Of Integer)
        For Each Oc In {Oc1, Oc2}
            AlAbrir(Of frmSelOC_Compensacion)(Sub(d)
                                                  Pendientes.Add(d.Grid.Rows.Count)
                                                  d.Grid.CurrentCell = d.Grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("OC").Value) = Oc).Cells(0)
                                                  d.cmdAceptar.PerformClick()
                                              End Sub)
            Clic(f, "cmdAgregaaOC_Click")
        Next
        ' The second pass still shows 2 rows: adding Oc1 to the list does not hide it. Only a
        ' saved compensation removes an order from the pending ones.
        Assert.Equal({2, 2}, Pendientes)
        ' 1000 + 500 = 1500 pesos from the two listed orders.
        Assert.Equal(1500D, CDec(f.TxtTotalDepositoPesos.Text))
        f.LstListaOC.SelectedIndex = 0
        ' Index 0 is Oc1, the first order added. Removing it leaves 500, which is Oc2's total.
        Clic(f, "cmdQuitarOC_Click")
        Assert.Equal(500D, CDec(f.TxtTotalDepositoPesos.Text))

        f.TxtConcepto.Text = "compensa oc"
        f.CboCuentas.SelectedValue = 2
        Clic(f, "CmdAceptar_Click")
        Dim Mov = f.txtMovimiento.Text
        Dim Fila = Consultar("SELECT sEstatus, Serie, Total, Concepto, Id_CuentaBancos, Id_Cliente FROM CLI_EdoCta WHERE Cve_Documento = @p0", Mov).Rows(0)
        ' The concept is stored in upper case and the total with two decimals. Each value is
        ' trimmed before the comparison.
        Assert.Equal({"CAPTURA", "COMP", "500.00", "COMPENSA OC", "2", Cli}, Fila.ItemArray.Select(Function(v) CStr(v).Trim))
        ' Only Oc2 is linked to the saved movement, because Oc1 was removed before saving.
        Assert.Equal(Oc2, Escalar("SELECT Id_OC FROM CLI_CompensacionOC WHERE Cve_Documento = @p0", Mov))
        'an order already in a compensation is no longer pending
        Dim Quedan As Integer
        ' Oc2 now belongs to a saved compensation and drops out, leaving only Oc1. Cancelar closes
        ' the selector without adding anything.
        AlAbrir(Of frmSelOC_Compensacion)(Sub(d)
                                              Quedan = d.Grid.Rows.Count
                                              d.cmdCancelar.PerformClick()
                                          End Sub)
        Clic(f, "cmdAgregaaOC_Click")
        Assert.Equal(1, Quedan)
        'Cancelar, Nuevo: neither the supplier nor its orders carry over to the next compensation
        Clic(f, "CmdCancela_Click")
        Clic(f, "cmdNuevo_Click")
        ' The concatenation is empty only if all four supplier fields are empty.
        Assert.Equal("", f.TxtProovedor.Text & f.TxtNombreProveedor.Text & f.txtCtaPro1.Text & f.txtCtaPro2.Text)
        ' The fields are set directly, without their lost-focus handlers, so the save relies on
        ' the typed keys alone.
        f.TxtCliente.Text = Cli : f.TxtProovedor.Text = Prov : f.cboSucursal.Text = "01" : f.TxtConcepto.Text = "sin oc" : f.CboCuentas.SelectedValue = 2
        Clic(f, "CmdAceptar_Click")
        Assert.Equal(0, CInt(Escalar("SELECT count(*) FROM CLI_CompensacionOC WHERE Cve_Documento = @p0", f.txtMovimiento.Text)))
        f.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub NuevaRechazaLoQueFalta()
        Dim f = Abrir()
        Dim Cli = Cliente("CLIENTE RECHAZOS")
        Dim Suspendido = Proveedor("PROVEEDOR SUSPENDIDO", "SUSPENDIDO")
        Dim Prov = Proveedor("PROVEEDOR BUENO", "NORMAL")
        ' The row count taken here is compared at the end to show that no rejected save inserted
        ' anything.
        Dim Antes = Escalar("SELECT count(*) FROM CLI_EdoCta")
        Clic(f, "cmdNuevo_Click")

        ' Each step fills the field whose absence the previous click reported, so each click meets
        ' the next missing field.
        Dim Pasos As New List(Of Action) From {
            Sub() f.TxtCliente.Text = Cli,
            Sub() f.TxtProovedor.Text = Prov,
            Sub() f.cboSucursal.Text = "01",
            Sub() f.TxtConcepto.Text = "CONCEPTO"}
        f.cboSucursal.Text = ""
        ' Branch and bank account are cleared after Nuevo so they start out missing.
        f.CboCuentas.SelectedIndex = -1
        ' Five clicks but four steps. After the concept is filled, only the bank account is still
        ' missing, and the step list is empty by then.
        For Each Esperado In {"especificado el cliente", "especificado el proveedor", "especificado la sucursal", "Concepto es obligatorio", "Cuenta Bancaria"}
            Clic(f, "CmdAceptar_Click")
            Assert.Contains(Esperado, Dialogos.Mensajes.Last)
            If Pasos.Count > 0 Then Pasos(0)() : Pasos.RemoveAt(0)
        Next
        Assert.Equal(Antes, Escalar("SELECT count(*) FROM CLI_EdoCta"))

        f.TxtProovedor.Text = Suspendido
        Clic(f, "TxtProovedor_LostFocus")
        ' The lost-focus check rejects a supplier whose status is not NORMAL and empties the box.
        Assert.Contains("No Presenta un Estatus NORMAL", Dialogos.Mensajes.Last)
        Assert.Equal("", f.TxtProovedor.Text)
        f.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub ConsultaCargaLaCompensacion()
        Dim f = Abrir()
        Dim Cli = Cliente("CLIENTE CONSULTA")
        Dim Mov = Compensacion(Cli, "CAPTURA", 800)
        Elegir(f, Mov)
        Clic(f, "cmdConsultar_Click")
        Assert.Empty(Dialogos.Mensajes)
        Assert.Equal(Mov, f.txtMovimiento.Text)
        Assert.Equal("CLIENTE CONSULTA", f.TxtNombreCliente.Text)
        ' Nothing has been applied to the movement, so the amount still to apply equals its 800
        ' total.
        Assert.Equal(800D, CDec(f.TxtImporteXaplicar.Text))
        ' In consult mode the header is locked, and the capture tab is brought to the front.
        Assert.False(f.FrameEncabezados.Enabled)
        Assert.Same(f.TabCaptura, f.SSTab.SelectedTab)
        f.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub ModificaSoloEnCaptura()
        Dim f = Abrir()
        Dim Cli = Cliente("CLIENTE MODIFICA")
        Dim Cap = Compensacion(Cli, "CAPTURA", 300)
        Dim Act = Compensacion(Cli, "ACTUALIZAD", 300)
        Elegir(f, Act)
        Clic(f, "cmdModificar_Click")
        ' Modify is refused for a posted movement, and the message names the PENDIENTES status.
        Assert.Contains("No Presenta un Estatus PENDIENTES", Dialogos.Mensajes.Last)

        Elegir(f, Cap)
        Clic(f, "cmdModificar_Click")
        Assert.True(f.FrameEncabezados.Enabled)
        ' In modify mode the header opens but the customer stays locked.
        Assert.False(f.TxtCliente.Enabled)
        f.TxtConcepto.Text = "concepto nuevo"
        f.TxtProovedor.Text = Proveedor("PROVEEDOR MODIFICA", "NORMAL")
        f.CboCuentas.SelectedValue = 2
        Clic(f, "CmdAceptar_Click")
        Assert.Contains("Modificado Correctamente", Dialogos.Mensajes.Last)
        Assert.Equal("CONCEPTO NUEVO", Campo(Cap, "Concepto"))
        ' The new bank account is saved as 2. The trimmed value is compared as text.
        Assert.Equal("2", Campo(Cap, "Id_CuentaBancos"))
        f.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub DolaresDanPesosYLlenanLaPolizaDelAsistente()
        Dim f = Abrir()
        Clic(f, "cmdNuevo_Click")
        f.CboMoneda.Text = "DOLARES"
        f.txtTipoCambio.Text = "20"
        f.CboCuentas.SelectedValue = 2
        f.TxtTotalDepositoDolares.Text = "100"
        Clic(f, "TxtTotalDepositoDolares_LostFocus")
        ' 100 dollars at an exchange rate of 20 gives 100 × 20 = 2000 pesos.
        Assert.Equal(2000D, CDec(f.TxtTotalDepositoPesos.Text))
        ' Each voucher line is shown as account, debit and credit. Decimal values print with two
        ' decimals here.
        Dim Lineas = Function() f.GridPoliza.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("colCuentaPoliza").Value) & " " & CDec(r.Cells("ColDebe").Value) & " " & CDec(r.Cells("ColHaber").Value)).ToArray
        ' In dollars, both lines carry the 100 dollars and use the accounts ending in -002.
        Assert.Equal({"1102-002 100.00 0.00", "1105-002 0.00 100.00"}, Lineas())
        Assert.Equal("BANCOS BBVA DOLARES", f.GridPoliza.Rows(0).Cells("colNombreCta").Value)

        f.CboMoneda.Text = "PESOS"
        f.CboCuentas.SelectedValue = 1
        Clic(f, "TxtTotalDepositoDolares_LostFocus")
        ' After switching to pesos and account 1, the same handler rebuilds the lines with 2000
        ' and the accounts ending in -001.
        Assert.Equal({"1102-001 2000.00 0.00", "1105-001 0.00 2000.00"}, Lineas())
        f.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub AplicaAFacturasYDesaplica()
        Dim f = Abrir()
        Dim Cli = Cliente("CLIENTE APLICA")
        Dim Mov = Compensacion(Cli, "CAPTURA", 500)
        Dim Fac = Factura(Cli, 800)
        Elegir(f, Mov)
        Clic(f, "cmdModificar_Click")
        AlAbrir(Of frmCliAplicacion)(Sub(d)
                                         ' 300 of the 500 compensation is applied to the 800
                                         ' invoice, leaving 200 to apply and an invoice balance of
                                         ' 800 − 300 = 500.
                                         d.Grid.Rows(0).Cells("ColImporte").Value = "300"
                                         d.cmdAplicar.PerformClick()
                                     End Sub)
        Clic(f, "btnAplicar_Click")
        Assert.Equal(200D, CDec(f.TxtImporteXaplicar.Text))
        Assert.Equal(Fac, f.GridAplicaciones.Rows(0).Cells("Documento").Value)
        Assert.Equal("500.00", Campo(Fac, "Saldo"))

        f.GridAplicaciones.CurrentCell = f.GridAplicaciones.Rows(0).Cells(0)
        ' Unapplying marks the application CANCELADO in the grid rather than removing the row, and
        ' restores both the 500 and the invoice's 800 balance.
        Clic(f, "btnDesaplicar_Click")
        Assert.Equal("CANCELADO", f.GridAplicaciones.Rows(0).Cells("Estatus").Value)
        Assert.Equal(500D, CDec(f.TxtImporteXaplicar.Text))
        Assert.Equal("800.00", Campo(Fac, "Saldo"))
        f.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub PublicaCancelaYPideAutorizacion()
        Dim f = Abrir()
        Dim Cli = Cliente("CLIENTE PUBLICA")
        Dim Publicar = Compensacion(Cli, "CAPTURA", 400)
        Dim Cancelar = Compensacion(Cli, "CAPTURA", 100)
        Elegir(f, Publicar)
        ' Clicking the action cell of a CAPTURA row posts it: its status becomes ACTUALIZAD and
        ' one voucher is written under the movement's key.
        ClicCelda(f, "ColAccion")
        Assert.Equal("ACTUALIZAD", Campo(Publicar, "sEstatus"))
        Assert.Equal(1, CInt(Escalar("SELECT count(*) FROM Polizas WHERE Poliza = @p0", Publicar)))

        Elegir(f, Cancelar)
        ' Two queued answers, consumed in order: Yes to the confirmation, then the cancellation
        ' reason as text.
        Dialogos.Respuestas.Enqueue(MsgBoxResult.Yes)
        Dialogos.Respuestas.Enqueue("CAPTURADA POR ERROR")
        Clic(f, "cmdEliminar_Click")
        Assert.Equal("CANCELADO", Campo(Cancelar, "sEstatus"))
        Assert.Equal("CAPTURADA POR ERROR", Campo(Cancelar, "RazonCancelacion"))

        'posted: only through an authorization request
        Elegir(f, Publicar)
        Dim Pedido As String = "", Solicitud As String = ""
        AlAbrir(Of FrmCliSolicitaAutorizacion)(Sub(d)
                                                   Pedido = d.txtMovimiento.Text & " " & d.txtTipoAutorizacion.Text
                                                   Solicitud = d.txtFechaSolicitud.Text
                                                   d.cboMotivo.SelectedIndex = 1
                                                   d.txtRazon.Text = "NO PROCEDE"
                                                   d.cmdEnviar.PerformClick()
                                               End Sub)
        ' A posted movement is not cancelled directly. The click opens the authorization request,
        ' prefilled with the movement and CANCELAR, and the status stays ACTUALIZAD.
        Clic(f, "cmdEliminar_Click")
        Assert.Equal(Publicar & " CANCELAR", Pedido)
        ' The request time is text on a 24-hour clock and must fall within the last five minutes.
        Assert.InRange(Date.ParseExact(Solicitud, "dd/MM/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture), Date.Now.AddMinutes(-5), Date.Now)
        Assert.Equal("ACTUALIZAD", Campo(Publicar, "sEstatus"))

        'authorized: the CANCELAR action cancels it with a reason
        Ejecutar("UPDATE CLI_EdoCta SET TempAutorizado = 'SI' WHERE Cve_Documento = @p0", Publicar)
        Elegir(f, Publicar)
        ' Once TempAutorizado is 'SI', the posted row offers CANCELAR as its action.
        Assert.Equal("CANCELAR", f.Grid.CurrentRow.Cells("ColAccion").Value)
        Dialogos.Respuestas.Enqueue(MsgBoxResult.Yes)
        Dialogos.Respuestas.Enqueue("AUTORIZADA")
        ClicCelda(f, "ColAccion")
        Assert.Equal("CANCELADO", Campo(Publicar, "sEstatus"))
        ' The cancellation voucher is the movement's key prefixed with "C".
        Assert.Equal("C" & Publicar, Campo(Publicar, "PolizaCancelacion"))
        f.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub LaCeldaPolizaAbreElVisor()
        Dim f = Abrir()
        Dim Mov = Compensacion(Cliente("CLIENTE POLIZA"), "CAPTURA", 250)
        ' The test requires the first element of this call's result to be "0" before it opens the
        ' voucher viewer.
        Assert.Equal("0", Conexiones.CLI_SP_ActualizaRegCobranza(Mov)(0))
        Elegir(f, Mov)
        Dim Visto As String = ""
        AlAbrir(Of frmVerCtbPoliza)(Sub(d)
                                        Visto = d.TxtPoliza.Text & " " & d.txtEstatus.Text & " " & d.Grid.Rows.Count
                                        d.cmdCerrar.PerformClick()
                                    End Sub)
        ClicCelda(f, "ColPoliza")
        ' The viewer shows the voucher under the movement's key, the ACTUALIZAD status and two
        ' voucher lines.
        Assert.Equal(Mov & " ACTUALIZAD 2", Visto)
        f.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub ListaSumaEnPesosFiltraPorCuentaYSeRecuperaDeUnNulo()
        Dim f = Abrir()
        Dim Cli = Cliente("CLIENTE MONEDAS")
        Compensacion(Cli, "CAPTURA", 250)
        Dim Dls = Compensacion(Cli, "CAPTURA", 100)
        ' Turns the second movement into 100 dollars at an exchange rate of 20 on account 2, with
        ' a Fum time after noon.
        Ejecutar("UPDATE CLI_EdoCta SET Moneda = 'DOLARES', TCambio = 20, Id_CuentaBancos = 2, Fum = '2026-01-05 15:30:00' WHERE Cve_Documento = @p0", Dls)
        f.TxtClienteConsulta.Text = Cli
        Elegir(f, Dls)
        'every currency listed: the dollars count at their rate; Fum on a 24-hour clock
        Assert.Equal(2250D, CDec(f.Grid.Rows(2).Cells("ColTotal").Value))
        ' The hour 15 proves Fum is shown on a 24-hour clock.
        Assert.EndsWith("15:30:00", CStr(f.Grid.CurrentRow.Cells("ColFum").Value))
        f.CboCuentasConsultas.SelectedValue = 2
        Clic(f, "CmdRefrescar_Click")
        ' Filtering by account 2 leaves only the dollar movement and the total row, whose movement
        ' cell is empty.
        Assert.Equal({Dls, ""}, f.Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("ColMovimiento").Value)))
        Assert.Empty(Dialogos.Mensajes)
        'a row that can't be shown leaves the connection free
        Ejecutar("UPDATE CLI_EdoCta SET Concepto = NULL WHERE Cve_Documento = @p0", Dls)
        ' The NULL concept makes this refresh fail with one message.
        Clic(f, "CmdRefrescar_Click")
        Ejecutar("UPDATE CLI_EdoCta SET Concepto = 'X' WHERE Cve_Documento = @p0", Dls)
        ' After the concept is restored, the next refresh works and lists the movement and the
        ' total row again. This shows the failed refresh did not leave the connection busy.
        Clic(f, "CmdRefrescar_Click")
        Assert.Equal(1, Dialogos.Mensajes.Count)
        Assert.Equal(2, f.Grid.Rows.Count)
        f.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub NuevaEnDolaresQuedaPorAplicarEnDolares()
        Dim f = Abrir()
        Dim Prov = Proveedor("PROVEEDOR DOLARES", "NORMAL")
        Clic(f, "cmdNuevo_Click")
        f.TxtCliente.Text = Cliente("CLIENTE DOLARES")
        'no supplier: the focus goes to the supplier
        Clic(f, "CmdAceptar_Click")
        ' DoEvents lets the pending focus change be processed before Focused is checked.
        Application.DoEvents()
        Assert.True(f.TxtProovedor.Focused)
        f.TxtProovedor.Text = Prov
        Clic(f, "TxtProovedor_LostFocus")
        Assert.Equal("2101-001 2101-002", f.txtCtaPro1.Text & " " & f.txtCtaPro2.Text)
        f.TxtConcepto.Text = "en dolares"
        f.CboMoneda.Text = "DOLARES"
        f.txtTipoCambio.Text = "20"
        f.CboCuentas.SelectedValue = 2
        f.TxtTotalDepositoDolares.Text = "100"
        Clic(f, "TxtTotalDepositoDolares_LostFocus")
        'saved: the pending amount is in the compensation's dollars
        Clic(f, "CmdAceptar_Click")
        ' After saving, the amount still to apply is the 100 dollars, not the 2000 pesos.
        Assert.Equal(100D, CDec(f.TxtImporteXaplicar.Text))
        f.MdiParent.Close()
    End Sub

    <Fact>
    Public Sub ConsultaConNulosDejaLibreLaConexion()
        Dim f = Abrir()
        Dim Cli = Cliente("CLIENTE NULOS")
        Dim Mov = Compensacion(Cli, "CAPTURA", 500)
        ' The application row is inserted without a date, so loading the detail grid meets a NULL.
        Ejecutar("INSERT INTO CliAplicacion (Cve_Movimiento, Numero, Cve_Documento, Cve_Aplico, Abono) VALUES (@p0, 1, @p1, @p0, 100)", Mov, Factura(Cli, 800))
        Elegir(f, Mov)
        'the detail grid (an application without its date), the header reload (no Total_MN) and the
        'load (no Apl_Contable) each fail on a NULL and leave the connection free for the next query
        Clic(f, "cmdConsultar_Click")
        Ejecutar("UPDATE CLI_EdoCta SET Total_MN = NULL WHERE Cve_Documento = @p0", Mov)
        ' ActualizaDatosMovimientoCobranza is called directly through its name and must return
        ' False when Total_MN is NULL.
        Assert.False(Llamar(f, "ActualizaDatosMovimientoCobranza", Mov))
        Ejecutar("UPDATE CLI_EdoCta SET Apl_Contable = NULL WHERE Cve_Documento = @p0", Mov)
        Clic(f, "cmdConsultar_Click")
        ' None of the failing paths changed the movement; it is still in CAPTURA.
        Assert.Equal("CAPTURA", Campo(Mov, "sEstatus"))
        ' Four messages in all come from the three failing paths, and none from anywhere else.
        Assert.Equal(4, Dialogos.Mensajes.Count)
        f.MdiParent.Close()
    End Sub
End Class
