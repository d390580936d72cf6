Imports System.Globalization
Imports System.Net
Imports System.Reflection

''' <summary>
''' Reports, CFDI stamping and mail of collections (frmRegistroCobranza): voucher report, stamp,
''' cancel the stamp, XML download, CFDI PDF and mail to the customer's contacts (SMTP sink maildev,
''' web API on MAILDEV_WEB). Each test works on its own customer, invoices and payments.
''' </summary>
Public Class ReportesTests
    Implements IDisposable

    ''' <summary>
    ''' The form under test, built anew for every test in the constructor and released in Dispose;
    ''' every helper below works on this instance.
    ''' </summary>
    Private ReadOnly F As frmRegistroCobranza
    ''' <summary>
    ''' A fresh customer key for each test, "R" plus ten hex digits of a new GUID, so one test's
    ''' payments, invoices and contacts never appear in another test's grid.
    ''' </summary>
    Private ReadOnly Cliente As String = "R" & Guid.NewGuid.ToString("N").Substring(0, 10)

    ''' <summary>
    ''' xUnit creates a new instance for each test method, so this setup runs once before every
    ''' test.
    ''' </summary>
    Public Sub New()
        ' The culture is fixed first because later assertions compare dates in day/month/year
        ' order and amounts as the form formats them.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
        Preparar()
        Ejecutar("INSERT INTO Clientes (Id_Cliente, Id_Sucursal, Nombre, RFC, c_FormaPago, RegimenFiscal, CodigoPostal) VALUES (@p0, '01', @p1, 'XAXX010101000', '03', '616', '26015')", Cliente, "CLIENTE " & Cliente)
        F = New frmRegistroCobranza
        F.Show()
        Esperar()
        ' The filters are this customer and every status, so the grid that Fila reloads lists both
        ' captured and posted payments.
        F.TxtClienteConsulta.Text = Cliente
        F.CboEstatusConsulta.Text = "TODOS"
    End Sub

    ''' <summary>
    ''' Report windows are separate forms and are disposed here together with F, so a later
    ''' Reporte() call, which takes the last open FrmReporte, cannot pick up a window left by an
    ''' earlier test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList copies the open forms first, because disposing a form removes it from OpenForms
        ' while the loop is running.
        For Each R In Application.OpenForms.OfType(Of FrmReporte).ToList
            R.Dispose()
        Next
        F.Dispose()
    End Sub

    ''' <summary>
    ''' Calls the form's handler whose name is the control name plus "_Click", with F as the sender
    ''' and empty event args.
    ''' </summary>
    Private Sub Clic(ByVal Nombre As String)
        Llamar(F, Nombre & "_Click", F, EventArgs.Empty)
    End Sub

    ''' <summary>A payment in pesos of the test's customer, posted unless said otherwise, paying the invoices given (stamped, amount each).</summary>
    Private Function Pago(ByVal Importe As Decimal, Optional ByVal Actualizar As Boolean = True, Optional ByVal Facturas As Integer = 1) As String
        Dim Hoy As String = Format(Now, "yyyy-MM-dd HH:mm:ss")
        ' The first element returned is the new movement key. The amount is written with the
        ' invariant culture so the string does not depend on es-MX.
        Dim Movimiento As String = CLI_SP_InsertaRegistroPago({"1", "01", Hoy, Cliente, "PAGO DE PRUEBA", "BBVA", "5555", "OP-1", "1", "CP01", "84111506", "03", "ACT", "MXN", "1", Importe.ToString(CultureInfo.InvariantCulture), "0", "", Hoy, "0"})(0)
        For i As Integer = 1 To Facturas
            Dim Factura As String = "F" & Guid.NewGuid.ToString("N").Substring(0, 10)
            ' Each invoice is paid an equal share and its total is 100 more than that share. For
            ' example, 300 over 2 invoices gives 150 applied against a total of 250, which leaves
            ' 100 outstanding.
            Ejecutar("INSERT INTO CLI_EdoCta (Cve_Documento, Id_Empresa, Serie, Id_Sucursal, Id_Cliente, TipoDoc, sEstatus, Total, Total_MN, Saldo, CFDI_UUID) VALUES (@p0, '1', 'A', '01', @p1, 'FACTURA', 'ACTUALIZAD', @p2, @p2, 0, @p3)",
                     Factura, Cliente, Importe / Facturas + 100, Guid.NewGuid.ToString.ToUpper)
            ' Links the payment to the invoice. Numero is the loop counter, so the application
            ' rows are numbered 1..Facturas.
            Ejecutar("INSERT INTO CliAplicacion (Cve_Movimiento, Numero, Id_Empresa, Cve_Documento, Cve_Aplico, Fecha_Documento, Abono) VALUES (@p0, @p1, '1', @p2, @p0, getdate(), @p3)", Movimiento, i, Factura, Importe / Facturas)
        Next
        ' When Actualizar is False the payment stays unposted, which the tests use to trigger
        ' rejection messages.
        If Actualizar Then CLI_SP_ActualizaRegCobranza(Movimiento)
        Return Movimiento
    End Function

    ''' <summary>Makes the payment's row current in the list and returns it.</summary>
    Private Function Fila(ByVal Movimiento As String) As DataGridViewRow
        ' The grid is reloaded first, so rows inserted, stamped or cancelled since the last load
        ' show current values. First throws if the movement is not listed.
        F.RellenaGrid()
        Dim R As DataGridViewRow = F.Grid.Rows.Cast(Of DataGridViewRow).First(Function(x) CStr(x.Cells("ColMovimiento").Value) = Movimiento)
        ' Setting CurrentCell picks the row that the form's buttons act on.
        F.Grid.CurrentCell = R.Cells("ColMovimiento")
        Return R
    End Function

    ''' <summary>
    ''' Returns the UUID column after the stamp button runs, which is an empty string when stamping
    ''' is refused.
    ''' </summary>
    Private Function Timbrado(ByVal Movimiento As String) As String
        Fila(Movimiento)
        Clic("btnTimbrar")
        ' Fila runs a second time because only a fresh grid load shows the UUID that stamping
        ' stored.
        Return CStr(Fila(Movimiento).Cells("ColUUID").Value)
    End Function

    ''' <summary>The rows shown by the last report window opened.</summary>
    Private Function Reporte() As DataGridView
        ' The most recently opened report window is used, and its viewer's first control is read
        ' as the grid of report rows.
        Return DirectCast(Application.OpenForms.OfType(Of FrmReporte).Last.Visor.Controls(0), DataGridView)
    End Function

    <Fact>
    Public Sub ReporteDePolizaDelPagoActualizado()
        Dim Movimiento = Pago(500)
        Fila(Movimiento)
        Clic("CmdReporte")
        Dim Visor = Application.OpenForms.OfType(Of FrmReporte).Last.Visor
        ' Posted payments use the "_01" variant of the policy report, while compensations use the
        ' plain one.
        Assert.EndsWith("Clientes\rptPolizaContable_01.rpt", DirectCast(Visor.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument).FileName)
        Assert.Equal(2, Reporte.Rows.Count)
        Assert.Equal(Movimiento & " 1102-001 500.00", Reporte.Rows(0).Cells("Poliza").Value & " " & Reporte.Rows(0).Cells("id_cuentaCtb").Value & " " & Reporte.Rows(0).Cells("Debe").Value)
    End Sub

    <Fact>
    Public Sub ReporteDePolizaDeCompensacionActualizada()
        Dim Principal As New MdiPrincipal
        Principal.Show()
        Principal.mnuRegistroCompensasion.PerformClick()
        Esperar()
        Dim C = Principal.MdiChildren.OfType(Of frmRegistroCompensasion).Single
        Dim Movimiento = "R" & Guid.NewGuid.ToString("N").Substring(0, 10)
        ' The compensation is inserted directly with Poliza equal to its own key and status
        ' CAPTURA, then posted with the same procedure as payments, which returns {"0", ""} here.
        Ejecutar("INSERT INTO CLI_EdoCta (Cve_Documento, Id_Empresa, Serie, Id_Sucursal, Id_Cliente, TipoDoc, sEstatus, Concepto, Total, Total_MN, Poliza, Id_CuentaBancos) " &
                 "VALUES (@p0, '1', 'COMP', '01', @p1, 'COMPENSACION', 'CAPTURA', 'PRUEBA', 80, 80, @p0, 1)", Movimiento, Cliente)
        Assert.Equal({"0", ""}, CLI_SP_ActualizaRegCobranza(Movimiento))
        C.TxtClienteConsulta.Text = Cliente
        C.CboEstatusConsulta.Text = "TODOS"
        Llamar(C, "CmdRefrescar_Click", C, EventArgs.Empty)
        ' Only this customer's compensation is listed, so row 0 is the one just posted.
        C.Grid.CurrentCell = C.Grid.Rows(0).Cells("ColMovimiento")
        Llamar(C, "CmdReporte_Click", C, EventArgs.Empty)
        Assert.EndsWith("Clientes\rptPolizaContable.rpt", DirectCast(Application.OpenForms.OfType(Of FrmReporte).Last.Visor.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument).FileName)
        Assert.Equal(2, Reporte.Rows.Count)
        Assert.Equal(Movimiento & " 80.00", Reporte.Rows(0).Cells("Poliza").Value & " " & Reporte.Rows(0).Cells("Debe").Value)
        Principal.Close()
    End Sub

    <Fact>
    Public Sub TimbraPagoActualizadoUnaSolaVez()
        Dim Capturado = Pago(100, False)
        ' A captured payment is refused, so no UUID comes back and the message names the required
        ' status.
        Assert.Equal("", Timbrado(Capturado))
        Assert.Contains("no cuenta con Estatus ACTUALIZAD", Mensajes.Last)

        Dim Movimiento = Pago(300, Facturas:=2)
        Dim UUID = Timbrado(Movimiento)
        Assert.Matches("^[0-9A-F-]{36}$", UUID)
        Dim Xml = XDocument.Parse(CfdiTimbrar.DescargarXML(Movimiento))
        Dim Pago20 As XNamespace = "http://www.sat.gob.mx/Pagos20"
        ' "P" is the CFDI voucher type for a payment complement.
        Assert.Equal("P", Xml.Root.@TipoDeComprobante)
        Assert.Equal("300.00", Xml.Descendants(Pago20 + "Pago").Single.@Monto)
        ' Both related documents show a previous balance of 250 (150 + 100), 150 paid and 100
        ' remaining, as built by Pago.
        Assert.Equal({"250.00 150.00 100.00", "250.00 150.00 100.00"}, Xml.Descendants(Pago20 + "DoctoRelacionado").Select(Function(d) d.@ImpSaldoAnt & " " & d.@ImpPagado & " " & d.@ImpSaldoInsoluto))
        Assert.NotEqual("", Escalar("SELECT CFDI_SelloSAT FROM CLI_EdoCta WHERE Cve_Documento = @p0", Movimiento))

        ' A second attempt on the stamped payment is refused.
        Timbrado(Movimiento)
        Assert.Contains("ya ha sido timbrado", Mensajes.Last)
    End Sub

    <Fact>
    Public Sub CancelaTimbreConMotivoValido()
        Dim Movimiento = Pago(100)
        Dim UUID = Timbrado(Movimiento)
        ' The order matters. An empty reason is refused and "01" is refused with its own message.
        ' The first "02" cancels the UUID, and the repeated "02" then meets the cancellation
        ' already recorded.
        Dim Motivos = {"", "01", "02", "02"}
        Dim Respuestas = {"Motivo de Cancelacion no es valido", "motivo de Cancelacion 01", "Se cancelo el UUID " & UUID, "ya tiene una cancelacion fiscal"}
        For i As Integer = 0 To Motivos.Length - 1
            Ejecutar("UPDATE CLI_EdoCta SET c_ClaveCancelacion = @p1 WHERE Cve_Documento = @p0", Movimiento, Motivos(i))
            Fila(Movimiento)
            Clic("btnCancelaTimbre")
            Assert.Contains(Respuestas(i), Mensajes.Last)
        Next
        ' The cancellation acknowledgment stored for the row contains the cancelled UUID.
        Assert.Contains("<UUID>" & UUID & "</UUID>", CStr(Fila(Movimiento).Cells("ColAcuseCANC").Value))
    End Sub

    <Fact>
    Public Sub DescargaElXmlTimbrado()
        Dim Movimiento = Pago(100)
        Dim UUID = Timbrado(Movimiento)
        ' A unique temp file name keeps separate runs from colliding. The path is registered
        ' before the click so the XML button writes there.
        Dim Ruta = Path.Combine(Path.GetTempPath(), Movimiento & "_" & Guid.NewGuid.ToString("N") & ".xml")
        AlPedirArchivo(Ruta)
        Clic("BtnXML")
        Assert.Contains("UUID=""" & UUID & """", File.ReadAllText(Ruta))
        File.Delete(Ruta)
    End Sub

    <Fact>
    Public Sub PdfDelPagoUnRenglonPorFactura()
        Dim Capturado = Pago(100, False)
        Fila(Capturado)
        Clic("BtnPDF")
        Assert.Contains("no presenta un estatus Actualizado", Mensajes.Last)

        Dim Movimiento = Pago(1234.5D, Facturas:=2)
        Dim UUID = Timbrado(Movimiento)
        Fila(Movimiento)
        ' A fixed date is written after stamping and before the PDF button, which reads it, so the
        ' formatted value can be asserted exactly.
        Ejecutar("UPDATE CLI_EdoCta SET Fecha = '2026-03-05 14:05:09' WHERE Cve_Documento = @p0", Movimiento)
        Clic("BtnPDF")
        Dim Filas = Reporte.Rows.Cast(Of DataGridViewRow).ToList
        Assert.Equal(2, Filas.Count)
        Assert.Equal("05/03/2026 14:05:09", Filas(0).Cells("fecha").Value)
        ' Amount in words for 1234.50, with the cents as 50/100.
        Assert.Equal("MIL DOSCIENTOS TREINTA Y CUATRO PESOS 50/100 M.N.", Filas(0).Cells("ImporteconLetra").Value)
        ' Two invoices give two rows with two distinct invoice UUIDs, each paid 1234.5 / 2 =
        ' 617.25.
        Assert.Equal(UUID & " 2 617.25", Filas(1).Cells("uuid").Value & " " & Filas.Select(Function(r) r.Cells("uuid_Fact").Value).Distinct.Count & " " & CDec(Filas(1).Cells("MontoPago_Fact").Value).ToString(CultureInfo.InvariantCulture))
        For Each Imagen In {"qr", "logo"}
            ' The data table holds the pictures as byte arrays, and the grid cell formats them as
            ' images.
            Assert.Equal(&H89, DirectCast(DirectCast(Reporte.DataSource, DataTable).Rows(0)(Imagen), Byte())(0))
            Assert.IsAssignableFrom(Of Image)(Filas(0).Cells(Imagen).FormattedValue)
        Next
        'the exported PDF (the one mailed) draws the pictures
        Dim Documento = DirectCast(Application.OpenForms.OfType(Of FrmReporte).Last.Visor.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)
        ' The exported PDF is read as ASCII text so that image objects can be searched for, and so
        ' can the type name that would appear if the bytes were printed as text.
        Dim Pdf = New StreamReader(Documento.ExportToStream(CrystalDecisions.[Shared].ExportFormatType.PortableDocFormat), Text.Encoding.ASCII).ReadToEnd
        Assert.Contains("/Subtype /Image", Pdf)
        Assert.DoesNotContain("System.Byte[]", Pdf)
    End Sub

    <Fact>
    Public Sub ImporteEnLetra()
        ' Covers zero pesos with cents, singular "UN PESO", "VEINTIUN" before MIL, "UN MILLON DE"
        ' and USD wording. It also takes a string amount.
        Assert.Equal("CERO PESOS 05/100 M.N.", NumeroaPesos(0.05D, "MXN"))
        Assert.Equal("UN PESO 00/100 M.N.", NumeroaPesos(1, "MXN"))
        Assert.Equal("CIEN DOLARES 00/100 USD", NumeroaPesos(100, "USD"))
        Assert.Equal("VEINTIUN MIL CIENTO QUINCE PESOS 99/100 M.N.", NumeroaPesos("21115.99", "MXN"))
        Assert.Equal("UN MILLON DE PESOS 00/100 M.N.", NumeroaPesos(1000000, "MXN"))
        Assert.Equal("DOS MILLONES QUINIENTOS MIL SETECIENTOS TREINTA Y UN DOLARES 10/100 USD", NumeroaPesos(2500731.1D, "USD"))
    End Sub

    ''' <summary>What the SMTP sink received, as maildev's JSON.</summary>
    Private Function Correos(Optional ByVal Borrar As Boolean = False) As String
        ' The port comes from MAILDEV_WEB, or 1080 if it is unset. The proxy is removed so the
        ' local request goes direct.
        Dim Url = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("MAILDEV_WEB"), "1080") & "/email"
        Using Web As New WebClient With {.Proxy = Nothing}
            ' With Borrar, a DELETE to /email/all empties the sink and its response is returned.
            If Borrar Then Return Web.UploadString(Url & "/all", "DELETE", "")
            Return Web.DownloadString(Url)
        End Using
    End Function

    <Fact>
    Public Sub EnviaXmlYPdfALosContactos()
        ' Three contacts for this customer, of which the selection handler below ticks the first
        ' two.
        Ejecutar("INSERT INTO Contactos (Tipo, Codigo, Numero, Nombre, Email) VALUES ('C', @p0, 1, 'COMPRAS', 'compras@cliente.test'), ('C', @p0, 2, 'PAGOS', 'pagos@cliente.test'), ('C', @p0, 3, 'OTRO', 'otro@cliente.test')", Cliente)
        Dim Capturado = Pago(100, False)
        Dim SinTimbre = Pago(100)
        ' The captured payment fails on status and the posted but unstamped one fails for lacking
        ' a stamp. The two messages are checked by position.
        For Each Rechazado In {Capturado, SinTimbre}
            Fila(Rechazado)
            Clic("cmdEnviarEmailContactos")
        Next
        Assert.Contains("con estatus ACTUALIZAD", Mensajes(Mensajes.Count - 2))
        Assert.Contains("Complementos timbrados", Mensajes.Last)

        Dim Movimiento = Pago(100)
        Timbrado(Movimiento)
        ' Answers the contact selection dialog by ticking rows 0 and 1 and accepting.
        Dim Elegir = Sub(d As FrmSelContactos)
                         d.Grid.Rows(0).Cells("ColSel").Value = True
                         d.Grid.Rows(1).Cells("ColSel").Value = True
                         d.cmdAceptar.PerformClick()
                     End Sub
        ' With an empty sender address the send is refused before any mail goes out.
        Glb_MailUsuario = ""
        AlAbrir(Of FrmSelContactos)(Elegir)
        Clic("cmdEnviarEmailContactos")
        Assert.Contains("no tiene una cuenta de correo", Mensajes.Last)

        ' Preparar runs again before the successful send, and the cc assertion expects
        ' Glb_MailUsuario to hold an address by then.
        Preparar()
        ' The sink is emptied so the JSON read later holds only this send.
        Correos(True)
        Ejecutar("UPDATE CLI_EdoCta SET Fecha = '2026-03-05 14:05:09' WHERE Cve_Documento = @p0", Movimiento)
        AlAbrir(Of FrmSelContactos)(Elegir)
        Clic("cmdEnviarEmailContactos")
        Assert.Contains("Se envió el Complemento", Mensajes.Last)
        ' The form's private report table is read by reflection to check that the PDF data used
        ' the fixed date.
        Dim Pdf = DirectCast(F.GetType.GetField("dtRptCFDI_PAGO", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(F), DataTable)
        Assert.Equal("05/03/2026 14:05:09", Pdf.Rows(0)("fecha"))
        Dim Json = Correos()
        Assert.Contains("""subject"":""PDF y XML de Complemento Pago " & Movimiento & """", Json)
        ' Recipients are the first two contacts in grid order, with empty display names.
        Assert.Matches("""to"":\[\{""address"":""compras@cliente.test"",""name"":""""\},\{""address"":""pagos@cliente.test""", Json)
        Assert.Matches("""cc"":\[\{""address"":""" & Glb_MailUsuario, Json)
        Assert.Contains("""fileName"":""" & Movimiento & ".XML""", Json)
        ' The XML attachment is named after the movement, and the PDF attachment is named after
        ' the subject.
        Assert.Contains("""fileName"":""PDF y XML de Complemento Pago " & Movimiento & ".pdf""", Json)
    End Sub
End Class
