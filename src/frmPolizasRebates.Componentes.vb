''' <summary>
''' Controls of frmPolizasRebates (declared in its designer files and in frmPolizasRebates.Tablas.vb):
''' the action bar and the three tab pages, all in SSTAB at load (ResetTABS takes them off and
''' back). Grid columns follow the order of each Rows.Add and the names of the bound tables; their
''' names are spelt as FormateaGrid looks them up (Mono compares column names case-sensitively).
''' </summary>
Partial Public Class frmPolizasRebates

    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        OpenXML = New OpenFileDialog : Dialogo = New SaveFileDialog
        SSTAB = New TabControl : TabGeneral = New TabPage : TabCalculo = New TabPage : TabFacturasFirmadas = New TabPage
        FrameAcciones = New GroupBox : FrameConsultas = New GroupBox : gpPeriodo = New GroupBox
        dgvRebates = New DataGridView : dgvResumenRebate = New DataGridView : dgvDetalleRebates = New DataGridView : dgvFacturasFirmadas = New DataGridView
        pnlConsultas = New Panel : PaneTotallDetalle = New Panel : PanelDetalle = New Panel : Panel3 = New Panel : PanelBotonera = New Panel
        PanelTotalAgrupado = New Panel : PanelResumen = New Panel : PanelEtiquetaResumen = New Panel : PanelTotales = New Panel
        PanelTotRbt = New Panel : Panel34 = New Panel : Panel17 = New Panel : Panel23 = New Panel : PanelTotIVA = New Panel : Panel26 = New Panel
        Panel27 = New Panel : PanelTotImporte = New Panel : Panel29 = New Panel : Panel30 = New Panel : PanelTotNum = New Panel : Panel32 = New Panel
        Panel33 = New Panel : Panel45 = New Panel : Panel44 = New Panel
        Label2 = New Label : Label3 = New Label : Label7 = New Label : Label8 = New Label : Label9 = New Label : Label11 = New Label
        Label14 = New Label : Label17 = New Label : Label20 = New Label : Label21 = New Label : Label23 = New Label
        lblResumenRebate = New Label : lblTotTotalRebate = New Label : lblTotIvaRebate = New Label : lblTotImporteRebate = New Label : lblTotRebate = New Label
        btnDetalle = Boton("Detalle") : BtnGenerarNota = Boton("Póliza Provisión") : BtnCancelarProvision = Boton("Cancelar Provisión")
        BtnImportarXML = Boton("Importar XML NCR") : btnSalir = Boton("Salir") : btnRegresar = Boton("Regresar")
        cmdRefrescar = Boton("Refrescar") : BtnExportarAExcel = Boton("Excel") : btnExportarExcel = Boton("Exportar a Excel")
        Button1 = Boton("Consultar") : btnConsltarFacturas = Boton("Consultar") : btnPdf = Boton("PDF")
        txtNumContrato = New TextBox With {.Width = 150}
        CboNombreHoja = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120, .Visible = False}
        CboPeriodoD = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 90}
        cmbperiodofactura = New ComboBox With {.Width = 90}
        cmbSucursales = New ComboBox With {.Width = 150}
        DpFechaIni = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
        DpFechaFin = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
        chkPeriodo = New CheckBox With {.Text = "Periodo", .AutoSize = True}
        chkPendientes = New CheckBox With {.Text = "Pendientes de", .AutoSize = True}
        optPendientePolizaPro = New RadioButton With {.Text = "Provisión", .AutoSize = True, .Checked = True}
        optPendienteCPolizaPro = New RadioButton With {.Text = "Cancelación", .AutoSize = True}
        chkSinImagen = New CheckBox With {.Text = "Sin imagen", .AutoSize = True}
        imgFactura = New PictureBox With {.Dock = DockStyle.Right, .Width = 300, .SizeMode = PictureBoxSizeMode.StretchImage}

        SuspendLayout()
        ' Action bar: Regresar takes Salir's place while the detail is shown.
        Fila(FrameAcciones, 10, 18, btnDetalle, BtnGenerarNota, BtnCancelarProvision, BtnImportarXML, btnSalir)
        btnRegresar.Location = btnSalir.Location : btnRegresar.Visible = False
        FrameAcciones.Controls.Add(btnRegresar)
        FrameAcciones.Dock = DockStyle.Top : FrameAcciones.Height = 55 : FrameAcciones.Text = "Acciones"

        ' Finalized contracts and their vouchers
        Label2.Text = "Contrato" : Label8.Text = "Del" : Label9.Text = "Al"
        Fila(gpPeriodo, 5, 15, Label8, DpFechaIni, Label9, DpFechaFin) : gpPeriodo.Size = New Size(290, 45)
        Fila(FrameConsultas, 10, 22, Label2, txtNumContrato, chkPeriodo, gpPeriodo, chkPendientes, optPendientePolizaPro, optPendienteCPolizaPro,
             cmdRefrescar, BtnExportarAExcel, CboNombreHoja)
        gpPeriodo.Top = 8 : BtnExportarAExcel.Visible = False
        FrameConsultas.Dock = DockStyle.Fill : FrameConsultas.Text = "Consultas"
        pnlConsultas.Controls.Add(FrameConsultas) : pnlConsultas.Dock = DockStyle.Top : pnlConsultas.Height = 65
        ColRTipoRebate = Columna("ColRTipoRebate", "Tipo") : ColRNumContrato = Columna("ColRNumContrato", "Contrato")
        ColRNomContrato = Columna("ColRNomContrato", "Nombre") : ColRNumArt = Columna("ColRNumArt", "Artículos")
        ColRImporte = Columna("ColRImporte", "Importe") : ColRIVA = Columna("ColRIva", "IVA") : ColRTotal = Columna("ColRTotal", "Total")
        ColRFechaInicio = Columna("ColRFechaInicio", "Inicio") : ColRFechaFin = Columna("ColRFechaFin", "Fin")
        ColREstatus = Columna("ColREstatus", "Estatus") : ColRNota = Columna("ColRNota", "Nota")
        ColRPolizaPro = ColumnaBoton("ColRPolizaPro", "Póliza provisión") : ColRCPolizaPro = ColumnaBoton("ColRCPolizaPro", "Cancelación provisión")
        ColRPolizaNCR = ColumnaBoton("ColRPolizaNCR", "Póliza NCR") : ColNCR = Columna("ColNCR", "NCR")
        ColUUIDNCR = ColumnaBoton("ColUUIDNCR", "UUID NCR") : ColRIdUsuario = Columna("ColRIdUsuario", "Usuario")
        Rejilla(dgvRebates, ColRTipoRebate, ColRNumContrato, ColRNomContrato, ColRNumArt, ColRImporte, ColRIVA, ColRTotal, ColRFechaInicio,
                ColRFechaFin, ColREstatus, ColRNota, ColRPolizaPro, ColRCPolizaPro, ColRPolizaNCR, ColNCR, ColUUIDNCR, ColRIdUsuario)
        Pagina(TabGeneral, "Rebates", dgvRebates, pnlConsultas)

        ' Detail: totals, summary by article and claimed lines
        Label21.Text = "Rebate" : Label17.Text = "Importe" : Label11.Text = "IVA" : Label23.Text = "Total"
        Etiqueta(PanelTotNum, Panel32, Label21, lblTotRebate)
        Etiqueta(PanelTotImporte, Panel29, Label17, lblTotImporteRebate)
        Etiqueta(PanelTotIVA, Panel26, Label11, lblTotIvaRebate)
        Etiqueta(PanelTotRbt, Panel34, Label23, lblTotTotalRebate)
        Apila(PanelTotales, DockStyle.Left, Panel17, PanelTotRbt, Panel27, PanelTotIVA, Panel30, PanelTotImporte, Panel33, PanelTotNum)
        PanelTotales.Dock = DockStyle.Top : PanelTotales.Height = 45
        Label7.Text = "Periodo"
        Fila(PanelBotonera, 5, 5, btnExportarExcel, Label7, CboPeriodoD, Button1)
        PanelBotonera.Dock = DockStyle.Top : PanelBotonera.Height = 38
        lblResumenRebate.Text = "Resumen por artículo" : Label14.Text = "Detalle"
        ColRRArticulo = Columna("ColRRArticulo", "Artículo", "articulo")
        ColRRDescripcion = Columna("ColRRDescripcion", "Descripción", "descripcion") : ColRRDescto = Columna("ColRRDescto", "Rebate", "dscto")
        ColRRCantidad = Columna("ColRRCantidad", "Reclamado", "reclamo") : ColRRImporte = Columna("ColRRImporte", "Importe", "importe")
        ColRRIVA = Columna("ColRRIva", "IVA", "iva") : ColRRTotal = Columna("ColRRTotal", "Total", "total")
        Rejilla(dgvResumenRebate, ColRRArticulo, ColRRDescripcion, ColRRDescto, ColRRCantidad, ColRRImporte, ColRRIVA, ColRRTotal)
        Cold_Sucursal = Columna("Cold_Sucursal", "Sucursal", "id_sucursal") : Cold_Cliente = Columna("Cold_Cliente", "Cliente", "cliente")
        Cold_Factura = Columna("Cold_Factura", "Factura", "factura") : Cold_Folio = Columna("Cold_Folio", "Folio", "folio")
        Cold_Fecha = Columna("Cold_Fecha", "Fecha", "fecha")
        Cold_articulo_proveedor = Columna("Cold_articulo_proveedor", "Artículo proveedor", "articulo_proveedor")
        Cold_articulo_interno = Columna("Cold_articulo_interno", "Artículo interno", "articulo_interno")
        Cold_descripcion = Columna("Cold_descripcion", "Descripción", "descripcion")
        Cold_dscto_proveedor = Columna("Cold_dscto_proveedor", "Rebate proveedor", "dscto")
        Cold_dscto_interno = Columna("Cold_dscto_interno", "Rebate interno", "dscto_interno")
        Cold_facturado = Columna("Cold_facturado", "Facturado", "facturado") : Cold_reclamado = Columna("Cold_reclamado", "Reclamado", "reclamado")
        Cold_Importe = Columna("Cold_importe", "Importe", "importe") : Cold_IVA = Columna("Cold_iva", "IVA", "iva")
        Cold_Total = Columna("Cold_total", "Total", "total")
        Rejilla(dgvDetalleRebates, Cold_Sucursal, Cold_Cliente, Cold_Factura, Cold_Folio, Cold_Fecha, Cold_articulo_proveedor, Cold_articulo_interno,
                Cold_descripcion, Cold_dscto_proveedor, Cold_dscto_interno, Cold_facturado, Cold_reclamado, Cold_Importe, Cold_IVA, Cold_Total)
        Apila(PanelEtiquetaResumen, DockStyle.Fill, lblResumenRebate) : PanelEtiquetaResumen.Dock = DockStyle.Top : PanelEtiquetaResumen.Height = 22
        Apila(PanelResumen, DockStyle.Fill, dgvResumenRebate) : PanelResumen.Dock = DockStyle.Fill
        Apila(PanelTotalAgrupado, DockStyle.Top, PanelResumen, PanelEtiquetaResumen) : PanelTotalAgrupado.Dock = DockStyle.Top : PanelTotalAgrupado.Height = 200
        Apila(Panel3, DockStyle.Fill, Label14) : Panel3.Dock = DockStyle.Top : Panel3.Height = 22
        Apila(PanelDetalle, DockStyle.Fill, dgvDetalleRebates) : PanelDetalle.Dock = DockStyle.Fill
        Apila(PaneTotallDetalle, DockStyle.Top, PanelDetalle, Panel3, Panel23) : Panel23.Height = 5 : PaneTotallDetalle.Dock = DockStyle.Fill
        Pagina(TabCalculo, "Detalle", PaneTotallDetalle, PanelTotalAgrupado, PanelBotonera, PanelTotales)

        ' Signed invoices: the branch combo offers TODAS; a branch key can be typed in it.
        Label20.Text = "Periodo" : Label3.Text = "Sucursal"
        cmbSucursales.Items.Add("TODAS") : cmbSucursales.SelectedIndex = 0
        Fila(Panel44, 5, 8, Label20, cmbperiodofactura, Label3, cmbSucursales, chkSinImagen, btnConsltarFacturas, btnPdf)
        btnPdf.Visible = False
        Panel44.Dock = DockStyle.Top : Panel44.Height = 40
        ColFactura = Columna("ColFactura", "Factura") : ColFolio = Columna("ColFolio", "Folio") : ColFecha = Columna("ColFecha", "Fecha")
        ColSucursal = Columna("ColSucursal", "Sucursal") : ColIDCliente = Columna("ColIDCliente", "Cliente") : ColCliente = Columna("ColCliente", "Nombre")
        ColImg = Columna("ColImg", "Imagen") : ColVerIMG = ColumnaBoton("ColVerIMG", "Imagen") : ColSubirImg = ColumnaBoton("ColSubirImg", "Subir")
        ColPeriodoF = Columna("ColPeriodoF", "Periodo")
        Rejilla(dgvFacturasFirmadas, ColFactura, ColFolio, ColFecha, ColSucursal, ColIDCliente, ColCliente, ColImg, ColVerIMG, ColSubirImg, ColPeriodoF)
        ColImg.Visible = False
        Apila(Panel45, DockStyle.Fill, dgvFacturasFirmadas, imgFactura) : Panel45.Dock = DockStyle.Fill
        Pagina(TabFacturasFirmadas, "Facturas firmadas", Panel45, Panel44)

        SSTAB.Dock = DockStyle.Fill
        SSTAB.TabPages.AddRange({TabGeneral, TabCalculo, TabFacturasFirmadas})
        Controls.Add(SSTAB)
        Controls.Add(FrameAcciones)
        Text = "Pólizas de Rebates"
        ClientSize = New Size(1150, 680)
        ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Every action button gets the same 120×28 size, which Fila uses to space them.
    ''' </summary>
    Private Function Boton(Texto As String) As Button
        Return New Button With {.Text = Texto, .Size = New Size(120, 28)}
    End Function

    ' Lays controls out left to right from x, at height y.
    Private Sub Fila(Padre As Control, x As Integer, y As Integer, ParamArray Hijos() As Control)
        For Each c In Hijos
            ' Labels shrink to their measured text plus 6 pixels. Check boxes and radio buttons
            ' get 24 extra pixels for their glyph, and all other controls keep their own width.
            If TypeOf c Is Label Then c.Width = TextRenderer.MeasureText(c.Text, c.Font).Width + 6
            If TypeOf c Is CheckBox OrElse TypeOf c Is RadioButton Then c.Width = TextRenderer.MeasureText(c.Text, c.Font).Width + 24
            c.Location = New Point(x, y)
            Padre.Controls.Add(c)
            ' Each control starts 6 pixels after the previous one. For example, a label measured
            ' at 34 pixels is 40 wide at x=10, so the next control starts at x=56.
            x += c.Width + 6
        Next
    End Sub

    ' Docks the controls in the container; the first one added is laid out last.
    Private Sub Apila(Padre As Control, Lado As DockStyle, ParamArray Hijos() As Control)
        For Each c In Hijos
            ' Controls that are already docked keep their style. Otherwise the first child fills
            ' the container and the others dock on Lado.
            If c.Dock = DockStyle.None Then c.Dock = If(c Is Hijos(0), DockStyle.Fill, Lado)
            ' An empty panel docked left becomes a 5-pixel spacer between total panels.
            If TypeOf c Is Panel AndAlso c.Dock = DockStyle.Left AndAlso c.Controls.Count = 0 Then c.Width = 5
            Padre.Controls.Add(c)
        Next
    End Sub

    ' A total's panel: its title above its value.
    Private Sub Etiqueta(Marco As Panel, Titulo As Panel, Texto As Label, Valor As Label)
        Texto.Dock = DockStyle.Fill : Titulo.Controls.Add(Texto) : Titulo.Dock = DockStyle.Top : Titulo.Height = 20
        Valor.Dock = DockStyle.Fill
        ' Valor is added before Titulo, so the title is docked on top first and the value fills
        ' the space below it.
        Marco.Controls.Add(Valor)
        Marco.Controls.Add(Titulo)
        Marco.Width = 250
    End Sub

    Private Sub Pagina(Tab As TabPage, Titulo As String, ParamArray Hijos() As Control)
        Tab.Text = Titulo
        Tab.Controls.AddRange(Hijos)
    End Sub

    Private Function Columna(Nombre As String, Titulo As String, Optional Campo As String = "") As DataGridViewTextBoxColumn
        ' An empty Campo leaves the column unbound, to be filled positionally by Rows.Add.
        ' Otherwise the column shows the bound table's field of that name.
        Return New DataGridViewTextBoxColumn With {.Name = Nombre, .HeaderText = Titulo, .DataPropertyName = Campo}
    End Function

    Private Function ColumnaBoton(Nombre As String, Titulo As String) As DataGridViewButtonColumn
        Return New DataGridViewButtonColumn With {.Name = Nombre, .HeaderText = Titulo}
    End Function

    Private Sub Rejilla(Grid As DataGridView, ParamArray Columnas() As DataGridViewColumn)
        Grid.Dock = DockStyle.Fill
        ' With no new-row placeholder, Rows.Count - 1 in the fill loops is always the row just
        ' added.
        Grid.AllowUserToAddRows = False : Grid.AllowUserToDeleteRows = False : Grid.ReadOnly = True
        ' Only the declared columns are shown when a DataTable is bound; unmatched table fields
        ' are not added as extra columns.
        Grid.AutoGenerateColumns = False
        Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Grid.Columns.AddRange(Columnas)
    End Sub
End Class
