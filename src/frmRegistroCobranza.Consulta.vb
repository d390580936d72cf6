' Lists collection deposit documents in a grid and routes the toolbar buttons that create, modify,
' consult, cancel or export them. RellenaGrid reads the rows produced by EstableceSql over the
' shared connection Glb_cnnServer, colours each row by its status and appends a yellow totals row.
' The modify and consult handlers take the document key from the ColMovimiento cell of the current
' row, set AccionMovimientoCob and call TraerDatosMovimientoCobranza. That function loads the
' document into the edit controls, then fills its detail, policy and related-CFDI views. The
' delete handler either cancels a document still in CAPTURA or opens an authorization request for
' one already in ACTUALIZAD.
Imports System.Data.SqlClient

Partial Public Class frmRegistroCobranza
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the grid from scratch: it clears all rows, adds one row per record, then adds one
    ''' summary row holding the sum of Total. Any runtime error jumps to FalloGrid, which leaves
    ''' whatever rows were already added.
    ''' </summary>
    Public Sub RellenaGrid()
        On Error GoTo FalloGrid

        Dim Total As Decimal = 0.0
        Dim I As Integer

        ' ExecuteReader needs Glb_cnnServer to be open already, and the reader stays open until
        ' the end of the method.
        Dim Cmd As New SqlClient.SqlCommand(EstableceSql(), Glb_cnnServer)
        Dim Dr As SqlClient.SqlDataReader
        Dr = Cmd.ExecuteReader
        I = 0
        Me.Cursor = Cursors.WaitCursor
        Grid.Rows.Clear()
        Dim AutorizadoPor As String = ""
        Dim Accion As String = ""
        Barra.Value = 0

        If Dr.HasRows Then
            Do While Dr.Read
                Barra.Value = I
                ' Documents in CAPTURA show ACTUALIZAR as their action and no authorizer; every
                ' other status takes both columns from the Autorizado and Accion fields. This test
                ' is case-sensitive, while the colouring below compares in upper case.
                If Trim(Dr.Item("Estatus")) = "CAPTURA" Then
                    Accion = "ACTUALIZAR"
                    AutorizadoPor = ""
                Else
                    AutorizadoPor = Trim(Dr.Item("Autorizado"))
                    Accion = Trim(Dr.Item("Accion"))
                End If
                ' Rows.Add fills cells by position, so the argument order must match the grid's
                ' column order.
                Grid.Rows.Add(Accion,
                              AutorizadoPor,
                              Dr.Item("id_cuenta"),
                              Trim(Dr.Item("cuenta")),
                              Trim(Dr.Item("nombre")),
                              Trim(Dr.Item("movimiento")),
                              Trim(Dr.Item("id_sucursal")),
                              Trim(Dr.Item("Estatus")),
                               Trim(Dr.Item("UUID")),
                               Trim(Dr.Item("cfdi_canc_acuse")),
                              Format(Dr.Item("Fecha"), "dd/MMM/yyyy"),
                              Format(Dr.Item("FechaPoliza"), "dd/MMM/yyyy"),
                               Trim(Dr.Item("Id_Cliente")),
                              Trim(Dr.Item("NombreCliente")),
                              Trim(Dr.Item("Tipo")),
                              Trim(Dr.Item("Moneda")),
                              FormatNumber(Dr.Item("tcambio"), 2),
                              FormatNumber(Dr.Item("Total"), 2),
                              Trim(Dr.Item("Concepto")),
                               Trim(Dr.Item("Poliza")),
                              Trim(Dr.Item("CPoliza")),
                              Format(Dr.Item("Fum"), "dd/MM/yyyy HH:mm:ss"),
                               Trim(Dr.Item("id_Usuario")),
                               Trim(Dr.Item("RFC")),
                               Trim(Dr.Item("c_ClaveCancelacion")),
                               Trim(Dr.Item("UUID_RelCANC"))
                               )

                ' Status colours: ACTUALIZAD is white with dark blue text, CAPTURA light grey with
                ' dark red, CANCELADO dark red with white, and ELIMINADO black with white. Any
                ' other status keeps the default style, and each listed status also gives the
                ' status cell its own background.
                If Trim(Dr.Item("Estatus")).ToUpper = "ACTUALIZAD" Then
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.White
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.DarkBlue
                    Grid.Rows(Grid.Rows.Count - 1).Cells("ColEstatus").Style.BackColor = Color.LightGreen

                ElseIf Trim(Dr.Item("Estatus")).ToUpper = "CAPTURA" Then
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightGray
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.DarkRed
                    Grid.Rows(Grid.Rows.Count - 1).Cells("ColEstatus").Style.BackColor = Color.Gray
                ElseIf Trim(Dr.Item("Estatus")).ToUpper = "CANCELADO" Then
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.DarkRed
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.White
                    Grid.Rows(Grid.Rows.Count - 1).Cells("ColEstatus").Style.BackColor = Color.White

                ElseIf Trim(Dr.Item("Estatus")).ToUpper = "ELIMINADO" Then
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.Black
                    Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.White
                    Grid.Rows(Grid.Rows.Count - 1).Cells("ColEstatus").Style.BackColor = Color.Red
                End If
                ' The concept cell is set to black on white after the row style, so it stays
                ' readable on dark rows.
                Grid.Rows(Grid.Rows.Count - 1).Cells("ColConcepto").Style.BackColor = Color.White
                Grid.Rows(Grid.Rows.Count - 1).Cells("ColConcepto").Style.ForeColor = Color.Black

                ' The footer is built from this numeric sum, because the grid's Total column holds
                ' formatted text.
                Total = Total + Dr.Item("Total")
                I = I + 1
                ' Raising Maximum to Value+1 before incrementing keeps Value inside the
                ' ProgressBar range, which would otherwise throw. As a result the bar stays at its
                ' maximum as rows arrive.
                Barra.Maximum = Barra.Value + 1
                Barra.Value = Barra.Value + 1

            Loop

        End If
        Me.Cursor = Cursors.Default


        ' The totals row is added even when the query returned nothing, and then it shows 0.00.
        ' Its ColMovimiento cell is empty, which is what the modify and consult handlers test to
        ' reject it.
        Grid.Rows.Add()
        Grid.Rows(Grid.Rows.Count - 1).Cells("ColTotal").Value = FormatNumber(Total, 2)
        Grid.Rows(Grid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.Yellow

        Barra.Value = Barra.Maximum
        Me.Text = My.Application.Info.ProductName & " (" & I & ") Documentos Encontrados "
        Dr.Close()
        Dr = Nothing
        Cmd = Nothing
        Exit Sub
' Dr may still be Nothing here if the error came before ExecuteReader assigned it, hence the check
' before closing.
FalloGrid:
        Me.Cursor = Cursors.Default
        Cmd = Nothing
        If Not Dr Is Nothing Then Dr.Close()
        Dr = Nothing
        MsgBox(Err.Description, vbOKOnly, "Error ( RellenaGrid )")
    End Sub
    ''' <summary>
    ''' After a yes/no confirmation, the grid is passed as shown, including the totals row, to
    ''' Exporta_a_Excel under a wait cursor.
    ''' </summary>
    Private Sub BtnExporta_a_Excel_Click(sender As System.Object, e As System.EventArgs) Handles BtnExporta_a_Excel.Click
        If MsgBox("Deseas exportar la informacion mostrada en el Grid a Microsoft Excel", vbQuestion + vbYesNo, "Exportar a Excel") = vbYes Then
            Me.Cursor = Cursors.WaitCursor
            Exporta_a_Excel(Grid)
            Me.Cursor = Cursors.Default
        End If
    End Sub
    Private Sub CmdSalir_Click(sender As System.Object, e As System.EventArgs) Handles CmdSalir.Click
        Reset()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets the action flag to Agregar, switches the button bar to editing, clears the fields and
    ''' tabs, and moves focus to the document date.
    ''' </summary>
    Private Sub cmdNuevo_Click(sender As System.Object, e As System.EventArgs) Handles cmdNuevo.Click
        AccionMovimientoCob = Accion.Agregar    ' Nuevo Documento 
        DesActivaAcciones()
        ActivaOpciones()
        ActivaControles()
        Reset()
        ResetTABS()
        DpFecha.Focus()
        Me.Text = My.Application.Info.ProductName & " ( Nuevo DOCUMENTO )"
    End Sub
    Private Sub cmdModificar_Click(sender As System.Object, e As System.EventArgs) Handles cmdModificar.Click

        ' Rejects an empty grid and any row whose ColMovimiento cell is empty, such as the totals
        ' row appended by RellenaGrid.
        If Grid.Rows.Count < 1 OrElse Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColMovimiento").Value Is Nothing Then
            MsgBox("Selecciona Una Celda Valida e Intenta de Nuevo La Funcion", vbInformation, "Celda Invalida")
            Exit Sub
        End If

        AccionMovimientoCob = Accion.Actualizar   ' Modifica Registro
        Reset()
        MovimientoCob = Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColMovimiento").Value.ToString()
        ' The status is read again through VOficina rather than taken from the grid, so a change
        ' made since the last refresh is honoured.
        EstatusMovimientoCob = VOficina.DameEstatusDeposito(MovimientoCob)
        If UCase(Trim(EstatusMovimientoCob)) <> "CAPTURA" Then
            MsgBox("El Deposito Seleccionado : " & Trim(MovimientoCob) & " No Presenta un Estatus CAPTURA, no es Posible Modificarlo", vbCritical, "Estatus Incorrecto de DEPOSITO")

            ' A document not in CAPTURA can still be opened by a user holding CORRIGE_INFO_CFDI.
            ' In that case the action flag becomes 10 instead of Actualizar and loading continues;
            ' without the permission the handler stops.
            If ChecaPermisoDeUsuario(Glb_Usuario, "CORRIGE_INFO_CFDI") Then
                AccionMovimientoCob = 10
            Else
                ' Mando el Mensaje de Nopermiso
                MsgBox("No Tienes Permiso de Realizar Esta Operacion ( CORRIGE_INFO_CFDI ) ", vbCritical, "Permiso Denegado")
                Exit Sub
            End If
        End If
        If TraerDatosMovimientoCobranza(MovimientoCob) Then
            DesActivaAcciones()
            ActivaOpciones()
            ActivaControles()
            ' The client field and its search button stay locked in modify mode, so the deposit
            ' keeps its client.
            TxtCliente.Enabled = False
            BtnBuscarCliente.Enabled = False
            ResetTABS()
            Me.Text = " Modificar Deposito ( " & Trim(MovimientoCob) & " ) "
        Else
            MsgBox("El Documento Seleccionado No Se Localizo, Refresca Datos e Intenta de Nuevo", vbCritical, "DOCUMENTO no Localizado")
        End If
    End Sub

    ''' <summary>
    ''' Opens the selected document with its controls disabled after loading. Unlike modify, no
    ''' status check is made, so a document in any status can be consulted.
    ''' </summary>
    Private Sub cmdConsultar_Click(sender As System.Object, e As System.EventArgs) Handles cmdConsultar.Click
        If Grid.Rows.Count < 1 OrElse Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColMovimiento").Value Is Nothing Then
            MsgBox("Selecciona Una Celda Valida e Intenta de Nuevo La Funcion", vbInformation, "Celda Invalida")
            Exit Sub
        End If

        AccionMovimientoCob = Accion.Consultar   ' Consulta Registro
        MovimientoCob = Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColMovimiento").Value.ToString()

        If TraerDatosMovimientoCobranza(MovimientoCob) Then
            DesActivaControles()
            ActivaOpciones()
            DesActivaAcciones()
            ResetTABS()
            Me.Text = " Consultando Deposito ( " & Trim(MovimientoCob) & " ) "
        Else
            MsgBox("El DOCUMENTO Seleccionado no se localizo, refresca los datos e intenta de nuevo", vbCritical, "DOCUMENTO no Localizado")
        End If
    End Sub
    ''' <summary>
    ''' Cancels, or requests cancellation of, the current row's document depending on its status as
    ''' read from the database. Errors jump to FalloEliminar, which only shows the message.
    ''' </summary>
    Private Sub cmdEliminar_Click(sender As System.Object, e As System.EventArgs) Handles cmdEliminar.Click

        AccionMovimientoCob = Accion.Borrar ' Eliminar Registro
        On Error GoTo FalloEliminar

        Dim IndexRow As Integer = Grid.CurrentRow.Index
        If IndexRow < 0 Then
            MsgBox("Selecciona Una Celda Valida e Intenta de Nuevo La Funcion", vbInformation, "Celda Invalida")
            Exit Sub
        End If
        MovimientoCob = Grid.Rows(IndexRow).Cells("ColMovimiento").Value

        ' The returned array is read by position: element 0 equal to "0" means not found, 1 is the
        ' status, 2 the client, 4 the authorizer and 5 the action.
        Dim resp() As String = DameEstatusCLI_EdoCta(MovimientoCob)
        If resp(0) = "0" Then
            MsgBox("No se ha podido localizado informacion para el movimiento : " & MovimientoCob, vbExclamation, "Error al verificar datos del Movimiento")
            Exit Sub
        End If
        EstatusMovimientoCob = resp(1)
        Dim id_cliente As String = resp(2)
        sAutorizado = resp(4)
        sAccion = resp(5)
        ' valida regla de negocios 
        If EstatusMovimientoCob = "CAPTURA" Then
            ' CAPTURA documents are cancelled directly after a confirmation and a reason. The
            ' status comparisons are exact, so any status other than CAPTURA or ACTUALIZAD leads
            ' to no action.
            If MsgBox("Deseas Eliminar  el Movimiento de Cobranza : " & Trim(MovimientoCob) & " ?", vbQuestion + vbYesNo, "Confirmar") = vbNo Then
                Exit Sub
            End If
            ' cancelar registro 
            Dim RazonCnx As String = InputBox("Razon de Cancelacion:", "Cancelar Movimiento : " & MovimientoCob.Trim)

            ' A blank reason aborts the cancellation; this includes pressing Cancel, because
            ' InputBox then returns an empty string.
            If RazonCnx.Trim.Length = 0 Then
                MsgBox("La operacion solicitada ha sido cancelada ", vbInformation, "Cancelacion de Movimiento")
                Exit Sub
            End If

            ' Reasons are limited to 200 characters after trimming: 201 characters stops here,
            ' while 200 passes.
            If RazonCnx.Trim.Length > 200 Then
                MsgBox("La Razon de cancelacion  es demasiado extensa, intente nuevamente ", vbInformation, "Cancelacion de Movimiento")
                Exit Sub
            End If

            ' The grid is reloaded only when the cancellation call returns True, so the new status
            ' then appears in the list.
            If CLI_SP_CancelaRegistroCobranza(MovimientoCob.Trim, RazonCnx.Trim) = True Then
                MsgBox("El movimiento " & MovimientoCob.Trim & " se cancelo satisfactoriamente ", vbExclamation, "Atencion")
                RellenaGrid()
            End If

        ElseIf EstatusMovimientoCob = "ACTUALIZAD" Then
            ' ver si ya se ha enviado una solicitud 
            If ExisteCliSolicitudAutorizacion(MovimientoCob, "CLI_EdoCta", "CANCELAR") = True Then
                ' An ACTUALIZAD document is not cancelled here; a request is sent instead. If a
                ' CANCELAR request on CLI_EdoCta already exists, the user must confirm sending
                ' another one.
                If MsgBox("Ya existe una Solicitud de Cancelacion previa pendiente de revisar. ¿Deseeas enviar otra nuevamente? ", vbQuestion + vbYesNo, "Solicitud de Autorizacion ") = MsgBoxResult.No Then Exit Sub
            End If
            ' The request form is filled from the selected grid row and shown modally. Its amount
            ' is the formatted text from ColTotal, not the raw number.
            With FrmCliSolicitaAutorizacion
                .txtTipoAutorizacion.Text = "CANCELAR"
                .txtDocumento.Text = Grid.Rows(IndexRow).Cells("ColTipo").Value
                .txtId_Cliente.Text = Grid.Rows(IndexRow).Cells("ColId_Cliente").Value
                .TxtCliente.Text = Grid.Rows(IndexRow).Cells("ColNombreCliente").Value
                .txt_Id_Sucursal.Text = Grid.Rows(IndexRow).Cells("ColId_Sucursal").Value
                .txtTotal.Text = Grid.Rows(IndexRow).Cells("ColTotal").Value
                .txtTabla.Text = "CLI_EdoCta"
                .txtMovimiento.Text = MovimientoCob
                .txtConcepto.Text = Grid.Rows(IndexRow).Cells("ColConcepto").Value
                .txtFechaSolicitud.Text = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")
                .BackColor = Color.Maroon
                .Opacity = 0.9
                .ShowDialog()
            End With

        End If

        Exit Sub
FalloEliminar:
        MsgBox(Err.Description, vbOKOnly, "Error ( Cancelar Registro Cobranza )")

    End Sub


    ''' <summary>
    ''' Loads one document, matched on Glb_Id_Empresa and the given document number, into the edit
    ''' controls. Returns True only when a row was found; it returns False on no match or on error,
    ''' and an error also shows a message.
    ''' </summary>
    Public Function TraerDatosMovimientoCobranza(ByVal MovimientoCob As String) As Boolean
        On Error GoTo FalloTraerDatos

        ' iOpcEx1 is set to 0 at the start and to 1 only after a successful load, marking whether
        ' the controls hold a loaded document.
        iOpcEx1 = 0

        Dim Sql As String = ""
        Sql = ""

        ' Coalesce supplies defaults for missing values: MXN for currency, '99' for the payment
        ' form, 0 for the amounts and the dollar-payment flag, and empty text elsewhere.
        Sql = " Select C.id_cliente, C.nombre, "
        Sql = Sql & " C.rfc, "
        Sql = Sql & "     S.fecha,S.fechapoliza,S.apl_contable, "
        Sql = Sql & "     S.Cve_Documento as movimiento, "
        Sql = Sql & "     S.Id_CuentaBancos, s.id_sucursal, s.sEstatus AS ESTATUS, s.concepto, s.total,coalesce(s.total_mn,0) as total_mn,coalesce(s.total_ext,0) as  total_ext,"
        Sql = Sql & " s.apl_contable, s.poliza,"
        Sql = Sql & " Coalesce(s.c_Moneda,'MXN') as c_Moneda, s.tcambio, s.iva, s.tipocartera, B.id_banco,"
        Sql = Sql & " Coalesce(S.ChkPagoDls ,0) ChkPagoDls,"
        Sql = Sql & " Coalesce(s.referencia,'') as Referencia,Coalesce(S.c_FormaPago,'99') as c_FormaPago,Coalesce(S.NoCtaPago,'') as NoCtaPago,Coalesce(S.BancoOrigen,'')as BancoOrigen, coalesce(s.RfcBancoOrigen,'') as RfcBancoOrigen,"
        ' Aplicado is the sum of abono over the active (estatus 1) CLIAPLICACION rows applied by
        ' this document, or 0 when there are none.
        Sql = Sql & " (Select CoalEsce (Sum(abono),0) From CLIAPLICACION "
        Sql = Sql & "    Where cve_aplico=s.Cve_Documento and estatus=1) As Aplicado "
        Sql = Sql & " From CLI_EdoCta S "
        Sql = Sql & " INNER JOIN Clientes C on C.Id_Cliente=S.Id_Cliente"
        Sql = Sql & " INNER JOIN Ctabancos B on S.id_cuentabancos=B.id_cuenta  and B.Id_Empresa=S.Id_Empresa"
        Sql = Sql & " Where s.id_empresa=@Id_Empresa"
        Sql = Sql & " And s.Cve_Documento =@Movimiento"

        Dim Cmd As New SqlClient.SqlCommand(Sql, Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Id_Empresa", Glb_Id_Empresa.Trim)
        ' A Nothing argument becomes an empty string, so the parameter always carries a value and
        ' such a key matches no document.
        Cmd.Parameters.AddWithValue("@Movimiento", If(MovimientoCob, ""))
        Dim Dr As SqlClient.SqlDataReader
        Dr = Cmd.ExecuteReader
        TraerDatosMovimientoCobranza = False
        If Dr.HasRows Then

            ' Each row read overwrites the controls, so if several rows matched, the last one
            ' would win.
            Do While Dr.Read
                TxtCliente.Text = Trim(Dr.Item("Id_Cliente"))
                TxtRfcCliente.Text = Trim(Dr.Item("Rfc"))
                TxtNombreCliente.Text = Trim(Dr.Item("Nombre"))
                TxtConcepto.Text = Dr.Item("Concepto").ToString.Trim

                CboBancos.SelectedValue = Dr.Item("id_banco")
                ' Only the date part is kept; the time of day is dropped.
                DpFecha.Value = CDate(Dr.Item("Fecha")).Date
                dpFContable.Value = CDate(Dr.Item("FechaPoliza")).Date
                cboSucursal.Text = Trim(Dr.Item("id_sucursal"))
                txtMovimiento.Text = Trim(Dr.Item("Movimiento"))

                CboCuentas.SelectedValue = Dr.Item("Id_CuentaBancos")
                txtRfcBanco.Text = Dr.Item("RfcBancoOrigen")
                CboMoneda.SelectedValue = Trim(Dr.Item("c_moneda"))
                txtTipoCambio.Text = Trim(Dr.Item("tcambio"))

                ' ChkPagoDls is coalesced to 0, so the box is ticked only for a stored 1.
                chkPagoDls.Checked = IIf(Dr.Item("ChkPagoDls") = 1, True, False)

                ' For MXN, total is the peso amount and total_ext the foreign one; otherwise total
                ' is the foreign amount and total_mn the peso equivalent. For example, a USD
                ' deposit with total 100 and total_mn 1850 shows 100.00 in dollars and 1,850.00 in
                ' pesos.
                If UCase(Trim(CboMoneda.SelectedValue)) = "MXN" Then
                    TxtTotalDepositoPesos.Text = FormatCurrency(Dr.Item("total"))
                    TxtTotalDepositoDolares.Text = FormatCurrency(Dr.Item("total_ext"))
                Else
                    TxtTotalDepositoDolares.Text = FormatCurrency(Dr.Item("total"))
                    TxtTotalDepositoPesos.Text = FormatCurrency(Dr.Item("total_mn"))
                End If

                TxtImporteAplicado.Text = CDbl(Dr.Item("Aplicado"))
                ' The pending amount is the document total minus the amount already applied: a
                ' total of 1000 with 400 applied leaves 600.
                TxtImporteXaplicar.Text = CDbl(Dr.Item("Total")) - CDbl(Dr.Item("Aplicado"))
                txtEstatus.Text = Dr.Item("estatus").ToString.Trim.ToUpper
                lblPoliza.Text = Dr.Item("Poliza").ToString.Trim.ToUpper

                CboFormaPago.SelectedValue = Dr.Item("c_FormaPago")
                txtNoCtaPago.Text = Dr.Item("NoCtaPago").ToString.Trim

                ' This second assignment replaces the id_banco selection made above, so the combo
                ' ends on the BancoOrigen value.
                CboBancos.SelectedValue = Dr.Item("BancoOrigen")

            Loop
            ' The reader is closed before the follow-up loaders run. While a reader is open, its
            ' connection cannot run other commands unless multiple active result sets are enabled.
            Dr.Close()
            TraerDatosMovimientoCobranza = True
            iOpcEx1 = 1
            ' The frame turns light green only for ACTUALIZAD and white for every other status.
            If UCase(txtEstatus.Text) <> "ACTUALIZAD" Then
                FrameVenta.BackColor = Color.White
            Else
                FrameVenta.BackColor = Color.LightGreen
            End If

            ' RellenaGridPoliza reads the policy number from lblPoliza, so it must run after that
            ' label is filled above.
            RellenaGridDetalle(MovimientoCob)
            RellenaGridPoliza(lblPoliza.Text)

            TraerListCFDIRelacionados(MovimientoCob)

        End If
        Dr.Close()
        Cmd = Nothing
        Dr = Nothing

        Exit Function
' Dr is checked before closing because the error may come before ExecuteReader assigns it.
FalloTraerDatos:
        Cmd = Nothing
        If Not Dr Is Nothing Then Dr.Close()
        Dr = Nothing
        TraerDatosMovimientoCobranza = False
        MsgBox(Err.Description, vbOKOnly, "Error ( TraerDatosMovimientoCobranza )")

    End Function

End Class
