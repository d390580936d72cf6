Imports System.Globalization
Imports System.Reflection

''' <summary>
''' frmRegistroCobranza (menu Cobranza) through its own handlers: list, capture, modify, consult,
''' apply, post, cancel, voucher viewer and Excel export of customer payments (SERIE 'TESO').
''' Each test works on its own customer and invoices.
''' </summary>
Public Class CobranzaTests
    Implements IDisposable

    ''' <summary>
    ''' The form under test. Each test gets its own instance, built in the constructor and disposed
    ''' in Dispose, so no grid, filter or capture state carries from one test to the next.
    ''' </summary>
    Private ReadOnly F As frmRegistroCobranza
    ''' <summary>
    ''' "K" plus ten hex digits gives an 11-character key that is new for each test instance. The
    ''' consult filter is set to it, so the list only shows payments this instance created.
    ''' </summary>
    Private ReadOnly Cliente As String = "K" & Guid.NewGuid.ToString("N").Substring(0, 10)

    ''' <summary>
    ''' xUnit builds a new instance for each test. The constructor prepares the database, inserts
    ''' the customer, opens the form and narrows the list to this customer at any status, so every
    ''' helper below starts from that filtered list.
    ''' </summary>
    Public Sub New()
        ' es-MX writes decimals with a period. That is why joined ItemArray values and
        ' FormatNumber results read like "2000.00" in the assertions.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
        Preparar()
        ' The customer gets branch '01' and payment form '03'. Its name, "CLIENTE " plus the key,
        ' is what the look-up assertions compare.
        Ejecutar("INSERT INTO Clientes (Id_Cliente, Id_Sucursal, Nombre, RFC, c_FormaPago) VALUES (@p0, '01', @p1, 'XAXX010101000', '03')", Cliente, "CLIENTE " & Cliente)
        F = New frmRegistroCobranza
        F.Show()
        Esperar()
        F.TxtClienteConsulta.Text = Cliente
        F.CboEstatusConsulta.Text = "TODOS"
    End Sub

    ''' <summary>
    ''' Only the form is released here. Rows written by a test stay in the database, and the
    ''' per-test customer key keeps them out of other tests' lists.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        F.Dispose()
    End Sub

    ''' <summary>
    ''' The buttons are non-public properties, so they are read by reflection. An unknown name makes
    ''' GetProperty return Nothing, and the GetValue call then throws, failing the test.
    ''' </summary>
    Private Function Boton(ByVal Nombre As String) As Button
        Return DirectCast(F.GetType.GetProperty(Nombre, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(F), Button)
    End Function

    ''' <summary>
    ''' This runs the handler named after the control, with the form as sender.
    ''' Boton(...).PerformClick is the other way used below, going through the button itself.
    ''' </summary>
    Private Sub Clic(ByVal Nombre As String)
        Llamar(F, Nombre & "_Click", F, EventArgs.Empty)
    End Sub

    ''' <summary>A stamped invoice of the test's customer with its balance.</summary>
    Private Function Factura(ByVal Total As Decimal, Optional ByVal Moneda As String = "MXN") As String
        ' The invoice key is "F" plus ten hex digits, unique per call.
        Dim Doc As String = "F" & Guid.NewGuid.ToString("N").Substring(0, 10)
        ' Total, Total_MN and Saldo all take the same @p2, so the whole amount is still owed. For
        ' example, Factura(600) leaves a Saldo of 600. Each call gets a fresh UUID, so the invoice
        ' counts as stamped.
        Ejecutar("INSERT INTO CLI_EdoCta (Cve_Documento, Id_Empresa, Serie, Id_Sucursal, Id_Cliente, TipoDoc, sEstatus, FechaVence, Total, Total_MN, Saldo, CFDI_UUID, c_Moneda) " &
                 "VALUES (@p0, '1', 'A', '01', @p1, 'FACTURA', 'ACTUALIZAD', getdate(), @p2, @p2, @p2, @p3, @p4)", Doc, Cliente, Total, Guid.NewGuid.ToString, Moneda)
        Return Doc
    End Function

    ''' <summary>Captures a payment in pesos through Nuevo and Aceptar, then back to the list.</summary>
    Private Function Pago(ByVal Importe As Decimal) As String
        ' A payment is captured the way a user does it: Nuevo, customer, its LostFocus to load the
        ' customer's data, concept, bank account 1, amount in pesos, Aceptar.
        Clic("cmdNuevo")
        F.TxtCliente.Text = Cliente
        Llamar(F, "txtCliente_LostFocus", F, EventArgs.Empty)
        F.TxtConcepto.Text = "PAGO DE PRUEBA"
        F.CboCuentas.SelectedValue = 1
        ' A Decimal is assigned to Text through an implicit conversion, so the digits follow the
        ' es-MX culture set in the constructor.
        F.TxtTotalDepositoPesos.Text = Importe
        Clic("CmdAceptar")
        ' The movement number is read after Aceptar has saved it and before CmdCancela leaves the
        ' capture.
        Dim Movimiento As String = F.txtMovimiento.Text
        Clic("CmdCancela")
        Return Movimiento
    End Function

    ''' <summary>Makes the payment's row current in the list and returns its index.</summary>
    Private Function Fila(ByVal Movimiento As String, Optional ByVal Columna As String = "ColMovimiento") As Integer
        ' The grid is refilled first so a payment saved a moment ago is listed. If the movement is
        ' missing, First throws and the test fails at this point.
        F.RellenaGrid()
        ' The row is always found by ColMovimiento, whatever column the caller wants made current.
        Dim i As Integer = F.Grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("ColMovimiento").Value) = Movimiento).Index
        ' The chosen cell is made current because the form's buttons act on the grid's current
        ' row.
        F.Grid.CurrentCell = F.Grid.Rows(i).Cells(Columna)
        Return i
    End Function

    ''' <summary>Clicks a cell of the payment's row as the user does.</summary>
    Private Sub ClicCelda(ByVal Movimiento As String, ByVal Columna As String)
        Dim i As Integer = Fila(Movimiento, Columna)
        ' The event args carry the column's index and the row, as a click on that cell's content
        ' would. A click on ColAccion moves a payment on from CAPTURA, as the tests below show.
        Llamar(F, "Grid_CellContentClick", F.Grid, New DataGridViewCellEventArgs(F.Grid.Columns(Columna).Index, i))
    End Sub

    ''' <summary>
    ''' Campo is spliced into the SELECT text and must be a column name. The document key is passed
    ''' as a parameter.
    ''' </summary>
    Private Function Pagos(ByVal Campo As String, ByVal Movimiento As String) As Object
        Return Escalar("SELECT " & Campo & " FROM CLI_EdoCta WHERE Cve_Documento = @p0", Movimiento)
    End Function

    <Fact>
    Public Sub ListaPagosConFiltrosColoresYTotal()
        ' One payment stays in CAPTURA and the other is moved on through its ColAccion cell. That
        ' gives the list one row of each status.
        Dim Capturado = Pago(100)
        Dim Actualizado = Pago(250.5D)
        ClicCelda(Actualizado, "ColAccion")
        F.TxtClienteConsulta.Text = ""
        ' The dialog's handler is queued before the click that opens it. It searches for the test
        ' customer and accepts the match.
        AlAbrir(Of frmSelCliente)(Sub(d)
                                      d.txtBuscar.Text = Cliente
                                      d.cmdBuscar.PerformClick()
                                      d.cmdAceptar.PerformClick()
                                  End Sub)
        Boton("BtnBuscaClienteConsulta").PerformClick()
        Assert.Equal(Cliente, F.TxtClienteConsulta.Text)
        Assert.Equal("CLIENTE " & Cliente, F.TxtNombreClienteConsulta.Text)

        Boton("cmdRefrescar").PerformClick()
        ' The two payments plus a closing total row make three rows. The total row, index 2, holds
        ' 100 + 250.5 = 350.50 and is painted yellow.
        Assert.Equal(3, F.Grid.Rows.Count)
        Assert.Equal(FormatNumber(350.5, 2), F.Grid.Rows(2).Cells("ColTotal").Value)
        Assert.Equal(Color.Yellow, F.Grid.Rows(2).DefaultCellStyle.BackColor)
        Assert.Equal(Color.LightGray, F.Grid.Rows(Fila(Capturado)).DefaultCellStyle.BackColor)
        Assert.Equal("ACTUALIZAR", F.Grid.Rows(Fila(Capturado)).Cells("ColAccion").Value)
        Assert.Equal(Color.LightGreen, F.Grid.Rows(Fila(Actualizado)).Cells("ColEstatus").Style.BackColor)

        ' Status ACTUALIZAD, bank account 1, branch 01 and pending-stamp filters keep only the
        ' updated payment plus the total row.
        F.CboEstatusConsulta.Text = "ACTUALIZAD"
        F.chkPorCuentaBancaria.Checked = True
        F.CboCuentasConsultas.SelectedValue = 1
        F.CboSucursalesConsultas.Text = "01"
        F.chkFactPendTimbrar.Checked = True
        F.RellenaGrid()
        Assert.Equal(Actualizado, F.Grid.Rows(0).Cells("ColMovimiento").Value)
        Assert.Equal(2, F.Grid.Rows.Count)
        ' No payment here is in dollars, so the USD filter leaves only the total row.
        F.cboMonedaConsulta.SelectedValue = "USD"
        F.RellenaGrid()
        Assert.Equal(1, F.Grid.Rows.Count)
        F.CboEstatusConsulta.Text = "TODOS"
        F.cboMonedaConsulta.SelectedIndex = 0
        ' A one-day range set to tomorrow excludes both payments, again leaving only the total
        ' row.
        F.DpFechaIni.Value = Date.Today.AddDays(1)
        F.DpFechaFin.Value = Date.Today.AddDays(1)
        F.RellenaGrid()
        Assert.Equal(1, F.Grid.Rows.Count)
    End Sub

    <Fact>
    Public Sub NuevoPagoEnDolaresGuardaPolizaYCfdiRelacionados()
        ' Two invoices are in dollars and one in pesos. The peso one must not be offered for
        ' relating to a dollar payment.
        Dim Factura1 = Factura(5000, "USD"), Factura2 = Factura(800, "USD"), EnPesos = Factura(300)
        Clic("cmdNuevo")
        F.cboSucursal.Text = "01"
        AlAbrir(Of frmSelCliente)(Sub(d)
                                      d.txtBuscar.Text = Cliente
                                      d.cmdBuscar.PerformClick()
                                      d.cmdAceptar.PerformClick()
                                  End Sub)
        ' Picking the customer through the dialog fills both name and RFC. The bank's LostFocus at
        ' the next step fills the bank's RFC the same way.
        Clic("BtnBuscarCliente")
        Assert.Equal("CLIENTE " & Cliente, F.TxtNombreCliente.Text)
        Assert.Equal("XAXX010101000", F.TxtRfcCliente.Text)
        F.TxtConcepto.Text = "abono en dolares"
        F.CboCuentas.SelectedValue = 2
        F.CboBancos.SelectedValue = "BBVA"
        Llamar(F, "CboBancos_LostFocus", F, EventArgs.Empty)
        Assert.Equal("BBA830831LJ2", F.txtRfcBanco.Text)
        F.CboFormaPago.SelectedValue = "03"
        F.CboMoneda.SelectedValue = "USD"
        ' The rate 20 times 100 dollars gives the 2000 pesos checked after
        ' TxtTotalDepositoDolares_LostFocus runs.
        F.txtTipoCambio.Text = "20"
        F.TxtTotalDepositoDolares.Text = "100"
        Llamar(F, "TxtTotalDepositoDolares_LostFocus", F, EventArgs.Empty)
        Assert.Equal(2000D, CDec(F.TxtTotalDepositoPesos.Text))
        Dim Ofrecidas As New List(Of String)
        For Each Doc In {Factura1, Factura2}
            AlAbrir(Of frmSelCFDiaRelacionar)(Sub(d)
                                                  Ofrecidas = d.Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Cve_Documento").Value)).ToList
                                                  d.Grid.CurrentCell = d.Grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Cve_Documento").Value) = Doc).Cells(0)
                                                  d.cmdAceptar.PerformClick()
                                              End Sub)
            Clic("btnAdd")
        Next
        Assert.DoesNotContain(EnPesos, Ofrecidas)
        ' Index 1 is the second invoice added. Removing it leaves only Factura1 to be saved as a
        ' relation.
        F.listCfdiRelacionados.SelectedIndex = 1
        Clic("btnDel")
        Assert.Equal(1, F.listCfdiRelacionados.Items.Count)
        Clic("CmdAceptar")

        Dim Movimiento = F.txtMovimiento.Text
        Assert.StartsWith("El Registro de Cobranza " & Movimiento, Mensajes.Last)
        ' The payment is stored in CAPTURA as TipoDoc PAGO on branch 01. It keeps 100 in dollars
        ' and 2000 in pesos.
        Assert.Equal("CAPTURA USD DOLARES 100.00 2000.00 PAGO 01", String.Join(" ", Consultar("SELECT sEstatus, c_Moneda, Moneda, Total, Total_MN, TipoDoc, Id_Sucursal FROM CLI_EdoCta WHERE Cve_Documento = @p0", Movimiento).Rows(0).ItemArray))
        ' Two capture voucher lines are ordered by Renglon: a debit of 2000 pesos first, then a
        ' credit of the same 2000 pesos.
        Dim Lineas = Consultar("SELECT Id_CuentaCtb, Debe, Haber FROM PolizasCapturaDet WHERE Poliza = @p0 ORDER BY Renglon", Movimiento)
        Assert.Equal("1102-002 2000.00 0.00", String.Join(" ", Lineas.Rows(0).ItemArray))
        Assert.Equal("1105-001 0.00 2000.00", String.Join(" ", Lineas.Rows(1).ItemArray))
        ' Only the invoice left in the list is stored as related, with relation type '04'.
        Assert.Equal(Factura1, Escalar("SELECT Cve_Documento_Rel FROM CLI_CFDI_Relacionados WHERE Cve_Documento = @p0 AND c_TipoRelacion = '04'", Movimiento))
        Assert.True(F.FrameArticulos.Enabled)
        'Cancelar, Nuevo: the next payment carries no related CFDI of this one
        Clic("CmdCancela")
        ' Pago(50) saves a new payment and returns its key. Zero relations shows the cleared list
        ' is not carried into the next capture.
        Assert.Equal(0, CInt(Escalar("SELECT count(*) FROM CLI_CFDI_Relacionados WHERE Cve_Documento = @p0", Pago(50))))
    End Sub

    <Fact>
    Public Sub AceptarRechazaPagoIncompleto()
        Clic("cmdNuevo")
        ' The rejection messages are expected in this order. After each one the matching field is
        ' filled, so the next Aceptar reaches the next check: customer, branch, concept, account,
        ' amount.
        Dim Rechazos = {"especificado el cliente", "especificado la sucursal", "Concepto es obligatorio", "Cuenta Bancaria", "monto del Registro"}
        Dim Llenar() As Action = {Sub() F.TxtCliente.Text = Cliente, Sub() F.cboSucursal.SelectedIndex = 0,
                                  Sub() F.TxtConcepto.Text = "X", Sub() F.CboCuentas.SelectedValue = 1, Sub() F.TxtTotalDepositoPesos.Text = "10"}
        ' The branch is cleared on purpose so the second check has something to reject.
        F.cboSucursal.SelectedIndex = -1
        For i As Integer = 0 To Rechazos.Length - 1
            Clic("CmdAceptar")
            Assert.Contains(Rechazos(i), Mensajes.Last)
            Llenar(i)()
        Next
        ' Emptying the amount again is rejected the same way, and no movement number is assigned.
        F.TxtTotalDepositoPesos.Text = ""
        Clic("CmdAceptar")
        Assert.Contains("monto del Registro", Mensajes.Last)
        Assert.Equal("", F.txtMovimiento.Text)
    End Sub

    <Fact>
    Public Sub ModificaPagoEnCaptura()
        Dim Movimiento = Pago(100)
        Fila(Movimiento)
        Clic("cmdModificar")
        ' Modificar switches to the capture tab loaded with the stored payment.
        Assert.Equal(F.TabCaptura, F.SSTab.SelectedTab)
        Assert.Equal("PAGO DE PRUEBA", F.TxtConcepto.Text)
        F.TxtConcepto.Text = "pago corregido"
        F.TxtTotalDepositoPesos.Text = "150"
        Clic("CmdAceptar")
        Assert.Contains("Modificado Correctamente", Mensajes.Last)
        ' The concept is stored in capitals. The voucher's debits are rebuilt to the new 150
        ' rather than keeping the old 100.
        Assert.Equal("PAGO CORREGIDO 150.00", String.Join(" ", Consultar("SELECT Concepto, Total FROM CLI_EdoCta WHERE Cve_Documento = @p0", Movimiento).Rows(0).ItemArray))
        Assert.Equal(150D, CDec(Escalar("SELECT Sum(Debe) FROM PolizasCapturaDet WHERE Poliza = @p0", Movimiento)))
    End Sub

    <Fact>
    Public Sub PagoActualizadoSoloSeCorrigeConPermiso()
        Dim Movimiento = Pago(100)
        ClicCelda(Movimiento, "ColAccion")
        ' The permission is removed first so the test starts without it even if a previous run
        ' left it behind.
        Ejecutar("DELETE FROM PermisosUsuarios WHERE Id_Usuario = @p0 AND Permiso = 'CORRIGE_INFO_CFDI'", Glb_Usuario)
        Fila(Movimiento)
        Clic("cmdModificar")
        ' Two messages are shown: the status is not CAPTURA, then the missing permission.
        Assert.Contains("No Tienes Permiso", Mensajes.Last)
        Assert.Contains("No Presenta un Estatus CAPTURA", Mensajes(Mensajes.Count - 2))

        Ejecutar("INSERT INTO PermisosUsuarios (Id_Usuario, Permiso) VALUES (@p0, 'CORRIGE_INFO_CFDI')", Glb_Usuario)
        Try
            Fila(Movimiento)
            Clic("cmdModificar")
            ' With the permission, the customer field is locked and Aplicar is hidden. Only the
            ' fiscal fields can change, so the status stays ACTUALIZAD and the total stays 100.
            Assert.False(F.TxtCliente.Enabled)
            Assert.False(Boton("btnAplicar").Visible)
            F.TxtConcepto.Text = "concepto fiscal"
            F.txtOperacion.Text = "OP-77"
            F.CboFormaPago.SelectedValue = "02"
            Clic("CmdAceptar")
            Assert.Equal("CONCEPTO FISCAL OP-77 02 ACTUALIZAD 100.00", String.Join(" ", Consultar("SELECT Concepto, Operacion, c_FormaPago, sEstatus, Total FROM CLI_EdoCta WHERE Cve_Documento = @p0", Movimiento).Rows(0).ItemArray))
        Finally
            ' The permission is removed in Finally so other tests run without it, even when an
            ' assertion above fails.
            Ejecutar("DELETE FROM PermisosUsuarios WHERE Id_Usuario = @p0 AND Permiso = 'CORRIGE_INFO_CFDI'", Glb_Usuario)
        End Try
    End Sub

    <Fact>
    Public Sub AplicaSaldoAFacturasYLoDesaplica()
        Dim Factura1 = Factura(600), Factura2 = Factura(700)
        Dim Movimiento = Pago(1000)
        Fila(Movimiento)
        Clic("cmdModificar")
        Assert.True(Boton("btnAplicar").Visible)
        AlAbrir(Of frmCliAplicacion)(Sub(d)
                                         Assert.Equal(FormatNumber(1000, 2), d.txtSaldo.Text)
                                         For Each r As DataGridViewRow In d.Grid.Rows
                                             ' 600 + 900 is more than the 1000 payment, and 900 is
                                             ' more than the second invoice's 700, so the first
                                             ' Aplicar is refused.
                                             If CStr(r.Cells("ColDocumento").Value) = Factura1 Then r.Cells("ColImporte").Value = "600"
                                             If CStr(r.Cells("ColDocumento").Value) = Factura2 Then r.Cells("ColImporte").Value = "900"
                                         Next
                                         d.cmdAplicar.PerformClick()
                                         Assert.Contains("excede su saldo", Mensajes.Last)
                                         ' 600 + 400 uses exactly the 1000. The second invoice is
                                         ' left owing 700 - 400 = 300.
                                         d.Grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("ColDocumento").Value) = Factura2).Cells("ColImporte").Value = "400"
                                         d.cmdAplicar.PerformClick()
                                     End Sub)
        Clic("btnAplicar")
        Assert.Equal(1000D, CDec(F.TxtImporteAplicado.Text))
        Assert.Equal(0D, CDec(F.TxtImporteXaplicar.Text))
        Assert.Equal(2, F.GridAplicaciones.Rows.Count)
        Assert.Equal(0D, CDec(Escalar("SELECT Saldo FROM CLI_EdoCta WHERE Cve_Documento = @p0", Factura1)))
        Assert.Equal(300D, CDec(Escalar("SELECT Saldo FROM CLI_EdoCta WHERE Cve_Documento = @p0", Factura2)))
        ' Nothing is left to apply, so a second Aplicar is refused.
        Clic("btnAplicar")
        Assert.Contains("no cuanta con saldo", Mensajes.Last)

        ' Reversing the 600 application drops the applied total to 1000 - 600 = 400 and restores
        ' that invoice's balance to 600.
        F.GridAplicaciones.CurrentCell = F.GridAplicaciones.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Documento").Value) = Factura1).Cells(0)
        Clic("btnDesaplicar")
        Assert.Contains("cancelada satisfactoriamente", Mensajes.Last)
        Assert.Equal(400D, CDec(F.TxtImporteAplicado.Text))
        Assert.Equal(600D, CDec(Escalar("SELECT Saldo FROM CLI_EdoCta WHERE Cve_Documento = @p0", Factura1)))
        ' The reversed application stays in the grid marked CANCELADO, and reversing it again is
        ' refused.
        Dim Cancelada = F.GridAplicaciones.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Estatus").Value) = "CANCELADO")
        F.GridAplicaciones.CurrentCell = Cancelada.Cells(0)
        Clic("btnDesaplicar")
        Assert.Contains("ya tiene un estatus de cancelado", Mensajes.Last)
    End Sub

    <Fact>
    Public Sub ActualizaPagoPasaPolizaYLibrosDeBancos()
        Dim Movimiento = Pago(1234.5D)
        ' The ColAccion click posts the payment. Its capture voucher lines are removed and a TESO
        ' voucher is written instead.
        ClicCelda(Movimiento, "ColAccion")
        Assert.Contains("se ha actualizado", Mensajes.Last)
        Assert.Equal("ACTUALIZAD", Pagos("sEstatus", Movimiento))
        Assert.Equal(0, CInt(Escalar("SELECT Count(*) FROM PolizasCapturaDet WHERE Poliza = @p0", Movimiento)))
        ' Debits plus credits sum to 2 × 1234.50 = 2469.00. The bank book then gets a 1234.50
        ' charge on account 1 with Folio_Conc "-".
        Assert.Equal("TESO 2469.00", String.Join(" ", Consultar("SELECT P.Serie, Sum(D.Debe + D.Haber) FROM Polizas P JOIN PolizasDet D ON D.Poliza = P.Poliza AND D.Id_Empresa = P.Id_Empresa WHERE P.Poliza = @p0 GROUP BY P.Serie", Movimiento).Rows(0).ItemArray))
        Assert.Equal("1 1234.50 0.00 -", String.Join(" ", Consultar("SELECT Id_Cuenta, Cargo, Abono, Folio_Conc FROM TesMovLibros WHERE Folio_Aclaracion = @p0", Movimiento).Rows(0).ItemArray))

        Fila(Movimiento)
        Clic("cmdConsultar")
        Assert.Equal("ACTUALIZAD", F.txtEstatus.Text)
        Assert.Equal(2, F.GridPoliza.Rows.Count)
        ' Consulting a posted payment shows its status, the two posted voucher lines, and a light
        ' green header.
        Assert.Equal(Color.LightGreen, F.FrameVenta.BackColor)
    End Sub

    <Fact>
    Public Sub ConsultaPagoConAplicacionesYPoliza()
        Dim Documento = Factura(300)
        Dim Movimiento = Pago(500)
        ' The application is inserted directly, so the consult reads it back without going through
        ' the apply dialog.
        Ejecutar("INSERT INTO CliAplicacion (Cve_Movimiento, Numero, Id_Empresa, Cve_Documento, Cve_Aplico, Fecha_Documento, Abono) VALUES (@p0, 1, '1', @p1, @p0, getdate(), 300)", Movimiento, Documento)
        Fila(Movimiento)
        Clic("cmdConsultar")
        Assert.Equal(F.TabCaptura, F.SSTab.SelectedTab)
        Assert.False(F.FrameEncabezados.Enabled)
        Assert.Equal(Cliente, F.TxtCliente.Text)
        Assert.Equal(300D, CDec(F.TxtImporteAplicado.Text))
        ' 500 paid minus 300 applied leaves 200 to apply.
        Assert.Equal(200D, CDec(F.TxtImporteXaplicar.Text))
        Assert.Equal(Documento, F.GridAplicaciones.Rows(0).Cells("Documento").Value)
        Assert.Equal("ACTUALIZAD", F.GridAplicaciones.Rows(0).Cells("Estatus").Value)
        Assert.Equal("CLIENTES NACIONALES", F.GridPoliza.Rows(1).Cells("ColNombreCta").Value)
        Assert.Equal(Movimiento, F.lblPoliza.Text)
    End Sub

    <Fact>
    Public Sub CancelaPagoEnCapturaConRazonValida()
        Dim Movimiento = Pago(100)
        ' The same payment is cancelled three times. Each time a Yes to the confirmation and a
        ' reason to the prompt are queued: an empty reason, a 201-character reason, then a valid
        ' one.
        For Each Razon In {"", New String("x"c, 201), "Deposito duplicado"}
            Fila(Movimiento)
            Respuestas.Enqueue(MsgBoxResult.Yes)
            Respuestas.Enqueue(Razon)
            Clic("cmdEliminar")
        Next
        ' The empty reason ends the attempt, the 201-character one is rejected as too long, and
        ' only the third cancels.
        Assert.Contains(Mensajes, Function(m) m.Contains("ha sido cancelada"))
        Assert.Contains(Mensajes, Function(m) m.Contains("demasiado extensa"))
        Assert.Contains("se cancelo satisfactoriamente", Mensajes.Last)
        Assert.Equal("CANCELADO Deposito duplicado", String.Join(" ", Consultar("SELECT sEstatus, RazonCancelacion FROM CLI_EdoCta WHERE Cve_Documento = @p0", Movimiento).Rows(0).ItemArray))
        ' Cancelling a payment that is still in capture removes its capture voucher lines.
        Assert.Equal(0, CInt(Escalar("SELECT Count(*) FROM PolizasCapturaDet WHERE Poliza = @p0", Movimiento)))
    End Sub

    <Fact>
    Public Sub CancelaPagoActualizadoConSolicitudAutorizada()
        Dim Movimiento = Pago(100)
        ClicCelda(Movimiento, "ColAccion")
        Fila(Movimiento)
        ' Cancelling a posted payment opens an authorization request for the CLI_EdoCta row. It
        ' cannot be sent without a motive.
        AlAbrir(Of FrmCliSolicitaAutorizacion)(Sub(d)
                                                   Assert.Equal("CLI_EdoCta", d.txtTabla.Text)
                                                   d.cmdEnviar.PerformClick()
                                                   Assert.Contains("motivo de cancelacion", Mensajes.Last)
                                                   d.cboMotivo.SelectedIndex = 1
                                                   d.txtRazon.Text = "Monto equivocado"
                                                   d.cmdEnviar.PerformClick()
                                               End Sub)
        Clic("cmdEliminar")
        ' Motive index 1 is stored as key "02". The payment is marked CANCELAR, not yet
        ' authorized, and the request is PENDIENTE.
        Assert.Equal("CANCELAR NO 02 PENDIENTE", String.Join(" ", Consultar("SELECT S.TempAccion, S.TempAutorizado, S.c_ClaveCancelacion, A.Estatus FROM CLI_EdoCta S JOIN CLI_SolicitudAutorizacion A ON A.Movimiento = S.Cve_Documento WHERE S.Cve_Documento = @p0", Movimiento).Rows(0).ItemArray))
        ' A No is queued for the prompt of the second Eliminar, which reports that a request
        ' already exists.
        Respuestas.Enqueue(MsgBoxResult.No)
        Clic("cmdEliminar")
        Assert.Contains("Ya existe una Solicitud", Mensajes.Last)

        ' While the request is unauthorized, the ColAccion click leaves the payment ACTUALIZAD.
        ClicCelda(Movimiento, "ColAccion")
        Assert.Equal("ACTUALIZAD", Pagos("sEstatus", Movimiento))
        Ejecutar("UPDATE CLI_EdoCta SET TempAutorizado = 'SI' WHERE Cve_Documento = @p0", Movimiento)
        ' Once authorized, the same click cancels. It writes a "C" + movement voucher and a 100
        ' credit in the bank book, and marks the request APLICADA.
        ClicCelda(Movimiento, "ColAccion")
        Assert.Contains("se cancelo satisfactoriamente", Mensajes.Last)
        Assert.Equal("CANCELADO C" & Movimiento & " Monto equivocado", String.Join(" ", Consultar("SELECT sEstatus, PolizaCancelacion, RazonCancelacion FROM CLI_EdoCta WHERE Cve_Documento = @p0", Movimiento).Rows(0).ItemArray))
        Assert.Equal(100D, CDec(Escalar("SELECT Abono FROM TesMovLibros WHERE Folio_Aclaracion = @p0 AND Abono > 0", Movimiento)))
        Assert.Equal("APLICADA", Escalar("SELECT Estatus FROM CLI_SolicitudAutorizacion WHERE Movimiento = @p0", Movimiento))
    End Sub

    <Fact>
    Public Sub AbreLasPolizasDesdeLaLista()
        Dim Movimiento = Pago(100)
        ' The procedures are called directly so both the payment voucher and the cancellation
        ' voucher exist before the list is used.
        CLI_SP_ActualizaRegCobranza(Movimiento)
        CLI_SP_CancelaRegistroCobranza(Movimiento, "prueba")
        Dim Vistas As New List(Of String)
        ' Each column's click opens the voucher viewer, queued to record the voucher, its mode and
        ' the first line's debit, then close. Vistas therefore follows the column order.
        For Each Columna In {"ColPoliza", "ColCPoliza"}
            AlAbrir(Of frmVerCtbPoliza)(Sub(d)
                                            Vistas.Add(d.TxtPoliza.Text & " " & d.TxtAccion.Text & " " & d.Grid.Rows(0).Cells("Debe").Value.ToString)
                                            d.cmdCerrar.PerformClick()
                                        End Sub)
            ClicCelda(Movimiento, Columna)
        Next
        ' The payment voucher's first line debits 100, and the cancellation voucher's first line
        ' debits 0.
        Assert.Equal({Movimiento & " CONSULTA 100.00", "C" & Movimiento & " CONSULTA 0.00"}, Vistas)
    End Sub

    <Fact>
    Public Sub PerfilIncluyenteSoloTieneSusAcciones()
        ' Only NUEVO and CONSULTAR are granted to the current user for this screen.
        Ejecutar("INSERT INTO UsuariosAcciones (Id_Usuario, Pantalla, Accion) VALUES (@p0, 'frmRegistroCobranza', 'NUEVO'), (@p0, 'frmRegistroCobranza', 'CONSULTAR')", Glb_Usuario)
        Glb_TipoPerfil = "INCLUYENTE"
        Try
            ' A second form is opened after the profile and grants are in place. The INCLUYENTE
            ' profile then leaves Modificar and Eliminar disabled.
            Using G As New frmRegistroCobranza
                G.Show()
                Esperar()
                Dim Activo = Function(b As String) DirectCast(G.GetType.GetProperty(b, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(G), Button).Enabled
                Assert.Equal({True, False, True, False}, {Activo("cmdNuevo"), Activo("cmdModificar"), Activo("cmdConsultar"), Activo("cmdEliminar")})
            End Using
        Finally
            Ejecutar("DELETE FROM UsuariosAcciones WHERE Id_Usuario = @p0", Glb_Usuario)
        End Try
    End Sub

    <Fact>
    Public Sub FilaDeTotalYDatosNulosNoTumbanLaPantalla()
        Dim SinVence = Factura(300)
        Ejecutar("UPDATE CLI_EdoCta SET FechaVence = NULL WHERE Cve_Documento = @p0", SinVence)
        Dim Movimiento = Pago(500)
        Ejecutar("INSERT INTO CliAplicacion (Cve_Movimiento, Numero, Id_Empresa, Cve_Documento, Cve_Aplico, Fecha_Documento, Abono) VALUES (@p0, 1, '1', @p1, @p0, getdate(), 300)", Movimiento, SinVence)
        F.RellenaGrid()
        ' The last grid row is the total row, not a payment. Actions that need a payment answer
        ' with the invalid-cell message.
        F.Grid.CurrentCell = F.Grid.Rows(F.Grid.Rows.Count - 1).Cells("ColMovimiento")
        For Each Accion In {"cmdModificar", "cmdConsultar", "CmdReporte", "cmdEnviarEmailContactos"}
            Clic(Accion)
            Assert.Contains("Selecciona Una Celda Valida", Mensajes.Last)
        Next
        ' The stamping and XML actions are only run on the total row here. They must not throw.
        For Each Accion In {"btnTimbrar", "btnCancelaTimbre", "BtnXML"}
            Clic(Accion)
        Next
        'an application to an invoice with no due date: its voucher lines still load
        Fila(Movimiento)
        Clic("cmdConsultar")
        Assert.Equal(2, F.GridPoliza.Rows.Count)
        'null amounts and dates fail the reads, which leave the shared connection free
        Ejecutar("UPDATE CLI_EdoCta SET Total_Ext = NULL, FechaPoliza = NULL WHERE Cve_Documento = @p0", Movimiento)
        ' With Total_Ext and FechaPoliza null, the data refresh reports False instead of throwing.
        ' The consult, list refill and query that follow still work.
        Assert.False(F.ActualizaDatosMovimientoCobranza(Movimiento))
        Clic("cmdConsultar")
        F.RellenaGrid()
        Assert.Equal(500D, CDec(Pagos("Total", Movimiento)))
    End Sub

    <Fact>
    Public Sub FechasYHorasDelPagoSinAmbiguedad()
        Dim Movimiento = Pago(500)
        Ejecutar("UPDATE CLI_EdoCta SET Fecha = '2026-03-05 14:05:09', FechaPoliza = '2026-03-05', Fum = '2026-03-05 14:05:09' WHERE Cve_Documento = @p0", Movimiento)
        Ejecutar("INSERT INTO CliAplicacion (Cve_Movimiento, Numero, Id_Empresa, Cve_Documento, Cve_Aplico, Fecha_Documento, Abono, Fum) VALUES (@p0, 1, '1', @p1, @p0, getdate(), 300, '2026-03-05 14:05:09')", Movimiento, Factura(300))
        ' The start date is moved back so the payment, dated earlier this year, falls inside the
        ' list's range.
        F.DpFechaIni.Value = #3/1/2026#
        ' The list shows Fum day first, with a 24-hour clock.
        Assert.Equal("05/03/2026 14:05:09", F.Grid.Rows(Fila(Movimiento)).Cells("ColFum").Value)
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Try
            Clic("cmdConsultar")
            ' Under en-US, which reads dates month first, the stored day and month are not
            ' swapped. The application's Fum keeps the same day-first text as under es-MX.
            Assert.Equal(#3/5/2026#, F.DpFecha.Value)
            Assert.Equal("05/03/2026 14:05:09", F.GridAplicaciones.Rows(0).Cells("ColFum").Value)
            Clic("CmdCancela")
            Clic("cmdNuevo")
            ' Nuevo resets the date to today rather than keeping the consulted payment's date.
            Assert.Equal(Date.Today, F.DpFecha.Value)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
        End Try
    End Sub

    <Fact>
    Public Sub ImportesSinTipoDeCambio()
        Clic("cmdNuevo")
        F.CboMoneda.SelectedValue = "USD"
        ' The rate's LostFocus runs while the rate is still set. The rate is then emptied before
        ' the peso amount's LostFocus.
        Llamar(F, "txtTipoCambio_LostFocus", F, EventArgs.Empty)
        F.txtTipoCambio.Text = ""
        F.TxtTotalDepositoPesos.Text = "100"
        Llamar(F, "TxtTotalDeposito_LostFocus", F, EventArgs.Empty)
        ' With no rate, the dollar amount stays empty instead of being worked out.
        Assert.Equal("", F.TxtTotalDepositoDolares.Text)
    End Sub

    <Fact>
    Public Sub ExportaLaListaAExcel()
        Dim Movimiento = Pago(100)
        F.RellenaGrid()
        Dim Ruta = Path.Combine(Path.GetTempPath(), "cobranza_" & Guid.NewGuid.ToString("N") & ".xlsx")
        ' The queued path answers the save dialog, so the workbook is written there.
        RespuestasArchivo.Enqueue(Ruta)
        Boton("BtnExporta_a_Excel").PerformClick()
        Using Paquete As New OfficeOpenXml.ExcelPackage(New FileInfo(Ruta))
            Dim Hoja = Paquete.Workbook.Worksheets(1)
            ' Column 6 holds the movement: its header is in row 1 and the first payment is in row
            ' 2.
            Assert.Equal("Movimiento", Hoja.Cells(1, 6).Text)
            Assert.Equal(Movimiento, Hoja.Cells(2, 6).Text)
        End Using
    End Sub
End Class
