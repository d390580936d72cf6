''' <summary>
''' Rebate vouchers: frmPolizasRebates driven through its own handlers on finalized contracts and
''' claims each test puts in rbt.RbtRebates / rbt.RbtRebateReclamado.
''' </summary>
Public Class PolizasRebatesTests
    ''' <summary>A new contract (its number is returned), two months from Inicio.</summary>
    Private Shared Function Contrato(ByVal Estatus As String, ByVal Inicio As Date, Optional ByVal Poliza As String = "") As String
        ' Contract numbers are "PR-" plus eight upper-case hex digits of a new GUID, so each test
        ' owns its contracts without cleaning up.
        Dim Numero = "PR-" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper
        ' The end date is two months on, less a day: a start of 1 January 2024 ends on 29
        ' February, and a start of 15 January ends on 14 March.
        Ejecutar("INSERT INTO rbt.RbtRebates (NumeroContrato, Id_Empresa, NombreContrato, TipoRebate, FechaInicio, FechaFin, Estatus, Id_Usuario, Poliza) " &
                 "VALUES (@p0, @p1, @p2, 'VOLUMEN', @p3, @p4, @p5, '1', @p6)", Numero, Glb_Id_Empresa, "ACEITES " & Numero, Inicio, Inicio.AddMonths(2).AddDays(-1), Estatus, Poliza)
        Return Numero
    End Function

    ''' <summary>An invoice of the branch and its claimed line (16% IVA) for the contract.</summary>
    Private Shared Function Reclamo(ByVal Numero As String, ByVal Sucursal As String, ByVal Fecha As Date, ByVal Importe As Decimal) As String
        ' The invoice id is "F" plus eight hex digits, and its folio is the first five of those
        ' digits.
        Dim Factura = "F" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper
        Ejecutar("INSERT INTO Facturas (Movimiento, Id_Empresa, Id_Sucursal, Folio, Fecha, Id_Cliente, NomFac, Total) VALUES (@p0, '1', @p1, @p2, @p3, 'C1', 'CLIENTE UNO', 1000)",
                 Factura, Sucursal, Factura.Substring(1, 5), Fecha)
        ' Every claimed line is the same article, P-1/A-1. IVA is 16% of the amount and the total
        ' adds it, so 100 gives 16 and 116. Periodo is the invoice date as yyyyMM.
        Ejecutar("INSERT INTO rbt.RbtRebateReclamado (NumeroContrato, Factura, Periodo, Articulo_Proveedor, Articulo_Interno, Descripcion, Dscto, Facturado, Reclamado, Importe, IVA, Total) " &
                 "VALUES (@p0, @p1, @p2, 'P-1', 'A-1', 'ACEITE', 1.5, 10, 10, @p3, @p4, @p5)", Numero, Factura, Format(Fecha, "yyyyMM"), Importe, Importe * 0.16D, Importe * 1.16D)
        Return Factura
    End Function

    ''' <summary>Opens the screen and lists the contracts whose number or name has the text.</summary>
    Private Shared Function Abrir(ByVal Texto As String) As frmPolizasRebates
        Preparar()
        Dim f As New frmPolizasRebates
        f.Show()
        Esperar()
        f.txtNumContrato.Text = Texto
        Llamar(f, "cmdRefrescar_Click", Nothing, EventArgs.Empty)
        ' Row 0 is made current as a user's choice would make it; Celda and Doble below also work
        ' on row 0.
        If f.dgvRebates.Rows.Count > 0 Then f.dgvRebates.CurrentCell = f.dgvRebates.Rows(0).Cells(1)
        Return f
    End Function

    Private Shared Function Celda(ByVal f As frmPolizasRebates, ByVal Columna As String) As String
        Return CStr(f.dgvRebates.Rows(0).Cells(Columna).Value)
    End Function

    Private Shared Sub Doble(ByVal f As frmPolizasRebates, ByVal Columna As String)
        ' Double-clicks row 0 in the named column, so one helper opens either policy, or the
        ' note's XML, depending on the column.
        Llamar(f, "dgvRebates_CellDoubleClick", f.dgvRebates, New DataGridViewCellEventArgs(f.dgvRebates.Columns(Columna).Index, 0))
    End Sub

    Private Shared Function Ruta(ByVal Extension As String) As String
        Return Path.Combine(Path.GetTempPath(), "torreVio_" & Guid.NewGuid().ToString("N") & Extension)
    End Function

    ''' <summary>A credit-note CFDI; without UUID it carries no stamp.</summary>
    Private Shared Function XmlNota(ByVal Folio As String, ByVal UUID As String) As String
        ' Serie NC plus the folio is what the grid later shows as the note number, and the 116
        ' total is what gets stored.
        Dim Archivo = Ruta(".xml")
        File.WriteAllText(Archivo, "<?xml version=""1.0"" encoding=""UTF-8""?>" &
            "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/4"" xmlns:tfd=""http://www.sat.gob.mx/TimbreFiscalDigital"" Version=""4.0"" Serie=""NC"" Folio=""" & Folio & """ " &
            "SubTotal=""100.00"" Total=""116.00"" TipoDeComprobante=""E""><cfdi:Complemento>" &
            If(UUID = "", "", "<tfd:TimbreFiscalDigital Version=""1.1"" UUID=""" & UUID & """ FechaTimbrado=""2024-02-01T10:00:00""/>") &
            "</cfdi:Complemento></cfdi:Comprobante>")
        Return Archivo
    End Function

    ''' <summary>
    ''' Answers the image dialog as AlPedirArchivo does, once Mono's file view has drawn the folder's
    ''' thumbnails (closing it while it still draws them hangs).
    ''' </summary>
    Private Shared Sub AlPedirImagen(ByVal Archivo As String)
        AlAbrir(Of Form)(Sub(d)
                             Esperar(1500)
                             Dim Controles = d.Controls.Cast(Of Control)()
                             ' The editable combo is the file-name box. Typing the full path there
                             ' and pressing Open returns that path as the dialog's choice.
                             Controles.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Archivo
                             Controles.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                         End Sub, "DialogForm")
    End Sub

    <Fact>
    Public Sub ListaLosFinalizadosConSusFiltros()
        Preparar()
        ' A random mark shared by all three names lets the text filter return only this test's
        ' contracts.
        Dim Marca = Guid.NewGuid.ToString("N").Substring(0, 6).ToUpper
        Dim ConPoliza = Contrato("FINALIZADO", New Date(2024, 1, 1), "RBT999999")
        Dim SinPoliza = Contrato("FINALIZADO", New Date(2024, 6, 1))
        Dim EnCaptura = Contrato("CAPTURA", New Date(2024, 1, 1))
        For Each n In {ConPoliza, SinPoliza, EnCaptura}
            Ejecutar("UPDATE rbt.RbtRebates SET NombreContrato = @p1 WHERE NumeroContrato = @p0", n, "LUBRICANTES " & Marca)
        Next
        ' Only ConPoliza has claims: 100 + 50, plus 16% IVA, gives 174.
        Reclamo(ConPoliza, "01", New Date(2024, 1, 10), 100D)
        Reclamo(ConPoliza, "01", New Date(2024, 1, 20), 50D)

        Using Principal As New MdiPrincipal
            Principal.Show()
            Esperar()
            ' Opening through the menu checks that the form comes up as an MDI child with its
            ' three tabs inside SSTAB.
            Principal.mnuPolizasRebates.PerformClick()
            Esperar()
            Dim f = DirectCast(Principal.MdiChildren.Single(Function(c) TypeOf c Is frmPolizasRebates), frmPolizasRebates)
            Assert.True({f.TabGeneral, f.TabCalculo, f.TabFacturasFirmadas}.All(Function(t) t.Parent Is f.SSTAB))

            f.txtNumContrato.Text = Marca
            Llamar(f, "cmdRefrescar_Click", Nothing, EventArgs.Empty)
            Dim Listados = Function() f.dgvRebates.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("ColRNumContrato").Value)).OrderBy(Function(x) x).ToArray()
            ' The CAPTURA contract is absent, since only finalized contracts are expected. The
            ' order is not asserted, so both lists are sorted.
            Assert.Equal({ConPoliza, SinPoliza}.OrderBy(Function(x) x).ToArray(), Listados())
            Dim Fila = f.dgvRebates.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells("ColRNumContrato").Value) = ConPoliza)
            Assert.Equal(FormatCurrency(174D), Fila.Cells("ColRTotal").Value)
            Assert.Equal("RBT999999", Fila.Cells("ColRPolizaPro").Value)

            ' Filtering on a pending provision policy leaves out ConPoliza, whose Poliza is
            ' RBT999999.
            f.chkPendientes.Checked = True
            f.optPendientePolizaPro.Checked = True
            Llamar(f, "cmdRefrescar_Click", Nothing, EventArgs.Empty)
            Assert.Equal({SinPoliza}, Listados())

            f.chkPendientes.Checked = False
            ' With the pending filter off, the period filter alone decides: a 15 June start leaves
            ' nothing and a 1 February start brings back SinPoliza.
            f.chkPeriodo.Checked = True
            f.DpFechaIni.Value = New Date(2024, 6, 15)
            Llamar(f, "cmdRefrescar_Click", Nothing, EventArgs.Empty)
            Assert.Empty(Listados())
            f.DpFechaIni.Value = New Date(2024, 2, 1)
            Llamar(f, "cmdRefrescar_Click", Nothing, EventArgs.Empty)
            Assert.Equal({SinPoliza}, Listados())
            Assert.Empty(Dialogos.Mensajes)
        End Using
    End Sub

    <Fact>
    Public Sub DetalleConTotalesYExportaAmbasRejillas()
        Preparar()
        Dim Numero = Contrato("FINALIZADO", New Date(2024, 1, 1))
        Reclamo(Numero, "01", New Date(2024, 1, 10), 100D)
        Reclamo(Numero, "02", New Date(2024, 2, 5), 50D)
        ' The claims fall in January and February on different branches: the amount is 100 + 50 =
        ' 150 and the total is 150 × 1.16 = 174.
        Using f = Abrir(Numero)
            Llamar(f, "btnDetalle_Click", Nothing, EventArgs.Empty)
            ' Detalle leaves the calculation tab in SSTAB and takes TabGeneral off it.
            Assert.Same(f.SSTAB, f.TabCalculo.Parent)
            Assert.True(f.lblTotImporteRebate.Visible)
            Assert.Null(f.TabGeneral.Parent)
            Assert.Equal("$ " & 150D.ToString("N2"), f.lblTotImporteRebate.Text)
            Assert.Equal("$ " & 174D.ToString("N2"), f.lblTotTotalRebate.Text)
            Assert.Equal({"202401", "202402"}, f.cmbperiodofactura.Items.Cast(Of String).ToArray())
            ' Both claims share the article P-1, so the summary has one row and the detail has
            ' two.
            Assert.Equal(1, f.dgvResumenRebate.Rows.Count)
            Assert.Equal(2, f.dgvDetalleRebates.Rows.Count)

            Dim Libro = Ruta(".xlsx")
            AlPedirArchivo(Libro)
            Llamar(f, "btnExportarExcel_Click", Nothing, EventArgs.Empty)
            ' The one message is the export's own notice. The Detalle sheet has a header plus the
            ' two claims, so it ends at row 3.
            Assert.Single(Dialogos.Mensajes)
            Using Paquete As New OfficeOpenXml.ExcelPackage(New FileInfo(Libro))
                Dim Detalle = Paquete.Workbook.Worksheets("Detalle")
                Assert.Equal("Factura", Detalle.Cells(1, 3).Text)
                Assert.Equal(3, Detalle.Dimension.End.Row)
                Assert.Equal("P-1", Paquete.Workbook.Worksheets("Resumen").Cells(2, 1).Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GeneraLaProvisionYSuCancelacionYAbreCadaPoliza()
        Preparar()
        Dim Numero = Contrato("FINALIZADO", New Date(2024, 1, 1))
        Reclamo(Numero, "01", New Date(2024, 1, 10), 100D)
        Using f = Abrir(Numero)
            ' The provision posts the 116 total as a debit against a 100 credit and a 16 IVA
            ' credit, in that line order.
            Llamar(f, "BtnGenerarNota_Click", Nothing, EventArgs.Empty)
            Dim Provision = Celda(f, "ColRPolizaPro")
            Dim Lineas = Function(Poliza As String) Consultar("SELECT Id_CuentaCtb, Debe, Haber FROM PolizasDet WHERE Id_Empresa = '1' AND Poliza = @p0 ORDER BY Renglon", Poliza).
                             Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString & " " & CDbl(r(1)) & " " & CDbl(r(2))).ToArray()
            Assert.Equal({"1150-001 116 0", "4150-001 0 100", "2160-001 0 16"}, Lineas(Provision))

            ' Cancelling writes a second policy with every line reversed and leaves the provision
            ' number in place.
            Llamar(f, "BtnCancelarProvision_Click", Nothing, EventArgs.Empty)
            Dim Cancelacion = Celda(f, "ColRCPolizaPro")
            Assert.Equal(Provision, Celda(f, "ColRPolizaPro"))
            Assert.Equal({"1150-001 0 116", "4150-001 100 0", "2160-001 16 0"}, Lineas(Cancelacion))

            ' Both are refused once done
            Llamar(f, "BtnGenerarNota_Click", Nothing, EventArgs.Empty)
            Llamar(f, "BtnCancelarProvision_Click", Nothing, EventArgs.Empty)
            Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("ya tiene la Poliza de Provision " & Provision))
            Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("ya tiene la Poliza de Cancelacion de Provision " & Cancelacion))
            ' After the refused attempts, only the two policies exist for the contract.
            Assert.Equal(2, CInt(Escalar("SELECT count(*) FROM Polizas WHERE Referencia = @p0", Numero)))

            Dim Vistas As New List(Of String)
            For Each Columna In {"ColRPolizaPro", "ColRCPolizaPro"}
                ' The handler is set before each double click. It records the policy and mode
                ' shown, then closes the viewer so the loop can go on.
                AlAbrir(Of frmVerCtbPoliza)(Sub(v)
                                                Vistas.Add(v.TxtPoliza.Text & " " & v.TxtAccion.Text)
                                                v.Close()
                                            End Sub)
                Doble(f, Columna)
            Next
            Assert.Equal({Provision & " CONSULTA", Cancelacion & " CONSULTA"}, Vistas)
        End Using
    End Sub

    <Fact>
    Public Sub NoCancelaUnaProvisionQueNoExiste()
        Preparar()
        Dim Numero = Contrato("FINALIZADO", New Date(2024, 1, 1))
        ' Mode 2 asks to cancel a provision. With no provision present it returns False with one
        ' message and posts nothing.
        Assert.False(RBT_Genera_Nota_Provision(Numero, 2))
        Assert.Contains("no tiene Poliza de Provision", Dialogos.Mensajes.Single())
        Assert.Equal(0, CInt(Escalar("SELECT count(*) FROM Polizas WHERE Referencia = @p0", Numero)))
    End Sub

    <Fact>
    Public Sub ImportaLaNotaDeCreditoYDescargaSuXml()
        Preparar()
        Dim Numero = Contrato("FINALIZADO", New Date(2024, 1, 1))
        ' A new UUID and folio keep this note from matching any note stored earlier.
        Dim UUID = Guid.NewGuid.ToString.ToUpper
        Dim Folio = Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim Nota = XmlNota(Folio, UUID)
        Using f = Abrir(Numero)
            AlPedirArchivo(Nota)
            Llamar(f, "BtnImportarXML_Click", Nothing, EventArgs.Empty)
            ' The note number shown is Serie plus Folio, and the stored total is the XML's 116.
            Assert.Equal("NC" & Folio, Celda(f, "ColNCR"))
            Assert.Equal(UUID, Celda(f, "ColUUIDNCR"))
            Assert.Equal(116D, CDec(Escalar("SELECT Total FROM rbt.RbtNotasRebate WHERE NumeroContrato = @p0", Numero)))

            Dim Descarga = Ruta(".xml")
            ' This path answers the save dialog that the double click on the UUID column opens,
            ' and the written file has to contain the UUID.
            AlPedirArchivo(Descarga)
            f.dgvRebates.CurrentCell = f.dgvRebates.Rows(0).Cells(1)
            Doble(f, "ColUUIDNCR")
            Assert.Contains(UUID, File.ReadAllText(Descarga))

            ' The same note again, a note without its stamp, a file that is not XML
            Dim Malo = Ruta(".xml")
            File.WriteAllText(Malo, "<cfdi:Comprobante Total=""1"">")
            ' The three imports are rejected in order: the same file again, a copy with a new
            ' folio but no stamp, and truncated XML.
            For Each Archivo In {Nota, XmlNota(Folio & "X", ""), Malo}
                AlPedirArchivo(Archivo)
                Llamar(f, "BtnImportarXML_Click", Nothing, EventArgs.Empty)
            Next
            ' Confirmation prompts start with "Deseas" and are left out, leaving exactly the three
            ' errors in import order.
            Dim Errores = Dialogos.Mensajes.Where(Function(m) Not m.StartsWith("Deseas")).ToArray()
            Assert.Equal(3, Errores.Length)
            Assert.Contains("ya esta registrada", Errores(0))
            Assert.Contains("no esta timbrado", Errores(1))
            Assert.Contains("no tiene el formato correcto", Errores(2))
            ' Only one note is still stored for the contract.
            Assert.Equal(1, CInt(Escalar("SELECT count(*) FROM rbt.RbtNotasRebate WHERE NumeroContrato = @p0", Numero)))
        End Using
    End Sub

    <Fact>
    Public Sub SubeYVeLaImagenDeLaFacturaFirmada()
        Preparar()
        ' Claims of period 202303 from earlier runs are deleted, so the lists below hold only this
        ' test's two invoices.
        Ejecutar("DELETE FROM rbt.RbtRebateReclamado WHERE Periodo = '202303'")
        Dim Numero = Contrato("FINALIZADO", New Date(2023, 3, 1))
        Dim Norte = Reclamo(Numero, "02", New Date(2023, 3, 10), 80D)
        Dim Matriz = Reclamo(Numero, "01", New Date(2023, 3, 12), 20D)
        ' The screen opens on a second contract with the same start, not on Numero. The
        ' signed-invoices tab still lists Numero's claims by period.
        Using f = Abrir(Contrato("FINALIZADO", New Date(2023, 3, 1)))
            ' another contract chosen (Póliza Provisión answered No): the tab still lists every claim
            Dialogos.Respuestas.Enqueue(MsgBoxResult.No)
            Llamar(f, "BtnGenerarNota_Click", Nothing, EventArgs.Empty)
            f.SSTAB.SelectedTab = f.TabFacturasFirmadas
            f.cmbperiodofactura.Text = "202303"
            f.chkSinImagen.Checked = True
            ' Runs the query and returns each row as the invoice plus its image state, NO IMG or
            ' VER IMG.
            Dim Facturas = Function()
                               Llamar(f, "btnConsltarFacturas_Click", Nothing, EventArgs.Empty)
                               Return f.dgvFacturasFirmadas.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("ColFactura").Value & " " & r.Cells("ColVerIMG").Value).ToArray()
                           End Function
            Assert.Equal("TODAS", f.cmbSucursales.Text)
            ' With TODAS both invoices appear, branch 01 (Matriz) before 02 (Norte). Choosing 02
            ' keeps only Norte.
            Assert.Equal({Matriz & " NO IMG", Norte & " NO IMG"}, Facturas())
            f.cmbSucursales.Text = "02"
            Assert.Equal({Norte & " NO IMG"}, Facturas())

            Dim Imagen = Ruta(".png")
            Using b As New Bitmap(40, 30)
                b.Save(Imagen, Imaging.ImageFormat.Png)
            End Using
            ' The image dialog answer is set before the click on the upload column of row 0, which
            ' is Norte's row.
            AlPedirImagen(Imagen)
            Llamar(f, "dgvFacturasFirmadas_CellClick", f.dgvFacturasFirmadas, New DataGridViewCellEventArgs(f.ColSubirImg.Index, 0))
            ' Once Norte has an image it no longer meets the without-image filter, so the grid is
            ' empty.
            Assert.Equal(0, f.dgvFacturasFirmadas.Rows.Count)
            Dim Guardada = DirectCast(Escalar("SELECT FacturaFirmada FROM rbt.RbtRebateReclamado WHERE Factura = @p0", Norte), Byte())
            Assert.Equal(&HFF, Guardada(0))

            f.chkSinImagen.Checked = False
            ' With the filter off, Norte is back and now shows VER IMG.
            Assert.Equal({Norte & " VER IMG"}, Facturas())
            f.dgvFacturasFirmadas.CurrentCell = f.dgvFacturasFirmadas.Rows(0).Cells(0)
            Llamar(f, "dgvFacturasFirmadas_CellClick", f.dgvFacturasFirmadas, New DataGridViewCellEventArgs(f.ColVerIMG.Index, 0))
            ' Viewing writes the stored bytes unchanged to Factura.JPG in the user's Documents
            ' folder.
            Assert.Equal(Guardada, File.ReadAllBytes(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Factura.JPG")))
            File.Delete(Imagen)
        End Using
    End Sub

    <Fact>
    Public Sub CubreTodosLosPeriodosYLasLineasPendientesDelContrato()
        Preparar()
        ' A 15 January start ends on 14 March, so claims on 20 January, 25 January and 5 March
        ' fall in three periods.
        Dim Numero = Contrato("FINALIZADO", New Date(2024, 1, 15))
        For Each Dia In {New Date(2024, 1, 20), New Date(2024, 1, 25), New Date(2024, 3, 5)}
            Reclamo(Numero, "01", Dia, 10D)
        Next
        Using f = Abrir(Numero)
            ' 15/01 to 14/03: March is offered, and with no period chosen every period is checked
            Llamar(f, "btnDetalle_Click", Nothing, EventArgs.Empty)
            Assert.Equal({"202401", "202402", "202403"}, f.cmbperiodofactura.Items.Cast(Of String).ToArray())
            ' Clearing both the index and the text leaves no period chosen, so ValidarFirmas
            ' checks every period, finds three unsigned invoices and returns False.
            f.cmbperiodofactura.SelectedIndex = -1
            f.cmbperiodofactura.Text = ""
            Assert.False(CBool(Llamar(f, "ValidarFirmas")))
            Assert.Contains("Existen 3 Facturas", Dialogos.Mensajes.Last())
        End Using

        Dim Otro = Contrato("FINALIZADO", New Date(2023, 5, 1))
        Dim Cliente = "PR" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Ejecutar("INSERT INTO Clientes (Id_Cliente, Nombre) VALUES (@p0, 'CLIENTE')", Cliente)
        ' Otro gets one article line in RbtRebatesDet. Each Aplica call adds a claim for the given
        ' client and branch, plus an applied line of 10 with 4 remaining.
        Ejecutar("INSERT INTO rbt.RbtRebatesDet (NumeroContrato, Articulo_Proveedor, Articulo_Interno, Descripcion) VALUES (@p0, 'P-1', 'A-1', 'ACEITE')", Otro)
        Dim Aplica = Function(Id_Cliente As String, Sucursal As String) As String
                         Dim Factura = Reclamo(Otro, Sucursal, New Date(2023, 5, 10), 10D)
                         Ejecutar("UPDATE Facturas SET Id_Cliente = @p1 WHERE Movimiento = @p0", Factura, Id_Cliente)
                         Ejecutar("INSERT INTO rbt.RbtAplicaRebate (NumeroContrato, Factura, Articulo, CantidadFactura, CantidadRestante) VALUES (@p0, @p1, 'A-1', 10, 4)", Otro, Factura)
                         Return Factura
                     End Function
        Aplica(Cliente, "01")
        Using f = Abrir(Otro)
            ' The contract data is assigned before the applied lines are filled. With only the
            ' catalogued client, the summary has one row.
            Llamar(f, "AsignarDatosRebate")
            Llamar(f, "RellenaAplicaRebate")
            Assert.Equal(1, f.dgvResumenRebate.Rows.Count)
            ' A client missing from the catalogue (its line listed first) stops the load; the next query still runs
            Dim Huerfana = Aplica("SIN" & Cliente, "00")
            Llamar(f, "RellenaAplicaRebate")
            Assert.Contains(Dialogos.Mensajes, Function(m) m.Contains("DBNull"))
            ' The error leaves the applied row in the database.
            Assert.Equal(1, CInt(Escalar("SELECT count(*) FROM rbt.RbtAplicaRebate WHERE Factura = @p0", Huerfana)))
        End Using
    End Sub

    <Fact>
    Public Sub EncabezadosYExportacionCanceladaNoHacenNada()
        Preparar()
        Dim Numero = Contrato("FINALIZADO", New Date(2024, 1, 1))
        Reclamo(Numero, "01", New Date(2024, 1, 10), 100D)
        Using f = Abrir(Numero)
            ' Column -1 is the row header. Neither handler acts on it, and the cursor stays the
            ' default.
            Llamar(f, "dgvRebates_CellDoubleClick", f.dgvRebates, New DataGridViewCellEventArgs(-1, 0))
            Llamar(f, "dgvFacturasFirmadas_CellClick", f.dgvFacturasFirmadas, New DataGridViewCellEventArgs(-1, 0))
            Assert.Equal(Cursors.Default, f.Cursor)

            Llamar(f, "btnDetalle_Click", Nothing, EventArgs.Empty)
            ' With the save dialog cancelled, the export is expected to write no file and add no
            ' message of its own.
            AlCancelarArchivo()
            Llamar(f, "btnExportarExcel_Click", Nothing, EventArgs.Empty)
            Assert.Single(Dialogos.Mensajes)
        End Using
    End Sub
End Class
