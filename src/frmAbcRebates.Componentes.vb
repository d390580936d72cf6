''' <summary>
''' Controls of frmAbcRebates (declared in its designer files and in frmAbcRebates.Lista.vb): the
''' action bar, and the four tab pages of which only the contract list starts in SSTAB
''' (ResetTABS parents the others). Grid columns follow the order of each Rows.Add and the
''' names of the bound tables; their names are spelt as FormateaGrid looks them up (Mono finds a
''' column by name case-sensitively).
''' </summary>
Partial Public Class frmAbcRebates

    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dialogo = New OpenFileDialog
        SSTAB = New TabControl : TabGeneral = New TabPage : TabConfiguracion = New TabPage : TabCalculo = New TabPage : TabFacturasFirmadas = New TabPage
        FrameAcciones = New GroupBox : FrameConsultas = New GroupBox : gpPeriodo = New GroupBox
        SplitContainer1 = New SplitContainer
        dgvRebates = New DataGridView : dgvRebateArticulos = New DataGridView : dgvConfiguracionRebate = New DataGridView : dgvAutorizaciones = New DataGridView
        dgvResumenRebate = New DataGridView : dgvDetalleRebates = New DataGridView : dgvFacturasFirmadas = New DataGridView
        pnlConsultas = New Panel : pnlAutorizacion = New Panel : Panel13 = New Panel : PanelEtiquetas = New Panel : Panel15 = New Panel : Panel16 = New Panel
        Panel18 = New Panel : Panel19 = New Panel : Panel21 = New Panel : Panel22 = New Panel : Panel35 = New Panel : PanelTPRebate = New Panel
        PanelNomcontrato = New Panel : panelNumcontrato = New Panel : PaneTotallDetalle = New Panel : PanelDetalle = New Panel : Panel3 = New Panel : PanelBotonera = New Panel
        PanelTotalAgrupado = New Panel : PanelResumen = New Panel : PanelEtiquetaResumen = New Panel : PanelTotales = New Panel : PanelTotRbt = New Panel : Panel34 = New Panel
        Panel17 = New Panel : Panel23 = New Panel : PanelTotIVA = New Panel : Panel26 = New Panel : Panel27 = New Panel : PanelTotImporte = New Panel
        Panel29 = New Panel : Panel30 = New Panel : PanelTotNum = New Panel : Panel32 = New Panel : Panel33 = New Panel : Panel45 = New Panel
        Panel44 = New Panel : Panel1 = New Panel : Panel2 = New Panel
        Label1 = New Label : Label2 = New Label : Label3 = New Label : Label5 = New Label : Label6 = New Label
        Label7 = New Label : Label8 = New Label : Label9 = New Label : Label10 = New Label : Label11 = New Label
        Label14 = New Label : Label16 = New Label : Label17 = New Label : Label18 = New Label : Label19 = New Label
        Label20 = New Label : Label21 = New Label : Label23 = New Label : lblArtTipoRebate = New Label : lblArtNombreContrato = New Label
        lblArtNumeroContrato = New Label : lblResumenRebate = New Label : lblTotTotalRebate = New Label : lblTotIvaRebate = New Label : lblTotImporteRebate = New Label
        lblTotRebate = New Label : lblVigenciaInicio = New Label : lblVigenciaFin = New Label
        btnArchCargarArchivo = Boton("Cargar Archivo") : btnConsultarArticulos = Boton("Consultar") : btnDetalle = Boton("Detalle") : btnFacturas = Boton("Facturas")
        btnEliminarRebate = Boton("Eliminar") : btnSalir = Boton("Salir") : btnRegresar = Boton("Regresar") : cmdRefrescar = Boton("Refrescar")
        BtnExportarAExcel = Boton("Excel") : BtnAutorizar = Boton("Autorizar") : btnExportarExcel = Boton("Exportar a Excel") : btnFinalizarRebate = Boton("Finalizar")
        Button1 = Boton("Consultar") : btnConsltarFacturas = Boton("Consultar") : btnPdf = Boton("PDF") : BtnXML = Boton("XML")
        CboNombreHoja = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 150}
        cmbEstatusConsulta = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 130}
        CboPeriodoD = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 90}
        cmbperiodofactura = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 90}
        cmbSucursales = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
        DpFechaIni = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
        DpFechaFin = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
        TextBox2 = New TextBox With {.Visible = False}
        chkPeriodo = New CheckBox With {.Text = "Periodo", .AutoSize = True}
        chkSinImagen = New CheckBox With {.Text = "Sin imagen", .AutoSize = True}
        imgFactura = New PictureBox With {.Dock = DockStyle.Right, .Width = 250, .SizeMode = PictureBoxSizeMode.Zoom}

        SuspendLayout()
        ' Action bar: Regresar takes Salir's place while a contract page is shown.
        Fila(FrameAcciones, 10, 18, btnArchCargarArchivo, btnConsultarArticulos, btnDetalle, btnFacturas, btnEliminarRebate, btnSalir)
        btnRegresar.Location = btnSalir.Location : btnRegresar.Visible = False
        FrameAcciones.Controls.Add(btnRegresar)
        FrameAcciones.Dock = DockStyle.Top : FrameAcciones.Height = 55 : FrameAcciones.Text = "Acciones"

        ' List of contracts
        Label10.Text = "Estatus" : Label8.Text = "Del" : Label9.Text = "Al" : Label2.Text = "Hoja"
        Fila(gpPeriodo, 5, 15, Label8, DpFechaIni, Label9, DpFechaFin)
        gpPeriodo.Size = New Size(300, 45) : gpPeriodo.Enabled = False
        Fila(Panel2, 0, 12, chkPeriodo, gpPeriodo) : Panel2.Size = New Size(390, 50)
        Fila(FrameConsultas, 10, 15, Label10, cmbEstatusConsulta, Panel2, cmdRefrescar, BtnExportarAExcel, Label2, CboNombreHoja, TextBox2)
        BtnExportarAExcel.Visible = False
        FrameConsultas.Dock = DockStyle.Fill : FrameConsultas.Text = "Consultas"
        pnlConsultas.Controls.Add(FrameConsultas) : pnlConsultas.Dock = DockStyle.Top : pnlConsultas.Height = 75
        ColRNumContrato = Columna("ColRNumContrato", "Contrato") : ColRNomContrato = Columna("ColRNomContrato", "Nombre")
        ColRTipoRebate = Columna("ColRTipoRebate", "Tipo")
        ColRNumArt = Columna("ColRNumArt", "Artículos") : ColTotal = Columna("ColTotal", "Total")
        ColRFechaInicio = Columna("ColRFechaInicio", "Inicio")
        ColRFechaFin = Columna("ColRFechaFin", "Fin") : ColEstatus = Columna("ColEstatus", "Estatus")
        ColRIdUsuario = Columna("ColRIdUsuario", "Usuario")
        Rejilla(dgvRebates, ColRNumContrato, ColRNomContrato, ColRTipoRebate, ColRNumArt, ColTotal, ColRFechaInicio, ColRFechaFin, ColEstatus,
                ColRIdUsuario)
        Pagina(TabGeneral, "Rebates", dgvRebates, pnlConsultas)

        ' Contract: labels, articles, branches/customers and authorizations
        Label16.Text = "Contrato" : Label18.Text = "Nombre" : Label19.Text = "Tipo de Rebate"
        Etiqueta(panelNumcontrato, Panel35, Label16, lblArtNumeroContrato)
        Etiqueta(PanelNomcontrato, Panel18, Label18, lblArtNombreContrato)
        Etiqueta(PanelTPRebate, Panel21, Label19, lblArtTipoRebate)
        Etiqueta(Panel15, lblVigenciaInicio, lblVigenciaFin, Nothing)
        Apila(PanelEtiquetas, DockStyle.Left, Nothing, panelNumcontrato, Panel16, PanelNomcontrato, Panel19, PanelTPRebate, Panel22, Panel15)
        PanelEtiquetas.Dock = DockStyle.Top : PanelEtiquetas.Height = 50
        Label5.Text = "Artículos" : Label1.Text = "Sucursales y clientes" : Label6.Text = "Autorizaciones"
        Colarticulo_proveedor = Columna("Colarticulo_proveedor", "Artículo proveedor") : ColIRDescripcion = Columna("ColIRDescripcion", "Descripción")
        Colunidad_proveedor = Columna("Colunidad_proveedor", "Unidad proveedor")
        Colcantidad_proveedor = Columna("Colcantidad_proveedor", "Cantidad proveedor")
        Colarticulo_interno = Columna("Colarticulo_interno", "Artículo interno") : Colunidad_interno = Columna("Colunidad_interno", "Unidad interna")
        Colcantidad_interno = Columna("Colcantidad_interno", "Cantidad interna") : Colporcentaje_rebate = Columna("Colporcentaje_rebate", "Rebate")
        Rejilla(dgvRebateArticulos, Colarticulo_proveedor, ColIRDescripcion, Colunidad_proveedor, Colcantidad_proveedor, Colarticulo_interno,
                Colunidad_interno, Colcantidad_interno, Colporcentaje_rebate)
        ColConfigSucursal = Columna("ColConfigSucursal", "Sucursal", "Id_Sucursal")
        ColConfigCliente = Columna("ColConfigCliente", "Cliente", "Id_cliente")
        ColconfigNombreCliente = Columna("ColconfigNombreCliente", "Nombre", "Nombre")
        Rejilla(dgvConfiguracionRebate, ColConfigSucursal, ColConfigCliente, ColconfigNombreCliente)
        Apila(SplitContainer1.Panel1, DockStyle.Top, dgvRebateArticulos, Label5)
        Apila(SplitContainer1.Panel2, DockStyle.Top, dgvConfiguracionRebate, Label1)
        SplitContainer1.Orientation = Orientation.Horizontal : SplitContainer1.Dock = DockStyle.Fill : SplitContainer1.FixedPanel = FixedPanel.Panel1
        ColAutUsuario = Columna("ColAutUsuario", "Usuario") : ColAutNombre = Columna("ColAutNombre", "Autoriza")
        ColAutFechaSolcitud = Columna("ColAutFechaSolcitud", "Fecha")
        ColAutFAprobacion = Columna("ColAutFAprobacion", "Estatus")
        Rejilla(dgvAutorizaciones, ColAutUsuario, ColAutNombre, ColAutFechaSolcitud, ColAutFAprobacion)
        BtnAutorizar.Dock = DockStyle.Left : Label6.Dock = DockStyle.Left
        Apila(Panel13, DockStyle.Left, Nothing, Label6, BtnAutorizar) : Panel13.Dock = DockStyle.Top : Panel13.Height = 30
        Apila(pnlAutorizacion, DockStyle.Top, dgvAutorizaciones, Panel13) : pnlAutorizacion.Dock = DockStyle.Bottom : pnlAutorizacion.Height = 130
        Pagina(TabConfiguracion, "Contrato", SplitContainer1, pnlAutorizacion, PanelEtiquetas)

        ' Detail: totals, summary by article and claimed lines
        Label21.Text = "Rebate" : Label17.Text = "Importe" : Label11.Text = "IVA" : Label23.Text = "Total"
        Etiqueta(PanelTotNum, Panel32, Label21, lblTotRebate)
        Etiqueta(PanelTotImporte, Panel29, Label17, lblTotImporteRebate)
        Etiqueta(PanelTotIVA, Panel26, Label11, lblTotIvaRebate)
        Etiqueta(PanelTotRbt, Panel34, Label23, lblTotTotalRebate)
        Apila(PanelTotales, DockStyle.Left, Nothing, PanelTotNum, Panel33, PanelTotImporte, Panel30, PanelTotIVA, Panel27, PanelTotRbt, Panel17)
        PanelTotales.Dock = DockStyle.Top : PanelTotales.Height = 50
        Label7.Text = "Periodo"
        Fila(Panel1, 0, 5, Label7, CboPeriodoD, Button1) : Panel1.Size = New Size(330, 35)
        Fila(PanelBotonera, 5, 5, btnExportarExcel, btnFinalizarRebate, Panel1)
        PanelBotonera.Dock = DockStyle.Top : PanelBotonera.Height = 40
        lblResumenRebate.Text = "Resumen por artículo" : Label14.Text = "Detalle"
        ColRRArticulo = Columna("ColRRArticulo", "Artículo", "articulo")
        ColRRDescripcion = Columna("ColRRDescripcion", "Descripción", "descripcion") : ColRRDescto = Columna("ColRRDescto", "Rebate", "dscto")
        ColRRCantidad = Columna("ColRRCantidad", "Reclamado", "reclamo") : ColRRImporte = Columna("ColRRImporte", "Importe", "importe")
        ColRRIVA = Columna("ColRRIva", "IVA", "iva")
        ColRRTotal = Columna("ColRRTotal", "Total", "total")
        Rejilla(dgvResumenRebate, ColRRArticulo, ColRRDescripcion, ColRRDescto, ColRRCantidad, ColRRImporte, ColRRIVA, ColRRTotal)
        Cold_Sucursal = Columna("Cold_Sucursal", "Sucursal", "id_sucursal") : Cold_Cliente = Columna("Cold_Cliente", "Cliente", "cliente")
        Cold_Factura = Columna("Cold_Factura", "Factura", "factura")
        Cold_Folio = Columna("Cold_Folio", "Folio", "folio") : Cold_Fecha = Columna("Cold_Fecha", "Fecha", "fecha")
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
        Apila(PanelEtiquetaResumen, DockStyle.Fill, lblResumenRebate) : PanelEtiquetaResumen.Dock = DockStyle.Top : PanelEtiquetaResumen.Height = 25
        Apila(PanelResumen, DockStyle.Fill, dgvResumenRebate) : PanelResumen.Dock = DockStyle.Fill
        Apila(PanelTotalAgrupado, DockStyle.Top, PanelResumen, PanelEtiquetaResumen) : PanelTotalAgrupado.Dock = DockStyle.Top : PanelTotalAgrupado.Height = 200
        Apila(Panel3, DockStyle.Fill, Label14) : Panel3.Dock = DockStyle.Top : Panel3.Height = 25
        Apila(PanelDetalle, DockStyle.Fill, dgvDetalleRebates) : PanelDetalle.Dock = DockStyle.Fill
        Apila(PaneTotallDetalle, DockStyle.Top, PanelDetalle, Panel23, Panel3) : Panel23.Height = 5 : PaneTotallDetalle.Dock = DockStyle.Fill
        Pagina(TabCalculo, "Detalle", PaneTotallDetalle, PanelTotalAgrupado, PanelBotonera, PanelTotales)

        ' Signed invoices
        Label20.Text = "Periodo" : Label3.Text = "Sucursal"
        Fila(Panel44, 5, 8, Label20, cmbperiodofactura, Label3, cmbSucursales, chkSinImagen, btnConsltarFacturas, btnPdf, BtnXML)
        Panel44.Dock = DockStyle.Top : Panel44.Height = 40
        ColFactura = Columna("ColFactura", "Factura") : ColFolio = Columna("ColFolio", "Folio") : ColFecha = Columna("ColFecha", "Fecha")
        ColSucursal = Columna("ColSucursal", "Sucursal") : ColIDCliente = Columna("ColIDCliente", "Cliente")
        ColCliente = Columna("ColCliente", "Nombre")
        ColImg = Columna("ColImg", "Imagen") : ColVerIMG = ColumnaBoton("ColVerIMG", "Ver") : ColSubirImg = ColumnaBoton("ColSubirImg", "Subir")
        ColPeriodoF = Columna("ColPeriodoF", "Periodo")
        Rejilla(dgvFacturasFirmadas, ColFactura, ColFolio, ColFecha, ColSucursal, ColIDCliente, ColCliente, ColImg, ColVerIMG, ColSubirImg, ColPeriodoF)
        ColImg.Visible = False : ColSubirImg.Visible = False
        Apila(Panel45, DockStyle.Fill, dgvFacturasFirmadas, imgFactura) : Panel45.Dock = DockStyle.Fill
        Pagina(TabFacturasFirmadas, "Facturas", Panel45, Panel44)

        SSTAB.Dock = DockStyle.Fill
        SSTAB.TabPages.Add(TabGeneral)
        Controls.Add(SSTAB)
        Controls.Add(FrameAcciones)
        Text = "Rebates"
        ClientSize = New Size(1100, 760)
        ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Width is the larger of 95 and the measured text plus 20, so "Exportar a Excel" grows past 95
    ''' while short captions such as "PDF" stay at 95; height is always 28.
    ''' </summary>
    Private Function Boton(Texto As String) As Button
        Return New Button With {.Text = Texto, .Size = New Size(Math.Max(95, TextRenderer.MeasureText(Texto, Font).Width + 20), 28)}
    End Function

    ' Lays controls out left to right from x, at height y.
    Private Sub Fila(Padre As Control, x As Integer, y As Integer, ParamArray Hijos() As Control)
        For Each c In Hijos
            ' Labels shrink or grow to their measured text plus 6, so the next control sits right
            ' after them; other controls keep their width.
            If TypeOf c Is Label Then c.Width = TextRenderer.MeasureText(c.Text, c.Font).Width + 6
            c.Location = New Point(x, y)
            Padre.Controls.Add(c)
            ' Next x is this control's right edge plus a 6-pixel gap: x=10 and width 95 give 111.
            x += c.Width + 6
        Next
    End Sub

    ' Fills the container with Relleno and docks the others to one side, in order from that side
    ' (the control added last is docked first).
    Private Sub Apila(Padre As Control, Lado As DockStyle, Relleno As Control, ParamArray Hijos() As Control)
        ' Relleno is added before the docked children so they take their edges first and it gets
        ' the space left over.
        If Relleno IsNot Nothing Then
            Relleno.Dock = DockStyle.Fill
            Padre.Controls.Add(Relleno)
        End If
        For Each c In Hijos.Reverse()
            ' Controls already docked keep their side, as BtnAutorizar and Label6 do.
            If c.Dock = DockStyle.None Then c.Dock = Lado
            If TypeOf c Is Label AndAlso c.Dock = DockStyle.Top Then c.Height = 22
            ' Empty panels docked left act as 5-pixel spacers between caption panels.
            If TypeOf c Is Panel AndAlso c.Dock = DockStyle.Left AndAlso c.Controls.Count = 0 Then c.Width = 5
            Padre.Controls.Add(c)
        Next
    End Sub

    ' A caption panel with a title above its value.
    Private Sub Etiqueta(Marco As Panel, Titulo As Control, Texto As Label, Valor As Label)
        ' When Titulo is a plain label, as with lblVigenciaInicio, it becomes the top line, Texto
        ' fills below, and Valor is not used.
        If TypeOf Titulo Is Panel Then
            Texto.Dock = DockStyle.Fill : Titulo.Controls.Add(Texto) : Titulo.Dock = DockStyle.Top : Titulo.Height = 20
            Valor.Dock = DockStyle.Fill
            Marco.Controls.Add(Valor)
        Else
            Texto.Dock = DockStyle.Fill
            Marco.Controls.Add(Texto)
            Titulo.Dock = DockStyle.Top : Titulo.Height = 20
        End If
        Marco.Controls.Add(Titulo)
        Marco.Width = 250
    End Sub

    Private Sub Pagina(Tab As TabPage, Titulo As String, ParamArray Hijos() As Control)
        Tab.Text = Titulo
        Tab.Size = New Size(1092, 700)
        ' Children dock in reverse order of addition, so the Fill control is passed first.
        Tab.Controls.AddRange(Hijos)
    End Sub

    Private Function Columna(Nombre As String, Titulo As String, Optional Campo As String = "") As DataGridViewTextBoxColumn
        ' An empty Campo leaves the column unbound, filled by Rows.Add.
        Return New DataGridViewTextBoxColumn With {.Name = Nombre, .HeaderText = Titulo, .DataPropertyName = Campo}
    End Function

    Private Function ColumnaBoton(Nombre As String, Titulo As String) As DataGridViewButtonColumn
        Return New DataGridViewButtonColumn With {.Name = Nombre, .HeaderText = Titulo}
    End Function

    Private Sub Rejilla(Grid As DataGridView, ParamArray Columnas() As DataGridViewColumn)
        Grid.Dock = DockStyle.Fill
        Grid.AllowUserToAddRows = False : Grid.AllowUserToDeleteRows = False : Grid.ReadOnly = True
        ' Bound tables then show only these columns, matched by DataPropertyName.
        Grid.AutoGenerateColumns = False
        Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Grid.Columns.AddRange(Columnas)
    End Sub
End Class
