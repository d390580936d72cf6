' Runs the query side of the compensation-deposit form. It builds a filtered SQL query over
' CLI_EdoCta rows of series COMP, fills Grid with colour-coded rows and a closing totals row, and
' routes the toolbar buttons into new, edit, view and cancel modes. Each mode button first stores
' the mode in AccionMovimientoCob and the chosen movement in MovimientoCob, because
' ActivaControles and the data loader read those shared values. Load must run before Reset, since
' Load fills the combo boxes whose index Reset sets to 0 and creates the ds table whose rows Reset
' clears.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class frmRegistroCompensasion
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets cell alignment and font for the three grids. Each column name must match a column
    ''' defined on the grid, or the lookup fails at run time.
    ''' </summary>
    Private Sub FormateaGrid()

        Grid.Columns("ColTotal").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Grid.Columns("Colestatus").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColFum").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColMovimiento").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColId_Cliente").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColId_Cuenta").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColTC").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight 'ColId_Cliente
        Grid.DefaultCellStyle.Font = New Font("Arial", 8.25, FontStyle.Regular)

        GridPoliza.Columns("ColRenglon").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridPoliza.Columns("ColDebe").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        GridPoliza.Columns("ColHaber").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        GridPoliza.DefaultCellStyle.Font = New Font("Arial", 8.25, FontStyle.Regular)

        GridAplicaciones.DefaultCellStyle.Font = New Font("Arial", 8.25, FontStyle.Regular)
    End Sub
    ''' <summary>
    ''' Returns the edit fields, combos and detail grids to a blank capture state. Setting
    ''' SelectedIndex to 0 needs the combos to hold at least one item, which Load supplies.
    ''' </summary>
    Private Sub Reset()
        ' The formatted date string is converted back to a Date when assigned, leaving today's
        ' date with no time part.
        DpFecha.Value = Format(Date.Today, "dd/MM/yyyy")

        TxtNombreCliente.Text = ""
        TxtConcepto.Text = ""
        TxtCliente.Text = ""
        TxtRfcCliente.Text = ""
        txtEstatusCliente.Text = ""
        CboCuentas.SelectedIndex = 0
        cboSucursal.SelectedIndex = 0
        cboMetodoPago.SelectedIndex = 0
        CboBancos.SelectedIndex = 0
        txtReferencia.Text = ""
        CboMoneda.SelectedIndex = 0
        TxtImporteAplicado.Text = 0
        TxtImporteXaplicar.Text = 0
        TxtTotalDepositoPesos.Text = 0
        txtTipoCambio.Text = 1.0
        CboMoneda.SelectedIndex = 0
        txtEstatus.Text = "CAPTURA"
        lblPoliza.Text = ""
        GridPoliza.Rows.Clear()

        GridAplicaciones.Rows.Clear()
        TxtProovedor.Text = ""
        TxtNombreProveedor.Text = ""
        txtCtaPro1.Text = ""
        txtCtaPro2.Text = ""
        ' This table is created in the Load handler, so Reset depends on Load having run first.
        ds.Tables(0).Rows.Clear()
    End Sub
    ''' <summary>
    ''' Prepares the form once when it opens: it applies permissions, formats the grids and fills
    ''' every combo before any button can call Reset.
    ''' </summary>
    Private Sub frmRegistroCompensasion_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Only users whose profile is INCLUYENTE have the four action buttons evaluated against
        ' this form's name. For other profiles the buttons keep their designer state.
        If UCase(Trim(Glb_TipoPerfil)) = "INCLUYENTE" Then
            VOficina.EvaluarAcciones(Me.Name, cmdNuevo, cmdModificar, cmdConsultar, cmdEliminar)
        End If
        FormateaGrid()
        CboEstatusConsulta.Text = "CAPTURA"
        CargarCuentaBancarias(CboCuentas, Glb_Id_Empresa, "", False)
        CargarCuentaBancarias(CboCuentasConsultas, Glb_Id_Empresa, "", True)
        CargarBancos(Me.CboBancos)
        pubRellenarCboMetodoPago(Me.cboMetodoPago, "Compensacion")
        pubRellenarCboSucursales(Me.cboSucursal, Glb_Id_Empresa, Glb_GrupoUsuario, False)
        pubRellenarCboSucursales(Me.CboSucursalesConsultas, Glb_Id_Empresa, Glb_GrupoUsuario, True)
        CargarAsistentePolizas(Me.CboAsistenteContable, "Depositos", "")

        ' Selects the first currency option so that the first query built by EstableceSql has a
        ' currency text to test.
        cboMonedaConsulta.SelectedIndex = 0

        ' Adds a working table named Temp with OC and Total columns. Reset later clears its rows
        ' but keeps the table.
        ds.Tables.Add("Temp")
        ds.Tables(0).Columns.Add("OC")
        ds.Tables(0).Columns.Add("Total")

    End Sub
    ''' <summary>
    ''' Fits the tab control and grids to the window height. GridPoliza keeps a fixed 135 pixels,
    ''' and GridAplicaciones takes the rest of FrameArticulos.
    ''' </summary>
    Private Sub frmRegistroCompensasion_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' On a very small window a computed height can go negative, and the property setter then
        ' throws. Resume Next skips that line and continues with the next one.
        On Error Resume Next
        SSTab.Height = Me.Height - FrameAcciones.Height - 40
        Grid.Height = SSTab.Height - FrameConsultas.Height - 40
        FrameArticulos.Height = SSTab.Height - FrameEncabezados.Height - 40
        GridPoliza.Height = 135
        GridAplicaciones.Height = FrameArticulos.Height - GridPoliza.Height
    End Sub
    Private Sub ActivaAcciones()
        cmdNuevo.Enabled = True
        cmdModificar.Enabled = True
        cmdConsultar.Enabled = True
        cmdEliminar.Enabled = True
        cmdRefrescar.Enabled = True
        CmdReporte.Enabled = True
        BtnExporta_a_Excel.Enabled = True
    End Sub
    Private Sub ActivaOpciones()
        CmdAceptar.Enabled = True
        CmdCancela.Enabled = True
    End Sub
    Private Sub DesActivaAcciones()
        cmdNuevo.Enabled = False
        cmdModificar.Enabled = False
        cmdConsultar.Enabled = False
        cmdEliminar.Enabled = False
        CmdReporte.Enabled = False
        cmdRefrescar.Enabled = False
        BtnExporta_a_Excel.Enabled = False
    End Sub
    Private Sub DesActivaOpciones()
        CmdAceptar.Enabled = False
        CmdCancela.Enabled = False
    End Sub
    ''' <summary>
    ''' Enables the header frame and then unlocks fields according to AccionMovimientoCob. The
    ''' caller must set that value before calling this method.
    ''' </summary>
    Private Sub ActivaControles()
        FrameEncabezados.Enabled = True

        ' In new-document mode the detail frame stays disabled, and the branch and client search
        ' are open.
        If AccionMovimientoCob = Accion.Agregar Then

            FrameArticulos.Enabled = False
            cboSucursal.Enabled = True
            'dec2023
            BtnBuscarCliente.Enabled = True

        ElseIf AccionMovimientoCob = Accion.Actualizar Then
            DpFecha.Enabled = True
            TxtConcepto.Enabled = True
            CboBancos.Enabled = True
            CboCuentas.Enabled = True
            txtReferencia.Enabled = True
            cboSucursal.Enabled = False

            'dec2023
            If GridAplicaciones.Rows.Count > 0 Then
                TxtCliente.Enabled = False
                BtnBuscarCliente.Enabled = False
                CboMoneda.Enabled = False
                txtTipoCambio.Enabled = False
            Else
                TxtCliente.Enabled = True
                BtnBuscarCliente.Enabled = True
                CboMoneda.Enabled = True
                txtTipoCambio.Enabled = True
            End If

            btnAplicar.Visible = True
            btnDesaplicar.Visible = True
            FrameArticulos.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' Used for view mode: it locks the header and hides the apply and unapply buttons. The detail
    ''' frame is left as it was.
    ''' </summary>
    Private Sub DesActivaControles()
        FrameEncabezados.Enabled = False
        btnAplicar.Visible = False
        btnDesaplicar.Visible = False
    End Sub
    Private Sub CmdRefrescar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefrescar.Click
        RellenaGrid()
    End Sub
    ''' <summary>
    ''' Builds the SELECT for the list. The empresa and COMP series filters are always included, and
    ''' each optional filter is added only when its control holds a real choice.
    ''' </summary>
    Private Function EstableceSql() As String
        ' Coalesce turns NULL Accion, Autorizado, Poliza and CPoliza into empty strings, so Trim
        ' in RellenaGrid never receives DBNull for them.
        Dim Sql As String = " Select Coalesce(S.TempAccion,'') as Accion,Coalesce(S.TempAutorizado,'') as Autorizado,B.id_cuenta, "
        Sql = Sql + " b.Cuenta,     "
        Sql = Sql + " b.Nombre,     "
        Sql = Sql + " s.Cve_Documento as movimiento, "
        Sql = Sql + " s.id_sucursal,"
        Sql = Sql + " s.sEstatus ESTATUS,    "
        Sql = Sql + " s.fecha,      "
        Sql = Sql + " c.id_cliente, "
        Sql = Sql + " c.nombre as Nombrecliente,"
        Sql = Sql + " s.tipodoc as tipo,       "
        Sql = Sql + " s.moneda,     "
        Sql = Sql + " s.total,      "
        Sql = Sql + " s.tcambio,    "
        Sql = Sql + " s.concepto,   "
        Sql = Sql + " s.fum,        "
        Sql = Sql + " s.id_usuario ,Coalesce(S.Poliza,'') as Poliza,Coalesce(S.PolizaCancelacion,'') as CPoliza "
        Sql = Sql + " From CLI_EdoCta S    "
        Sql = Sql + " INNER JOIN Clientes C on C.Id_Cliente=S.Id_Cliente"
        Sql = Sql + " INNER JOIN Ctabancos B on S.id_cuentabancos=B.id_cuenta  "

        Sql = Sql + " Where s.id_empresa='" & Glb_Id_Empresa.Trim & "'"
        Sql = Sql + " And s.SERIE ='COMP'"
        If cboMonedaConsulta.Text.Trim.ToUpper <> "TODOS" And cboMonedaConsulta.Text.Trim.ToUpper <> "TODAS" And cboMonedaConsulta.Text.Trim <> "" Then

            ' Single quotes are doubled so that typed text cannot end the SQL string literal
            ' early.
            Sql = Sql + " And s.MONEDA     = '" & cboMonedaConsulta.Text.Trim.Replace("'", "''") & "'"
        End If

        If TxtClienteConsulta.Text.Trim.Length > 0 Then
            Sql = Sql + " And s.id_cliente     = '" & TxtClienteConsulta.Text.Trim.Replace("'", "''") & "'"
        End If
        ' The account id is compared as a number without quotes. A value of 0 or less means every
        ' account.
        If CboCuentasConsultas.SelectedValue > 0 Then
            Sql = Sql + " And s.id_cuentabancos     = " & CboCuentasConsultas.SelectedValue
        End If
        If CboSucursalesConsultas.Text.Trim.ToUpper <> "TODAS" And CboSucursalesConsultas.Text.Trim.Length > 0 Then
            Sql = Sql + " And s.id_sucursal = '" & CboSucursalesConsultas.Text.Trim.Replace("'", "''") & "'"
        End If

        If UCase(Trim(CboEstatusConsulta.Text)) <> "TODOS" Then
            Sql = Sql + " And s.sestatus= '" & Trim(CboEstatusConsulta.Text).Replace("'", "''") & "' "
        End If
        Sql = Sql + " And (s.sestatus= 'CAPTURA'"
        Sql = Sql + " OR  (s.Fecha >= '" & Format(Me.DpFechaIni.Value, "yyyy/MM/dd") & " 00:00:00'"
        Sql = Sql + " And s.Fecha <= '" & Format(Me.DpFechaFin.Value, "yyyy/MM/dd") & " 23:59:59')) "

        Sql = Sql + " Order by S.Fecha,S.Id_Cuentabancos "
        Return Sql
    End Function
    ''' <summary>
    ''' Runs the query from EstableceSql on the shared connection and fills Grid row by row, keeping
    ''' a running total. It then appends a yellow totals row and shows the document count in the
    ''' title bar.
    ''' </summary>
    Public Sub RellenaGrid()
        Dim myCommand As SqlCommand
        Dim myReader As SqlDataReader
        ' Any failure jumps to L0, which closes the reader. An open reader would otherwise keep
        ' the shared connection busy for the next command.
        On Error GoTo L0
        Dim Total As Decimal = 0.0

        myCommand = New SqlClient.SqlCommand(EstableceSql(), Glb_cnnServer)

        myReader = myCommand.ExecuteReader()

        Dim Renglon As Integer
        Renglon = 0

        Cursor = Cursors.WaitCursor
        Grid.Rows.Clear()
        Dim Accion As String = ""
        Dim Autorizado As String = ""


        ' The progress bar is reset here and grown one step per row, because the row count is not
        ' known in advance.
        Barra.Value = 0
        If myReader.HasRows Then
            Do While myReader.Read
                Barra.Value = Renglon
                ' Rows still in CAPTURA are offered the ACTUALIZAR action with no authorisation
                ' shown. Rows in any other status show the stored Accion and Autorizado values.
                If Trim(myReader.Item("Estatus")) = "CAPTURA" Then
                    Accion = "ACTUALIZAR"
                    Autorizado = ""
                Else

                    Autorizado = Trim(myReader.Item("Autorizado"))
                    Accion = Trim(myReader.Item("Accion"))

                End If

                ' Fum is shown on a 24-hour clock, so 15:30 is written 15:30.
                Grid.Rows.Add(Accion,
                              Autorizado,
                              myReader.Item("id_cuenta"),
                              Trim(myReader.Item("cuenta")),
                              Trim(myReader.Item("nombre")),
                              Trim(myReader.Item("movimiento")),
                              Trim(myReader.Item("id_sucursal")),
                              Trim(myReader.Item("Estatus")),
                              Format(myReader.Item("Fecha"), "dd/MMM/yyyy"),
                              Trim(myReader.Item("Id_Cliente")),
                              Trim(myReader.Item("NombreCliente")),
                              Trim(myReader.Item("Tipo")),
                              Trim(myReader.Item("Moneda")),
                              FormatNumber(myReader.Item("tcambio"), 2),
                              FormatNumber(myReader.Item("Total"), 2),
                              Trim(myReader.Item("Concepto")),
                              Trim(myReader.Item("Poliza")),
                              Trim(myReader.Item("CPoliza")),
                              Format(myReader.Item("Fum"), "dd/MM/yyyy HH:mm:ss"),
                              Trim(myReader.Item("id_Usuario"))
                             )

                'Seleccionando Colores del Grid
                If Trim(myReader.Item("Estatus")).ToUpper = "ACTUALIZAD" Then

                    ' Colour coding: ACTUALIZAD is blue on white with a green status cell, CAPTURA
                    ' is dark red on grey, and CANCELADO is white on dark red. Any other status
                    ' keeps the default style.
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.White
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.DarkBlue
                    Grid.Rows(Grid.Rows.Count - 1).Cells("ColEstatus").Style.BackColor = Color.LightGreen

                ElseIf Trim(myReader.Item("Estatus")).ToUpper = "CAPTURA" Then

                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightGray
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.DarkRed
                    Grid.Rows(Grid.Rows.Count - 1).Cells("ColEstatus").Style.BackColor = Color.Gray

                ElseIf Trim(myReader.Item("Estatus")).ToUpper = "CANCELADO" Then

                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.DarkRed
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.White
                    Grid.Rows(Grid.Rows.Count - 1).Cells("ColEstatus").Style.BackColor = Color.White

                End If
                ' The Concepto cell is always forced to black on white after the row style is set,
                ' so it stays readable on dark red rows.
                Grid.Rows(Grid.Rows.Count - 1).Cells("ColConcepto").Style.BackColor = Color.White
                Grid.Rows(Grid.Rows.Count - 1).Cells("ColConcepto").Style.ForeColor = Color.Black

                ' A row in the currency filtered on, or in pesos, adds its Total as it is. With no
                ' currency filter a foreign Total is taken at its tcambio, so the sum is in pesos.
                Total = Total + myReader.Item("Total") * IIf(UCase(Trim(myReader.Item("Moneda"))) = "PESOS" Or UCase(Trim(myReader.Item("Moneda"))) = cboMonedaConsulta.Text.Trim.ToUpper, 1, myReader.Item("tcambio"))
                ' Renglon counts only data rows. The totals row added after the loop is not part
                ' of the count shown in the title.
                Renglon = Renglon + 1
                ' The maximum is raised before the value, so Value never goes above Maximum. That
                ' would throw.
                Barra.Maximum = Barra.Value + 1
                Barra.Value = Barra.Value + 1
            Loop

        End If
        Cursor = Cursors.Default
        'Mostrando Totales del Grid
        Grid.Rows.Add("", "", "", "", "", "", "", "", "", "", "", "", "", "", FormatNumber(Total, 2), "", "", "", "")
        Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.Yellow

        ' Fills the bar to its end, even when no rows were read.
        Barra.Value = Barra.Maximum
        Me.Text = My.Application.Info.ProductName & " (" & Renglon & ") Documentos Encontrados "

        'Cerrando Conexciones (Grid Y BD)
        myReader.Close()
        myReader = Nothing
        myCommand = Nothing

        Exit Sub
' Error path: restores the cursor, closes the reader if it was opened, and shows the error text.
' The grid is left with whatever rows were added before the failure.
L0:
        Cursor = Cursors.Default
        myCommand = Nothing
        If Not myReader Is Nothing Then myReader.Close()
        myReader = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenaGrid )")
    End Sub
    ''' <summary>
    ''' Exports Grid after a yes/no confirmation, including the yellow totals row, since that row is
    ''' part of the grid.
    ''' </summary>
    Private Sub BtnExporta_a_Excel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExporta_a_Excel.Click
        If MsgBox("Deseas exportar la informacion mostrada en el Grid a Microsoft Excel", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Exportar a Excel") <> vbYes Then Exit Sub

        Cursor = Cursors.WaitCursor
        Exporta_a_Excel(Grid)
        Cursor = Cursors.Default
    End Sub
    Private Sub CmdSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSalir.Click
        ' Clears the edit fields and working table before the form closes.
        Reset()
        Close()
    End Sub
    ''' <summary>
    ''' Switches to new-document mode. The mode is set first because ActivaControles branches on it,
    ''' and then the fields and tabs are cleared for capture.
    ''' </summary>
    Private Sub cmdNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        'Formulario en Modo Captura
        AccionMovimientoCob = Accion.Agregar
        DesActivaAcciones()
        ActivaOpciones()
        ActivaControles()
        Reset()
        ResetTABS()
        DpFecha.Focus()
        Me.Text = My.Application.Info.ProductName + " ( Nuevo DOCUMENTO )"
    End Sub
    ''' <summary>
    ''' Opens the selected movement for editing only if its current status, read fresh through
    ''' VOficina rather than from the grid, is CAPTURA.
    ''' </summary>
    Private Sub cmdModificar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        'Formulario Para Modificacion y Traer Informacion de la BD
        If Grid.Rows.Count < 1 Then
            MsgBox("Selecciona Una Celda Valida e Intenta de Nuevo La Funcion", MsgBoxStyle.Information, "Celda Invalida")
            Exit Sub
        End If
        AccionMovimientoCob = Accion.Actualizar
        ' Reset runs before the status check, so the edit fields are cleared even when editing is
        ' then refused.
        Reset()
        MovimientoCob = Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColMovimiento").Value.ToString
        EstatusMovimientoCob = VOficina.DameEstatusDeposito(MovimientoCob)
        If UCase(Trim(EstatusMovimientoCob)) <> "CAPTURA" Then
            MsgBox("El Deposito Seleccionado : " & Trim(MovimientoCob) & " No Presenta un Estatus PENDIENTES, no es Posible Modificarlo", MsgBoxStyle.Critical, "Estatus Incorrecto de DEPOSITO")
            Exit Sub
        End If
        If TraerDatosMovimientoCobranza(MovimientoCob) = True Then
            DesActivaAcciones()
            ActivaOpciones()
            ActivaControles()
            ' The client stays locked in edit mode even when ActivaControles would open it for a
            ' document without applications. The currency and exchange rate still follow that
            ' rule.
            TxtCliente.Enabled = False
            BtnBuscarCliente.Enabled = False
            ResetTABS()
            Me.Text = " Modificar Deposito ( " & Trim(MovimientoCob) & " ) "
        Else
            MsgBox("El Documento Seleccionado No Se Localizo, Refresca Datos e Intenta de Nuevo", MsgBoxStyle.Critical, "DOCUMENTO no Localizado")
        End If
    End Sub
    ''' <summary>
    ''' Loads the selected movement read-only. Its status is not checked, so any movement can be
    ''' viewed.
    ''' </summary>
    Private Sub cmdConsultar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConsultar.Click
        If Grid.Rows.Count < 1 Then
            MsgBox("Selecciona Una Celda Valida e Intenta de Nuevo La Funcion", MsgBoxStyle.Information, "Celda Invalida")
            Exit Sub
        End If
        AccionMovimientoCob = Accion.Consultar 'Consulta
        MovimientoCob = Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColMovimiento").Value.ToString
        If TraerDatosMovimientoCobranza(MovimientoCob) Then
            DesActivaControles()
            ActivaOpciones()
            DesActivaAcciones()
            ResetTABS()
            Me.Text = " Consultando Deposito ( " & Trim(MovimientoCob) & " ) "
        Else
            MsgBox("El DOCUMENTO Seleccionado no se localizo, refresca los datos e intenta de nuevo", MsgBoxStyle.Critical, "DOCUMENTO no Localizado")
        End If
    End Sub
    ''' <summary>
    ''' Cancels the selected movement. A CAPTURA movement is cancelled directly after a confirmation
    ''' and a reason, and an ACTUALIZAD movement instead opens an authorisation request. Any other
    ''' status does nothing.
    ''' </summary>
    Private Sub cmdEliminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        'Verificar si el Deposito presenta un estatus diferente de CAPTURA
        AccionMovimientoCob = Accion.Borrar
        Dim FilaActual As Integer
        Dim SerieDoc As String

        On Error GoTo L0

        ' With no current row, reading Index raises an error, and the L0 handler shows that error.
        FilaActual = Grid.CurrentRow.Index
        If FilaActual < 0 Then
            MsgBox("Selecciona Una Celda Valida e Intenta de Nuevo La Funcion", MsgBoxStyle.Information, "Celda Invalida")
            Exit Sub
        End If
        MovimientoCob = Grid.Rows(FilaActual).Cells("ColMovimiento").Value

        ' A first element of "0" means the movement was not found. Elements 1, 2, 4 and 5 carry
        ' its status, series, authorisation and action.
        Dim Datos() As String = DameEstatusCLI_EdoCta(MovimientoCob)

        If Datos(0) = "0" Then
            MsgBox("No se ha podido localizado informacion para el movimiento : " & MovimientoCob, MsgBoxStyle.Exclamation, "Error al verificar datos del Movimiento")
            Exit Sub
        End If

        EstatusMovimientoCob = Datos(1)
        SerieDoc = Datos(2)
        sAutorizado = Datos(4)
        sAccion = Datos(5)
        ' The status is compared exactly as returned, without trimming or upper-casing, unlike the
        ' check in cmdModificar_Click.
        If EstatusMovimientoCob = "CAPTURA" Then
            If MsgBox("Deseas Eliminar  el Movimiento de Cobranza : " & Trim(MovimientoCob) & " ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Confirmar") = MsgBoxResult.No Then Exit Sub
            Dim RazonCancelacion As String
            ' InputBox returns an empty string when the user cancels, so that case is handled the
            ' same as an empty reason.
            RazonCancelacion = InputBox("Razon de Cancelacion:", "Cancelar Movimiento : " + MovimientoCob.Trim())
            If RazonCancelacion.Trim().Length() = 0 Then
                MsgBox("La operacion solicitada ha sido cancelada ", MsgBoxStyle.Information, "Cancelacion de Movimiento")
                Exit Sub
            End If

            ' The trimmed reason must be 1 to 200 characters long. Longer text is refused, not cut
            ' short.
            If RazonCancelacion.Trim().Length() > 200 Then
                MsgBox("La Razon de cancelacion  es demasiado extensa, intente nuevamente ", MsgBoxStyle.Information, "Cancelacion de Movimiento")
                Exit Sub
            End If


            ' The grid is refreshed only when the cancel call reports success, so the new status
            ' shows without a manual refresh.
            If CLI_SP_CancelaRegistroCobranza(MovimientoCob.Trim(), RazonCancelacion.Trim()) = True Then
                MsgBox("El movimiento " + MovimientoCob.Trim() + " se cancelo satisfactoriamente ", MsgBoxStyle.Exclamation, "Atencion")
                RellenaGrid()
            End If

        ElseIf EstatusMovimientoCob = "ACTUALIZAD" Then
            ' An earlier pending cancellation request does not block a new one; the user is asked
            ' whether to send another.
            If ExisteCliSolicitudAutorizacion(MovimientoCob, "CLI_EdoCta", "CANCELAR") = True Then
                If MsgBox("Ya existe una Solicitud de Cancelacion previa pendiente de revisar. ¿Deseeas enviar otra nuevamente? ", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Solicitud de Autorizacion ") = MsgBoxResult.No Then Exit Sub
            End If
            ' Copies the selected row's type, client, branch, total and concept into the shared
            ' request form, and then shows that form modally.
            FrmCliSolicitaAutorizacion.txtTipoAutorizacion.Text = "CANCELAR"
            FrmCliSolicitaAutorizacion.txtDocumento.Text = Grid.Rows(FilaActual).Cells("ColTipo").Value
            FrmCliSolicitaAutorizacion.txtId_Cliente.Text = Grid.Rows(FilaActual).Cells("ColId_Cliente").Value
            FrmCliSolicitaAutorizacion.TxtCliente.Text = Grid.Rows(FilaActual).Cells("ColNombreCliente").Value
            FrmCliSolicitaAutorizacion.txt_Id_Sucursal.Text = Grid.Rows(FilaActual).Cells("ColId_Sucursal").Value
            FrmCliSolicitaAutorizacion.txtTotal.Text = Grid.Rows(FilaActual).Cells("ColTotal").Value
            FrmCliSolicitaAutorizacion.txtTabla.Text = "CLI_EdoCta"
            FrmCliSolicitaAutorizacion.txtMovimiento.Text = MovimientoCob
            FrmCliSolicitaAutorizacion.txtConcepto.Text = Grid.Rows(FilaActual).Cells("ColConcepto").Value
            ' This uses the same 24-hour format as the grid's Fum column.
            FrmCliSolicitaAutorizacion.txtFechaSolicitud.Text = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")

            FrmCliSolicitaAutorizacion.BackColor = Color.Maroon
            FrmCliSolicitaAutorizacion.Opacity = 0.9
            FrmCliSolicitaAutorizacion.ShowDialog()
        End If
        Exit Sub

L0:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( Cancelar Registro Cobranza )")
    End Sub

End Class
