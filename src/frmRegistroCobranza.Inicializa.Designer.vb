Partial Class frmRegistroCobranza
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates every control the form's files declare: the consult and capture tabs of SSTab,
    ''' the three grids (columns in the order of their Rows.Add calls) and the action buttons.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Reporte = New CrystalDecisions.CrystalReports.Engine.ReportDocument()
        Me.SaveFileDialog1 = New SaveFileDialog()
        Me.FrameAcciones = New GroupBox()
        Me.cmdNuevo = New Button() : Me.cmdModificar = New Button() : Me.cmdConsultar = New Button()
        Me.cmdEliminar = New Button() : Me.CmdAceptar = New Button() : Me.CmdCancela = New Button()
        Me.CmdReporte = New Button() : Me.btnTimbrar = New Button() : Me.btnCancelaTimbre = New Button()
        Me.BtnPDF = New Button() : Me.BtnXML = New Button() : Me.cmdEnviarEmailContactos = New Button()
        Me.CmdSalir = New Button()
        Me.SSTab = New TabControl() : Me.TabConsulta = New TabPage() : Me.TabCaptura = New TabPage()

        ' Consult tab: filters and the payment list
        Me.FrameConsultas = New GroupBox()
        Me.Label24 = New Label() : Me.cboMonedaConsulta = New ComboBox()
        Me.Label8 = New Label() : Me.TxtClienteConsulta = New TextBox() : Me.BtnBuscaClienteConsulta = New Button()
        Me.TxtNombreClienteConsulta = New TextBox()
        Me.Label6 = New Label() : Me.CboEstatusConsulta = New ComboBox()
        Me.Label3 = New Label() : Me.CboSucursalesConsultas = New ComboBox()
        Me.chkPorCuentaBancaria = New CheckBox() : Me.CboCuentasConsultas = New ComboBox()
        Me.Label29 = New Label() : Me.DpFechaIni = New DateTimePicker()
        Me.Label75 = New Label() : Me.DpFechaFin = New DateTimePicker()
        Me.chkFactPendTimbrar = New CheckBox() : Me.chk_Fact_SinAcuse = New CheckBox()
        Me.Barra = New ProgressBar() : Me.cmdRefrescar = New Button() : Me.BtnExporta_a_Excel = New Button()
        Me.Grid = New DataGridView()
        Me.ColAccion = New DataGridViewButtonColumn() : Me.ColAutorizado = New DataGridViewButtonColumn()
        Me.ColId_Cuenta = New DataGridViewTextBoxColumn() : Me.ColCuenta = New DataGridViewTextBoxColumn()
        Me.ColDescripcion = New DataGridViewTextBoxColumn() : Me.ColMovimiento = New DataGridViewTextBoxColumn()
        Me.ColId_Sucursal = New DataGridViewTextBoxColumn() : Me.ColEstatus = New DataGridViewTextBoxColumn()
        Me.ColUUID = New DataGridViewTextBoxColumn() : Me.ColAcuseCANC = New DataGridViewTextBoxColumn()
        Me.ColFecha = New DataGridViewTextBoxColumn() : Me.ColFechaContable = New DataGridViewTextBoxColumn()
        Me.ColId_Cliente = New DataGridViewTextBoxColumn() : Me.ColNombreCliente = New DataGridViewTextBoxColumn()
        Me.ColTipo = New DataGridViewTextBoxColumn() : Me.ColMoneda = New DataGridViewTextBoxColumn()
        Me.ColTC = New DataGridViewTextBoxColumn() : Me.ColTotal = New DataGridViewTextBoxColumn()
        Me.ColConcepto = New DataGridViewTextBoxColumn() : Me.ColPoliza = New DataGridViewButtonColumn()
        Me.ColCPoliza = New DataGridViewButtonColumn() : Me.ColFum = New DataGridViewTextBoxColumn()
        Me.ColId_Usuario = New DataGridViewTextBoxColumn() : Me.ColRFC = New DataGridViewTextBoxColumn()
        Me.ColcMotivoCANC = New DataGridViewTextBoxColumn() : Me.ColUUID_RelCANC = New DataGridViewTextBoxColumn()

        ' Capture tab: the payment's header, its CFDI data and related CFDIs
        Me.FrameEncabezados = New GroupBox() : Me.FrameVenta = New GroupBox()
        Me.Label9 = New Label() : Me.DpFecha = New DateTimePicker()
        Me.Label30 = New Label() : Me.dpFContable = New DateTimePicker()
        Me.Label23 = New Label() : Me.txtMovimiento = New TextBox()
        Me.Label28 = New Label() : Me.txtEstatus = New TextBox()
        Me.Label19 = New Label() : Me.cboSucursal = New ComboBox()
        Me.Label20 = New Label() : Me.TxtCliente = New TextBox() : Me.BtnBuscarCliente = New Button()
        Me.TxtNombreCliente = New TextBox()
        Me.Label21 = New Label() : Me.TxtRfcCliente = New TextBox()
        Me.Label36 = New Label() : Me.txtEstatusCliente = New TextBox()
        Me.Label33 = New Label() : Me.TxtConcepto = New TextBox()
        Me.Label26 = New Label() : Me.CboBancos = New ComboBox()
        Me.Label27 = New Label() : Me.txtRfcBanco = New TextBox()
        Me.Label5 = New Label() : Me.txtNoCtaPago = New TextBox()
        Me.Label25 = New Label() : Me.CboCuentas = New ComboBox()
        Me.Label22 = New Label() : Me.txtOperacion = New TextBox()
        Me.Label13 = New Label() : Me.CboMoneda = New ComboBox()
        Me.Label16 = New Label() : Me.txtTipoCambio = New TextBox() : Me.chkPagoDls = New CheckBox()
        Me.Label17 = New Label() : Me.TxtTotalDepositoPesos = New TextBox()
        Me.Label18 = New Label() : Me.TxtTotalDepositoDolares = New TextBox()
        Me.Label10 = New Label() : Me.TxtImporteAplicado = New TextBox()
        Me.Label12 = New Label() : Me.TxtImporteXaplicar = New TextBox()
        Me.tabE = New TabControl() : Me.Tab1 = New TabPage() : Me.Tab2 = New TabPage()
        Me.Label37 = New Label() : Me.cboUsoCfdi = New ComboBox()
        Me.Label2 = New Label() : Me.CboFormaPago = New ComboBox()
        Me.Label15 = New Label() : Me.txtCveProdServ = New TextBox()
        Me.Label42 = New Label() : Me.CboUnidadVta = New ComboBox()
        Me.Label73 = New Label() : Me.txtDescripcionServicio = New TextBox()
        Me.Label76 = New Label() : Me.cboTipoRelacionCFDI = New ComboBox()
        Me.Label7 = New Label() : Me.listCfdiRelacionados = New ListBox()
        Me.btnAdd = New Button() : Me.btnDel = New Button()

        ' Capture tab: the voucher lines and the applications
        Me.FrameArticulos = New GroupBox()
        Me.Label14 = New Label() : Me.lblPoliza = New Label()
        Me.btnAplicar = New Button() : Me.btnDesaplicar = New Button()
        Me.Label11 = New Label() : Me.GridPoliza = New DataGridView()
        Me.colRenglon = New DataGridViewTextBoxColumn() : Me.colCuentaPoliza = New DataGridViewTextBoxColumn()
        Me.colNombreCta = New DataGridViewTextBoxColumn() : Me.colDebe = New DataGridViewTextBoxColumn()
        Me.colHaber = New DataGridViewTextBoxColumn() : Me.colReferencia = New DataGridViewTextBoxColumn()
        Me.ColConceptoPoliza = New DataGridViewTextBoxColumn()
        Me.Label4 = New Label() : Me.imgQR = New PictureBox()
        Me.Label48 = New Label() : Me.GridAplicaciones = New DataGridView()
        Me.ColMovimientoApl = New DataGridViewTextBoxColumn() : Me.DataGridViewTextBoxColumn2 = New DataGridViewTextBoxColumn()
        Me.ColParcialidad = New DataGridViewTextBoxColumn() : Me.ColFechaVence = New DataGridViewTextBoxColumn()
        Me.ColFechaPago = New DataGridViewTextBoxColumn() : Me.ColDiasVencidos = New DataGridViewTextBoxColumn()
        Me.Documento = New DataGridViewTextBoxColumn() : Me.DataGridViewTextBoxColumn3 = New DataGridViewTextBoxColumn()
        Me.ColCve_Aplico = New DataGridViewTextBoxColumn() : Me.colNumero = New DataGridViewTextBoxColumn()
        Me.Estatus = New DataGridViewTextBoxColumn() : Me.Cargo = New DataGridViewTextBoxColumn()
        Me.Abono = New DataGridViewTextBoxColumn() : Me.DataGridViewTextBoxColumn16 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn15 = New DataGridViewTextBoxColumn()

        Me.SuspendLayout()

        ' Action bar
        Poner(Me, Me.FrameAcciones, 4, 0, 1170, 60, "")
        Dim Botones() As Button = {cmdNuevo, cmdModificar, cmdConsultar, cmdEliminar, CmdAceptar, CmdCancela, CmdReporte,
                                   btnTimbrar, btnCancelaTimbre, BtnPDF, BtnXML, cmdEnviarEmailContactos, CmdSalir}
        Dim Textos() As String = {"Nuevo", "Modificar", "Consultar", "Eliminar", "Aceptar", "Cancelar", "Póliza",
                                  "Timbrar", "Cancelar timbre", "PDF", "XML", "Enviar correo", "Salir"}
        For i As Integer = 0 To Botones.Length - 1
            Poner(Me.FrameAcciones, Botones(i), 6 + i * 89, 14, 85, 40, Textos(i))
        Next
        Me.CmdAceptar.Enabled = False
        Me.CmdCancela.Enabled = False

        Poner(Me, Me.SSTab, 4, 62, 1170, 652)
        Me.SSTab.Controls.Add(Me.TabConsulta)
        Me.SSTab.Controls.Add(Me.TabCaptura)
        Me.TabConsulta.Text = "Consulta"
        Me.TabCaptura.Text = "Captura"

        ' Filters
        Poner(Me.TabConsulta, Me.FrameConsultas, 4, 4, 1150, 110, "Filtros")
        Poner(Me.FrameConsultas, Me.Label24, 8, 22, 60, 20, "Moneda")
        Poner(Me.FrameConsultas, Me.cboMonedaConsulta, 70, 19, 120, 21)
        Poner(Me.FrameConsultas, Me.Label8, 200, 22, 48, 20, "Cliente")
        Poner(Me.FrameConsultas, Me.TxtClienteConsulta, 250, 19, 80, 21)
        Poner(Me.FrameConsultas, Me.BtnBuscaClienteConsulta, 333, 18, 30, 23, "...")
        Poner(Me.FrameConsultas, Me.TxtNombreClienteConsulta, 366, 19, 254, 21)
        Me.TxtNombreClienteConsulta.ReadOnly = True
        Poner(Me.FrameConsultas, Me.Label6, 630, 22, 58, 20, "Estatus")
        Poner(Me.FrameConsultas, Me.CboEstatusConsulta, 690, 19, 120, 21)
        Me.CboEstatusConsulta.Items.AddRange(New Object() {"CAPTURA", "ACTUALIZAD", "CANCELADO", "TODOS"})
        Poner(Me.FrameConsultas, Me.Label3, 8, 52, 60, 20, "Sucursal")
        Poner(Me.FrameConsultas, Me.CboSucursalesConsultas, 70, 49, 120, 21)
        Poner(Me.FrameConsultas, Me.chkPorCuentaBancaria, 200, 50, 125, 20, "Cuenta bancaria")
        Poner(Me.FrameConsultas, Me.CboCuentasConsultas, 330, 49, 290, 21)
        Poner(Me.FrameConsultas, Me.Label29, 630, 52, 58, 20, "Del")
        Poner(Me.FrameConsultas, Me.DpFechaIni, 690, 49, 120, 21)
        Poner(Me.FrameConsultas, Me.Label75, 820, 52, 25, 20, "Al")
        Poner(Me.FrameConsultas, Me.DpFechaFin, 850, 49, 120, 21)
        Poner(Me.FrameConsultas, Me.chkFactPendTimbrar, 8, 80, 180, 20, "Pendientes de timbrar")
        Poner(Me.FrameConsultas, Me.chk_Fact_SinAcuse, 200, 80, 190, 20, "Sin acuse de cancelación")
        Poner(Me.FrameConsultas, Me.Barra, 400, 82, 570, 16)
        Poner(Me.FrameConsultas, Me.cmdRefrescar, 990, 16, 70, 40, "Refrescar")
        Poner(Me.FrameConsultas, Me.BtnExporta_a_Excel, 1070, 16, 70, 40, "Excel")
        For Each c As ComboBox In {cboMonedaConsulta, CboEstatusConsulta, CboSucursalesConsultas, CboCuentasConsultas}
            c.DropDownStyle = ComboBoxStyle.DropDownList
        Next
        Me.DpFechaIni.Format = DateTimePickerFormat.Short
        Me.DpFechaFin.Format = DateTimePickerFormat.Short

        ' Payment list, columns in the order RellenaGrid adds them
        Poner(Me.TabConsulta, Me.Grid, 4, 118, 1150, 500)
        Columnas(Me.Grid, {ColAccion, ColAutorizado, ColId_Cuenta, ColCuenta, ColDescripcion, ColMovimiento, ColId_Sucursal,
                           ColEstatus, ColUUID, ColAcuseCANC, ColFecha, ColFechaContable, ColId_Cliente, ColNombreCliente,
                           ColTipo, ColMoneda, ColTC, ColTotal, ColConcepto, ColPoliza, ColCPoliza, ColFum, ColId_Usuario,
                           ColRFC, ColcMotivoCANC, ColUUID_RelCANC},
                 {"ColAccion", "ColAutorizado", "ColId_Cuenta", "ColCuenta", "ColDescripcion", "ColMovimiento", "ColId_Sucursal",
                  "ColEstatus", "ColUUID", "ColAcuseCANC", "ColFecha", "ColFechaContable", "ColId_Cliente", "ColNombreCliente",
                  "ColTipo", "ColMoneda", "ColTC", "ColTotal", "ColConcepto", "ColPoliza", "ColCPoliza", "ColFum", "ColId_Usuario",
                  "ColRFC", "ColcMotivoCANC", "ColUUID_RelCANC"},
                 {"Acción", "Autorizado", "Id cuenta", "Cuenta", "Descripción", "Movimiento", "Sucursal",
                  "Estatus", "UUID", "Acuse cancelación", "Fecha", "Fecha contable", "Cliente", "Nombre del cliente",
                  "Tipo", "Moneda", "T.C.", "Total", "Concepto", "Póliza", "Póliza cancelación", "Modificado", "Usuario",
                  "RFC", "Motivo cancelación", "UUID sustituto"})

        ' Payment header
        Poner(Me.TabCaptura, Me.FrameEncabezados, 4, 4, 1150, 258, "")
        Me.FrameEncabezados.Enabled = False
        Poner(Me.FrameEncabezados, Me.FrameVenta, 4, 10, 800, 244, "Depósito")
        Poner(Me.FrameVenta, Me.Label9, 8, 21, 70, 20, "Fecha")
        Poner(Me.FrameVenta, Me.DpFecha, 100, 18, 110, 21)
        Poner(Me.FrameVenta, Me.Label30, 220, 21, 90, 20, "Fecha contable")
        Poner(Me.FrameVenta, Me.dpFContable, 312, 18, 110, 21)
        Poner(Me.FrameVenta, Me.Label23, 432, 21, 70, 20, "Movimiento")
        Poner(Me.FrameVenta, Me.txtMovimiento, 504, 18, 130, 21)
        Poner(Me.FrameVenta, Me.Label28, 640, 21, 45, 20, "Estatus")
        Poner(Me.FrameVenta, Me.txtEstatus, 688, 18, 104, 21)
        Poner(Me.FrameVenta, Me.Label19, 8, 49, 70, 20, "Sucursal")
        Poner(Me.FrameVenta, Me.cboSucursal, 100, 46, 110, 21)
        Poner(Me.FrameVenta, Me.Label20, 220, 49, 90, 20, "Cliente")
        Poner(Me.FrameVenta, Me.TxtCliente, 312, 46, 80, 21)
        Poner(Me.FrameVenta, Me.BtnBuscarCliente, 395, 45, 30, 23, "...")
        Poner(Me.FrameVenta, Me.TxtNombreCliente, 430, 46, 362, 21)
        Poner(Me.FrameVenta, Me.Label21, 8, 77, 70, 20, "RFC")
        Poner(Me.FrameVenta, Me.TxtRfcCliente, 100, 74, 150, 21)
        Poner(Me.FrameVenta, Me.Label36, 260, 77, 90, 20, "Estatus cliente")
        Poner(Me.FrameVenta, Me.txtEstatusCliente, 352, 74, 120, 21)
        Poner(Me.FrameVenta, Me.Label33, 8, 105, 70, 20, "Concepto")
        Poner(Me.FrameVenta, Me.TxtConcepto, 100, 102, 692, 21)
        Poner(Me.FrameVenta, Me.Label26, 8, 133, 90, 20, "Banco origen")
        Poner(Me.FrameVenta, Me.CboBancos, 100, 130, 200, 21)
        Poner(Me.FrameVenta, Me.Label27, 310, 133, 65, 20, "RFC banco")
        Poner(Me.FrameVenta, Me.txtRfcBanco, 378, 130, 130, 21)
        Poner(Me.FrameVenta, Me.Label5, 518, 133, 85, 20, "Cuenta origen")
        Poner(Me.FrameVenta, Me.txtNoCtaPago, 606, 130, 186, 21)
        Poner(Me.FrameVenta, Me.Label25, 8, 161, 90, 20, "Cuenta depósito")
        Poner(Me.FrameVenta, Me.CboCuentas, 100, 158, 322, 21)
        Poner(Me.FrameVenta, Me.Label22, 432, 161, 70, 20, "Operación")
        Poner(Me.FrameVenta, Me.txtOperacion, 504, 158, 288, 21)
        Poner(Me.FrameVenta, Me.Label13, 8, 189, 70, 20, "Moneda")
        Poner(Me.FrameVenta, Me.CboMoneda, 100, 186, 110, 21)
        Poner(Me.FrameVenta, Me.Label16, 220, 189, 60, 20, "T. cambio")
        Poner(Me.FrameVenta, Me.txtTipoCambio, 282, 186, 70, 21)
        Poner(Me.FrameVenta, Me.chkPagoDls, 360, 187, 120, 20, "Pago en dólares")
        Poner(Me.FrameVenta, Me.Label17, 490, 189, 40, 20, "Pesos")
        Poner(Me.FrameVenta, Me.TxtTotalDepositoPesos, 532, 186, 110, 21)
        Poner(Me.FrameVenta, Me.Label18, 648, 189, 45, 20, "Dólares")
        Poner(Me.FrameVenta, Me.TxtTotalDepositoDolares, 695, 186, 97, 21)
        Poner(Me.FrameVenta, Me.Label10, 8, 217, 70, 20, "Aplicado")
        Poner(Me.FrameVenta, Me.TxtImporteAplicado, 100, 214, 110, 21)
        Poner(Me.FrameVenta, Me.Label12, 220, 217, 60, 20, "Por aplicar")
        Poner(Me.FrameVenta, Me.TxtImporteXaplicar, 282, 214, 110, 21)
        For Each t As TextBox In {txtMovimiento, txtEstatus, TxtNombreCliente, TxtRfcCliente, txtEstatusCliente, TxtImporteAplicado, TxtImporteXaplicar}
            t.ReadOnly = True
        Next
        For Each c As ComboBox In {cboSucursal, CboBancos, CboCuentas, CboMoneda, cboUsoCfdi, CboFormaPago, cboTipoRelacionCFDI}
            c.DropDownStyle = ComboBoxStyle.DropDownList
        Next
        Me.DpFecha.Format = DateTimePickerFormat.Short
        Me.dpFContable.Format = DateTimePickerFormat.Short

        ' CFDI data and related CFDIs
        Poner(Me.FrameEncabezados, Me.tabE, 810, 10, 335, 244)
        Me.tabE.Controls.Add(Me.Tab1)
        Me.tabE.Controls.Add(Me.Tab2)
        Me.Tab1.Text = "Datos CFDI"
        Me.Tab2.Text = "CFDI relacionados"
        Poner(Me.Tab1, Me.Label37, 6, 13, 82, 20, "Uso CFDI")
        Poner(Me.Tab1, Me.cboUsoCfdi, 90, 10, 230, 21)
        Poner(Me.Tab1, Me.Label2, 6, 41, 82, 20, "Forma pago")
        Poner(Me.Tab1, Me.CboFormaPago, 90, 38, 230, 21)
        Poner(Me.Tab1, Me.Label15, 6, 69, 82, 20, "Clave prod.")
        Poner(Me.Tab1, Me.txtCveProdServ, 90, 66, 100, 21)
        Poner(Me.Tab1, Me.Label42, 198, 69, 48, 20, "Unidad")
        Poner(Me.Tab1, Me.CboUnidadVta, 248, 66, 72, 21)
        Poner(Me.Tab1, Me.Label73, 6, 97, 82, 20, "Descripción")
        Poner(Me.Tab1, Me.txtDescripcionServicio, 90, 94, 230, 21)
        Poner(Me.Tab2, Me.Label76, 6, 13, 100, 20, "Tipo de relación")
        Poner(Me.Tab2, Me.cboTipoRelacionCFDI, 108, 10, 212, 21)
        Poner(Me.Tab2, Me.Label7, 6, 40, 120, 20, "CFDI relacionados")
        Poner(Me.Tab2, Me.listCfdiRelacionados, 6, 60, 230, 150)
        Poner(Me.Tab2, Me.btnAdd, 244, 60, 76, 28, "Agregar")
        Poner(Me.Tab2, Me.btnDel, 244, 94, 76, 28, "Quitar")

        ' Voucher lines and applications
        Poner(Me.TabCaptura, Me.FrameArticulos, 4, 266, 1150, 352, "Póliza y aplicaciones")
        Me.FrameArticulos.Enabled = False
        Poner(Me.FrameArticulos, Me.Label14, 8, 18, 45, 20, "Póliza")
        Poner(Me.FrameArticulos, Me.lblPoliza, 56, 18, 220, 20, "")
        Poner(Me.FrameArticulos, Me.btnAplicar, 900, 12, 110, 28, "Aplicar")
        Poner(Me.FrameArticulos, Me.btnDesaplicar, 1020, 12, 120, 28, "Desaplicar")
        Me.btnAplicar.Visible = False
        Me.btnDesaplicar.Visible = False
        Poner(Me.FrameArticulos, Me.Label11, 8, 42, 200, 16, "Renglones de la póliza")
        Poner(Me.FrameArticulos, Me.GridPoliza, 8, 60, 1000, 135)
        Columnas(Me.GridPoliza, {colRenglon, colCuentaPoliza, colNombreCta, colDebe, colHaber, colReferencia, ColConceptoPoliza},
                 {"ColRenglon", "ColCuentaPoliza", "ColNombreCta", "ColDebe", "ColHaber", "ColReferencia", "ColConceptoPoliza"},
                 {"Renglón", "Cuenta", "Nombre de la cuenta", "Debe", "Haber", "Referencia", "Concepto"})
        Poner(Me.FrameArticulos, Me.Label4, 1015, 42, 120, 16, "QR")
        Poner(Me.FrameArticulos, Me.imgQR, 1015, 60, 125, 125)
        Me.imgQR.SizeMode = PictureBoxSizeMode.StretchImage
        Poner(Me.FrameArticulos, Me.Label48, 8, 198, 200, 16, "Aplicaciones")
        Poner(Me.FrameArticulos, Me.GridAplicaciones, 8, 216, 1132, 130)
        Columnas(Me.GridAplicaciones, {ColMovimientoApl, DataGridViewTextBoxColumn2, ColParcialidad, ColFechaVence, ColFechaPago,
                                       ColDiasVencidos, Documento, DataGridViewTextBoxColumn3, ColCve_Aplico, colNumero, Estatus,
                                       Cargo, Abono, DataGridViewTextBoxColumn16, DataGridViewTextBoxColumn15},
                 {"ColMovimientoApl", "ColFechaDocumento", "ColParcialidad", "ColFechaVence", "ColFechaPago",
                  "ColDiasVencidos", "Documento", "ColFechaAplicacion", "ColCve_Aplico", "ColNumero", "Estatus",
                  "Cargo", "Abono", "ColUsuario", "ColFum"},
                 {"Movimiento", "Fecha documento", "Parcialidad", "Vence", "Fecha pago",
                  "Días vencidos", "Documento", "Fecha aplicación", "Aplicó", "Número", "Estatus",
                  "Cargo", "Abono", "Usuario", "Modificado"})

        Me.ClientSize = New Size(1180, 720)
        Me.Name = "frmRegistroCobranza"
        Me.Text = "Registro de Cobranza"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>Places a control in its parent with its bounds and, when given, its text.</summary>
    Private Shared Sub Poner(ByVal Padre As Control, ByVal Hijo As Control, ByVal X As Integer, ByVal Y As Integer, ByVal Ancho As Integer, ByVal Alto As Integer, Optional ByVal Texto As String = Nothing)
        Hijo.Bounds = New Rectangle(X, Y, Ancho, Alto)
        If Texto IsNot Nothing Then Hijo.Text = Texto
        Padre.Controls.Add(Hijo)
    End Sub

    ''' <summary>Adds the columns to a read-only grid with their names and headers.</summary>
    Private Shared Sub Columnas(ByVal Rejilla As DataGridView, ByVal Cols() As DataGridViewColumn, ByVal Nombres() As String, ByVal Titulos() As String)
        For i As Integer = 0 To Cols.Length - 1
            Cols(i).Name = Nombres(i)
            Cols(i).HeaderText = Titulos(i)
        Next
        Rejilla.Columns.AddRange(Cols)
        Rejilla.AllowUserToAddRows = False
        Rejilla.AllowUserToDeleteRows = False
        Rejilla.ReadOnly = True
    End Sub
End Class
