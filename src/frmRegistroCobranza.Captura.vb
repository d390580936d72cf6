' Loads and saves customer payment (collection) records on this form. TraerListCFDIRelacionados,
' RellenaGridDetalle and RellenaGridPoliza each run one parameterised query and copy the rows into
' a list or grid. dtRelCfdi is the one table shared across them: it is filled here and later sent
' with the save. CmdAceptar_Click checks the captured fields, picks a stored-procedure call by the
' current AccionMovimientoCob value, and then either keeps the form in edit mode or returns it to
' browse state. The client lookups fill NetVariables globals through Conexiones, and
' CargaDatosCliente then copies those globals into the form, so it must run after the lookup.
Imports System.Data
Imports System.Data.SqlClient
Imports lib_q
Imports EPPlus
Imports OfficeOpenXml

Partial Public Class frmRegistroCobranza
    Inherits System.Windows.Forms.Form

#Region "Variables y SubRutinas"

    ''' <summary>
    ''' Fills dtRelCfdi with the related CFDI rows of one movement and binds them to
    ''' listCfdiRelacionados. CmdAceptar_Click later passes the same table to
    ''' CLI_SP_ActualizaCFDI_Relacionados, so whatever this leaves in it is what gets saved.
    ''' </summary>
    Sub TraerListCFDIRelacionados(Movimiento As String)
        On Error GoTo ErrorTrae

        Dim strSQL2 As String
        strSQL2 = "  Select Cve_Documento,Cve_Documento_Rel,UUID_Rel "
        strSQL2 = strSQL2 & " FROM Cli_CFDI_Relacionados   "
        strSQL2 = strSQL2 & " where Cve_Documento = @Movimiento"

        Dim LCommand2 As New SqlClient.SqlCommand(strSQL2, Conexiones.Glb_cnnServer())
        ' A Nothing movement is sent as an empty string instead of a null parameter.
        LCommand2.Parameters.AddWithValue("@Movimiento", If(Movimiento, ""))

        Dim LDreDatos2 As SqlDataReader = LCommand2.ExecuteReader()
        ' The table is cleared before reading so the list never mixes relations from a previously
        ' loaded movement.
        dtRelCfdi.Rows.Clear()

        If LDreDatos2.HasRows() Then

            While LDreDatos2.Read()
                Dim NewRen2 As DataRow = dtRelCfdi.NewRow()

                NewRen2("Cve_Documento") = LDreDatos2("Cve_Documento")
                NewRen2("Cve_Documento_Rel") = LDreDatos2("Cve_Documento_Rel")
                NewRen2("UUID_Rel") = LDreDatos2("UUID_Rel")

                dtRelCfdi.Rows.Add(NewRen2)
            End While

            listCfdiRelacionados.DataSource = dtRelCfdi
            ' The list shows the related document key, while SelectedValue returns its UUID.
            listCfdiRelacionados.DisplayMember = "Cve_Documento_Rel"
            listCfdiRelacionados.ValueMember = "UUID_Rel"

        Else
            ' With no rows the list is unbound, even though dtRelCfdi is left empty rather than
            ' removed.
            listCfdiRelacionados.DataSource = Nothing
        End If

        LDreDatos2.Close()
        LDreDatos2 = Nothing

        LCommand2 = Nothing

        Exit Sub
ErrorTrae:
        Me.Cursor = Cursors.Default

        LCommand2 = Nothing

        LDreDatos2 = Nothing

        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( TraerListCFDIRelacionados )")
    End Sub

    ''' <summary>
    ''' Shows every application row whose CVE_APLICO equals the given movement, joined to CLI_EdoCta
    ''' for the due and payment dates. Each row is coloured by its status.
    ''' </summary>
    Sub RellenaGridDetalle(Movimiento As String)
        On Error GoTo ErrorRe
        Dim strSQL As String

        ' DiasVencidos counts days from the due date to the payment date, using today when there
        ' is no payment date. For example, due on the 1st and paid on the 11th gives 10; an unpaid
        ' row not yet due gives a negative number.
        strSQL = " Select  A.cve_movimiento as MovimientoAplicacion,A.Fecha_Documento,A.Fecha_Aplicacion,A.cve_documento as Documento,C.FechaVence as Fecha_Vence,Coalesce(C.FechaPago,getdate()) as Fecha_Pago,DATEDIFF(D,C.fechavence,coalesce(C.FechaPago,getdate()) ) As DiasVencidos, "
        ' The status code is turned into text here (1 gives ACTUALIZAD, 0 gives CANCELADO,
        ' anything else gives CAPTURA). The colour checks below compare against these exact
        ' literals.
        strSQL = strSQL & " Case A.estatus When 1 then 'ACTUALIZAD' WHEN 0 THEN 'CANCELADO' ELSE 'CAPTURA' END AS ESTATUS,A.Parcialidad,"
        strSQL = strSQL & " A.cve_aplico as  Movimiento,A.numero as NoAplicacion,A.Cargo,A.Abono,A.Id_Usuario,A.Fum"
        strSQL = strSQL & " from cliaplicacion A Inner join CLI_EdoCta C on C.cve_documento = A.cve_documento "
        strSQL = strSQL & " where "
        strSQL = strSQL & " A.CVE_APLICO= @Movimiento"

        Dim cmmd As New SqlClient.SqlCommand(strSQL, Conexiones.Glb_cnnServer())
        cmmd.Parameters.AddWithValue("@Movimiento", Movimiento.Trim)

        Dim LDreDatos As SqlDataReader = cmmd.ExecuteReader()
        Dim Renglones As Integer = 0

        Me.Cursor = Cursors.WaitCursor

        GridAplicaciones.Rows.Clear()
        Dim ImporteXcliente As String = ""
        Dim conta As Integer = 0

        Dim sNombreCliente As String = ""

        Barra.Value = 0

        If LDreDatos.HasRows Then

            While LDreDatos.Read()

                Barra.Value = Renglones

                ' Fifteen values are added by position, so their order must match the column order
                ' defined in GridAplicaciones.
                GridAplicaciones.Rows.Add(
                    Trim(LDreDatos("MovimientoAplicacion")).Trim,
                    Format(LDreDatos("Fecha_Documento"), "dd/MMM/yyyy"),
                    LDreDatos("Parcialidad"),
                    Format(LDreDatos("Fecha_Vence"), "dd/MMM/yyyy"),
                    Format(LDreDatos("Fecha_Pago"), "dd/MMM/yyyy"),
                    LDreDatos("DiasVencidos"),
                    Trim(LDreDatos("Documento")),
                    Format(LDreDatos("Fecha_Aplicacion"), "dd/MMM/yyyy"),
                    Trim(LDreDatos("Movimiento")),
                    LDreDatos("NoAplicacion"),
                    LDreDatos("Estatus"),
                    FormatNumber(LDreDatos("Cargo"), 2),
                    FormatNumber(LDreDatos("Abono"), 2),
                    Trim(LDreDatos("id_Usuario")),
                    Format(LDreDatos("Fum"), "dd/MM/yyyy HH:mm:ss"))


                ' ACTUALIZAD rows are sky blue and CAPTURA rows are light green. Every other
                ' status, which here means CANCELADO, is maroon with white text.
                If LDreDatos("Estatus").ToString.Trim.ToUpper = "ACTUALIZAD" Then

                    GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightSkyBlue
                    GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.Black
                Else
                    If LDreDatos("Estatus").ToString.Trim.ToUpper = "CAPTURA" Then
                        GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightGreen
                        GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.DarkBlue
                    Else
                        GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.BackColor = Color.Maroon
                        GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.White
                    End If

                End If
                ' Cells are found by column name, so ColCve_Aplico, Documento, Abono and Cargo
                ' must exist in the grid or the handler below is reached.
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("ColCve_Aplico").Style.BackColor = Color.Yellow
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Documento").Style.BackColor = Color.LightSeaGreen
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("ColCve_Aplico").Style.ForeColor = Color.Black
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Documento").Style.ForeColor = Color.White
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Abono").Style.BackColor = Color.LightGreen
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Abono").Style.ForeColor = Color.Black
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Cargo").Style.BackColor = Color.LightPink
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Cargo").Style.ForeColor = Color.Black

                Renglones = Renglones + 1
                ' Maximum is raised before Value because a ProgressBar rejects a Value above its
                ' Maximum. The total row count is unknown while reading a forward-only reader.
                Barra.Maximum = Barra.Value + 1
                Barra.Value = Barra.Value + 1

            End While
        End If
        Me.Cursor = Cursors.Default
        LDreDatos.Close()
        LDreDatos = Nothing

        cmmd = Nothing
        Exit Sub
ErrorRe:
        Me.Cursor = Cursors.Default

        cmmd = Nothing

        ' The reader is closed only if ExecuteReader got far enough to create it.
        If Not LDreDatos Is Nothing Then LDreDatos.Close()
        LDreDatos = Nothing

        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenaGridDetalle )")
    End Sub

    ''' <summary>
    ''' Loads the accounting entry lines of one poliza into GridPoliza. The source depends on the
    ''' form's status: PolizasCapturaDet for anything other than ACTUALIZAD, and polizasdet joined
    ''' to cuentasctb once updated.
    ''' </summary>
    Sub RellenaGridPoliza(sPoliza As String)

        On Error GoTo ErrorRe

        Dim strSQL As String


        ' The Select * branch must also return a nomcuenta column, because the row loop reads it
        ' in both cases; without it the read fails and the error message is shown.
        If UCase(txtEstatus.Text) <> "ACTUALIZAD" Then
            strSQL = " Select * From PolizasCapturaDet "
            strSQL = strSQL + " Where Poliza = @Poliza"
            strSQL = strSQL + " Order By Renglon"
        Else
            strSQL = ""

            strSQL = strSQL & " SELECT polizasdet.*,              "
            strSQL = strSQL & " cuentasctb.nombre AS nomcuenta    "
            strSQL = strSQL & " From polizasdet, cuentasctb       "
            ' The join matches both company and account id, so an account name is taken only from
            ' the same company's chart of accounts.
            strSQL = strSQL & " Where polizasdet.id_empresa = cuentasctb.id_empresa "
            strSQL = strSQL & " And Polizasdet.id_cuentactb = cuentasctb.id_cuentactb "

            strSQL = strSQL + " And Poliza = @Poliza "
            strSQL = strSQL & " Order By Renglon                  "
        End If


        Dim cmmd As New SqlClient.SqlCommand(strSQL, Conexiones.Glb_cnnServer())
        cmmd.Parameters.AddWithValue("@Poliza", sPoliza.Trim)
        Dim LDreDatos As SqlDataReader = cmmd.ExecuteReader()
        Dim Renglones As Integer = 0

        Me.Cursor = Cursors.WaitCursor

        GridPoliza.Rows.Clear()

        Barra.Value = Renglones

        If LDreDatos.HasRows Then

            While LDreDatos.Read()

                GridPoliza.Rows.Add(
                    LDreDatos("renglon"),
                    Trim(LDreDatos("id_cuentactb")),
                    Trim(LDreDatos("nomcuenta")),
                    FormatNumber(LDreDatos("debe"), 2),
                    FormatNumber(LDreDatos("haber"), 2),
                    Trim(LDreDatos("Referencia")),
                    Trim(LDreDatos("Concepto")))

                ' The same status test picks the row colours: slate gray for captured lines, light
                ' yellow for updated ones.
                If UCase(txtEstatus.Text) <> "ACTUALIZAD" Then
                    GridPoliza.Rows(GridPoliza.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightSlateGray
                    GridPoliza.Rows(GridPoliza.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.Black
                Else
                    GridPoliza.Rows(GridPoliza.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightYellow
                    GridPoliza.Rows(GridPoliza.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.DarkBlue
                End If

                Renglones = Renglones + 1

                Barra.Maximum = Barra.Value + 1
                Barra.Value = Barra.Value + 1

            End While
        End If
        Me.Cursor = Cursors.Default
        Barra.Value = Barra.Maximum

        ' The window title reports the loaded count, e.g. three lines give "(3) Renglones".
        Me.Text = My.Application.Info.ProductName & " (" & Renglones & ") Renglones "

        LDreDatos.Close()
        LDreDatos = Nothing

        cmmd = Nothing

        Exit Sub
ErrorRe:
        Me.Cursor = Cursors.Default

        cmmd = Nothing

        If Not LDreDatos Is Nothing Then LDreDatos.Close()
        LDreDatos = Nothing

        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenaGridPoliza )")
    End Sub

#End Region

    ''' <summary>
    ''' Saves the payment record according to AccionMovimientoCob: insert for Agregar, modify for
    ''' Actualizar, and CLI_SP_CorrigeIngoCFDI_Pago for the value 10. Every path returns early on a
    ''' failed validation or a failed result.
    ''' </summary>
    Private Sub CmdAceptar_Click(sender As Object, e As EventArgs) Handles CmdAceptar.Click
        Dim Estatus, Movimiento As String
        Dim Resultado(), msjRelCFDI(2) As String
        Dim strArg(19) As String


        ' Except in mode 10, a record that already has application rows is not saved again; the
        ' button behaves as Cancel instead.
        If AccionMovimientoCob <> 10 Then
            If GridAplicaciones.Rows.Count > 0 Then
                CmdCancela_Click(sender, e)
                Exit Sub
            End If
        End If


        ' These required-field checks run only when adding or modifying; mode 10 skips them.
        If AccionMovimientoCob = Accion.Agregar Or AccionMovimientoCob = Accion.Actualizar Then
            If TxtCliente.Text.Trim.Length <= 0 Then
                MsgBox("No es posible registrar una cotizacion sin haber especificado el cliente, Verifica Codigo de Cliente Para Continuar", MsgBoxStyle.Critical, "Cliente Incorrecto para Cotizacion")
                TxtCliente.Focus()
                Exit Sub
            End If
            If NetVariables.Glb_Id_Empresa.Trim.Length <= 0 Then
                MsgBox("No es posible registrar una cotizacion sin haber especificado la Empresa, Favor de Verificar", MsgBoxStyle.Critical, "Empresa Incorrecta")
                Exit Sub
            End If
            If cboSucursal.Text.Trim.Length <= 0 Then
                MsgBox("No es posible registrar una cotizacion sin haber especificado la sucursal, Favor de Verificar", MsgBoxStyle.Critical, "Sucursal Incorrecta")
                cboSucursal.Focus()
                Exit Sub
            End If
            If TxtConcepto.Text.Trim.Length <= 0 Then
                MsgBox("El Campo Concepto es obligatorio", MsgBoxStyle.Critical, "Concepto Incorrecto")
                TxtConcepto.Focus()
                Exit Sub
            End If

            ' An empty exchange rate defaults to 1 before it is sent in the argument array.
            If Not txtTipoCambio.Text.Length > 0 Then txtTipoCambio.Text = 1
            If (CboCuentas.Text.Trim.Length <= 0) Then
                MsgBox("Debes especificar la Cuenta Bancaria de Registro Cobranza", MsgBoxStyle.Critical, "Cuenta Bancaria de Registro Cobranza")
                CboCuentas.Focus()
                Exit Sub
            End If

            ' A missing payment form selects the first entry and stops, so the user must press the
            ' button again to save.
            If (CboFormaPago.Text.Trim.Length <= 0) Or (Len(RTrim(CboFormaPago.SelectedValue)) <= 0) Then
                CboFormaPago.SelectedIndex = 0
                Exit Sub
            End If
        End If

        Dim Importe As Double

        If UCase(Trim(CboMoneda.SelectedValue)) <> "MXN" Then
            If TxtTotalDepositoDolares.Text.Trim.Length > 0 Then Importe = TxtTotalDepositoDolares.Text
        Else
            If TxtTotalDepositoPesos.Text.Trim.Length > 0 Then Importe = TxtTotalDepositoPesos.Text
        End If
        ' Only zero is rejected, and an empty field counts as zero. The amount comes from the
        ' dollar field when the currency is not MXN, otherwise from the peso field.
        If Importe = 0 Then
            MsgBox("Debes especificar el monto del Registro de Cobranza", MsgBoxStyle.Critical, "Monto Incorrecto")
            Exit Sub
        End If
        ' Each branch fills strArg in its own positional layout; the procedure called must read
        ' the same positions.
        Select Case AccionMovimientoCob
            Case Accion.Agregar  'Alta
                ' For an insert, Resultado(2) holds the status (0 is success) and Resultado(0)
                ' holds the new movement key.
                ReDim Resultado(4)
                strArg(0) = NetVariables.Glb_Id_Empresa.Trim
                strArg(1) = cboSucursal.Text.Trim
                strArg(2) = Conexiones.Pub_FechayHora_Str(DpFecha.Value, 0)
                strArg(3) = TxtCliente.Text.Trim
                strArg(4) = TxtConcepto.Text.Trim.ToUpper
                strArg(5) = CboBancos.Text
                strArg(6) = txtNoCtaPago.Text
                strArg(7) = Trim(txtOperacion.Text)
                strArg(8) = CboCuentas.SelectedValue
                strArg(9) = cboUsoCfdi.SelectedValue
                strArg(10) = txtCveProdServ.Text
                strArg(11) = CboFormaPago.SelectedValue
                strArg(12) = CboUnidadVta.Text
                strArg(13) = Trim(CboMoneda.SelectedValue)
                strArg(14) = txtTipoCambio.Text
                strArg(15) = TxtTotalDepositoPesos.Text
                strArg(16) = TxtTotalDepositoDolares.Text
                strArg(17) = ""
                strArg(18) = Conexiones.Pub_FechayHora_Str(dpFContable.Value, 0)
                strArg(19) = IIf(chkPagoDls.Checked, 1, 0)

                Resultado = Conexiones.CLI_SP_InsertaRegistroPago(strArg)
                If Val(Resultado(2)) = 0 Then
                    txtMovimiento.Text = Resultado(0)
                    MsgBox("El Registro de Cobranza " & Trim(txtMovimiento.Text) & "   Ha Sido Dado De Alta Correctamente", MsgBoxStyle.Information, "Registo Cobranza")

                    ' The CFDI relations are saved only after the insert succeeds, because they
                    ' need the new movement key. A failure here only warns; the payment stays
                    ' recorded.
                    msjRelCFDI = Conexiones.CLI_SP_ActualizaCFDI_Relacionados(dtRelCfdi, txtMovimiento.Text, cboTipoRelacionCFDI.SelectedValue, dtAplicaciones)
                    If Val(msjRelCFDI(0)) <> 0 Then
                        MsgBox("Error al intentar Relacionar los CFDI de la lista " & Trim(msjRelCFDI(1)), MsgBoxStyle.Information, "Error CFDI Relacionados")
                    End If


                    Me.Cursor = Cursors.Default
                    FrameArticulos.Enabled = True
                    ' Switching to Actualizar and exiting keeps the form open in edit mode so the
                    ' new payment can be applied, skipping the reset at the end.
                    AccionMovimientoCob = Accion.Actualizar
                    TxtImporteXaplicar.Text = TxtTotalDepositoPesos.Text
                    ActivaControles()
                    Exit Sub
                Else
                    MsgBox("El Registro de Cobranza no pudo ingresarse Correctamente, verifique informacion e intente nuevamente ", MsgBoxStyle.Information, "Registo Cobranza")
                    Exit Sub
                End If
            Case Accion.Actualizar 'Modificacion
                ' Modification uses a shorter layout (positions 0 to 15); positions 16 to 19 stay
                ' Nothing. Its status comes back in Resultado(0), not Resultado(2).
                ReDim Resultado(2)
                strArg(0) = NetVariables.Glb_Id_Empresa.Trim
                strArg(1) = txtMovimiento.Text.Trim
                strArg(2) = CboCuentas.SelectedValue

                strArg(3) = TxtConcepto.Text.Trim.ToUpper
                strArg(4) = Conexiones.Pub_FechayHora_Str(DpFecha.Value, 0)
                strArg(5) = CboMoneda.SelectedValue
                strArg(6) = txtTipoCambio.Text
                strArg(7) = TxtTotalDepositoPesos.Text
                strArg(8) = CboFormaPago.SelectedValue
                strArg(9) = txtNoCtaPago.Text
                strArg(10) = CboBancos.Text
                strArg(11) = txtRfcBanco.Text
                strArg(12) = ""
                strArg(13) = TxtTotalDepositoDolares.Text
                strArg(14) = Conexiones.Pub_FechayHora_Str(dpFContable.Value, 0)
                strArg(15) = IIf(chkPagoDls.Checked, 1, 0)

                ' Nothing is sent unless the user confirms the change.
                If MsgBox("Deseas Modificar el Registro de Cobranza : " & Trim(txtMovimiento.Text) & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirmar") = MsgBoxResult.No Then
                    Exit Sub
                End If


                Resultado = Conexiones.CLI_SP_ModificaRegistroPago(strArg)
                If Val(Resultado(0)) = 0 Then
                    MsgBox("El Registro de Cobranza " & Trim(txtMovimiento.Text) & "   Ha Sido Modificado Correctamente", MsgBoxStyle.Information, "Registo Cobranza")

                    msjRelCFDI = Conexiones.CLI_SP_ActualizaCFDI_Relacionados(dtRelCfdi, txtMovimiento.Text, cboTipoRelacionCFDI.SelectedValue, dtAplicaciones)
                    If Val(msjRelCFDI(0)) <> 0 Then
                        MsgBox("Error al intentar Relacionar los CFDI de la lista " & Trim(msjRelCFDI(1)), MsgBoxStyle.Information, "Error CFDI Relacionados")
                    End If

                    Me.Cursor = Cursors.Default
                    FrameArticulos.Enabled = True
                    AccionMovimientoCob = Accion.Actualizar
                    ' Here the amount still to apply is the currency-dependent Importe computed
                    ' above. The Agregar branch copies the peso total instead.
                    TxtImporteXaplicar.Text = Importe
                    ActivaControles()

                Else
                    MsgBox("El Resgitro de Cobranza no se actualizo verifique informacion  ", MsgBoxStyle.Information, "Error al Actualizar Registro")
                    Exit Sub
                End If
            Case 10
                ' Mode 10 reuses the insert's twenty-position layout, but position 0 carries the
                ' existing movement key instead of the company. No CFDI relations are saved on
                ' this path.
                ReDim Resultado(4)
                strArg(0) = txtMovimiento.Text.Trim
                strArg(1) = cboSucursal.Text.Trim
                strArg(2) = Conexiones.Pub_FechayHora_Str(DpFecha.Value, 0)
                strArg(3) = TxtCliente.Text.Trim
                strArg(4) = TxtConcepto.Text.Trim.ToUpper
                strArg(5) = CboBancos.Text
                strArg(6) = txtNoCtaPago.Text
                strArg(7) = Trim(txtOperacion.Text)
                strArg(8) = CboCuentas.SelectedValue
                strArg(9) = cboUsoCfdi.SelectedValue
                strArg(10) = txtCveProdServ.Text
                strArg(11) = CboFormaPago.SelectedValue
                strArg(12) = CboUnidadVta.Text
                strArg(13) = Trim(CboMoneda.SelectedValue)
                strArg(14) = txtTipoCambio.Text
                strArg(15) = TxtTotalDepositoPesos.Text
                strArg(16) = TxtTotalDepositoDolares.Text
                strArg(17) = ""
                strArg(18) = Conexiones.Pub_FechayHora_Str(dpFContable.Value, 0)
                strArg(19) = IIf(chkPagoDls.Checked, 1, 0)

                Resultado = Conexiones.CLI_SP_CorrigeIngoCFDI_Pago(strArg)
                If Val(Resultado(2)) = 0 Then
                    txtMovimiento.Text = Resultado(0)
                    MsgBox("El Registro de Cobranza " & Trim(txtMovimiento.Text) & "   Ha Sido Dado De Alta Correctamente", MsgBoxStyle.Information, "Registo Cobranza")
                    Me.Cursor = Cursors.Default
                    ActivaControles()
                Else
                    MsgBox("El Registro de Cobranza no pudo ingresarse Correctamente, verifique informacion e intente nuevamente ", MsgBoxStyle.Information, "Registo Cobranza")
                    Exit Sub
                End If
        End Select
        ' Reached after a successful modification or correction, or when the mode matches no case.
        ' It returns the form to its idle browse state.
        AccionMovimientoCob = 0
        Reset()
        ActivaAcciones()
        DesActivaOpciones()
        DesActivaControles()
        ResetTABS()
    End Sub

    ''' <summary>
    ''' Leaving the client box triggers the branch-specific client lookup, but only while adding or
    ''' modifying and only when a code was typed.
    ''' </summary>
    Private Sub txtCliente_LostFocus(sender As Object, e As EventArgs) Handles TxtCliente.LostFocus
        If TxtCliente.Text.Trim.Length <= 0 Then Exit Sub

        If AccionMovimientoCob = Accion.Agregar Or AccionMovimientoCob = Accion.Actualizar Then
            ' The lookup fills the NetVariables client globals, which CargaDatosCliente reads
            ' next, so the two calls must stay in this order.
            Conexiones.CLI_SP_TraerDatosxClientexSucursal(Trim(cboSucursal.Text), Trim(TxtCliente.Text))
            CargaDatosCliente()
        End If
    End Sub

    ''' <summary>
    ''' Copies the client globals into the form when the last lookup found the client
    ''' (Glb_iExisteCliente = 1). Otherwise the form is reset.
    ''' </summary>
    Private Sub CargaDatosCliente()
        On Error GoTo ErrorTrae
        Dim FormaPago As String
        Dim MetodoPago As String
        Dim i As Integer

        If NetVariables.Glb_iExisteCliente = 1 Then

            TxtNombreCliente.Text = NetVariables.Glb_NombreCliente
            TxtRfcCliente.Text = NetVariables.Glb_RfcCliente
            txtEstatusCliente.Text = NetVariables.Glb_EstatusCliente
            MetodoPago = NetVariables.Glb_c_MetodoDePagoCliente
            ' The CFDI use is cleared, while the payment form takes the client's default from the
            ' lookup.
            cboUsoCfdi.SelectedValue = 0
            CboFormaPago.SelectedValue = (NetVariables.Glb_c_FormaDePagoCliente)
            NetVariables.Glb_iExisteCliente = 1
        Else
            Reset()
        End If

        Exit Sub
ErrorTrae:
        MsgBox(Err.Number.ToString() & Err.Description)
    End Sub

    ''' <summary>
    ''' Reloads the main grid and puts the form back into browse state with the current action
    ''' cleared.
    ''' </summary>
    Private Sub CmdCancela_Click(sender As Object, e As EventArgs) Handles CmdCancela.Click

        RellenaGrid()
        AccionMovimientoCob = 0
        ActivaAcciones()
        DesActivaOpciones()
        DesActivaControles()
        Reset()
        ResetTABS()
        Me.CmdSalir.Enabled = True
        Me.Text = My.Application.Info.ProductName & " Consulta de Documentos de Clientes "
    End Sub

    Private Sub BtnBuscarArticulo_Click(sender As Object, e As EventArgs)
        On Error Resume Next

        frmSelCliente.ShowDialog()

        TxtCliente.Text = NetVariables.Glb_IdCliente

        CargaDatosCliente()


    End Sub

    ''' <summary>
    ''' Opens the client picker filtered to the current branch and all statuses, while adding or
    ''' modifying. The chosen id comes back through NetVariables.Glb_IdCliente.
    ''' </summary>
    Private Sub BtnBuscarCliente_Click(sender As Object, e As EventArgs) Handles BtnBuscarCliente.Click
        ' With Resume Next, a failing step is skipped and the later lookup and load still run.
        On Error Resume Next
        If AccionMovimientoCob = Accion.Agregar Or AccionMovimientoCob = Accion.Actualizar Then
            frmSelCliente.chkValidaSucursal.Checked = True
            frmSelCliente.cmbEstatus.Text = "TODOS"
            frmSelCliente.txtId_Sucursal.Text = Trim(cboSucursal.Text)
            frmSelCliente.ShowDialog()
            TxtCliente.Text = NetVariables.Glb_IdCliente
            ' The picked client is looked up again for the selected branch, so CargaDatosCliente
            ' reads fresh globals rather than those from an earlier lookup.
            Conexiones.CLI_SP_TraerDatosxClientexSucursal(Trim(cboSucursal.Text), Trim(TxtCliente.Text))
            CargaDatosCliente()

        End If
    End Sub
End Class
