' Drives the collection-register form's grid actions, tab switching, deposit currency conversion,
' balance application, policy report and fiscal stamping buttons. Clicks on the main grid's action
' column either update or cancel a collection movement through stored-procedure helpers and then
' reload the grid; clicks on a policy column open a policy viewer.
' ActualizaDatosMovimientoCobranza reads a movement's totals and applied amount into the capture
' fields and refreshes the detail and policy grids, and the apply and unapply buttons call it
' after they change applications. Tab changes only go through when iSelectTab is 1, which
' ResetTABS sets just before selecting a tab in code. The stamp, cancel-stamp and XML buttons read
' the grid's current row and pass its values to CfdiTimbrar.
#Region "Imports"

Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports Excel = Microsoft.Office.Interop.Excel
Imports TheArtOfDev.HtmlRenderer.PdfSharp
Imports TheArtOfDev.HtmlRenderer
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing.Drawing2D
#End Region

Partial Public Class frmRegistroCobranza
    Inherits System.Windows.Forms.Form

#Region "Declaraciones"

    ''' <summary>
    ''' Reads the clicked row's movement key, loads its status, authorization and action from
    ''' DameEstatusCLI_EdoCta into form-level fields, and then acts on the clicked column. A row
    ''' index below zero means a header click, so nothing happens.
    ''' </summary>
    Private Sub Grid_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellContentClick
        Dim sMovimiento As String
        Dim iRowSelect As Integer
        Dim CadenaDevueltaSPExec() As String
        On Error GoTo Err1
        iRowSelect = e.RowIndex
        If iRowSelect < 0 Then
            Exit Sub
        Else
            sMovimiento = Grid.Rows(iRowSelect).Cells.Item("ColMovimiento").Value

            ' Only elements 1, 3 and 4 of the returned array are used. A shorter array raises an
            ' index error, which jumps to Err1.
            CadenaDevueltaSPExec = DameEstatusCLI_EdoCta(sMovimiento)
            EstatusMovimientoCob = CadenaDevueltaSPExec(1)
            sAutorizado = CadenaDevueltaSPExec(3)
            sAccion = CadenaDevueltaSPExec(4)

            If Grid.CurrentCell.RowIndex <= Grid.Rows.Count - 1 And Grid.Rows.Count >= 1 Then

                If Grid.Columns.Item(e.ColumnIndex).Name.ToUpper.Trim = "COLACCION" Then

                    ' The value from the stored procedure is overwritten here by the cell text, so
                    ' the text shown in the action column decides which branch runs.
                    sAccion = Grid.Rows(iRowSelect).Cells.Item("COLACCION").Value

                    Select Case sAccion
                        Case "ACTUALIZAR"

                            If MsgBox("¿Deseas Actualizar el registro de Cobranza " & sMovimiento & "?" + "", vbQuestion + vbYesNo, "Actualizar Movimiento") = vbNo Then Exit Sub

                            Dim CadenaDevuelta() As String
                            Dim sFechaCancelacion As String
                            Dim sRetorno As String = ""
                            Glb_cnnServer.Dispose()

                            ' The update helper reports success with element 0 equal to zero. On
                            ' any other value the grid is not reloaded and only an error message
                            ' is shown.
                            CadenaDevuelta = CLI_SP_ActualizaRegCobranza(sMovimiento.Trim)

                            If CadenaDevuelta(0) = 0 Then
                                MsgBox("El Registro de Cobranza se ha actualizado " + sMovimiento + " satisfactoriamente ", vbInformation, "Registro Actualizado ")
                                RellenaGrid()
                            Else
                                MsgBox("Ha ocurrido un error al intentar actualiza el Registro de Cobranza : " & sMovimiento.Trim, vbExclamation, "Operacion Cancelada ")
                            End If

                        Case "CANCELAR"

                            ' Cancelling needs status ACTUALIZAD and authorization SI, both
                            ' compared trimmed and uppercased. If either check fails, the handler
                            ' exits without any message.
                            If UCase(Trim(EstatusMovimientoCob)) <> "ACTUALIZAD" Then Exit Sub
                            If UCase(Trim(sAutorizado)) <> "SI" Then Exit Sub

                            If MsgBox("Deseas Cancelar el Movimiento de Cobranza : " & Trim(sMovimiento) & " ?", vbQuestion + vbYesNo, "Confirmar") = vbNo Then
                                Exit Sub
                            Else
                                ' The second argument is passed as an empty string. The grid is
                                ' reloaded only when the helper returns True.
                                If CLI_SP_CancelaRegistroCobranza(sMovimiento.Trim, "") Then
                                    MsgBox("El movimiento " & sMovimiento.Trim & " se cancelo satisfactoriamente ", vbExclamation, "Atencion")
                                    RellenaGrid()
                                End If
                            End If

                        Case Else

                    End Select

                End If

                ' This check runs apart from the action block above. Either policy column opens
                ' the same read-only viewer, using the policy number from the column that was
                ' clicked.
                If Grid.Columns.Item(e.ColumnIndex).Name.ToUpper.Trim = "COLPOLIZA" Or _
                Grid.Columns.Item(e.ColumnIndex).Name.ToUpper.Trim = "COLCPOLIZA" Then

                    If Grid.Columns.Item(e.ColumnIndex).Name.ToUpper.Trim = "COLPOLIZA" Then
                        sPoliza = Trim(Grid.Rows(Grid.CurrentCell.RowIndex).Cells.Item("ColPoliza").Value.ToString())
                    Else
                        sPoliza = Trim(Grid.Rows(Grid.CurrentCell.RowIndex).Cells.Item("ColCPoliza").Value.ToString())
                    End If

                    ' An empty policy cell has nothing to display.
                    If Trim(sPoliza) = "" Then Exit Sub

                    ' The viewer is filled through its controls before ShowDialog, with company,
                    ' policy and the CONSULTA mode. After it closes, the reference is set to
                    ' Nothing.
                    frmVerCtbPoliza.CmbEmpresa.Text = Glb_Id_Empresa
                    frmVerCtbPoliza.TxtPoliza.Text = sPoliza
                    frmVerCtbPoliza.TxtAccion.Text = "CONSULTA"
                    Call frmVerCtbPoliza.ShowDialog()
                    frmVerCtbPoliza.Close()
                    frmVerCtbPoliza = Nothing

                End If

            End If

        End If
        Exit Sub

' Any runtime error in the handler ends here, such as a missing column or a short result array.
' This includes errors inside the update and cancel branches.
Err1:
        MsgBox(Err.Description, vbCritical, "Error " + Err.Number.ToString)
    End Sub

    ''' <summary>
    ''' The selector dialog passes its choice back through Glb_IdCliente and Glb_NombreCliente.
    ''' Errors are ignored, so the fields may show whatever those globals held before.
    ''' </summary>
    Private Sub BtnBuscaClienteConsulta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBuscaClienteConsulta.Click
        On Error Resume Next
        frmSelCliente.ShowDialog()
        TxtClienteConsulta.Text = Glb_IdCliente
        TxtNombreClienteConsulta.Text = Glb_NombreCliente
        cmdRefrescar.Focus()

    End Sub

    ''' <summary>
    ''' iSelectTab is set to 1 just before SelectTab so that SSTab_Selecting lets this change
    ''' through. Action values outside the listed ones leave the current tab as it is.
    ''' </summary>
    Public Sub ResetTABS()

        ' The capture tab serves add, update, consult, delete, print and action value 10. Back in
        ' browse mode (0) the consult tab shows the list again.
        If AccionMovimientoCob = Accion.Agregar Or AccionMovimientoCob = Accion.Actualizar Or AccionMovimientoCob = Accion.Consultar Or AccionMovimientoCob = Accion.Borrar Or AccionMovimientoCob = Accion.Imprimir Or AccionMovimientoCob = 10 Then
            iSelectTab = 1
            SSTab.SelectTab(TabCaptura)
        Else
            If AccionMovimientoCob = 0 Then
                iSelectTab = 1
                SSTab.SelectTab(TabConsulta)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The returned array is not used here; the name shown is read from Glb_NombreCliente after the
    ''' lookup call. A blank key clears the name, and errors are ignored.
    ''' </summary>
    Private Sub TxtClienteConsulta_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtClienteConsulta.LostFocus
        Dim Datos() As String
        On Error Resume Next
        If TxtClienteConsulta.Text.Trim.Length > 0 Then
            Datos = CLI_SP_TraerDatosxCliente(TxtClienteConsulta.Text)
            TxtNombreClienteConsulta.Text = Glb_NombreCliente
        Else
            TxtNombreClienteConsulta.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' A one-shot gate: tab changes the user makes are cancelled. A change made from code passes
    ''' only after iSelectTab is set to 1, and the flag goes back to 0 right away, so the next
    ''' change is blocked again.
    ''' </summary>
    Private Sub SSTab_Selecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles SSTab.Selecting
        If iSelectTab = 1 Then
            e.Cancel = False
            iSelectTab = 0
        Else
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Formats the pesos amount as currency and derives dollars as pesos divided by the exchange
    ''' rate. For example, 1,000.00 pesos at a rate of 20 gives 50.00 dollars. The Val check skips
    ''' the division when the rate is zero or not numeric.
    ''' </summary>
    Private Sub TxtTotalDeposito_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtTotalDepositoPesos.LostFocus
        Dim TotalCuenta As Double
        Dim TotalCtbCont As Double
        Dim Diferencia As Double
        Dim dtResumenPoliza As DataTable


        If TxtTotalDepositoPesos.Text.Trim.Length > 0 Then
            TxtTotalDepositoPesos.Text = FormatCurrency(TxtTotalDepositoPesos.Text)
            If Val(txtTipoCambio.Text) <> 0 Then TxtTotalDepositoDolares.Text = FormatCurrency(CDbl(TxtTotalDepositoPesos.Text) / CDbl(txtTipoCambio.Text))
        End If

    End Sub

    ''' <summary>
    ''' The application dialog opens only when the remaining balance is above zero. Empty text makes
    ''' CDbl fail, and that error goes to Err1.
    ''' </summary>
    Private Sub btnAplicar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAplicar.Click

        On Error GoTo Err1

        If CDbl(Me.TxtImporteXaplicar.Text) > 0 Then

            frmCliAplicacion.txtSucursal.Text = cboSucursal.Text
            frmCliAplicacion.TxtCveMovimiento.Text = txtMovimiento.Text.Trim
            frmCliAplicacion.txtCliente.Text = TxtCliente.Text
            frmCliAplicacion.txtOpcion.Text = "CAPTURA"
            frmCliAplicacion.ShowDialog()

            ' Once the modal dialog closes, the totals are read again so that the applied and
            ' remaining amounts include any new applications.
            ActualizaDatosMovimientoCobranza(txtMovimiento.Text.Trim)

        Else
            MsgBox("El movimiento no cuanta con saldo para realizar una aplicacion ", vbExclamation, "Aplicacion de Saldos")
            Exit Sub
        End If
        Exit Sub

Err1:
        MsgBox(Err.Description, vbCritical, "Error " + Err.Number.ToString)

    End Sub

    ''' <summary>
    ''' Reverses the application selected in GridAplicaciones, identified by its movement key and
    ''' number. Rows already marked CANCELADO are rejected.
    ''' </summary>
    Private Sub btnDesaplicar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDesaplicar.Click

        Dim cveMovimientoApl As String
        Dim Numero As Integer
        Dim sEstatus As String

        On Error GoTo Err1

        ' When no row is current, CurrentRow is Nothing and the error goes to Err1.
        cveMovimientoApl = Me.GridAplicaciones.CurrentRow.Cells("ColMovimientoApl").Value.ToString.Trim
        Numero = Me.GridAplicaciones.CurrentRow.Cells("ColNumero").Value
        sEstatus = Me.GridAplicaciones.CurrentRow.Cells("Estatus").Value


        If sEstatus.Trim.ToUpper = "CANCELADO" Then
            MsgBox("El movimiento de aplicacion ya tiene un estatus de cancelado", vbExclamation, "Cancelar Movimiento de Aplicacion")
            Exit Sub
        End If

        ' The message appears only on success. The detail grid, policy grid and totals are
        ' refreshed whatever the result.
        If SP_Desaplicar_TesoCaptura(cveMovimientoApl.Trim, Numero) Then MsgBox("La aplicacion de saldos a sido cancelada satisfactoriamente ", vbInformation, "Actualizacion de Cotizacion")

        RellenaGridDetalle(txtMovimiento.Text.Trim)
        RellenaGridPoliza(lblPoliza.Text)
        ' The totals are refreshed from the form-level MovimientoCob field, while the detail grid
        ' above uses the text box value.
        ActualizaDatosMovimientoCobranza(MovimientoCob)
        Exit Sub

Err1:
        MsgBox(Err.Description, vbCritical, "Error " + Err.Number.ToString)

    End Sub

    ''' <summary>
    ''' Loads a movement's totals from CLI_EdoCta for the current company and fills the deposit,
    ''' applied and remaining fields and the policy label. It returns True only when the movement is
    ''' found; in that case it also colours the frame by status and refreshes the detail and policy
    ''' grids.
    ''' </summary>
    Public Function ActualizaDatosMovimientoCobranza(ByVal MovimientoCob As String) As Boolean

        Dim sSql As String
        Dim Cmd As SqlCommand
        Dim dr As SqlDataReader

        On Error GoTo ErrorTraerDatosMovimientoCobranza
        ' iOpcEx1 is a shared flag that mirrors the result. It is 0 unless a row is found.
        iOpcEx1 = 0

        sSql = ""

        sSql = " Select s.poliza,S.Total_mn,S.Total_ext,S.Total,"
        ' The applied amount is the sum of abono over active applications (estatus 1) that point
        ' at this document. COALESCE turns the result into 0 when there are none.
        sSql = sSql + " (Select CoalEsce (Sum(abono),0) From CLIAPLICACION     Where cve_aplico=s.Cve_Documento and estatus=1) As Aplicado    "
        sSql = sSql + " From CLI_EdoCta S    "
        sSql = sSql + " Where s.id_empresa=@IdEmpresa"
        sSql = sSql + " And s.Cve_Documento =@CveDocumento"

        Cmd = New SqlCommand(sSql, Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@IdEmpresa", Glb_Id_Empresa.Trim)
        ' A Nothing key is sent as an empty string, which matches no document.
        Cmd.Parameters.AddWithValue("@CveDocumento", If(MovimientoCob, ""))
        dr = Cmd.ExecuteReader
        ActualizaDatosMovimientoCobranza = False

        ' When no row matches, the fields keep their previous values and the function returns
        ' False.
        If dr.HasRows Then
            Do While dr.Read()
                TxtTotalDepositoPesos.Text = CDbl(dr("Total_mn"))
                TxtTotalDepositoDolares.Text = CDbl(dr("Total_ext"))
                TxtImporteAplicado.Text = CDbl(dr("Aplicado"))
                ' The remaining amount is Total minus Aplicado. For example, a total of 1500 with
                ' 1000 applied leaves 500.
                TxtImporteXaplicar.Text = CDbl(dr("Total")) - CDbl(dr("Aplicado"))
                lblPoliza.Text = dr("Poliza").ToString.Trim.ToUpper

            Loop
            ' The reader is closed before the grid refreshes below, because they run commands on
            ' the same shared connection, and SqlClient allows only one open reader per connection
            ' without MARS.
            dr.Close()

            ActualizaDatosMovimientoCobranza = True
            iOpcEx1 = 1

            ' The frame turns green only when the status text is ACTUALIZAD. The text is compared
            ' uppercased but not trimmed.
            If UCase(txtEstatus.Text) <> "ACTUALIZAD" Then
                FrameVenta.BackColor = Color.White
            Else
                FrameVenta.BackColor = Color.LightGreen
            End If

            RellenaGridDetalle(MovimientoCob)
            RellenaGridPoliza(lblPoliza.Text)

        End If

        ' This second Close covers the path with no rows; on a reader that is already closed it
        ' does nothing.
        dr.Close()
        Cmd = Nothing
        dr = Nothing

        Exit Function

' Closes the reader so the shared connection can be used again, and reports False.
ErrorTraerDatosMovimientoCobranza:

        Cmd = Nothing
        If Not dr Is Nothing Then dr.Close()
        dr = Nothing
        ActualizaDatosMovimientoCobranza = False

        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( ActualizaDatosMovimientoCobranza )")

    End Function

    ''' <summary>
    ''' Needs a valid current row. It takes that row's policy number, fills DtPoliza and opens a
    ''' Crystal report loaded from
    ''' GlbRutaAccesoReportes\Glb_Modulo\rptPolizaContable_&lt;Glb_Prefijo_Reporte&gt;.rpt in a
    ''' maximized window.
    ''' </summary>
    Private Sub CmdReporte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdReporte.Click
        Dim FrmDR As FrmReporte
        ' OrElse stops the row lookup from running when the grid is empty.
        If Grid.Rows.Count < 1 OrElse Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColMovimiento").Value Is Nothing Then
            MsgBox("Selecciona Una Celda Valida e Intenta de Nuevo La Funcion", MsgBoxStyle.Information, "Celda Invalida")
            Exit Sub
        End If
        sPoliza = Grid.Rows(Grid.CurrentCell.RowIndex).Cells.Item("ColPoliza").Value.ToString()


        ' The report is shown only when the query returned at least one line.
        If GeneraReportePolizaCob() Then  'Carga El Data Set Con Los Datos del Reporte
            FrmDR = New FrmReporte
            NombreReporteCrystal = "rptPolizaContable_" + Glb_Prefijo_Reporte + ".rpt"
            Reporte.Load(GlbRutaAccesoReportes + "\" + Glb_Modulo + "\" + NombreReporteCrystal)

            ' The company name is wrapped in single quotes so the formula field gets a string
            ' literal.
            Reporte.DataDefinition.FormulaFields("NombreEmpresa").Text = "'" + GLb_NombreEmpresa + "'"

            Reporte.SetDataSource(DtPoliza)
            FrmDR.Text = "'Reporte de Poliza(s) Actualizadas de " + Trim(Glb_Id_Empresa) + " desde el Dia : " + VB.Format(DpFechaIni.Value, "dd/MM/yyyy") + " Hasta el Dia " + VB.Format(DpFechaFin.Value, "dd/MM/yyyy") + "'"
            FrmDR.Visor.ReportSource = Reporte
            FrmDR.WindowState = FormWindowState.Maximized
            FrmDR.Show()

        End If
    End Sub

    Private Function EstableceSqlPolizaCob() As String

        Dim sSql As String = ""

        sSql = sSql + " Select       P.Id_Empresa,      "
        sSql = sSql + " Pd.id_sucursal,    "
        sSql = sSql + " P.fechacap,       "
        sSql = sSql + " P.estatus,        "
        sSql = sSql + " P.nomcheque,      "
        sSql = sSql + " P.impcheque,      "
        sSql = sSql + " P.cifra,          "
        sSql = sSql + " P.concepto AS polconcepto,        "
        sSql = sSql + " P.referencia AS polreferencia,    "
        sSql = sSql + " P.autonumsuc AS polautonumsuc,    "
        sSql = sSql + " P.folio_aclaracion AS polfolio_aclaracion,    "
        sSql = sSql + " P.usuario,    "
        sSql = sSql + " PD.* ,        "
        sSql = sSql + " C.Nombre,     "
        sSql = sSql + " S.nombre As NombreSerie           "

        sSql = sSql + " From Polizas P "
        sSql = sSql + " INNER JOIN  PolizasDet PD ON P.poliza= PD.poliza AND P.Id_empresa      = PD.id_empresa"
        sSql = sSql + " INNER JOIN CuentasCtb C  ON PD.Id_cuentactb   = C.id_cuentactb And P.Id_empresa      = C.id_empresa      "
        sSql = sSql + " INNER JOIN Series S    ON P.Serie   = S.serie And P.Id_empresa      = S.id_empresa "
        sSql = sSql + " Where "
        sSql = sSql + " P.id_empresa      = @IdEmpresa and "
        sSql = sSql + " P.Poliza      = @Poliza "
        sSql = sSql + " Order By P.Fecha, P.serie, P.Numero, Pd.Renglon "

        Return sSql

    End Function

    ''' <summary>
    ''' Runs the policy query and copies each detail line into DtPoliza, trimming text, formatting
    ''' the date as yyyy/MM/dd and formatting Debe and Haber to two decimals. It returns True only
    ''' when rows were found; on an error it keeps the initial False.
    ''' </summary>
    Private Function GeneraReportePolizaCob() As Boolean

        Dim sSql As String
        Dim Cmd As SqlCommand
        Dim dr As SqlDataReader
        Dim iRegistrosTotales As Integer
        Dim iRowCont As Integer
        On Error GoTo ErrorGeneraReportePolizaCob
        GeneraReportePolizaCob = False

        Me.Cursor = Cursors.WaitCursor

        sSql = EstableceSqlPolizaCob()
        Barra.Value = 0
        iRowCont = 0

        Cmd = New SqlCommand(sSql, Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@IdEmpresa", Trim(Glb_Id_Empresa))
        Cmd.Parameters.AddWithValue("@Poliza", Trim(sPoliza))
        dr = Cmd.ExecuteReader
        ' The table is cleared so rows from an earlier report do not carry over.
        DtPoliza.Rows.Clear()

        If dr.HasRows Then
            Do While dr.Read()

                rowTemp = DtPoliza.NewRow

                rowTemp("Empresa") = Trim(dr("id_empresa"))
                rowTemp("Sucursal") = Trim(dr("id_Sucursal"))
                rowTemp("Fecha") = Format(dr("Fecha"), "yyyy/MM/dd")
                rowTemp("Poliza") = Trim(dr("Poliza"))
                rowTemp("Serie") = Trim(dr("Serie"))
                rowTemp("Numero") = Trim(dr("Numero"))
                rowTemp("Usuario") = Trim(dr("Usuario"))

                rowTemp("ConceptoPoliza") = Trim(dr("PolConcepto"))
                rowTemp("Referencia") = Trim(dr("PolReferencia"))
                rowTemp("Renglon") = Trim(dr("Renglon"))
                rowTemp("id_cuentaCtb") = Trim(dr("id_cuentaCtb"))
                rowTemp("Nombre") = Trim(dr("Nombre"))
                rowTemp("ConceptoDet") = Trim(dr("Concepto"))
                rowTemp("Debe") = FormatNumber(dr("Debe"), 2)
                rowTemp("Haber") = FormatNumber(dr("Haber"), 2)

                DtPoliza.Rows.Add(rowTemp)      'Agrega El Renglon Al DT

                ' The bar's Maximum is kept one step ahead of the count. For example, after three
                ' rows Value is 3 and Maximum is 4, and the bar is filled at the end.
                iRowCont = iRowCont + 1         'Barra de Progreso
                Barra.Value = iRowCont
                Barra.Maximum = iRowCont + 1

            Loop

            GeneraReportePolizaCob = True

        End If

        Barra.Value = Barra.Maximum
        dr.Close()
        dr = Nothing
        Cmd = Nothing

        Me.Cursor = Cursors.Default
        Exit Function

' Closes the reader and restores the cursor. The function result stays False.
ErrorGeneraReportePolizaCob:
        If Not dr Is Nothing Then dr.Close()
        Me.Cursor = Cursors.Default
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( GeneraReportePolizaCob )")

    End Function

    ''' <summary>
    ''' Formats the dollar amount and derives pesos as dollars times the rate. For example, 50.00
    ''' dollars at 20 gives 1,000.00 pesos. The conversion is skipped when the rate is zero or not
    ''' numeric.
    ''' </summary>
    Private Sub TxtTotalDepositoDolares_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtTotalDepositoDolares.LostFocus
        Dim TotalCuenta As Double
        Dim TotalCtbCont As Double
        Dim Diferencia As Double
        Dim dtResumenPoliza As DataTable

        If TxtTotalDepositoDolares.Text.Trim.Length > 0 Then
            TxtTotalDepositoDolares.Text = FormatCurrency(TxtTotalDepositoDolares.Text)
            If Val(txtTipoCambio.Text) <> 0 Then TxtTotalDepositoPesos.Text = FormatCurrency(CDbl(TxtTotalDepositoDolares.Text) * CDbl(txtTipoCambio.Text))
            GridPoliza.DataSource = dtResumenPoliza
        End If

    End Sub

    Private Sub txtTipoCambio_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipoCambio.LostFocus

        ' Recalculates the currency that was not entered, based on the selected currency. It only
        ' does so when the entered amount is above zero and an exchange rate is given.
        If UCase(Trim(CboMoneda.Text)) = "DOLARES" Then
            ' AndAlso keeps CDbl from running on empty text. For example, 100 dollars at a rate of
            ' 18.5 gives 1,850.00 pesos.
            If TxtTotalDepositoDolares.Text.Trim.Length > 0 AndAlso CDbl(TxtTotalDepositoDolares.Text) > 0 AndAlso Val(txtTipoCambio.Text) <> 0 Then TxtTotalDepositoPesos.Text = FormatCurrency(CDbl(TxtTotalDepositoDolares.Text) * CDbl(txtTipoCambio.Text))
        Else
            If TxtTotalDepositoPesos.Text.Trim.Length > 0 AndAlso CDbl(TxtTotalDepositoPesos.Text) > 0 AndAlso Val(txtTipoCambio.Text) <> 0 Then TxtTotalDepositoDolares.Text = FormatCurrency(CDbl(TxtTotalDepositoPesos.Text) / CDbl(txtTipoCambio.Text))
        End If

    End Sub

    Private Sub GridAplicaciones_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridAplicaciones.CellContentClick

    End Sub

    ''' <summary>
    ''' Stamps the selected movement through CfdiTimbrar.GeneraXML_Pagos_v40 and then reloads the
    ''' grid. It requires that the row has no UUID yet and that its status is ACTUALIZAD.
    ''' </summary>
    Private Sub btnTimbrar_Click(sender As Object, e As EventArgs) Handles btnTimbrar.Click

        If Grid.Rows.Count <= 0 Then Exit Sub

        Dim UUID As String = ""
        Dim IdMovimiento As String
        Dim Estatus As String


        Dim iDatagridRow As Integer = Grid.CurrentRow.Index
        If iDatagridRow < 0 OrElse Grid.Rows(iDatagridRow).Cells("ColMovimiento").Value Is Nothing Then Exit Sub
        IdMovimiento = Grid.Rows.Item(iDatagridRow).Cells.Item("ColMovimiento").Value.ToString.Trim
        Dim IdCliente As String = Grid.Rows.Item(iDatagridRow).Cells.Item("ColId_Cliente").Value.ToString.Trim

        UUID = Grid.Rows.Item(iDatagridRow).Cells.Item("ColUUID").Value.ToString.Trim
        Estatus = Grid.Rows.Item(iDatagridRow).Cells.Item("ColEstatus").Value.ToString.Trim

        If UUID.TrimEnd.Trim.Length > 0 Then
            MsgBox("El documento seleccionado ya ha sido timbrado anteriormente, favor de revizar su informacion", vbExclamation, "Operacion Cancelada")

        Else

            ' This comparison is case-sensitive, unlike the status check in the grid click
            ' handler.
            If Estatus.TrimEnd.Trim <> "ACTUALIZAD" Then
                MsgBox("El documento seleccionado no cuenta con Estatus ACTUALIZAD", vbExclamation, "Operacion Cancelada")
                Exit Sub
            End If


            'Timbrado del documento------------------------------------------

            CfdiTimbrar.GeneraXML_Pagos_v40(IdMovimiento.Trim, IdCliente.Trim, False)

            RellenaGrid()


        End If


    End Sub

    ''' <summary>
    ''' Cancels the fiscal stamp of the selected movement. First it copies the row's RFC, total,
    ''' type P and cancellation motive into shared globals. A motive is required, and the cancel
    ''' call is made only when the row has a UUID, has no cancellation acknowledgement yet, and the
    ''' user confirms.
    ''' </summary>
    Private Sub btnCancelaTimbre_Click(sender As Object, e As EventArgs) Handles btnCancelaTimbre.Click

        If Grid.Rows.Count <= 0 Then Exit Sub

        Dim UUID As String = ""
        Dim AcuseCANC As String = ""
        Dim IdMovimiento As String
        Dim iDatagridRow As Integer = Grid.CurrentRow.Index
        If iDatagridRow < 0 OrElse Grid.Rows(iDatagridRow).Cells("ColMovimiento").Value Is Nothing Then Exit Sub

        IdMovimiento = Grid.Rows.Item(iDatagridRow).Cells.Item("ColMovimiento").Value.ToString.Trim
        Dim IdCliente As String = Grid.Rows.Item(iDatagridRow).Cells.Item("ColId_Cliente").Value.ToString.Trim

        UUID = Grid.Rows.Item(iDatagridRow).Cells.Item("ColUUID").Value.ToString.Trim
        AcuseCANC = Grid.Rows.Item(iDatagridRow).Cells.Item("ColAcuseCANC").Value.ToString.Trim
        Glb_Rfc_R_Cfdi = Grid.Rows.Item(iDatagridRow).Cells.Item("ColRFC").Value.ToString.Trim
        Glb_Total_Cfdi = CDbl(Grid.Rows.Item(iDatagridRow).Cells.Item("ColTotal").Value.ToString.Trim)
        Glb_Tipo_Cfdi = "P"
        Glb_cMotivoCANC_CFDI = Grid.Rows.Item(iDatagridRow).Cells.Item("ColcMotivoCANC").Value.ToString.Trim

        If Len(Trim(Glb_cMotivoCANC_CFDI)) <= 0 Then
            MsgBox("El Motivo de Cancelacion no es valido", vbExclamation, "Operacion Cancelada")
            Exit Sub
        End If


        ' Motive 01 also needs the related UUID from the row; without it the operation stops.
        If Glb_cMotivoCANC_CFDI = "01" Then
            Glb_UUID_Rel_CFDI = Grid.Rows.Item(iDatagridRow).Cells.Item("ColUUID_RelCANC").Value.ToString.Trim
            If Len(Trim(Glb_UUID_Rel_CFDI)) <= 0 Then
                MsgBox("El UUID Relacionado del nuevo CFDI no es Valido para el motivo de Cancelacion 01 Comprobante Emitido con Errores con Relacion", vbExclamation, "Operacion Cancelada")
                Exit Sub
            End If
        Else
            ' Other motives clear the related UUID, so a value left from an earlier cancellation
            ' is not reused.
            Glb_UUID_Rel_CFDI = ""
        End If


        If UUID.TrimEnd.Trim.Length > 0 Then

            If AcuseCANC.TrimEnd.Trim.Length > 0 Then
                MsgBox("El documento seleccionado ya tiene una cancelacion fiscal, favor de revizar su informacion", vbExclamation, "Operacion Cancelada")
                Exit Sub
            Else

                ' Only a Yes answer calls the cancellation.
                If MsgBox("Estas Seguro de querer Cancelar el Timbre Fiscal del Documento Seleccionado", MsgBoxStyle.YesNo, "Cancelar UUID") = MsgBoxResult.Yes Then
                    CfdiTimbrar.CancelacionFiscalV4(False, IdMovimiento.Trim, UUID)   'cancela con nuevo motivo
                End If


            End If

        Else

            MsgBox("El documento seleccionado no tiene timbre fiscal, favor de revizar su informacion", vbExclamation, "Operacion Cancelada")

        End If


    End Sub

    ''' <summary>
    ''' Downloads the selected movement's XML through CfdiTimbrar.DescargarXML and offers to save it
    ''' as &lt;movement&gt;.xml. An empty result does nothing.
    ''' </summary>
    Private Sub BtnXML_Click(sender As Object, e As EventArgs) Handles BtnXML.Click
        Dim iDatagridRow As Integer = Grid.CurrentRow.Index
        If iDatagridRow < 0 OrElse Grid.Rows(iDatagridRow).Cells("ColMovimiento").Value Is Nothing Then Exit Sub

        Dim IdMovimiento, IdCliente As String
        Dim xmls As String

        IdMovimiento = Grid.Rows.Item(iDatagridRow).Cells.Item("ColMovimiento").Value

        IdCliente = Grid.Rows.Item(iDatagridRow).Cells.Item("ColId_Cliente").Value

        IdMovimiento = IdMovimiento.Trim

        xmls = CfdiTimbrar.DescargarXML(IdMovimiento.Trim)

        If Len(xmls) > 0 Then
            Dim savefile As SaveFileDialog = SaveFileDialog1
            ' The shared dialog is reset each time so that the filter and file name from earlier
            ' use do not carry over.
            savefile.Reset()
            savefile.Filter = "Ficheros de texto (*.xml)|*.xml"
            savefile.FileName = (IdMovimiento.Trim & ".xml")
            If savefile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                If My.Computer.FileSystem.FileExists(savefile.FileName) Then
                    ' WriteAllText is called with append set to True, so an existing file is
                    ' deleted first to make the file hold only the new XML.
                    My.Computer.FileSystem.DeleteFile(savefile.FileName)
                    My.Computer.FileSystem.WriteAllText(savefile.FileName, xmls, True)
                Else
                    My.Computer.FileSystem.WriteAllText(savefile.FileName, xmls, True)
                End If
            End If
        Else
            Exit Sub
        End If
    End Sub

#End Region

End Class
