' Handles the collection-register form's actions. Grid clicks update or cancel a collection
' movement, or open a policy viewer. Other handlers keep the peso and dollar deposit amounts in
' step with the exchange rate, and load movement totals and accounting-policy rows from SQL
' Server. Values pass between this form and its modal dialogs through shared fields and Glb_
' globals, which are read after each dialog closes. Tab changes go through a one-shot flag:
' ResetTABS sets iSelectTab to 1 before selecting a tab, and SSTab_Selecting lets that one change
' through. ActualizaDatosMovimientoCobranza refreshes the header totals and then reloads the
' detail and policy grids, and several handlers call it after their dialog returns.
Imports System.Data.SqlClient
Partial Public Class frmRegistroCompensasion
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Looks up the clicked row's movement status through DameEstatusCLI_EdoCta, then acts on the
    ''' column clicked. COLACCION runs update or cancel, and COLPOLIZA or COLCPOLIZA opens the
    ''' policy viewer in query mode.
    ''' </summary>
    Private Sub Grid_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellContentClick
        ' A runtime error anywhere below, such as a short status array or an empty cell, jumps to
        ' the message at falla_Local.
        On Error GoTo falla_Local
        Dim Clic_en_Fila As Integer
        Dim sMovimiento As String

        Clic_en_Fila = e.RowIndex
        ' Header clicks report RowIndex -1, and no movement exists there.
        If Clic_en_Fila < 0 Then Exit Sub
        Dim vt() As String
        Dim Razon As String
        sMovimiento = Grid.Rows(Clic_en_Fila).Cells("ColMovimiento").Value
        vt = DameEstatusCLI_EdoCta(sMovimiento)
        ' Only elements 1, 3 and 4 are read, so the returned array needs at least five entries or
        ' the error handler fires.
        EstatusMovimientoCob = vt(1)
        sAutorizado = vt(3)
        sAccion = vt(4)
        If Grid.CurrentCell.RowIndex <= Grid.Rows.Count - 1 And Grid.Rows.Count >= 1 Then
            If Grid.Columns(e.ColumnIndex).Name.ToUpper.Trim = "COLACCION" Then
                ' The action written in the clicked cell replaces the value taken from vt(4).
                sAccion = Grid.Rows(Clic_en_Fila).Cells("COLACCION").Value
                Select Case sAccion
                    Case "ACTUALIZAR"
                        If MsgBox("¿Deseas Actualizar el registro de Cobranza " & sMovimiento & "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Actualizar Movimiento") = vbNo Then
                            Exit Sub
                        End If
                        Dim vt_RegistroActualizado() As String
                        Dim sMsg As String = ""
                        torreVio.Conexiones.Glb_cnnServer().Dispose()
                        vt_RegistroActualizado = CLI_SP_ActualizaRegCobranza(sMovimiento.Trim)
                        ' A first element of 0 means success, and only then is the grid reloaded.
                        If vt_RegistroActualizado(0) = 0 Then
                            MsgBox("El Registro de Cobranza se ha actualizado " & sMovimiento & " satisfactoriamente ", MsgBoxStyle.Information, "Registro Actualizado ")
                            RellenaGrid()
                        Else
                            MsgBox("Ha ocurrido un error al intentar actualiza el Registro de Cobranza : " & sMovimiento.Trim, MsgBoxStyle.Exclamation, "Operacion Cancelada ")
                        End If
                    Case "CANCELAR"
                        ' Cancelling is only offered for status ACTUALIZAD with authorization SI,
                        ' compared after trimming and uppercasing; any other case exits with no
                        ' message.
                        If UCase(Trim(EstatusMovimientoCob)) <> "ACTUALIZAD" Then Exit Sub
                        If UCase(Trim(sAutorizado)) <> "SI" Then Exit Sub
                        If MsgBox("Deseas Cancelar el Movimiento de Cobranza : " & Trim(sMovimiento) & " ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Confirmar") = vbNo Then Exit Sub

                        ' InputBox returns an empty string when the user presses Cancel, so that
                        ' case and an all-blank reason both end in the check below.
                        Razon = InputBox("Razon de Cancelacion:", "Cancelar Movimiento : " & sMovimiento.Trim)

                        If Razon.Trim.Length = 0 Then
                            MsgBox("La operacion solicitada ha sido cancelada ", MsgBoxStyle.Information, "Cancelacion de Movimiento")
                            Exit Sub
                        End If
                        ' Reasons are limited to 200 characters after trimming; the user has to
                        ' click the cell again to retry.
                        If Razon.Trim.Length > 200 Then
                            MsgBox("La Razon de cancelacion  es demasiado extensa, intente nuevamente ", MsgBoxStyle.Information, "Cancelacion de Movimiento")
                            Exit Sub
                        End If
                        If CLI_SP_CancelaRegistroCobranza(sMovimiento.Trim, Razon.Trim) Then
                            MsgBox("El movimiento " & sMovimiento.Trim & " se cancelo satisfactoriamente ", MsgBoxStyle.Exclamation, "Atencion")
                            RellenaGrid()
                        End If
                    Case Else

                End Select
            End If
            If Grid.Columns(e.ColumnIndex).Name.ToUpper.Trim = "COLPOLIZA" Or Grid.Columns(e.ColumnIndex).Name.ToUpper.Trim = "COLCPOLIZA" Then
                ' Both policy columns open the same viewer, each with the policy number from its
                ' own column.
                If Grid.Columns(e.ColumnIndex).Name.ToUpper.Trim = "COLPOLIZA" Then
                    sPoliza = Trim(Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColPoliza").Value.ToString)
                Else
                    sPoliza = Trim(Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColCPoliza").Value.ToString)
                End If
                If Trim(sPoliza) = "" Then Exit Sub
                ' Company, policy and CONSULTA are placed in the viewer's controls before it is
                ' shown modally, so it opens already filled in.
                frmVerCtbPoliza.CmbEmpresa.Text = Glb_Id_Empresa
                frmVerCtbPoliza.TxtPoliza.Text = sPoliza
                frmVerCtbPoliza.TxtAccion.Text = "CONSULTA"
                frmVerCtbPoliza.ShowDialog()
                frmVerCtbPoliza.Close()
                frmVerCtbPoliza = Nothing
            End If
        End If
        Exit Sub
falla_Local:
        MsgBox(Err.Description, vbCritical, "Error " & Err.Number.ToString)
    End Sub
    Private Sub BtnBuscaClienteConsulta_Click(sender As Object, e As EventArgs) Handles BtnBuscaClienteConsulta.Click
        ' Errors from the dialog or the assignments are ignored. The chosen client is read from
        ' Glb_IdCliente and Glb_NombreCliente after the dialog closes.
        On Error Resume Next
        frmSelCliente.ShowDialog()
        TxtClienteConsulta.Text = Glb_IdCliente
        TxtNombreClienteConsulta.Text = Glb_NombreCliente
        cmdRefrescar.Focus()
    End Sub
    ''' <summary>
    ''' Any of the four movement actions goes to the capture tab. If none applies and AccionClientes
    ''' is 0, it goes to the query tab; otherwise the tab stays as it is. iSelectTab is set first
    ''' because SSTab_Selecting cancels every change while it is 0.
    ''' </summary>
    Public Sub ResetTABS()
        If AccionMovimientoCob = Accion.Agregar Or AccionMovimientoCob = Accion.Actualizar Or AccionMovimientoCob = Accion.Consultar Or AccionMovimientoCob = Accion.Borrar Then
            iSelectTab = 1
            Me.SSTab.SelectTab(Me.TabCaptura)
        ElseIf AccionClientes = 0 Then
            iSelectTab = 1
            Me.SSTab.SelectTab(Me.TabConsulta)
        End If
    End Sub
    Private Sub TxtClienteConsulta_LostFocus(sender As Object, e As EventArgs) Handles TxtClienteConsulta.LostFocus
        On Error Resume Next
        If TxtClienteConsulta.Text.Trim.Length <= 0 Then Exit Sub
        ' The name shown is read from Glb_NombreCliente after TraeDatosCliente runs; a blank code
        ' leaves both boxes untouched.
        TraeDatosCliente(TxtClienteConsulta.Text)
        TxtNombreClienteConsulta.Text = Glb_NombreCliente

    End Sub

    Private Sub SSTab_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles SSTab.Selecting
        ' The flag works as a single-use pass: one programmatic change is allowed and the flag
        ' drops back to 0, so clicks on the tab headers are cancelled.
        If iSelectTab = 1 Then
            e.Cancel = False
            iSelectTab = 0
        Else
            ' No permitir cambiar pgina
            e.Cancel = True
        End If

    End Sub
    Private Sub TxtTotalDeposito_LostFocus(sender As Object, e As EventArgs) Handles TxtTotalDepositoPesos.LostFocus
        If TxtTotalDepositoPesos.Text.Trim.Length > 0 Then
            ' Formats the peso amount and derives dollars by dividing by the exchange rate, with
            ' the text converted implicitly. For example, 1000 pesos at a rate of 20 gives 50.00
            ' dollars.
            TxtTotalDepositoPesos.Text = FormatCurrency(TxtTotalDepositoPesos.Text)
            TxtTotalDepositoDolares.Text = FormatCurrency(TxtTotalDepositoPesos.Text / txtTipoCambio.Text)
        End If
    End Sub

    ''' <summary>
    ''' Opens the application dialog in CAPTURA mode for this movement and client, then rereads the
    ''' header so the applied and pending amounts reflect what was applied.
    ''' </summary>
    Private Sub btnAplicar_Click(sender As Object, e As EventArgs) Handles btnAplicar.Click
        On Error GoTo L0
        ' The text is compared with 0 by implicit conversion; non-numeric text raises an error
        ' that is caught at L0.
        If TxtImporteXaplicar.Text <= 0 Then
            MsgBox("El movimiento no cuanta con saldo para realizar una aplicacion ", MsgBoxStyle.Exclamation, "Aplicacion de Saldos")
            Exit Sub
        End If
        frmCliAplicacion.TxtCveMovimiento.Text = txtMovimiento.Text.Trim
        frmCliAplicacion.txtCliente.Text = TxtCliente.Text
        frmCliAplicacion.txtOpcion.Text = "CAPTURA"
        frmCliAplicacion.ShowDialog()
        'Damos un refrescado a la informacion del encabezado
        ActualizaDatosMovimientoCobranza(txtMovimiento.Text.Trim)
        Exit Sub
L0:
        MsgBox(Err.Description, vbCritical, "Error " & Err.Number.ToString)
    End Sub

    ''' <summary>
    ''' Reverses the application in the selected row of GridAplicaciones, unless that row is already
    ''' CANCELADO. The detail grid, policy grid and header are reloaded whether or not the stored
    ''' procedure reports success.
    ''' </summary>
    Private Sub btnDesaplicar_Click(sender As Object, e As EventArgs) Handles btnDesaplicar.Click
        Dim sCveMovimiento As String
        Dim iNumRenglon As Integer
        Dim sEstatus As String
        On Error GoTo L0
        sCveMovimiento = GridAplicaciones.CurrentRow.Cells("ColMovimientoApl").Value.ToString.Trim
        iNumRenglon = GridAplicaciones.CurrentRow.Cells("ColNumero").Value
        sEstatus = GridAplicaciones.CurrentRow.Cells("Estatus").Value
        If sEstatus.Trim.ToUpper = "CANCELADO" Then
            MsgBox("El movimiento de aplicacion ya tiene un estatus de cancelado", MsgBoxStyle.Exclamation, "Cancelar Movimiento de Aplicacion")
            Exit Sub
        End If
        If SP_Desaplicar_TesoCaptura(sCveMovimiento.Trim, iNumRenglon) Then
            MsgBox("La aplicacion de saldos a sido aplicada satisfactoriamente ", MsgBoxStyle.Information, "Actualizacion de Cotizacion")
        End If
        RellenaGridDetalle(txtMovimiento.Text.Trim)
        RellenaGridPoliza(lblPoliza.Text)
        ' The header is refreshed with the MovimientoCob field, while the detail grid above uses
        ' the text in txtMovimiento.
        ActualizaDatosMovimientoCobranza(MovimientoCob)
        Exit Sub
L0:
        MsgBox(Err.Description, vbCritical, "Error " & Err.Number.ToString)
    End Sub
    ''' <summary>
    ''' Reads one movement's totals and fills the header boxes. Aplicado sums abono over
    ''' CLIAPLICACION rows with estatus 1 for this document, with COALESCE giving 0 when there are
    ''' none. Pending equals Total minus Aplicado; for example, 5000 - 1200 leaves 3800. The
    ''' function returns True and sets iOpcEx1 to 1 only when a row is found.
    ''' </summary>
    Public Function ActualizaDatosMovimientoCobranza(MovimientoCob As String) As Boolean
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim dr As System.Data.SqlClient.SqlDataReader
        Dim sql As String
        On Error GoTo L0
        ' Reset so that callers reading iOpcEx1 see 0 unless the load below succeeds.
        iOpcEx1 = 0
        sql = ""
        sql = " Select s.poliza,S.Total_mn,S.Total_ext,S.Total,"
        sql += " (Select CoalEsce (Sum(abono),0) From CLIAPLICACION     Where cve_aplico=s.Cve_Documento and estatus=1) As Aplicado    "
        sql += " From CLI_EdoCta S    "
        sql = sql + " Where s.id_empresa=@id_empresa"
        sql = sql & " And s.Cve_Documento =@cve_documento"
        cmd = New SqlClient.SqlCommand(sql, Glb_cnnServer)
        cmd.Parameters.AddWithValue("@id_empresa", Glb_Id_Empresa.Trim)
        cmd.Parameters.AddWithValue("@cve_documento", MovimientoCob)
        dr = cmd.ExecuteReader()
        ActualizaDatosMovimientoCobranza = False
        If dr.HasRows = True Then
            ' If more than one row matched, the last one read would win; the company plus document
            ' filter is expected to return a single row.
            While dr.Read
                TxtTotalDepositoPesos.Text = CDbl(dr.Item("Total_mn"))
                TxtTotalDepositoDolares.Text = CDbl(dr.Item("Total_ext"))
                TxtImporteAplicado.Text = CDbl(dr.Item("Aplicado"))
                TxtImporteXaplicar.Text = CDbl(dr.Item("Total")) - CDbl(dr.Item("Aplicado"))
                lblPoliza.Text = dr.Item("Poliza").ToString.Trim.ToUpper
            End While
            ' The reader is closed before the grids reload, because those calls may query over the
            ' same connection.
            dr.Close()

            ActualizaDatosMovimientoCobranza = True
            iOpcEx1 = 1
            ' A green frame marks a movement whose status is ACTUALIZAD; every other status shows
            ' white.
            If UCase(txtEstatus.Text) <> "ACTUALIZAD" Then
                FrameVenta.BackColor = Color.White
            Else
                FrameVenta.BackColor = Color.LightGreen
            End If
            RellenaGridDetalle(MovimientoCob)
            RellenaGridPoliza(lblPoliza.Text)
        End If
        dr.Close()
        cmd = Nothing
        dr = Nothing
        Exit Function
L0:
        cmd = Nothing
        If Not dr Is Nothing Then dr.Close()
        dr = Nothing
        ActualizaDatosMovimientoCobranza = False
        MsgBox(Err.Description, vbOKOnly, "Error ( ActualizaDatosMovimientoCobranza )")
    End Function

    ''' <summary>
    ''' Prints the accounting policy of the current grid row. GeneraReportePolizaCob fills DtPoliza,
    ''' and the report is loaded from GlbRutaAccesoReportes\Glb_Modulo. The company-name formula is
    ''' wrapped in single quotes so the report reads it as a string literal.
    ''' </summary>
    Private Sub CmdReporte_Click(sender As Object, e As EventArgs) Handles CmdReporte.Click
        If Grid.Rows.Count < 1 Then
            MsgBox("Selecciona Una Celda Valida e Intenta de Nuevo La Funcion", MsgBoxStyle.Information, "Celda Invalida")
            Exit Sub
        End If
        ' Only ColPoliza is used here; the ColCPoliza column is never reported.
        sPoliza = Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColPoliza").Value.ToString
        If GeneraReportePolizaCob() = True Then
            Dim frm As New FrmReporte
            NombreReporteCrystal = "rptPolizaContable.rpt"
            Reporte.Load(GlbRutaAccesoReportes & "\" & Glb_Modulo & "\" & NombreReporteCrystal)
            Reporte.DataDefinition.FormulaFields("NombreEmpresa").Text = "'" & GLb_NombreEmpresa & "'"
            Reporte.SetDataSource(DtPoliza)
            frm.Text = "'Reporte de Poliza(s) Actualizadas de " & Trim(Glb_Id_Empresa) & " desde el Dia : " & Format(DpFechaIni.Value, "dd/MM/yyyy") & " Hasta el Dia " & Format(DpFechaFin.Value, "dd/MM/yyyy") & "'"
            frm.Visor.ReportSource = Reporte
            frm.WindowState = FormWindowState.Maximized
            frm.Show()
        End If

    End Sub
    ''' <summary>
    ''' Joins the policy header to its detail lines, account names and series, matching every join
    ''' on the company as well. The query is filtered to one policy and ordered by date, series,
    ''' number and line. Header concepto and referencia are aliased so that the Concepto, Fecha,
    ''' Serie, Numero and Debe/Haber read later come from the PD.* columns.
    ''' </summary>
    Private Function EstableceSqlPolizaCob() As String
        Dim sSql As String
        sSql = ""
        sSql = sSql & " Select       P.Id_Empresa,      "
        sSql = sSql & " Pd.id_sucursal,    "
        sSql = sSql & " P.fechacap,       "
        sSql = sSql & " P.estatus,        "
        sSql = sSql & " P.nomcheque,      "
        sSql = sSql & " P.impcheque,      "
        sSql = sSql & " P.cifra,          "
        sSql = sSql & " P.concepto AS polconcepto,        "
        sSql = sSql & " P.referencia AS polreferencia,    "
        sSql = sSql & " P.autonumsuc AS polautonumsuc,    "
        sSql = sSql & " P.folio_aclaracion AS polfolio_aclaracion,    "
        sSql = sSql & " P.usuario,    "
        sSql = sSql & " PD.* ,        "
        sSql = sSql & " C.Nombre,     "
        sSql = sSql & " S.nombre As NombreSerie           "
        sSql = sSql & " From Polizas P "
        sSql = sSql & " INNER JOIN  PolizasDet PD ON P.poliza= PD.poliza AND P.Id_empresa      = PD.id_empresa"
        sSql = sSql & " INNER JOIN CuentasCtb C  ON PD.Id_cuentactb   = C.id_cuentactb And P.Id_empresa      = C.id_empresa      "
        sSql = sSql & " INNER JOIN Series S    ON P.Serie   = S.serie And P.Id_empresa      = S.id_empresa "
        sSql = sSql & " Where "
        sSql = sSql & " P.id_empresa      = @id_empresa and "
        sSql = sSql & " P.Poliza      = @poliza "
        sSql = sSql & " Order By P.Fecha, P.serie, P.Numero, Pd.Renglon "

        EstableceSqlPolizaCob = sSql
    End Function

    ''' <summary>
    ''' Rebuilds DtPoliza from the policy query for sPoliza and returns True only if at least one
    ''' row came back. It uses the form's WaitCursor and progress bar while loading.
    ''' </summary>
    Private Function GeneraReportePolizaCob() As Boolean
        Dim cmd As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim iRenglon As Integer
        On Error GoTo L0

        GeneraReportePolizaCob = False
        Cursor = Cursors.WaitCursor

        Barra.Value = 0
        iRenglon = 0

        cmd = New SqlClient.SqlCommand(EstableceSqlPolizaCob(), Glb_cnnServer())
        cmd.Parameters.AddWithValue("@id_empresa", Trim(Glb_Id_Empresa))
        cmd.Parameters.AddWithValue("@poliza", Trim(sPoliza))
        dr = cmd.ExecuteReader()
        ' Rows are cleared even when the query returns nothing, so an empty policy leaves an empty
        ' table.
        DtPoliza.Rows.Clear()
        If dr.HasRows = True Then

            While dr.Read
                rowTemp = DtPoliza.NewRow
                rowTemp("Empresa") = Trim(dr.Item("id_empresa"))
                rowTemp("Sucursal") = Trim(dr.Item("id_Sucursal"))
                ' Dates are stored as yyyy/MM/dd text, and Debe/Haber as text with two decimals.
                rowTemp("Fecha") = Format(dr.Item("Fecha"), "yyyy/MM/dd")
                rowTemp("Poliza") = Trim(dr.Item("Poliza"))
                rowTemp("Serie") = Trim(dr.Item("Serie"))
                rowTemp("Numero") = Trim(dr.Item("Numero"))
                rowTemp("Usuario") = Trim(dr.Item("Usuario"))
                rowTemp("ConceptoPoliza") = Trim(dr.Item("PolConcepto"))
                rowTemp("Referencia") = Trim(dr.Item("PolReferencia"))
                rowTemp("Renglon") = Trim(dr.Item("Renglon"))
                rowTemp("id_cuentaCtb") = Trim(dr.Item("id_cuentaCtb"))
                rowTemp("Nombre") = Trim(dr.Item("Nombre"))
                rowTemp("ConceptoDet") = Trim(dr.Item("Concepto"))
                rowTemp("Debe") = FormatNumber(dr.Item("Debe"), 2)
                rowTemp("Haber") = FormatNumber(dr.Item("Haber"), 2)
                DtPoliza.Rows.Add(rowTemp)
                iRenglon = iRenglon + 1
                ' Value is set before Maximum is raised, and the previous pass already left
                ' Maximum equal to the new count, so Value never exceeds Maximum. For example,
                ' after three rows Value is 3 and Maximum is 4; the final line below sets Value to
                ' 4.
                Barra.Value = iRenglon
                Barra.Maximum = iRenglon + 1
            End While
            GeneraReportePolizaCob = True
        End If
        Barra.Value = Barra.Maximum
        dr.Close()
        dr = Nothing
        cmd = Nothing
        Cursor = Cursors.Default
        Exit Function
L0:
        ' On error the function result stays False, and the reader and cursor are released.
        If Not dr Is Nothing Then dr.Close()
        Cursor = Cursors.Default
        MsgBox(Err.Description, vbOKOnly, "Error ( GeneraReportePolizaCob )")
    End Function
    ''' <summary>
    ''' Formats the dollar amount and sets pesos to dollars times the rate; for example, 50 at 20
    ''' gives 1000. It then rebuilds the suggested policy lines in GridPoliza: COMP_DLLS with the
    ''' dollar amount when the currency is DOLARES, otherwise COMP_PESOS with the peso amount.
    ''' </summary>
    Private Sub TxtTotalDepositoDolares_LostFocus(sender As Object, e As EventArgs) Handles TxtTotalDepositoDolares.LostFocus
        Dim Dt As DataTable
        If TxtTotalDepositoDolares.Text.Trim.Length > 0 Then
            TxtTotalDepositoDolares.Text = FormatCurrency(TxtTotalDepositoDolares.Text)
            TxtTotalDepositoPesos.Text = FormatCurrency(TxtTotalDepositoDolares.Text * txtTipoCambio.Text)
            If UCase(Trim(CboMoneda.Text)) = "DOLARES" Then
                Dt = Rellena_Asistente("COMP_DLLS", CboCuentas.SelectedValue, TxtTotalDepositoDolares.Text)
            Else
                Dt = Rellena_Asistente("COMP_PESOS", CboCuentas.SelectedValue, TxtTotalDepositoPesos.Text)
            End If
            GridPoliza.DataSource = Dt
        End If
    End Sub

    ''' <summary>
    ''' When the rate changes, the amount in the other currency is recomputed from the selected
    ''' currency's amount, but only if that amount is above zero.
    ''' </summary>
    Private Sub txtTipoCambio_LostFocus(sender As Object, e As EventArgs) Handles txtTipoCambio.LostFocus
        If UCase(Trim(CboMoneda.Text)) = "DOLARES" Then
            If TxtTotalDepositoDolares.Text > 0 Then
                TxtTotalDepositoPesos.Text = FormatCurrency(TxtTotalDepositoDolares.Text * txtTipoCambio.Text)
            End If
        Else
            If TxtTotalDepositoPesos.Text > 0 Then
                TxtTotalDepositoDolares.Text = FormatCurrency(TxtTotalDepositoPesos.Text / txtTipoCambio.Text)
            End If
        End If
    End Sub
    Private Sub TxtProovedor_LostFocus(sender As Object, e As EventArgs) Handles TxtProovedor.LostFocus
        On Error Resume Next
        ' Non-numeric input clears the code and name, so no account lookup runs.
        If IsNumeric(TxtProovedor.Text) = False Then
            TxtProovedor.Text = ""
            TxtNombreProveedor.Text = ""
            Exit Sub
        End If
        TxtNombreProveedor.Text = TraeProveedor(Trim(TxtProovedor.Text), "", "PROVEEDOR")

        ' Accounts come from Glb_CtaPro1 and Glb_CtaPro2, which are read after TraeProveedor runs.
        txtCtaPro1.Text = Glb_CtaPro1
        txtCtaPro2.Text = Glb_CtaPro2
        ' Only a status whose first four letters are NORM is accepted; any other status clears the
        ' supplier and returns focus for a new entry.
        If Mid(UCase(Trim(Glb_EstatusProveedor)), 1, 4) <> "NORM" Then
            Beep()
            MsgBox("El Proveedor : " & Trim(TxtProovedor.Text) & " - " & Trim(TxtNombreProveedor.Text) & " No Presenta un Estatus NORMAL", MsgBoxStyle.Critical, "Proveedor no Valido")
            TxtProovedor.Text = ""
            TxtNombreProveedor.Text = ""
            TxtProovedor.Focus()
        End If

    End Sub
    Private Sub TxtProovedor_TextChanged(sender As Object, e As EventArgs) Handles TxtProovedor.TextChanged


    End Sub

    Private Sub BtnBuscarProveedor_Click(sender As Object, e As EventArgs) Handles BtnBuscarProveedor.Click
        On Error Resume Next
        frmSelProveedor.ShowDialog()
        TxtProovedor.Text = Glb_Proveedor
        TxtNombreProveedor.Text = TraeProveedor(Trim(TxtProovedor.Text), "", "PROVEEDOR")
        txtCtaPro1.Text = Glb_CtaPro1
        txtCtaPro2.Text = Glb_CtaPro2
        ' Focus goes back to the code box, so its LostFocus status check runs when the user leaves
        ' it.
        TxtProovedor.Focus()
    End Sub

    ''' <summary>
    ''' Adds the purchase order picked in frmSelOC_Compensacion to the list, then sets the peso
    ''' deposit to the sum of every listed order total.
    ''' </summary>
    Private Sub cmdAgregaaOC_Click(sender As Object, e As EventArgs) Handles cmdAgregaaOC.Click
        If Val(TxtProovedor.Text.Trim) <= 0 Then
            MsgBox("Debes especificar el Proveedor para mostrar las OC pendientes de recepcionar", vbExclamation, "")
            Exit Sub
        End If

        frmSelOC_Compensacion.TxtProovedor.Text = TxtProovedor.Text
        frmSelOC_Compensacion.TxtNombreProveedor.Text = TxtNombreProveedor.Text
        frmSelOC_Compensacion.Txt_Id_Sucursal.Text = cboSucursal.Text
        frmSelOC_Compensacion.ShowDialog()
        If sOC_Sel.Trim.Length > 0 Then
            ' Each list row holds display text and the order total, and the total becomes
            ' ValueMember.
            ds.Tables(0).Rows.Add("OC : " & sOC_Sel & " Total : $ " & FormatCurrency(dTotal_OC_Sel, 2), dTotal_OC_Sel)
            LstListaOC.DataSource = ds.Tables(0)
            LstListaOC.DisplayMember = ds.Tables(0).Columns(0).Caption           ' Indicamos que columna del
            LstListaOC.ValueMember = ds.Tables(0).Columns(1).Caption.Trim      ' Indicamos las columnas que
        End If
        Dim dSumaOC As Decimal
        dSumaOC = 0
        ' Each item is selected in turn so SelectedValue yields its total; the last item stays
        ' selected. For example, orders of 1500 and 2500 sum to 4000.
        For i = 0 To LstListaOC.Items.Count - 1
            LstListaOC.SelectedIndex = i
            dSumaOC = dSumaOC + LstListaOC.SelectedValue
        Next
        TxtTotalDepositoPesos.Text = dSumaOC
        TxtTotalDepositoPesos.Text = FormatCurrency(TxtTotalDepositoPesos.Text)
        ' Calls the pesos LostFocus handler directly so the total is formatted and the dollar
        ' amount is derived, as if the user had left that box.
        TxtTotalDeposito_LostFocus(sender, e)

    End Sub
End Class
