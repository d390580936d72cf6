Imports System.Reflection
Imports Azure.Storage.Blobs

''' <summary>
''' frmAbcRebates (menu Rebates) through its own handlers: list, import, open, authorize, detail,
''' signed invoices, delete and finalize. Contracts carry a new number per test; their articles are
''' P-1/A-1 (1 supplier unit per 12 internal, rebate 1.5) and P-2/A-2 (1 per 6, rebate 2.5), for
''' branch 01 and a customer of its own (numbered as the contract).
''' </summary>
Public Class RebatesTests
    ''' <summary>
    ''' Each contract number is "T" plus 10 hex digits of a new GUID, 11 characters in all. Because
    ''' every test gets its own numbers, rows left in the shared tables by other tests or runs never
    ''' match its queries.
    ''' </summary>
    Private Shared Function Nuevo() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>
    ''' Defaults to 1 Feb to 31 Mar 2024, which covers the invoice dates used by the detail and
    ''' invoice tests. The customer id is the contract number itself, so invoices made by Factura
    ''' belong only to this contract's customer.
    ''' </summary>
    Private Shared Sub Contrato(Num As String, Estatus As String, Optional Inicio As Date = #2/1/2024#, Optional Fin As Date = #3/31/2024#)
        ' Ejecutar binds its extra arguments in order to @p0, @p1 and so on, so here @p1 and @p2
        ' are the dates and @p3 the status.
        Ejecutar("INSERT INTO rbt.RbtRebates (NumeroContrato, Id_Empresa, NombreContrato, TipoRebate, FechaInicio, FechaFin, Estatus, Id_Usuario) " &
                 "VALUES (@p0, '1', 'Aceites', 'Volumen', @p1, @p2, @p3, '1')", Num, Inicio, Fin, Estatus)
        Ejecutar("INSERT INTO rbt.RbtRebatesDet (NumeroContrato, Articulo_Proveedor, Articulo_Interno, Descripcion, Cantidad_Proveedor, Cantidad_Interno, Rebate) " &
                 "VALUES (@p0, 'P-1', 'A-1', 'Aceite', 1, 12, 1.5), (@p0, 'P-2', 'A-2', 'Grasa', 1, 6, 2.5)", Num)
        Ejecutar("INSERT INTO rbt.RbtConfiguracionRebate (NumeroContrato, Id_Sucursal, Id_Cliente, Nombre) VALUES (@p0, '01', @p0, 'CLIENTE UNO')", Num)
    End Sub

    ' Invoice Num-i of the contract's customer with one line (internal article, quantity) and its CFDI XML.
    Private Shared Sub Factura(Num As String, i As Integer, Fecha As Date, Sucursal As String, Articulo As String, Cantidad As Integer)
        ' The movement "Num-i" also serves as the folio and is written into the XML, so the tests
        ' can find each invoice by that text in grids, blobs and exported files.
        Dim Mov = Num & "-" & i
        Ejecutar("INSERT INTO Facturas (Movimiento, Id_Empresa, Id_Sucursal, Folio, Fecha, Id_Cliente, NomFac, Xml) VALUES (@p0, '1', @p1, @p0, @p2, @p3, 'CLIENTE UNO', @p4)",
                 Mov, Sucursal, Fecha, Num, "<Comprobante Folio=""" & Mov & """/>")
        Ejecutar("INSERT INTO FacturasDet (Movimiento, Renglon, Articulo, Cantidad) VALUES (@p0, 1, @p1, @p2)", Mov, Articulo, Cantidad)
    End Sub

    ' As in the program, the async handlers' continuations come back to this thread's message loop.
    Private Shared Function Abrir() As frmAbcRebates
        Preparar()
        ' Set before the form is created and shown, so that an await in a handler captures this
        ' context. Esperar then pumps the messages that run those continuations.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim f As New frmAbcRebates
        f.Show()
        Esperar()
        Return f
    End Function

    Private Shared Sub Clic(f As Form, Boton As String)
        ' The control is looked up as a property because VB exposes WithEvents controls as
        ' properties. A misspelled name makes GetProperty return Nothing, and GetValue then
        ' throws. Esperar lets any asynchronous part of the click run.
        CType(f.GetType().GetProperty(Boton, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(f), Button).PerformClick()
        Esperar()
    End Sub

    Private Shared Function Fila(Grid As DataGridView, Columna As String, Valor As String) As DataGridViewRow
        ' Returns Nothing when no row has that value. Callers use this both to assert that a row
        ' is absent and, through Elegir, to select a row, which fails if the contract is not
        ' listed.
        Return Grid.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) CStr(r.Cells(Columna).Value) = Valor)
    End Function

    Private Shared Sub Elegir(f As frmAbcRebates, Num As String)
        f.dgvRebates.CurrentCell = Fila(f.dgvRebates, "ColRNumContrato", Num).Cells("ColRNumContrato")
    End Sub

    Private Shared Function Estatus(Num As String) As String
        ' The delete test expects Nothing here once the contract row is gone.
        Return CStr(Escalar("SELECT Estatus FROM rbt.RbtRebates WHERE NumeroContrato = @p0", Num))
    End Function

    ' Pumps messages until what an asynchronous handler does is seen (30 s at most).
    Private Shared Function Hasta(Condicion As Func(Of Boolean)) As Boolean
        ' The condition is checked about every 50 ms for up to 30 seconds.
        Dim Fin = Now.AddSeconds(30)
        Do Until Condicion() OrElse Now > Fin
            Esperar(50)
        Loop
        ' Evaluated once more after the loop, so a condition that turns true exactly at the
        ' deadline still counts as met.
        Return Condicion()
    End Function

    Private Shared Function Cuenta(Tabla As String, Num As String) As Integer
        ' A table name cannot be a parameter, so it is concatenated. Only the contract number is
        ' bound.
        Return CInt(Escalar("SELECT count(*) FROM " & Tabla & " WHERE NumeroContrato = @p0", Num))
    End Function

    <Fact>
    Public Sub ListaPorEstatusYPeriodoConColores()
        Dim A = Nuevo(), C = Nuevo()
        ' Contracts dated 2030 and 2031 keep the period filter apart from the 2024 contracts that
        ' the other tests create.
        Contrato(A, "AUTORIZADO", #1/1/2031#, #12/31/2031#)
        Contrato(C, "CAPTURA", #1/1/2030#, #12/31/2030#)
        Dim f = Abrir()
        ' C is in CAPTURA, and its status cell is gray. ColRNumArt shows "2", one for each of the
        ' two detail articles that Contrato inserts.
        Assert.Equal(Color.DarkGray, Fila(f.dgvRebates, "ColRNumContrato", C).Cells("ColEstatus").Style.BackColor)
        Assert.Equal("2", CStr(Fila(f.dgvRebates, "ColRNumContrato", C).Cells("ColRNumArt").Value))

        ' The combo value 2 selects AUTORIZADO, as the next assertion checks for every listed row.
        f.cmbEstatusConsulta.SelectedValue = 2
        Clic(f, "cmdRefrescar")
        Assert.All(f.dgvRebates.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.Equal("AUTORIZADO", CStr(r.Cells("ColEstatus").Value)))
        Dim FilaA = Fila(f.dgvRebates, "ColRNumContrato", A)
        Assert.Equal(Color.LightYellow, FilaA.DefaultCellStyle.BackColor)
        Assert.Equal(Color.LightGreen, FilaA.Cells("ColEstatus").Style.BackColor)
        ' Dates are listed as dd/MM/yyyy.
        Assert.Equal("01/01/2031", CStr(FilaA.Cells("ColRFechaInicio").Value))

        f.cmbEstatusConsulta.SelectedValue = 0
        f.chkPeriodo.Checked = True
        ' C starts before 1 Jun 2030 but runs until December. It is still expected to drop out, so
        ' the period filter goes by the contract's start date and not by overlap.
        f.DpFechaIni.Value = #6/1/2030#
        Clic(f, "cmdRefrescar")
        Assert.NotNull(Fila(f.dgvRebates, "ColRNumContrato", A))
        Assert.Null(Fila(f.dgvRebates, "ColRNumContrato", C))
        f.Close()
    End Sub

    <Fact>
    Public Sub ImportaContratoDeHojaEnCaptura()
        ' The workbook is saved under the contract number in the temp folder, so parallel runs do
        ' not share a file.
        Dim Num = Nuevo(), Ruta = Path.Combine(Path.GetTempPath(), Num & ".xlsx")
        Using Paquete As New OfficeOpenXml.ExcelPackage()
            Dim H = Paquete.Workbook.Worksheets.Add("Rebate")
            ' Layout read by the import: contract header and values on rows 1–2, articles header
            ' on row 3 with two articles on rows 4–5, a blank row 6, and branch/customer pairs on
            ' rows 7–9.
            H.Cells("A1:E1").LoadFromArrays({New Object() {"Nombre Rebate", "Contrato", "Inicio", "Fin", "Tipo"}})
            H.Cells("A2:E2").LoadFromArrays({New Object() {"Aceites 2024", Num, #2/1/2024#, #3/31/2024#, "Volumen"}})
            ' The dates are stored as real date cells, with a display format only. The import is
            ' expected to read them back as 1 Feb and 31 Mar 2024.
            H.Cells("C2:D2").Style.Numberformat.Format = "dd/mm/yyyy"
            H.Cells("A3:F5").LoadFromArrays({New Object() {"Artículo proveedor", "Artículo interno", "Descripción", "Cantidad proveedor", "Cantidad interna", "Rebate"},
                                             New Object() {"P-1", "A-1", "Aceite", 1, 12, 1.5}, New Object() {"P-2", "A-2", "Grasa", 1, 6, 2.5}})
            H.Cells("A7:C9").LoadFromArrays({New Object() {"Sucursal", "Cliente", "Nombre"}, New Object() {"01", "C1", "CLIENTE UNO"}, New Object() {"02", "C2", "CLIENTE DOS"}})
            Paquete.SaveAs(New FileInfo(Ruta))
        End Using
        Dim f = Abrir()

        ' The next file dialog is answered with this path, so the click imports this workbook.
        AlPedirArchivo(Ruta)
        Clic(f, "btnArchCargarArchivo")

        Dim R = Consultar("SELECT NombreContrato, TipoRebate, FechaInicio, FechaFin, Estatus, Id_Usuario FROM rbt.RbtRebates WHERE NumeroContrato = @p0", Num).Rows(0)
        ' Whatever status the sheet implies, an imported contract lands in CAPTURA. Id_Usuario is
        ' "1", the user the tests run as.
        Assert.Equal({"Aceites 2024", "Volumen", "CAPTURA", "1"}, {CStr(R(0)), CStr(R(1)), CStr(R(4)), CStr(R(5))})
        Assert.Equal(#2/1/2024#, R(2))
        Assert.Equal(#3/31/2024#, R(3))
        Dim D = Consultar("SELECT Articulo_Interno, Cantidad_Interno, Rebate FROM rbt.RbtRebatesDet WHERE NumeroContrato = @p0 ORDER BY Articulo_Interno", Num)
        Assert.Equal({"A-1", "A-2"}, D.Rows.Cast(Of DataRow).Select(Function(x) CStr(x(0))))
        Assert.Equal(2.5D, CDec(D.Rows(1)(2)))
        ' Both branch rows (01 and 02) become configuration rows.
        Assert.Equal(2, Cuenta("rbt.RbtConfiguracionRebate", Num))
        Assert.Equal("CAPTURA", CStr(Fila(f.dgvRebates, "ColRNumContrato", Num).Cells("ColEstatus").Value))

        ' Importing the same contract again must be refused with a "ya existe" message and leave a
        ' single header row.
        AlPedirArchivo(Ruta)
        Clic(f, "btnArchCargarArchivo")
        Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("ya existe"))
        Assert.Equal(1, Cuenta("rbt.RbtRebates", Num))
        f.Close()
    End Sub

    <Fact>
    Public Sub AbreContratoConDobleClicEnSuNumero()
        Dim Num = Nuevo()
        Contrato(Num, "AUTORIZADO")
        ' Gives the contract one authorization row, so the authorizations grid has something to
        ' show.
        Ejecutar("INSERT INTO rbt.RbtAutorizacionesRebate (NumeroContrato, UsuarioAutoriza, Autoriza) VALUES (@p0, '1', 'ADMINISTRADOR')", Num)
        Dim f = Abrir()
        Elegir(f, Num)

        ' The handler is invoked directly with the contract-number column and the selected row,
        ' the same arguments a real double click would pass.
        Llamar(f, "dgvRebates_CellDoubleClick", f.dgvRebates, New DataGridViewCellEventArgs(f.ColRNumContrato.Index, f.dgvRebates.CurrentCell.RowIndex))

        ' A tab counts as shown when its page is parented to SSTAB. Here the double click is
        ' expected to land on the configuration tab, filled from the header, articles,
        ' configuration and authorization tables.
        Assert.Same(f.SSTAB, f.TabConfiguracion.Parent)
        Assert.Equal(Num, f.lblArtNumeroContrato.Text)
        Assert.Equal("Volumen", f.lblArtTipoRebate.Text)
        Assert.Equal({"P-1", "P-2"}, f.dgvRebateArticulos.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Colarticulo_proveedor").Value)))
        Assert.Equal("CLIENTE UNO", CStr(f.dgvConfiguracionRebate.Rows(0).Cells("ColconfigNombreCliente").Value))
        Assert.Equal("ADMINISTRADOR", CStr(f.dgvAutorizaciones.Rows(0).Cells("ColAutNombre").Value))
        f.Close()
    End Sub

    <Fact>
    Public Sub AutorizaSoloConPermiso()
        Dim Num = Nuevo()
        Contrato(Num, "CAPTURA")
        ' The permission is removed first, so the test does not depend on how the database was
        ' seeded.
        Ejecutar("DELETE FROM PermisosUsuarios WHERE Id_Usuario = '1' AND Permiso = 'AUTORIZAR_REBATE'")
        Dim f = Abrir()
        Elegir(f, Num)
        ' The contract's articles are loaded first; BtnAutorizar is then clicked with them on
        ' screen.
        Clic(f, "btnConsultarArticulos")

        Clic(f, "BtnAutorizar")
        Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("No puede autorizar"))
        Assert.Equal("CAPTURA", Estatus(Num))

        Ejecutar("INSERT INTO PermisosUsuarios (Id_Usuario, Permiso) VALUES ('1', 'AUTORIZAR_REBATE')")
        Try
            Clic(f, "BtnAutorizar")
            Assert.Equal("AUTORIZADO", Estatus(Num))
            Assert.Equal("ADMINISTRADOR", CStr(f.dgvAutorizaciones.Rows(0).Cells("ColAutNombre").Value))

            ' A second authorization of the now AUTORIZADO contract is refused, and no second
            ' authorization row is added.
            Clic(f, "BtnAutorizar")
            Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("no tiene estatus CAPTURA"))
            Assert.Equal(1, f.dgvAutorizaciones.Rows.Count)
        Finally
            ' The grant is deleted even when an assertion fails, so other tests never run with it.
            Ejecutar("DELETE FROM PermisosUsuarios WHERE Id_Usuario = '1' AND Permiso = 'AUTORIZAR_REBATE'")
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DetalleRecalculaElAutorizadoYLoExporta()
        Dim Num = Nuevo(), C = Nuevo()
        Contrato(Num, "AUTORIZADO")
        Contrato(C, "CAPTURA")
        ' 24 internal units at 12 per supplier unit gives 2 supplier units. The line also carries
        ' 24 in a second row for article A-9 … which is not in the contract, so it adds nothing.
        Factura(Num, 1, #2/10/2024 3:00:00 PM#, "01", "A-1", 24)   ' 2 supplier units x 1.5 = 3.00
        Ejecutar("INSERT INTO FacturasDet (Movimiento, Renglon, Articulo, Cantidad) VALUES (@p0, 2, 'A-9', 5)", Num & "-1")
        ' At 6 PM on the last day of the contract, this invoice must still count. The end date
        ' therefore includes the whole of that day.
        Factura(Num, 2, #3/31/2024 6:00:00 PM#, "01", "A-2", 12)   ' 2 x 2.5 = 5.00
        Factura(Num, 3, #3/5/2024#, "02", "A-1", 12)               ' branch not in the contract
        Factura(Num, 4, #4/1/2024#, "01", "A-1", 12)               ' after the contract
        Dim f = Abrir()
        Elegir(f, Num)

        Clic(f, "btnDetalle")

        Assert.Same(f.SSTAB, f.TabCalculo.Parent)
        ' The total is 3.00 + 5.00 = 8.00. VAT is 1.28, which is 16% of 8.00, and the grand total
        ' is 9.28. P-2's row total of 5.8 is its 5.00 plus the same 16%.
        Assert.Equal("$ " & 8.0.ToString("N2"), f.lblTotImporteRebate.Text)
        Assert.Equal("$ " & 1.28.ToString("N2"), f.lblTotIvaRebate.Text)
        Assert.Equal("$ " & 9.28.ToString("N2"), f.lblTotTotalRebate.Text)
        Assert.Equal({"P-1", "P-2"}, f.dgvResumenRebate.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("ColRRArticulo").Value)))
        Assert.Equal(2D, CDec(f.dgvResumenRebate.Rows(0).Cells("ColRRCantidad").Value))
        Assert.Equal(5.8D, CDec(f.dgvResumenRebate.Rows(1).Cells("ColRRTotal").Value))
        Assert.Equal({Num & "-1", Num & "-2"}, f.dgvDetalleRebates.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Cold_Factura").Value)))
        ' The detail step writes one claimed row for each counted invoice, tagged with its yyyyMM
        ' period: 202402 for invoice 1 and 202403 for invoice 2.
        Assert.Equal({"202402", "202403"}, Consultar("SELECT Periodo FROM rbt.RbtRebateReclamado WHERE NumeroContrato = @p0 ORDER BY Periodo", Num).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))

        ' Marking invoice 1 as signed and recalculating checks that a second detail run neither
        ' duplicates the claimed rows nor clears the stored signed-invoice bytes.
        Ejecutar("UPDATE rbt.RbtRebateReclamado SET FacturaFirmada = @p1 WHERE Factura = @p0", Num & "-1", New Byte() {1, 2})
        Clic(f, "btnRegresar")
        Elegir(f, Num)
        Clic(f, "btnDetalle")
        Assert.Equal(2, Cuenta("rbt.RbtRebateReclamado", Num))
        Assert.Equal(New Byte() {1, 2}, Escalar("SELECT FacturaFirmada FROM rbt.RbtRebateReclamado WHERE Factura = @p0", Num & "-1"))

        Dim Ruta = Path.Combine(Path.GetTempPath(), Num & ".xlsx")
        AlPedirArchivo(Ruta)
        ' The export is expected to write two sheets. With a header row first, P-2 is the third
        ' row of "Resumen", and invoice 2 appears on the third row, third column, of "Detalle".
        Clic(f, "btnExportarExcel")
        Using Paquete As New OfficeOpenXml.ExcelPackage(New FileInfo(Ruta))
            Dim Libro = Paquete.Workbook
            Assert.Equal({"Resumen", "Detalle"}, Libro.Worksheets.Select(Function(h) h.Name))
            Assert.Equal("P-2", Libro.Worksheets("Resumen").Cells(3, 1).Text)
            Assert.Equal(Num & "-2", Libro.Worksheets("Detalle").Cells(3, 3).Text)
        End Using

        Clic(f, "btnRegresar")
        Elegir(f, C)
        Clic(f, "btnDetalle")
        ' A contract in CAPTURA gets no detail: a message is shown and the general tab stays in
        ' place.
        Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("no ha sido Autorizado"))
        Assert.Same(f.SSTAB, f.TabGeneral.Parent)
        f.Close()
    End Sub

    <Fact>
    Public Sub FacturasFirmadasImagenesPdfYXml()
        Dim Num = Nuevo()
        Contrato(Num, "AUTORIZADO")
        Factura(Num, 1, #2/10/2024#, "01", "A-1", 12)
        Factura(Num, 2, #2/20/2024#, "01", "A-1", 12)
        Factura(Num, 3, #3/10/2024#, "01", "A-2", 6)
        Factura(Num, 4, #3/20/2024#, "01", "A-2", 6)
        ' Creates the claimed rows directly, without going through the detail tab.
        Conexiones.RBT_CalcularCobroRebate(Num)
        ' Pictures: invoice 1 and 3 in blob storage, 4 names a blob that is not there, 2 has none.
        Dim Imagen As New Bitmap(60, 40)
        Graphics.FromImage(Imagen).Clear(Color.Red)
        Dim Bytes = Conexiones.ImageToByteArray(Imagen)
        ' The blob connection string comes from the TORREVIO_BLOBS environment variable. The
        ' container is created on first use.
        Dim Contenedor As New BlobContainerClient(Environment.GetEnvironmentVariable("TORREVIO_BLOBS"), "facturas")
        Contenedor.CreateIfNotExists()
        For Each i In {1, 3, 4}
            Dim Blob = Contenedor.GetBlobClient(Num & "/" & i & ".png")
            ' Invoice 4 gets an evidence row whose URI points to a blob that is never uploaded.
            If i <> 4 Then Blob.Upload(New BinaryData(Bytes))
            Ejecutar("INSERT INTO Facturas_Evidencias (Movimiento, RutaArchivo) VALUES (@p0, @p1)", Num & "-" & i, Blob.Uri.ToString())
        Next
        Dim Carpeta = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Rebates", Num)
        Dim f = Abrir()
        Elegir(f, Num)

        Clic(f, "btnFacturas")
        ' With invoices in February and March, the period combo offers 202402 and 202403. The
        ' first period lists invoice 1 (with picture) and invoice 2 (without).
        Assert.Equal({"202402", "202403"}, f.cmbperiodofactura.Items.Cast(Of String))
        Assert.Equal({"VER IMG", "NO IMG"}, f.dgvFacturasFirmadas.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("ColVerIMG").Value)))
        f.cmbSucursales.SelectedValue = "02"
        Clic(f, "btnConsltarFacturas")
        Assert.Equal(0, f.dgvFacturasFirmadas.Rows.Count)
        f.cmbSucursales.SelectedValue = "TODAS"
        Ejecutar("UPDATE rbt.RbtRebateReclamado SET FacturaFirmada = @p1 WHERE Factura = @p0", Num & "-1", Bytes)
        ' Invoice 1 now has both a picture and signed bytes, so with "sin imagen" checked only
        ' invoice 2 is listed.
        f.chkSinImagen.Checked = True
        Clic(f, "btnConsltarFacturas")
        Assert.Equal({Num & "-2"}, f.dgvFacturasFirmadas.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("ColFactura").Value)))
        f.chkSinImagen.Checked = False
        Clic(f, "btnConsltarFacturas")

        ' View the picture of invoice 1: downloaded to a temporary file that is then opened.
        Dim Desde = Now.AddSeconds(-1)
        f.dgvFacturasFirmadas.CurrentCell = f.dgvFacturasFirmadas.Rows(0).Cells("ColVerIMG")
        Llamar(f, "dgvFacturasFirmadas_CellClick", f.dgvFacturasFirmadas, New DataGridViewCellEventArgs(f.ColVerIMG.Index, 0))
        ' A viewed file is recognised as a temp .png written since then whose bytes equal the
        ' uploaded picture. The matches are deleted afterwards.
        Dim Vistas = Function() Directory.GetFiles(Path.GetTempPath(), "*.png").Where(Function(a) File.GetLastWriteTime(a) >= Desde AndAlso File.ReadAllBytes(a).SequenceEqual(Bytes)).ToList()
        Assert.True(Hasta(Function() Vistas().Any()))
        Vistas().ForEach(Sub(a) File.Delete(a))

        f.cmbperiodofactura.SelectedIndex = -1
        Clic(f, "btnPdf")
        Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("Debes especificar un Periodo"))
        f.cmbperiodofactura.SelectedItem = "202402"
        Clic(f, "btnPdf")
        ' Period 202402 contains invoice 2, which has no picture, so one missing image is
        ' reported.
        Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("Existen 1 Facturas sin imagen"))

        f.cmbperiodofactura.SelectedItem = "202403"
        Clic(f, "btnConsltarFacturas")
        Clic(f, "btnPdf")
        ' Period 202403 holds invoices 3 and 4. Invoice 4's missing blob is reported, yet a PDF is
        ' still written, and it must contain an image object.
        Assert.True(Hasta(Function() Dialogos.Mensajes.Any(Function(m) m.Contains("Se Genero el archivo PDF"))))
        Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("El blob no se encontró"))
        Dim Pdf = File.ReadAllText(Path.Combine(Carpeta, Num & ".pdf"), Text.Encoding.ASCII)
        Assert.StartsWith("%PDF", Pdf)
        ' Spaces are stripped because PDF writers may put a space between /Subtype and /Image.
        Assert.Contains("/Subtype/Image", Pdf.Replace(" ", ""))

        Clic(f, "BtnXML")
        Assert.Equal("<Comprobante Folio=""" & Num & "-3""/>", File.ReadAllText(Path.Combine(Carpeta, Num & "-3.xml")))
        ' Four XML files exist although period 202403 is selected, so this button writes the XML
        ' of every invoice of the contract.
        Assert.Equal(4, Directory.GetFiles(Carpeta, "*.xml").Length)
        'a second PDF in the session (another period) rewrites the file
        Ejecutar("INSERT INTO Facturas_Evidencias (Movimiento, RutaArchivo) SELECT @p0, RutaArchivo FROM Facturas_Evidencias WHERE Movimiento = @p1", Num & "-2", Num & "-1")
        f.cmbperiodofactura.SelectedItem = "202402"
        Clic(f, "btnConsltarFacturas")
        ' Clearing the messages makes the wait below depend on this run's success message, not on
        ' the earlier one.
        Dialogos.Mensajes.Clear()
        Clic(f, "btnPdf")
        Assert.True(Hasta(Function() Dialogos.Mensajes.Any(Function(m) m.Contains("Se Genero el archivo PDF"))))
        Assert.StartsWith("%PDF", File.ReadAllText(Path.Combine(Carpeta, Num & ".pdf"), Text.Encoding.ASCII))
        Directory.Delete(Carpeta, True)
        f.Close()
    End Sub

    <Fact>
    Public Sub PeriodosFirmasPdfYXmlConFallas()
        Dim Num = Nuevo()
        Contrato(Num, "AUTORIZADO", #1/20/2024#, #3/10/2024#)   ' ends on an earlier day than it starts
        Factura(Num, 1, #2/10/2024#, "01", "A-1", 12)
        Factura(Num, 2, #2/20/2024#, "01", "A-1", 12)
        Factura(Num, 3, #3/5/2024#, "01", "A-2", 6)
        Conexiones.RBT_CalcularCobroRebate(Num)
        ' Invoice 1 has two files and 2 none; the file of invoice 3 is not a picture.
        Dim Imagen As New Bitmap(60, 40)
        Dim Contenedor As New BlobContainerClient(Environment.GetEnvironmentVariable("TORREVIO_BLOBS"), "facturas")
        Contenedor.CreateIfNotExists()
        Dim Foto = Contenedor.GetBlobClient(Num & "/1.png"), Otro = Contenedor.GetBlobClient(Num & "/3.png")
        Foto.Upload(New BinaryData(Conexiones.ImageToByteArray(Imagen)))
        Otro.Upload(New BinaryData(Text.Encoding.ASCII.GetBytes("no es imagen")))
        For Each Mov In {"-1", "-1", "-3"}
            Ejecutar("INSERT INTO Facturas_Evidencias (Movimiento, RutaArchivo) VALUES (@p0, @p1)", Num & Mov, If(Mov = "-1", Foto, Otro).Uri.ToString())
        Next
        Dim Carpeta = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Rebates", Num), Pdf = Path.Combine(Carpeta, Num & ".pdf")
        ' Waits until no open form has the title "Procesando", that is, until the background work
        ' has closed its progress form.
        Dim Espera = Function() Hasta(Function() Not Application.OpenForms.Cast(Of Form).Any(Function(v) v.Text = "Procesando"))
        Dim f = Abrir()
        Elegir(f, Num)
        Clic(f, "btnFacturas")
        ' The contract runs 20 Jan to 10 Mar, and 202401 is offered although no January invoice
        ' exists.
        Assert.Equal({"202401", "202402", "202403"}, f.cmbperiodofactura.Items.Cast(Of String))

        f.cmbperiodofactura.SelectedItem = "202402"
        Clic(f, "btnPdf")
        Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("Existen 1 Facturas sin imagen"))
        Ejecutar("INSERT INTO Facturas_Evidencias (Movimiento, RutaArchivo) VALUES (@p0, @p1)", Num & "-2", Foto.Uri.ToString())
        Clic(f, "btnConsltarFacturas")
        Clic(f, "btnPdf")
        Assert.True(Hasta(Function() Dialogos.Mensajes.Any(Function(m) m.Contains("Se Genero el archivo PDF"))))
        ' The picture fits inside A4's default margins of 36 points.
        Dim Lector As New iTextSharp.text.pdf.PdfReader(Pdf)
        ' Matches the image placement operator "w 0 0 h x y cm" in page 1's content. Its first two
        ' numbers are the drawn width and height in points.
        Dim Medida = Text.RegularExpressions.Regex.Match(Text.Encoding.ASCII.GetString(Lector.GetPageContent(1)), "([\d.]+) 0 0 ([\d.]+) [\d.]+ [\d.]+ cm")
        Lector.Close()
        ' A4 is 595 × 842 points; subtracting 72 leaves room for a 36-point margin on each side.
        Assert.InRange(Val(Medida.Groups(1).Value), 1.0, 595.0 - 72)
        Assert.InRange(Val(Medida.Groups(2).Value), 1.0, 842.0 - 72)

        f.cmbperiodofactura.SelectedItem = "202403"
        Clic(f, "btnConsltarFacturas")
        ' Invoice 3's blob holds text, not a picture, and invoice 1 has two evidence rows.
        Clic(f, "btnPdf")
        Assert.True(Espera())
        ' Opening the PDF with FileShare.None succeeds only if no stream from the previous run
        ' still holds the file.
        File.Open(Pdf, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()

        ' A folder named like invoice 3's XML file means that file cannot be written. The test
        ' only requires that the progress form still closes afterwards.
        Directory.CreateDirectory(Path.Combine(Carpeta, Num & "-3.xml"))
        Clic(f, "BtnXML")
        Assert.True(Espera())

        ' Cancelling the save dialog of the detail's export saves nothing.
        Clic(f, "btnRegresar")
        Elegir(f, Num)
        Clic(f, "btnDetalle")
        Dialogos.Mensajes.Clear()
        ' The next save dialog is cancelled. Exactly one message may appear, and nothing is saved.
        AlCancelarArchivo()
        Clic(f, "btnExportarExcel")
        Assert.Single(Dialogos.Mensajes)
        Directory.Delete(Carpeta, True)
        f.Close()
    End Sub

    <Fact>
    Public Sub EliminaSoloEnCapturaYFinalizaElAutorizado()
        Dim A = Nuevo(), C = Nuevo()
        Contrato(A, "AUTORIZADO")
        Contrato(C, "CAPTURA")
        Dim f = Abrir()

        Elegir(f, A)
        ' An AUTORIZADO contract cannot be deleted; its status stays as it was.
        Clic(f, "btnEliminarRebate")
        Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("no tiene un estatus CAPTURA"))
        Assert.Equal("AUTORIZADO", Estatus(A))

        Elegir(f, C)
        Clic(f, "btnEliminarRebate")
        ' Deleting C removes its header and its article rows, and drops its row from the list.
        Assert.Null(Estatus(C))
        Assert.Equal(0, Cuenta("rbt.RbtRebatesDet", C))
        Assert.Null(Fila(f.dgvRebates, "ColRNumContrato", C))

        Elegir(f, A)
        Clic(f, "btnDetalle")
        ' Finalizing from the detail tab sets FINALIZADO and returns to the general tab.
        Clic(f, "btnFinalizarRebate")
        Assert.Equal("FINALIZADO", Estatus(A))
        Assert.Same(f.SSTAB, f.TabGeneral.Parent)

        ' C is recreated under the same number, which is possible now that its rows are gone.
        Contrato(C, "CAPTURA")
        ' Called directly with operation code 3 and empty or Nothing arguments. It must return
        ' False and leave the CAPTURA status unchanged.
        Assert.False(Conexiones.RBT_ABC_Rebates(C, "", Now, Now, 3, "", Nothing, Nothing))
        Assert.Equal("CAPTURA", Estatus(C))
        f.Close()
    End Sub
End Class
