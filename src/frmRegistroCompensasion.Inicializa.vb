''' <summary>
''' The layout of frmRegistroCompensasion (its designer files only declare the controls): the query
''' tab (filters and the compensations grid), the capture tab (header with customer, supplier and
''' purchase orders; voucher and applications grids) and the action buttons below.
''' </summary>
Partial Public Class frmRegistroCompensasion

    Private Sub InitializeComponent()
        Me.SSTab = New TabControl
        Me.TabConsulta = New TabPage
        Me.TabCaptura = New TabPage
        Me.FrameConsultas = New GroupBox
        Me.FrameEncabezados = New GroupBox
        Me.FrameVenta = New GroupBox
        Me.FrameArticulos = New GroupBox
        Me.FrameAcciones = New GroupBox
        Me.Grid = New DataGridView
        Me.GridPoliza = New DataGridView
        Me.GridAplicaciones = New DataGridView
        Me.Barra = New ProgressBar
        Me.LstListaOC = New ListBox
        Me.chkConIVA = New CheckBox
        Me.Reporte = New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Me.SuspendLayout()

        Me.SSTab.Location = New Point(0, 0)
        Me.SSTab.Size = New Size(1184, 590)
        Me.SSTab.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        Me.TabConsulta.Text = "Consulta"
        Me.TabCaptura.Text = "Captura"
        Me.SSTab.TabPages.AddRange(New TabPage() {Me.TabConsulta, Me.TabCaptura})

        'Consulta: filtros
        Me.FrameConsultas.Dock = DockStyle.Top
        Me.FrameConsultas.Height = 110
        Me.TabConsulta.Controls.Add(Me.FrameConsultas)
        Dim f As Control = Me.FrameConsultas
        Me.Label24 = Etiqueta(f, "Moneda", 10, 20)
        Me.cboMonedaConsulta = Combo(f, 80, 17, 110)
        Me.cboMonedaConsulta.Items.AddRange(New Object() {"TODAS", "PESOS", "DOLARES"})
        Me.Label6 = Etiqueta(f, "Estatus", 200, 20)
        Me.CboEstatusConsulta = Combo(f, 260, 17, 120)
        Me.CboEstatusConsulta.Items.AddRange(New Object() {"TODOS", "CAPTURA", "ACTUALIZAD", "CANCELADO"})
        Me.Label14 = Etiqueta(f, "Del", 390, 20)
        Me.DpFechaIni = Fecha(f, 420, 17)
        Me.Label4 = Etiqueta(f, "Al", 550, 20)
        Me.DpFechaFin = Fecha(f, 580, 17)
        Me.Label8 = Etiqueta(f, "Cliente", 10, 50)
        Me.TxtClienteConsulta = Caja(f, 80, 47, 80)
        Me.BtnBuscaClienteConsulta = Boton(f, "...", 165, 46, 30)
        Me.TxtNombreClienteConsulta = Caja(f, 200, 47, 300)
        Me.TxtNombreClienteConsulta.ReadOnly = True
        Me.Label25 = Etiqueta(f, "Cuenta", 10, 80)
        Me.CboCuentasConsultas = Combo(f, 80, 77, 300)
        Me.Label3 = Etiqueta(f, "Sucursal", 390, 80)
        Me.CboSucursalesConsultas = Combo(f, 450, 77, 120)
        Me.cmdRefrescar = Boton(f, "Refrescar", 720, 15, 100)
        Me.CmdReporte = Boton(f, "Reporte", 720, 45, 100)
        Me.BtnExporta_a_Excel = Boton(f, "Excel", 720, 75, 100)
        Me.Barra.Location = New Point(840, 80)
        Me.Barra.Size = New Size(300, 18)
        f.Controls.Add(Me.Barra)

        'Consulta: grid de compensaciones
        Me.Grid.Location = New Point(0, 112)
        Me.Grid.Size = New Size(1176, 450)
        Me.Grid.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        Me.Grid.AllowUserToAddRows = False
        Me.Grid.AllowUserToDeleteRows = False
        Me.Grid.ReadOnly = True
        Me.ColAccion = New DataGridViewButtonColumn
        Me.ColAutorizado = New DataGridViewButtonColumn
        Me.ColId_Cuenta = New DataGridViewTextBoxColumn
        Me.ColCuenta = New DataGridViewTextBoxColumn
        Me.ColDescripcion = New DataGridViewTextBoxColumn
        Me.ColMovimiento = New DataGridViewTextBoxColumn
        Me.ColId_Sucursal = New DataGridViewTextBoxColumn
        Me.ColEstatus = New DataGridViewTextBoxColumn
        Me.ColFecha = New DataGridViewTextBoxColumn
        Me.ColId_Cliente = New DataGridViewTextBoxColumn
        Me.ColNombreCliente = New DataGridViewTextBoxColumn
        Me.ColTipo = New DataGridViewTextBoxColumn
        Me.ColMoneda = New DataGridViewTextBoxColumn
        Me.ColTC = New DataGridViewTextBoxColumn
        Me.ColTotal = New DataGridViewTextBoxColumn
        Me.ColConcepto = New DataGridViewTextBoxColumn
        Me.ColPoliza = New DataGridViewButtonColumn
        Me.ColCPoliza = New DataGridViewButtonColumn
        Me.ColFum = New DataGridViewTextBoxColumn
        Me.ColId_Usuario = New DataGridViewTextBoxColumn
        'Colestatus: FormateaGrid looks the column up with that spelling
        Columnas(Me.Grid, New DataGridViewColumn() {Me.ColAccion, Me.ColAutorizado, Me.ColId_Cuenta, Me.ColCuenta, Me.ColDescripcion, Me.ColMovimiento, Me.ColId_Sucursal, Me.ColEstatus, Me.ColFecha, Me.ColId_Cliente, Me.ColNombreCliente, Me.ColTipo, Me.ColMoneda, Me.ColTC, Me.ColTotal, Me.ColConcepto, Me.ColPoliza, Me.ColCPoliza, Me.ColFum, Me.ColId_Usuario},
                 {"ColAccion", "ColAutorizado", "ColId_Cuenta", "ColCuenta", "ColDescripcion", "ColMovimiento", "ColId_Sucursal", "Colestatus", "ColFecha", "ColId_Cliente", "ColNombreCliente", "ColTipo", "ColMoneda", "ColTC", "ColTotal", "ColConcepto", "ColPoliza", "ColCPoliza", "ColFum", "ColId_Usuario"},
                 {"Accion", "Autorizado", "Id Cuenta", "Cuenta", "Banco", "Movimiento", "Sucursal", "Estatus", "Fecha", "Cliente", "Nombre Cliente", "Tipo", "Moneda", "T.C.", "Total", "Concepto", "Poliza", "Poliza Canc.", "Fum", "Usuario"})
        Me.TabConsulta.Controls.Add(Me.Grid)

        'Captura: encabezado
        Me.FrameEncabezados.Dock = DockStyle.Top
        Me.FrameEncabezados.Height = 290
        Me.FrameEncabezados.Enabled = False
        Me.FrameVenta.Dock = DockStyle.Fill
        Me.FrameEncabezados.Controls.Add(Me.FrameVenta)
        f = Me.FrameVenta
        Me.Label9 = Etiqueta(f, "Fecha", 10, 20)
        Me.DpFecha = Fecha(f, 100, 17)
        Me.Label23 = Etiqueta(f, "Movimiento", 240, 20)
        Me.txtMovimiento = Caja(f, 320, 17, 110)
        Me.txtMovimiento.ReadOnly = True
        Me.Label1 = Etiqueta(f, "Estatus", 440, 20)
        Me.txtEstatus = Caja(f, 500, 17, 100)
        Me.txtEstatus.ReadOnly = True
        Me.Label36 = Etiqueta(f, "Sucursal", 620, 20)
        Me.cboSucursal = Combo(f, 700, 17, 120)
        Me.Label19 = Etiqueta(f, "Cliente", 10, 50)
        Me.TxtCliente = Caja(f, 100, 47, 80)
        Me.BtnBuscarCliente = Boton(f, "...", 185, 46, 30)
        Me.TxtNombreCliente = Caja(f, 220, 47, 300)
        Me.TxtNombreCliente.ReadOnly = True
        Me.Label20 = Etiqueta(f, "RFC", 530, 50)
        Me.TxtRfcCliente = Caja(f, 570, 47, 130)
        Me.TxtRfcCliente.ReadOnly = True
        Me.Label21 = Etiqueta(f, "Estatus", 710, 50)
        Me.txtEstatusCliente = Caja(f, 770, 47, 100)
        Me.txtEstatusCliente.ReadOnly = True
        Me.Label11 = Etiqueta(f, "Proveedor", 10, 80)
        Me.TxtProovedor = Caja(f, 100, 77, 80)
        Me.BtnBuscarProveedor = Boton(f, "...", 185, 76, 30)
        Me.TxtNombreProveedor = Caja(f, 220, 77, 300)
        Me.TxtNombreProveedor.ReadOnly = True
        Me.txtCtaPro1 = Caja(f, 530, 77, 130)
        Me.txtCtaPro1.ReadOnly = True
        Me.txtCtaPro2 = Caja(f, 670, 77, 130)
        Me.txtCtaPro2.ReadOnly = True
        Me.Label13 = Etiqueta(f, "Ordenes de compra", 10, 110)
        Me.LstListaOC.Location = New Point(100, 107)
        Me.LstListaOC.Size = New Size(420, 60)
        f.Controls.Add(Me.LstListaOC)
        Me.cmdAgregaaOC = Boton(f, "Agregar OC", 530, 106, 100)
        Me.cmdQuitarOC = Boton(f, "Quitar OC", 530, 136, 100)
        Me.Label27 = Etiqueta(f, "Cuenta", 10, 180)
        Me.CboCuentas = Combo(f, 100, 177, 300)
        Me.Label29 = Etiqueta(f, "Banco", 410, 180)
        Me.CboBancos = Combo(f, 460, 177, 160)
        Me.Label30 = Etiqueta(f, "Metodo Pago", 630, 180)
        Me.cboMetodoPago = Combo(f, 720, 177, 160)
        Me.Label32 = Etiqueta(f, "Referencia", 890, 180)
        Me.txtReferencia = Caja(f, 960, 177, 150)
        Me.Label26 = Etiqueta(f, "Moneda", 10, 210)
        Me.CboMoneda = Combo(f, 100, 207, 100)
        Me.CboMoneda.Items.AddRange(New Object() {"PESOS", "DOLARES"})
        Me.Label2 = Etiqueta(f, "T.C.", 210, 210)
        Me.txtTipoCambio = Caja(f, 250, 207, 70)
        Me.Label5 = Etiqueta(f, "Total Pesos", 330, 210)
        Me.TxtTotalDepositoPesos = Caja(f, 410, 207, 110)
        Me.Label7 = Etiqueta(f, "Total Dolares", 530, 210)
        Me.TxtTotalDepositoDolares = Caja(f, 620, 207, 110)
        Me.Label10 = Etiqueta(f, "Aplicado", 740, 210)
        Me.TxtImporteAplicado = Caja(f, 800, 207, 100)
        Me.TxtImporteAplicado.ReadOnly = True
        Me.Label12 = Etiqueta(f, "Por Aplicar", 910, 210)
        Me.TxtImporteXaplicar = Caja(f, 990, 207, 100)
        Me.TxtImporteXaplicar.ReadOnly = True
        Me.Label39 = Etiqueta(f, "Concepto", 10, 240)
        Me.TxtConcepto = Caja(f, 100, 237, 420)
        Me.Label33 = Etiqueta(f, "Asistente", 530, 240)
        Me.CboAsistenteContable = Combo(f, 600, 237, 200)
        Me.txtNoCtaPago = Caja(f, 810, 237, 150)
        Me.chkConIVA.Text = "Con IVA"
        Me.chkConIVA.Location = New Point(970, 237)
        f.Controls.Add(Me.chkConIVA)

        'Captura: poliza y aplicaciones
        Me.FrameArticulos.Location = New Point(0, 290)
        Me.FrameArticulos.Size = New Size(1176, 270)
        Me.FrameArticulos.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        Me.lblPoliza = Etiqueta(Me.FrameArticulos, "", 10, 15)
        Me.btnAplicar = Boton(Me.FrameArticulos, "Aplicar", 960, 10, 100)
        Me.btnDesaplicar = Boton(Me.FrameArticulos, "Desaplicar", 1065, 10, 100)
        Me.btnAplicar.Visible = False
        Me.btnDesaplicar.Visible = False
        Me.GridPoliza.Location = New Point(5, 40)
        Me.GridPoliza.Size = New Size(1165, 135)
        Me.GridPoliza.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.GridPoliza.AllowUserToAddRows = False
        Me.GridPoliza.ReadOnly = True
        Me.colRenglon = New DataGridViewTextBoxColumn
        Me.colCuentaPoliza = New DataGridViewTextBoxColumn
        Me.colNombreCta = New DataGridViewTextBoxColumn
        Me.colDebe = New DataGridViewTextBoxColumn
        Me.colHaber = New DataGridViewTextBoxColumn
        Me.colReferencia = New DataGridViewTextBoxColumn
        Me.ColConceptoPoliza = New DataGridViewTextBoxColumn
        Columnas(Me.GridPoliza, New DataGridViewColumn() {Me.colRenglon, Me.colCuentaPoliza, Me.colNombreCta, Me.colDebe, Me.colHaber, Me.colReferencia, Me.ColConceptoPoliza},
                 {"ColRenglon", "colCuentaPoliza", "colNombreCta", "ColDebe", "ColHaber", "colReferencia", "ColConceptoPoliza"},
                 {"Renglon", "Cuenta", "Nombre Cuenta", "Debe", "Haber", "Referencia", "Concepto"})
        'Rellena_Asistente's table binds to these columns
        Dim Campos() As String = {"renglon", "id_cuentactb", "nomcuenta", "debe", "haber", "referencia", "concepto"}
        For i As Integer = 0 To Campos.Length - 1
            Me.GridPoliza.Columns(i).DataPropertyName = Campos(i)
        Next
        Me.FrameArticulos.Controls.Add(Me.GridPoliza)
        Me.GridAplicaciones.Location = New Point(5, 180)
        Me.GridAplicaciones.Size = New Size(1165, 85)
        Me.GridAplicaciones.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        Me.GridAplicaciones.AllowUserToAddRows = False
        Me.GridAplicaciones.ReadOnly = True
        Me.ColMovimientoApl = New DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn2 = New DataGridViewTextBoxColumn
        Me.ColFechaVence = New DataGridViewTextBoxColumn
        Me.ColFechaPago = New DataGridViewTextBoxColumn
        Me.ColDiasVencidos = New DataGridViewTextBoxColumn
        Me.Documento = New DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn3 = New DataGridViewTextBoxColumn
        Me.ColCve_Aplico = New DataGridViewTextBoxColumn
        Me.colNumero = New DataGridViewTextBoxColumn
        Me.Estatus = New DataGridViewTextBoxColumn
        Me.Cargo = New DataGridViewTextBoxColumn
        Me.Abono = New DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn16 = New DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn15 = New DataGridViewTextBoxColumn
        Columnas(Me.GridAplicaciones, New DataGridViewColumn() {Me.ColMovimientoApl, Me.DataGridViewTextBoxColumn2, Me.ColFechaVence, Me.ColFechaPago, Me.ColDiasVencidos, Me.Documento, Me.DataGridViewTextBoxColumn3, Me.ColCve_Aplico, Me.colNumero, Me.Estatus, Me.Cargo, Me.Abono, Me.DataGridViewTextBoxColumn16, Me.DataGridViewTextBoxColumn15},
                 {"ColMovimientoApl", "ColFechaDocumento", "ColFechaVence", "ColFechaPago", "ColDiasVencidos", "Documento", "ColFechaAplicacion", "ColCve_Aplico", "ColNumero", "Estatus", "Cargo", "Abono", "ColUsuario", "ColFumApl"},
                 {"Aplicacion", "Fecha Docto.", "Vence", "Pago", "Dias Venc.", "Documento", "Fecha Aplicacion", "Movimiento", "Numero", "Estatus", "Cargo", "Abono", "Usuario", "Fum"})
        Me.FrameArticulos.Controls.Add(Me.GridAplicaciones)
        Me.TabCaptura.Controls.Add(Me.FrameArticulos)
        Me.TabCaptura.Controls.Add(Me.FrameEncabezados)

        'Acciones
        Me.FrameAcciones.Location = New Point(0, 592)
        Me.FrameAcciones.Size = New Size(1184, 60)
        Me.FrameAcciones.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        f = Me.FrameAcciones
        Me.cmdNuevo = Boton(f, "Nuevo", 10, 20, 100)
        Me.cmdModificar = Boton(f, "Modificar", 115, 20, 100)
        Me.cmdConsultar = Boton(f, "Consultar", 220, 20, 100)
        Me.cmdEliminar = Boton(f, "Cancelar Mov.", 325, 20, 100)
        Me.CmdAceptar = Boton(f, "Aceptar", 760, 20, 100)
        Me.CmdCancela = Boton(f, "Cancelar", 865, 20, 100)
        Me.CmdSalir = Boton(f, "Salir", 970, 20, 100)
        Me.CmdAceptar.Enabled = False
        Me.CmdCancela.Enabled = False

        Me.ClientSize = New Size(1184, 655)
        Me.Controls.Add(Me.SSTab)
        Me.Controls.Add(Me.FrameAcciones)
        Me.Name = "frmRegistroCompensasion"
        Me.Text = "Registro de Compensaciones"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Creates an autosized label at (x, y), adds it to Padre and returns it so the caller can keep
    ''' it in a form field.
    ''' </summary>
    Private Shared Function Etiqueta(ByVal Padre As Control, ByVal Texto As String, ByVal x As Integer, ByVal y As Integer) As Label
        Dim l As New Label With {.Text = Texto, .AutoSize = True, .Location = New Point(x, y)}
        Padre.Controls.Add(l)
        Return l
    End Function

    ''' <summary>
    ''' Only position and width are set, so the box keeps the default height.
    ''' </summary>
    Private Shared Function Caja(ByVal Padre As Control, ByVal x As Integer, ByVal y As Integer, ByVal Ancho As Integer) As TextBox
        Dim t As New TextBox With {.Location = New Point(x, y), .Width = Ancho}
        Padre.Controls.Add(t)
        Return t
    End Function

    Private Shared Function Combo(ByVal Padre As Control, ByVal x As Integer, ByVal y As Integer, ByVal Ancho As Integer) As ComboBox
        Dim c As New ComboBox With {.Location = New Point(x, y), .Width = Ancho}
        Padre.Controls.Add(c)
        Return c
    End Function

    ''' <summary>
    ''' Every date picker gets the same width of 120 and short date format.
    ''' </summary>
    Private Shared Function Fecha(ByVal Padre As Control, ByVal x As Integer, ByVal y As Integer) As DateTimePicker
        Dim d As New DateTimePicker With {.Location = New Point(x, y), .Width = 120, .Format = DateTimePickerFormat.Short}
        Padre.Controls.Add(d)
        Return d
    End Function

    Private Shared Function Boton(ByVal Padre As Control, ByVal Texto As String, ByVal x As Integer, ByVal y As Integer, ByVal Ancho As Integer) As Button
        Dim b As New Button With {.Text = Texto, .Location = New Point(x, y), .Width = Ancho}
        Padre.Controls.Add(b)
        Return b
    End Function

    ''' <summary>
    ''' Names and titles are paired by index, so Nombres and Titulos need at least as many entries
    ''' as Cols. Name is the key used by lookups such as Cells("ColMovimiento").
    ''' </summary>
    Private Shared Sub Columnas(ByVal g As DataGridView, ByVal Cols() As DataGridViewColumn, ByVal Nombres() As String, ByVal Titulos() As String)
        For i As Integer = 0 To Cols.Length - 1
            Cols(i).Name = Nombres(i)
            Cols(i).HeaderText = Titulos(i)
        Next
        ' Columns are appended in array order, so the DataPropertyName loop can address GridPoliza
        ' columns by position.
        g.Columns.AddRange(Cols)
    End Sub
End Class
