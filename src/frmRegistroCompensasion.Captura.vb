' Loads, shows and saves a customer compensation movement on the form.
' TraerDatosMovimientoCobranza reads the header row by company and document key into the controls.
' It then calls RellenaGridDetalle for the applications charged against the movement and
' RellenaGridPoliza for its accounting entry lines; the latter relies on the status and entry
' number just written into txtEstatus and lblPoliza. CmdAceptar_Click validates the controls and
' inserts or modifies the movement according to the form-level AccionMovimientoCob mode, while the
' client lookup handlers fill name, RFC and status from TraeDatosCliente. Queries run on the
' shared Glb_cnnServer connection, and runtime errors are reported by MsgBox from On Error
' handlers.
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class frmRegistroCompensasion
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when a row exists for the current company and this document key, after
    ''' filling the header controls and both grids from it.
    ''' </summary>
    Public Function TraerDatosMovimientoCobranza(ByVal MovimientoCob As String) As Boolean
        ' Any runtime error jumps to Falso, including a DBNull column reaching Trim, CDate or
        ' CDbl.
        On Error GoTo Falso

        ' iOpcEx1 is reset to 0 and set to 1 only after a row has been loaded, so it stays 0 when
        ' the key is not found or the load fails.
        iOpcEx1 = 0

        Dim Sql As String = ""
        Dim Cmd As SqlClient.SqlCommand
        Dim Rs As SqlClient.SqlDataReader

        Sql = " Select C.id_cliente, C.nombre,  C.rfc,     S.fecha,   S.apl_contable,    S.Cve_Documento as movimiento,      "
        'Datos Basicos
        Sql = Sql + " S.Id_CuentaBancos, s.id_sucursal, s.sEstatus AS ESTATUS, s.concepto, s.total,coalesce(s.total_mn,0) as total_mn,coalesce(s.total_ext,0) as  total_ext, s.apl_contable, s.poliza,"
        Sql = Sql + " s.moneda, s.tcambio, s.iva, s.tipocartera, B.id_banco,"
        'Condiciones Comerciales y Pago
        Sql = Sql + " Coalesce(s.referencia,'') as Referencia,Coalesce(s.MetodoPago,'99') as MetodoPago,Coalesce(S.NoCtaPago,'') as NoCtaPago,Coalesce(S.BancoOrigen,'')as BancoOrigen, "


        ' Aplicado sums the abono of every CLIAPLICACION row whose cve_aplico is this document,
        ' and Coalesce turns no rows into 0. Because of the inner joins, a movement without a
        ' matching client or bank account returns no row at all.
        Sql = Sql + " (Select CoalEsce (Sum(abono),0) From CLIAPLICACION     Where cve_aplico=s.Cve_Documento ) As Aplicado    "
        Sql = Sql + " From CLI_EdoCta S    "
        Sql = Sql + " INNER JOIN Clientes C on C.Id_Cliente=S.Id_Cliente"
        Sql = Sql + " INNER JOIN Ctabancos B on S.id_cuentabancos=B.id_cuenta  "
        Sql = Sql + " Where s.id_empresa=@id_empresa"
        Sql = Sql + " And s.Cve_Documento =@movimiento"

        Cmd = New SqlClient.SqlCommand(Sql, Glb_cnnServer())
        Cmd.Parameters.AddWithValue("@id_empresa", Glb_Id_Empresa.Trim)
        Cmd.Parameters.AddWithValue("@movimiento", MovimientoCob)
        Rs = Cmd.ExecuteReader
        TraerDatosMovimientoCobranza = False
        ' With no matching row the function returns False without a message and leaves every
        ' control as it was.
        If Rs.HasRows Then
            Do While Rs.Read
                TxtCliente.Text = Trim(Rs!Id_Cliente)
                TxtRfcCliente.Text = Trim(Rs!Rfc)
                TxtNombreCliente.Text = Trim(Rs!Nombre)

                TxtConcepto.Text = Rs!Concepto.ToString().Trim
                CboBancos.Text = Rs!id_banco
                txtReferencia.Text = Rs!referencia
                ' Formatting to a day-month-year string and parsing it back drops the time
                ' portion; the parse follows the current culture's date order.
                DpFecha.Value = CDate(Format(Rs!Fecha, "dd/MM/yyyy"))
                cboSucursal.Text = Trim(Rs!id_sucursal)
                txtMovimiento.Text = Trim(Rs!Movimiento)
                CboAsistenteContable.Text = Trim(Rs!apl_contable)
                CboCuentas.SelectedValue = Rs!Id_CuentaBancos
                CboMoneda.Text = Trim(Rs!moneda)
                txtTipoCambio.Text = Trim(Rs!tcambio)

                ' The stored total is in the movement's own currency, and the other box gets its
                ' converted counterpart. For example, a DOLARES movement with total 100 and
                ' total_mn 1800 shows 100 in dollars and 1800 in pesos. Coalesce in the query
                ' keeps total_mn and total_ext at 0 rather than DBNull.
                If UCase(Trim(CboMoneda.Text)) = "PESOS" Then

                    TxtTotalDepositoPesos.Text = FormatCurrency(Rs!total, , , , )
                    TxtTotalDepositoDolares.Text = FormatCurrency(Rs!total_ext, , , , )
                Else
                    TxtTotalDepositoDolares.Text = FormatCurrency(Rs!total, , , , )
                    TxtTotalDepositoPesos.Text = FormatCurrency(Rs!total_mn, , , , )

                End If


                TxtImporteAplicado.Text = CDbl(Rs!Aplicado)
                ' Pending is the total less what has been applied, both in the movement's
                ' currency: a total of 1000 with 400 applied leaves 600.
                TxtImporteXaplicar.Text = CDbl(Rs!Total) - CDbl(Rs!Aplicado)
                txtEstatus.Text = Rs!estatus.ToString().Trim.ToUpper

                lblPoliza.Text = Rs!Poliza.ToString().Trim().ToUpper

                ' MetodoPago defaults to '99' in the query, so the combo always receives a
                ' non-null value.
                cboMetodoPago.SelectedValue = Rs!MetodoPago
                txtNoCtaPago.Text = Rs!NoCtaPago.ToString.Trim
                CboBancos.Text = Rs!BancoOrigen

            Loop
            Rs.Close()

            TraerDatosMovimientoCobranza = True
            iOpcEx1 = 1

            ' Green marks a movement whose status reads ACTUALIZAD; any other status keeps a white
            ' panel.
            If UCase(txtEstatus.Text) <> "ACTUALIZAD" Then
                FrameVenta.BackColor = Color.White
            Else
                FrameVenta.BackColor = Color.LightGreen
            End If

            ' Both grids are filled only after the loop. RellenaGridPoliza picks its entry table
            ' from txtEstatus and takes the entry number from lblPoliza, and both are written
            ' above.
            RellenaGridDetalle(MovimientoCob)
            RellenaGridPoliza(lblPoliza.Text)

        End If


        Rs.Close()
        Cmd = Nothing
        Rs = Nothing


        Exit Function

' Error path: releases the reader if it was opened, returns False and names this method in the
' message title.
Falso:
        Cmd = Nothing
        If Not Rs Is Nothing Then Rs.Close()
        Rs = Nothing
        TraerDatosMovimientoCobranza = False
        MsgBox(Err.Description, vbOKOnly, "Error ( TraerDatosMovimientoCobranza )")

    End Function

#Region "Grid del Detalle de Pagos o Notas de Credito Aplicados"
    ''' <summary>
    ''' Fills GridAplicaciones with every CLIAPLICACION row whose cve_aplico equals the given
    ''' movement, joined to the applied document for its due and payment dates. Existing rows are
    ''' cleared first, so calling it again replaces rather than appends.
    ''' </summary>
    Public Sub RellenaGridDetalle(ByVal Movimiento As String)

        On Error GoTo ErrorConsulta

        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand
        Dim Rs As SqlClient.SqlDataReader

        Dim Renglon As Integer


        ' DiasVencidos is the day count from the due date to the payment date. A payment 5 days
        ' after the due date gives 5, one 3 days early gives -3, and a missing payment date gives
        ' null.
        Sql = " Select  A.cve_movimiento as MovimientoAplicacion,A.Fecha_Documento,A.Fecha_Aplicacion,A.cve_documento as Documento,C.FechaVence as Fecha_Vence,C.FechaPago as Fecha_Pago,DATEDIFF(D,C.fechavence,C.FechaPago) As DiasVencidos, "
        ' Numeric status 1 becomes ACTUALIZAD, 0 becomes CANCELADO and any other value becomes
        ' CAPTURA; the row colouring below tests these strings.
        Sql = Sql + " Case A.estatus When 1 then 'ACTUALIZAD' WHEN 0 THEN 'CANCELADO' ELSE 'CAPTURA' END AS ESTATUS,    "
        Sql = Sql + " A.cve_aplico as  Movimiento,A.numero as NoAplicacion,A.Cargo,A.Abono,A.Id_Usuario,A.Fum"
        Sql = Sql + " from cliaplicacion A Inner join CLI_EdoCta C on C.cve_documento = A.cve_documento "
        Sql = Sql + " where "
        Sql = Sql + " A.CVE_APLICO= @movimiento"

        Cmd = New SqlClient.SqlCommand(Sql, Glb_cnnServer())
        Cmd.Parameters.AddWithValue("@movimiento", Movimiento.Trim())
        Rs = Cmd.ExecuteReader

        Renglon = 0
        Me.Cursor = Cursors.WaitCursor
        GridAplicaciones.Rows.Clear()

        Dim Nombre As String = ""
        Dim Referencia As String = ""
        Barra.Value = 0

        If Rs.HasRows Then
            Do While Rs.Read
                Barra.Value = Renglon

                ' The fourteen values must follow the grid's column order. A DBNull payment date
                ' is swapped for Nothing before it is formatted.
                GridAplicaciones.Rows.Add(Trim(Rs!MovimientoAplicacion).Trim, Format(Rs!Fecha_Documento, "dd/MMM/yyyy"), Format(Rs!Fecha_Vence, "dd/MMM/yyyy"), Format(If(IsDBNull(Rs!Fecha_Pago), Nothing, Rs!Fecha_Pago), "dd/MMM/yyyy"), Rs!DiasVencidos, Trim(Rs!Documento), Format(Rs!Fecha_Aplicacion, "dd/MMM/yyyy"), Trim(Rs!Movimiento), Rs!NoAplicacion, Rs!Estatus, FormatNumber(Rs!Cargo, 2, , , ), FormatNumber(Rs!Abono, 2, , , ), Trim(Rs!id_Usuario), Format(Rs!Fum, "dd/MM/yyyy HH:mm:ss"))
                ' Posted applications are sky blue, those still in capture are light green, and
                ' anything else (cancelled) is maroon with white text.
                If Rs!Estatus.ToString().Trim().ToUpper() = "ACTUALIZAD" Then
                    GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightSkyBlue
                    GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.Black
                ElseIf Rs!Estatus.ToString().Trim().ToUpper() = "CAPTURA" Then
                    GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightGreen
                    GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.DarkBlue

                Else
                    GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.BackColor = Color.Maroon
                    GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.White
                End If

                ' These cell names must exist in GridAplicaciones. A missing name raises an error
                ' and lands in ErrorConsulta, while the rows already added stay in the grid.
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("ColCve_Aplico").Style.BackColor = Color.Yellow
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Documento").Style.BackColor = Color.LightSeaGreen

                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("ColCve_Aplico").Style.ForeColor = Color.Black
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Documento").Style.ForeColor = Color.White


                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Abono").Style.BackColor = Color.LightGreen
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Abono").Style.ForeColor = Color.Black

                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Cargo").Style.BackColor = Color.LightPink
                GridAplicaciones.Rows(GridAplicaciones.Rows.Count - 1).Cells("Cargo").Style.ForeColor = Color.Black

                Renglon = Renglon + 1
                ' A forward-only reader gives no row count in advance, so Maximum is raised one
                ' step ahead of Value before each increment, keeping Value within range.
                Barra.Maximum = Barra.Value + 1
                Barra.Value = Barra.Value + 1
            Loop

        End If

        Me.Cursor = Cursors.Default

        Rs.Close()
        Rs = Nothing
        Cmd = Nothing


        Exit Sub
ErrorConsulta:

        ' The wait cursor set before the loop is restored on failure as well.
        Me.Cursor = Cursors.Default

        Cmd = Nothing
        If Not Rs Is Nothing Then Rs.Close()
        Rs = Nothing
        MsgBox(Err.Description, vbOKOnly, "Error ( RellenaGridDetalle )")

    End Sub

    ''' <summary>
    ''' Fills GridPoliza with the lines of the given accounting entry number, ordered by Renglon.
    ''' Lines come from PolizasCapturaDet while txtEstatus is not ACTUALIZAD, and from polizasdet
    ''' joined to cuentasctb by company and account for a posted movement, so txtEstatus must be set
    ''' before the call.
    ''' </summary>
    Public Sub RellenaGridPoliza(ByVal sPoliza As String)

        On Error GoTo ErrorConsulta

        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand
        Dim Rs As SqlClient.SqlDataReader

        Dim Renglon As Integer

        If UCase(Me.txtEstatus.Text) <> "ACTUALIZAD" Then
            Sql = " Select * From PolizasCapturaDet "
            Sql = Sql + " Where Poliza = @poliza"
            Sql = Sql + " Order By Renglon"
        Else

            Sql = ""
            Sql = Sql + " SELECT polizasdet.*,              "
            Sql = Sql + " cuentasctb.nombre AS nomcuenta    "
            Sql = Sql + " From polizasdet, cuentasctb       "
            Sql = Sql + " Where polizasdet.id_empresa = cuentasctb.id_empresa "
            Sql = Sql + " And Polizasdet.id_cuentactb = cuentasctb.id_cuentactb "
            Sql = Sql + " And Poliza = @poliza "
            Sql = Sql + " Order By Renglon                  "
        End If

        Cmd = New SqlClient.SqlCommand(Sql, Glb_cnnServer())
        Cmd.Parameters.AddWithValue("@poliza", sPoliza.Trim())
        Rs = Cmd.ExecuteReader

        Renglon = 0
        Me.Cursor = Cursors.WaitCursor
        GridPoliza.Rows.Clear()
        Barra.Value = Renglon

        If Rs.HasRows Then
            Do While Rs.Read

                ' Both sources must supply renglon, id_cuentactb, nomcuenta, debe, haber,
                ' Referencia and Concepto; in the posted case nomcuenta is the account name from
                ' cuentasctb.
                GridPoliza.Rows.Add(Rs!renglon, Trim(Rs!id_cuentactb), Trim(Rs!nomcuenta), FormatNumber(Rs!debe, 2, , , ), FormatNumber(Rs!haber, 2, , , ), Trim(Rs!Referencia), Trim(Rs!Concepto))

                ' Grey rows mark lines of an entry still in capture; light yellow rows mark lines
                ' of a posted entry.
                If UCase(Me.txtEstatus.Text) <> "ACTUALIZAD" Then
                    GridPoliza.Rows(GridPoliza.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightSlateGray
                    GridPoliza.Rows(GridPoliza.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.Black
                Else
                    GridPoliza.Rows(GridPoliza.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightYellow
                    GridPoliza.Rows(GridPoliza.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.DarkBlue
                End If

                Renglon = Renglon + 1
                Barra.Maximum = Barra.Value + 1
                Barra.Value = Barra.Value + 1
            Loop

        End If
        Me.Cursor = Cursors.Default
        ' After the loop the bar is shown full, and the title reports the line count after the
        ' product name, for example "(12) Renglones" for twelve lines.
        Barra.Value = Barra.Maximum
        Me.Text = My.Application.Info.ProductName & " (" & Renglon & ") Renglones "


        Rs.Close()
        Rs = Nothing
        Cmd = Nothing


        Exit Sub
ErrorConsulta:

        ' Failure restores the cursor and closes the reader if one was opened.
        Me.Cursor = Cursors.Default

        Cmd = Nothing
        If Not Rs Is Nothing Then Rs.Close()
        Rs = Nothing
        MsgBox(Err.Description, vbOKOnly, "Error ( RellenaGridDetalle )")

    End Sub
#End Region

#Region "Acciones Movimiento Cobranza"
    ''' <summary>
    ''' Validates and saves the movement. Required fields are checked only in Agregar and Actualizar
    ''' modes; each failing check shows a message, focuses its control where there is one and leaves
    ''' without saving. A missing exchange rate, bank or account number gets a default instead of
    ''' blocking the save.
    ''' </summary>
    Private Sub CmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAceptar.Click
        If AccionMovimientoCob = Accion.Agregar Or AccionMovimientoCob = Accion.Actualizar Then
            If TxtCliente.Text.Trim.Length <= 0 Then
                MsgBox("No es posible registrar una compensacion sin haber especificado el cliente, Verifica Codigo de Cliente Para Continuar", vbCritical, "Cliente Incorrecto para Cotizacion")
                TxtCliente.Focus()
                Exit Sub
            End If

            If TxtProovedor.Text.Trim.Length <= 0 Then
                MsgBox("No es posible registrar una compensacion sin haber especificado el proveedor, Verifica Codigo de Proveedor Para Continuar", vbCritical, "Proveedor Incorrecto para Cotizacion")
                TxtProovedor.Focus()
                Exit Sub
            End If

            If Glb_Id_Empresa.Trim.Length <= 0 Then
                MsgBox("No es posible registrar una cotizacion sin haber especificado la Empresa, Favor de Verificar", vbCritical, "Empresa Incorrecta")
                Exit Sub
            End If
            If cboSucursal.Text.Trim.Length <= 0 Then
                MsgBox("No es posible registrar una cotizacion sin haber especificado la sucursal, Favor de Verificar", vbCritical, "Sucursal Incorrecta")
                cboSucursal.Focus()
                Exit Sub
            End If

            If TxtConcepto.Text.Trim.Length <= 0 Then
                MsgBox("El Campo Concepto es obligatorio", vbCritical, "Concepto Incorrecto")
                TxtConcepto.Focus()
                Exit Sub
            End If

            ' An empty exchange rate defaults to 1, so a pesos movement can be saved without
            ' typing one.
            If txtTipoCambio.Text.Length <= 0 Then txtTipoCambio.Text = 1.0#


            If CboCuentas.Text.Trim.Length <= 0 Then
                MsgBox("Debes especificar la Cuenta Bancaria de Registro Cobranza", vbCritical, "Cuenta Bancaria de Registro Cobranza")
                CboCuentas.Focus()
                Exit Sub
            End If

            If CboBancos.Text.Trim.Length <= 0 Then
                ' With no bank chosen, the first item of CboBancos is used.
                CboBancos.SelectedIndex = 0
            End If

            If txtNoCtaPago.Text.Trim.Length <= 0 Then
                txtNoCtaPago.Text = "NO IDENTIFICADO"
            End If

        End If

        Dim Total As Double
        Dim Valores(10) As String

        ' Total is read from the dollars box only when the currency is DOLARES; any other currency
        ' reads the pesos box.
        If UCase(Trim(CboMoneda.Text)) = "DOLARES" Then
            Total = TxtTotalDepositoDolares.Text
        Else
            Total = TxtTotalDepositoPesos.Text
        End If

        Dim Respuesta() As String

        Select Case AccionMovimientoCob
            Case Accion.Agregar


                ' Slot 10 carries the bank account, which the list of compensations joins on.
                ReDim Respuesta(4)
                'Datos Principales
                Valores(0) = Glb_Id_Empresa.Trim
                Valores(1) = cboSucursal.Text.Trim
                Valores(2) = TxtCliente.Text.Trim
                Valores(3) = TxtConcepto.Text.Trim.ToUpper
                Valores(4) = DpFecha.Text
                Valores(5) = CboMoneda.Text.Trim
                Valores(6) = txtTipoCambio.Text
                Valores(7) = TxtTotalDepositoPesos.Text
                Valores(8) = TxtTotalDepositoDolares.Text
                Valores(9) = txtReferencia.Text
                Valores(10) = CboCuentas.SelectedValue


                ' Eleven values in fixed order (company, branch, client, concept, date, currency,
                ' rate, pesos total, dollars total, reference, account) go to the insert routine
                ' together with the LstListaOC list.
                Respuesta = CLI_SP_InsertaRegistroCompensacion(Valores, Me.LstListaOC)

                ' A zero in Respuesta(2) signals success, and Respuesta(0) holds the new movement
                ' key. On success the form stays open in Actualizar mode so applications can be
                ' added, returning before the reset below.
                If Val(Respuesta(2)) = 0 Then
                    txtMovimiento.Text = Respuesta(0)
                    MsgBox("El Registro de Cobranza " + Trim(txtMovimiento.Text) + "   Ha Sido Dado De Alta Correctamente", vbOKOnly + vbInformation, "Registo Cobranza")
                    Me.Cursor = Cursors.Default
                    FrameArticulos.Enabled = True
                    AccionMovimientoCob = Accion.Actualizar
                    ' Nothing has been applied yet, so the whole total in the movement's own currency
                    ' is still pending.
                    TxtImporteXaplicar.Text = Total
                    ActivaControles()
                    Exit Sub
                Else
                    MsgBox("El Registro de Cobranza no pudo ingresarse Correctamente, verifique informacion e intente nuevamente ", vbOKOnly + vbInformation, "Registo Cobranza")
                    Exit Sub
                End If

            Case Accion.Actualizar


                ReDim Respuesta(2)
                ' ReDim without Preserve rebuilds Valores as fourteen empty slots in the order the
                ' modify routine expects. The movement key replaces branch and client, and payment
                ' method, account number, bank, reference, accounting assistant and dollars total
                ' are added.
                ReDim Valores(13)
                'Datos Principales
                Valores(0) = Glb_Id_Empresa.Trim
                Valores(1) = txtMovimiento.Text.Trim
                Valores(2) = CboCuentas.SelectedValue
                Valores(3) = TxtConcepto.Text.Trim.ToUpper
                Valores(4) = DpFecha.Text
                Valores(5) = CboMoneda.Text.Trim
                Valores(6) = txtTipoCambio.Text
                Valores(7) = TxtTotalDepositoPesos.Text
                Valores(8) = cboMetodoPago.SelectedValue
                Valores(9) = txtNoCtaPago.Text
                Valores(10) = CboBancos.Text
                Valores(11) = txtReferencia.Text
                Valores(12) = CboAsistenteContable.Text
                Valores(13) = TxtTotalDepositoDolares.Text

                ' Answering No leaves the form untouched in Actualizar mode.
                If MsgBox("Deseas Modificar el Registro de Cobranza : " + Trim(txtMovimiento.Text) + " ?", vbYesNo + vbQuestion, "Confirmar") = vbNo Then Exit Sub

                Respuesta = CLI_SP_ModificaRegistroPago(Valores)
                ' Here a zero in Respuesta(0) signals success. There is no Exit Sub on this
                ' branch, so a successful update falls through to the reset block and leaves the
                ' form in browse state.
                If Val(Respuesta(0)) = 0 Then
                    MsgBox("El Registro de Cobranza " + Trim(txtMovimiento.Text) + "   Ha Sido Modificado Correctamente", vbOKOnly + vbInformation, "Registo Cobranza")

                    Me.Cursor = Cursors.Default
                    FrameArticulos.Enabled = True
                    AccionMovimientoCob = Accion.Actualizar
                    TxtImporteXaplicar.Text = Total
                    ActivaControles()
                Else
                    MsgBox("El Resgitro de Cobranza no se actualizo verifique informacion  ", vbOKOnly + vbInformation, "Error al Actualizar Registro")
                    Exit Sub
                End If
        End Select

        ' Reached after a successful update, or when the mode is neither Agregar nor Actualizar.
        ' It clears the mode and returns buttons, controls and tabs to their idle state.
        AccionMovimientoCob = 0
        Reset()
        ActivaAcciones()
        DesActivaOpciones()
        DesActivaControles()
        ResetTABS()
    End Sub

    ''' <summary>
    ''' Client data is loaded on leaving the box only while adding or updating, and only for a
    ''' non-empty code.
    ''' </summary>
    Private Sub txtCliente_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtCliente.LostFocus
        If TxtCliente.Text.Trim.Length > 0 Then
            If AccionMovimientoCob = Accion.Agregar Or AccionMovimientoCob = Accion.Actualizar Then
                CargaDatosCliente()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks the client up in the current currency. A first element of "0" means no client was
    ''' found, and the whole form is then reset rather than keeping a previous name and RFC.
    ''' </summary>
    Private Sub CargaDatosCliente()
        On Error GoTo OcurrioError
        Dim Datos As Array

        Datos = TraeDatosCliente(Trim(TxtCliente.Text), CboMoneda.Text.Trim, "", 1, "", "")
        If (Datos(0) <> "0") Then
            TxtNombreCliente.Text = Datos(1)
            TxtRfcCliente.Text = Datos(2)
            txtEstatusCliente.Text = Datos(3)
        Else
            Reset()
        End If

        Exit Sub

OcurrioError:

        ' Errors show number and description together without clearing the fields.
        MsgBox(Err.Number.ToString + Err.Description)
    End Sub

    ''' <summary>
    ''' Abandons the current action: reloads the main grid, clears the mode, resets controls and
    ''' tabs, re-enables exit and restores the title.
    ''' </summary>
    Private Sub CmdCancela_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancela.Click
        RellenaGrid()
        AccionMovimientoCob = 0
        ActivaAcciones()
        DesActivaOpciones()
        DesActivaControles()
        Reset()
        ResetTABS()
        CmdSalir.Enabled = True
        Me.Text = My.Application.Info.ProductName + " Consulta de Documentos de Clientes "
    End Sub


#End Region

    ''' <summary>
    ''' Opens the client picker modally and reads the chosen code from Glb_IdCliente after it
    ''' closes. On Error Resume Next skips any failing step without a message.
    ''' </summary>
    Private Sub BtnBuscarArticulo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        frmSelCliente.ShowDialog()

        TxtCliente.Text = Glb_IdCliente
        CargaDatosCliente()
    End Sub

    ''' <summary>
    ''' Does the same lookup as the handler above, but only in Agregar and Actualizar modes; the
    ''' picker hands the choice back through the global Glb_IdCliente.
    ''' </summary>
    Private Sub BtnBuscarCliente_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnBuscarCliente.Click
        On Error Resume Next
        If AccionMovimientoCob = Accion.Agregar Or AccionMovimientoCob = Accion.Actualizar Then
            frmSelCliente.ShowDialog()
            TxtCliente.Text = Glb_IdCliente
            CargaDatosCliente()
        End If
    End Sub


End Class
