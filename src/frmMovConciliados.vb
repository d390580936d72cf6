' Windows form that lists bank reconciliation movements already matched, for one account and a
' reconciliation date range, and lets the user undo a reconciliation by folio or export the list
' to Excel. Load prepares the grid, the in-memory table, the account combo and the current month's
' dates. Leaving the combo checks that the account exists and that the user may see it. Refresh
' runs Rellena_Grid, which gets its query from EstableceSql2, fills dtTempMovConciliados (the
' grid's data source) and totals charges and credits for books and bank separately. A grid click
' stores the row's folio in txtSelecFolio, and Cmd_Desconciliar works on that folio.
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient

Public Class frmMovConciliados
    Private id_Cuenta As String
    ''' <summary>
    ''' Chooses the source tables: 1 queries only book movements, 2 only bank movements, and 0
    ''' queries both joined by UNION. No method here assigns it, so it starts at 0.
    ''' </summary>
    Private Sel_Mostrar As Integer
    ''' <summary>
    ''' Charge/credit filter: 1 keeps rows with a non-zero Cargo, 2 rows with a non-zero Abono, and
    ''' any other value applies the amount range to either column. It starts at 0.
    ''' </summary>
    Private Sel_CarAbo As Integer
    Private Cuenta As String
    Private Id_Banco As String
    Private Id_Empresa As String
    Private Id_Sucursal As String
    Private Moneda As String
    Private Nombre As String
    Private sCuenta As String
    Private Sel_Orden1 As String
    Private Sel_Orden2 As String
    Private Sel_Sql1 As String
    Private Sel_Sql2 As String
    ''' <summary>
    ''' Lower and upper bounds of the amount range, both inclusive, applied only when at least one
    ''' is non-zero. With 100 and 500 and Sel_CarAbo = 1, only charges from 100 to 500 are kept.
    ''' </summary>
    Private Sel_Valor1 As Decimal
    Private Sel_Valor2 As Decimal
    Private ActivarFrm As Boolean
    ''' <summary>
    ''' Created once by CrearDtTemp and reused on every refresh. Rellena_Grid clears its rows
    ''' instead of building a new table, so the grid stays bound to the same object.
    ''' </summary>
    Dim dtTempMovConciliados As DataTable
    Dim rowTemp As DataRow

    Private Sub frmMovConciliados_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Formatting goes first because it only touches designer columns. CrearDtTemp must run
        ' before any refresh, since Rellena_Grid clears and fills this table without checking it.
        FormateaGrid()
        CrearDtTemp()
        pubRellenarCboCtaBancos(CboCuentaConsulta, Glb_Usuario, False, "", "")
        ' Start date is day 1 of the current month, built as "year/month/01" and parsed back with
        ' CDate.
        DpFechaIni.Value = Format(CDate(Year(Date.Now) & "/" & Month(Date.Now) & "/" & "01"), "yyyy/MM/dd")
        ' End date is the month's last day from DaysInMonth, e.g. 30 in a 30-day month, so the
        ' default range covers the whole current month.
        DpFechaFin.Value = Format(CDate(Year(Date.Now) & "/" & Month(Date.Now) & "/" & Date.DaysInMonth(Date.Now.Year, Date.Now.Month)), "yyyy/MM/dd")

        ' With no accounts for the user, nothing is selected and id_Cuenta stays empty until the
        ' combo text is typed.
        If CboCuentaConsulta.Items.Count > 0 Then
            CboCuentaConsulta.SelectedIndex = 0
            id_Cuenta = CboCuentaConsulta.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' Column names match the reader fields that Rellena_Grid copies. The two date columns are
    ''' DateTime and cargo/abono are Double, so the formatted strings Rellena_Grid assigns are
    ''' converted back to those types when stored.
    ''' </summary>
    Public Sub CrearDtTemp()
        dtTempMovConciliados = New DataTable("dtTempMovConciliados")
        dtTempMovConciliados.Columns.Add("folio_conc", GetType(System.String))
        dtTempMovConciliados.Columns.Add("fecha_conc", GetType(System.DateTime))
        dtTempMovConciliados.Columns.Add("clavebanco", GetType(System.String))
        dtTempMovConciliados.Columns.Add("fecha", GetType(System.DateTime))
        dtTempMovConciliados.Columns.Add("referencia", GetType(System.String))
        dtTempMovConciliados.Columns.Add("cargo", GetType(System.Double))
        dtTempMovConciliados.Columns.Add("abono", GetType(System.Double))
        dtTempMovConciliados.Columns.Add("concepto", GetType(System.String))
        dtTempMovConciliados.Columns.Add("nombre", GetType(System.String))
        dtTempMovConciliados.Columns.Add("clave", GetType(System.String))
        dtTempMovConciliados.Columns.Add("sistema", GetType(System.String))
        dtTempMovConciliados.Columns.Add("movimiento", GetType(System.String))
        dtTempMovConciliados.Columns.Add("autonumsuc", GetType(System.String))
    End Sub


    Private Sub FormateaGrid()

        ' A missing designer column raises here. The handler shows the message, and the styles
        ' after the failing line are left unset.
        On Error GoTo L0

        Grid.Columns("ColFecha").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColFecha2").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColMovimiento").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColCargo").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Grid.Columns("ColAbono").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Grid.Columns("ColAutoNumSuc").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColClaveBanco").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColFolioCon").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        Grid.DefaultCellStyle.Font = New Font("Arial", 8.25, FontStyle.Regular)

        Exit Sub
L0:
        MsgBox(Err.Description, MsgBoxStyle.Critical, "Error ( FormateaGrid )")
    End Sub

    Private Function EstableceSql2() As String
        Dim Sql As String

        ' Trimmed combo text cut to four characters; text starting "0012 " gives "0012".
        id_Cuenta = Mid(Trim(CboCuentaConsulta.Text), 1, 4)

        Sql = ""
        If Sel_Mostrar = 0 Or Sel_Mostrar = 1 Then
            Sql = Sql & " Select '1' As ClaveBanco,  TML.id_cuenta ,TML.movimiento,TML.autonumsuc,TML.fecha,TML.periodo,TML.clave ,TML.sistema ,"
            Sql = Sql & " TML.referencia, TML.cargo, TML.abono, TML.saldo, TML.concepto, TML.periodo_conc, TML.folio_conc, TML.fecha_conc, TML.poliza, TML.fecha_poliza,"
            Sql = Sql & " TML.folio_aclaracion, TML.fum, TML.id_usuario, TML.nombre, TML.fecha_banco, TML.fum_conciliacion, TML.usuario_conciliacion, TML.tipo_conciliacion"
            Sql = Sql & " From Tesmovlibros TML "
            Sql = Sql & " Where id_cuenta = @id_cuenta  AND id_empresa = @id_empresa"
            ' Only movements whose folio is not '-' are returned, so unreconciled movements stay
            ' out.
            Sql = Sql & " And Folio_conc  <> '-' "

            If Len(Trim(txtFolioConciliacion.Text)) > 0 Then ' Filtro por folios de conciliacion 
                ' Substring match: a folio filter of "15" also finds folios such as "1502" or
                ' "A15".
                Sql = Sql & " And Folio_conc like '%' + @folio + '%' "
            End If

            ' The start date is taken from its first second and the end date up to 23:59:59, so
            ' both ends are inclusive days whatever time the pickers hold.
            Sql = Sql & " And Fecha_Conc >= '" & Format(DpFechaIni.Value, "yyyy/MM/dd") & " 00:00:00' "
            Sql = Sql & " And Fecha_Conc <= '" & Format(DpFechaFin.Value, "yyyy/MM/dd") & " 23:59:59' "

            If Len(TxtMonto.Text) > 0 Then
                ' Matches the typed amount on either column. It is converted with CDbl, so the
                ' text must be a number in the current culture.
                Sql = Sql & "and (cargo =" & CDbl(TxtMonto.Text) & " or abono =" & CDbl(TxtMonto.Text) & ")"
            End If

            If Sel_CarAbo = 1 Then
                Sql = Sql & " And Cargo <> 0 "
                If Sel_Valor1 <> 0 Or Sel_Valor2 <> 0 Then
                    Sql = Sql & " And Cargo >=  " & Sel_Valor1 & " "
                    Sql = Sql & " And Cargo <=  " & Sel_Valor2 & " "
                End If
            ElseIf Sel_CarAbo = 2 Then
                Sql = Sql & " And Abono <> 0 "
                If Sel_Valor1 <> 0 Or Sel_Valor2 <> 0 Then
                    Sql = Sql & " And Abono >=  " & Sel_Valor1 & " "
                    Sql = Sql & " And Abono <=  " & Sel_Valor2 & " "
                End If
            Else
                If Sel_Valor1 <> 0 Or Sel_Valor2 <> 0 Then
                    Sql = Sql & " And ((cargo >=  " & Sel_Valor1 & " AND cargo <=  " & Sel_Valor2 & ") "
                    Sql = Sql & " Or  (abono >=  " & Sel_Valor1 & " AND abono <=  " & Sel_Valor2 & ")) "
                End If
            End If
        End If

        ' In mode 0 the bank SELECT is wrapped in parentheses after UNION. The ClaveBanco literal
        ' differs between the two parts, so no books row is merged with a bank row.
        If Sel_Mostrar = 0 Then Sql = Sql & " UNION ("

        If Sel_Mostrar = 0 Or Sel_Mostrar = 2 Then
            ' Lists the same columns in the same order as the books part, as UNION requires.
            Sql = Sql & " Select '2' As ClaveBanco, "
            Sql = Sql & " TMB.id_cuenta,    "
            Sql = Sql & " TMB.movimiento,   "
            Sql = Sql & " TMB.autonumsuc,   "
            Sql = Sql & " TMB.fecha,        "
            Sql = Sql & " TMB.periodo,      "
            Sql = Sql & " TMB.clave,        "
            Sql = Sql & " TMB.sistema,      "
            Sql = Sql & " TMB.referencia,   "
            Sql = Sql & " TMB.cargo,        "
            Sql = Sql & " TMB.abono,        "
            Sql = Sql & " TMB.saldo,        "
            Sql = Sql & " TMB.concepto,     "
            Sql = Sql & " TMB.periodo_conc, "
            Sql = Sql & " TMB.folio_conc,   "
            Sql = Sql & " TMB.fecha_conc,   "
            Sql = Sql & " TMB.poliza,       "
            Sql = Sql & " TMB.fecha_poliza, "
            Sql = Sql & " TMB.folio_aclaracion, "
            Sql = Sql & " TMB.fum,          "
            Sql = Sql & " TMB.id_usuario,   "
            Sql = Sql & " TMB.nombre,       "
            ' TesMovBancos supplies no bank date here, so an empty string fills that position to
            ' keep both column lists aligned.
            Sql = Sql & " '' As Fecha_banco,"
            Sql = Sql & " TMB.Fum_Conciliacion,     "
            Sql = Sql & " TMB.usuario_conciliacion, "
            Sql = Sql & " TMB.tipo_conciliacion     "
            Sql = Sql & " From TesMovBancos TMB "
            Sql = Sql & " Where id_cuenta = @id_cuenta AND id_empresa = @id_empresa"
            Sql = Sql & " And Folio_conc  <> '-' "

            If Len(Trim(txtFolioConciliacion.Text)) > 0 Then ' Filtro por folios de conciliacion 
                Sql = Sql & " And Folio_conc like '%' + @folio + '%' "
            End If

            Sql = Sql & " And fecha_conc >= '" & Format(DpFechaIni.Value, "yyyy/MM/dd") & " 00:00:00' "
            Sql = Sql & " And fecha_conc <= '" & Format(DpFechaFin.Value, "yyyy/MM/dd") & " 23:59:59' "

            If Sel_CarAbo = 1 Then
                Sql = Sql & " And Cargo <> 0 "
                If Sel_Valor1 <> 0 Or Sel_Valor2 <> 0 Then
                    Sql = Sql & " And Cargo >=  " & Sel_Valor1 & " "
                    Sql = Sql & " And Cargo <=  " & Sel_Valor2 & " "
                End If
            ElseIf Sel_CarAbo = 2 Then
                Sql = Sql & " And Abono <> 0 "
                If Sel_Valor1 <> 0 Or Sel_Valor2 <> 0 Then
                    Sql = Sql & " And Abono >=  " & Sel_Valor1 & " "
                    Sql = Sql & " And Abono <=  " & Sel_Valor2 & " "
                End If
            Else
                If Sel_Valor1 <> 0 Or Sel_Valor2 <> 0 Then
                    Sql = Sql & " And ((cargo >=  " & Sel_Valor1 & " And Cargo <=  " & Sel_Valor2 & ") "
                    Sql = Sql & " Or  (abono >=  " & Sel_Valor1 & "  And Abono <=  " & Sel_Valor2 & ")) "
                End If
            End If
        End If
        ' Appended after the bank conditions, so it filters whichever SELECT was written last: the
        ' bank one in modes 0 and 2, the books one in mode 1.
        If Len(TxtMonto.Text) > 0 Then
            Sql = Sql & "and (cargo =" & CDbl(TxtMonto.Text) & " or abono =" & CDbl(TxtMonto.Text) & ")"
        End If
        If Sel_Mostrar = 0 Then
            Sql = Sql & ") "
        End If

        ' Ordering covers the whole result. Rows are grouped by folio, with the books row ('1')
        ' before the bank row ('2') within each folio.
        Sql = Sql & " Order By Folio_conc, Clavebanco, Movimiento "

        EstableceSql2 = Sql
    End Function
    ''' <summary>
    ''' Runs the query, loads the rows into dtTempMovConciliados and writes the count and amount
    ''' totals for books and bank. The unreconcile buttons stay disabled while loading and are
    ''' re-enabled at the end.
    ''' </summary>
    Private Sub Rellena_Grid()

        Cmd_Desconciliar.Enabled = False
        Cmd_DesconciliaTodos.Enabled = False

        Me.Cursor = Cursors.WaitCursor

        Dim cmdBusca As SqlCommand
        Dim drdBusca As SqlDataReader
        Dim xTotCargosLibros As Long
        Dim xTotAbonosLibros As Long

        Dim xTotCargosLibros1 As Decimal
        Dim xTotAbonosLibros1 As Decimal

        Dim xTotCargosBancos As Long
        Dim xTotAbonosBancos As Long

        Dim xTotCargosBancos1 As Decimal
        Dim xTotAbonosBancos1 As Decimal


        ' Runs on the shared connection Glb_cnnServer, so no other reader may be open on it while
        ' this one is.
        cmdBusca = New SqlCommand(EstableceSql2(), Glb_cnnServer)
        cmdBusca.Parameters.AddWithValue("@id_cuenta", id_Cuenta)
        cmdBusca.Parameters.AddWithValue("@id_empresa", Glb_Id_Empresa & "")
        ' @folio is always added even when the SQL has no folio condition, because the query text
        ' and its parameters are built separately.
        cmdBusca.Parameters.AddWithValue("@folio", Trim(txtFolioConciliacion.Text))
        drdBusca = cmdBusca.ExecuteReader
        ' Old rows and the previously selected folio are cleared first, so a stale folio cannot be
        ' unreconciled after the list changes.
        dtTempMovConciliados.Rows.Clear()
        txtSelecFolio.Text = ""

        ' With no rows the message is shown, the grid binds to the empty table and every total
        ' shows zero.
        If Not (drdBusca.HasRows) Then
            MsgBox("No se encontraron movimientos bajo la selección especificada.", MsgBoxStyle.Information, Text)
        Else
            While drdBusca.Read

                rowTemp = dtTempMovConciliados.NewRow
                rowTemp("folio_conc") = Trim(drdBusca("folio_conc"))
                ' Stored as "dd/MM/yyyy" text and converted back into the DateTime column.
                rowTemp("fecha_conc") = Format(CDate(drdBusca("fecha_conc")), "dd/MM/yyyy")
                rowTemp("clavebanco") = Trim(drdBusca("clavebanco"))
                rowTemp("fecha") = Format((drdBusca("fecha")), "dd/MM/yyyy")
                rowTemp("referencia") = Trim(drdBusca("referencia"))
                rowTemp("cargo") = FormatNumber(drdBusca("cargo"), 2)
                rowTemp("abono") = FormatNumber(drdBusca("abono"), 2)
                rowTemp("concepto") = Trim(drdBusca("concepto"))
                rowTemp("nombre") = Trim(drdBusca("nombre"))
                rowTemp("clave") = Trim(drdBusca("clave"))
                rowTemp("sistema") = Trim(drdBusca("sistema"))
                rowTemp("movimiento") = Trim(drdBusca("movimiento"))
                rowTemp("autonumsuc") = Trim(drdBusca("autonumsuc"))
                dtTempMovConciliados.Rows.Add(rowTemp)

                ' A row counts as books when ClaveBanco is '1' and as bank otherwise. For example,
                ' book charges of 100 and 250 give Txt_NumCargosL 2 and Txt_CargosL 350.00.
                If (drdBusca("cargo") > 0) Then
                    If drdBusca("clavebanco") = 1 Then
                        xTotCargosLibros = xTotCargosLibros + 1
                        xTotCargosLibros1 = xTotCargosLibros1 + drdBusca("cargo")
                    Else
                        xTotCargosBancos = xTotCargosBancos + 1
                        xTotCargosBancos1 = xTotCargosBancos1 + drdBusca("cargo")
                    End If
                End If

                ' A row with both a charge and a credit above zero is counted in both totals.
                If (drdBusca("abono") > 0) Then
                    If drdBusca("clavebanco") = 1 Then
                        xTotAbonosLibros = xTotAbonosLibros + 1
                        xTotAbonosLibros1 = xTotAbonosLibros1 + drdBusca("abono")
                    Else
                        xTotAbonosBancos = xTotAbonosBancos + 1
                        xTotAbonosBancos1 = xTotAbonosBancos1 + drdBusca("abono")
                    End If
                End If

            End While
        End If
        ' The reader is closed before rebinding so the shared connection is free for the next
        ' command.
        drdBusca.Close()
        drdBusca = Nothing

        Grid.DataSource = dtTempMovConciliados


        Txt_NumCargosL.Text = FormatNumber(xTotCargosLibros, 0)
        Txt_CargosL.Text = FormatNumber(xTotCargosLibros1, 2)
        Txt_NumAbonosL.Text = FormatNumber(xTotAbonosLibros, 0)
        Txt_AbonosL.Text = FormatNumber(xTotAbonosLibros1, 2)

        Txt_NumCargosB.Text = FormatNumber(xTotCargosBancos, 0)
        Txt_CargosB.Text = FormatNumber(xTotCargosBancos1, 2)
        Txt_NumAbonosB.Text = FormatNumber(xTotAbonosBancos, 0)
        Txt_AbonosB.Text = FormatNumber(xTotAbonosBancos1, 2)

        Cmd_Desconciliar.Enabled = True
        Cmd_DesconciliaTodos.Enabled = True

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub CamposBancos()
        Dim cSql As String

        cSql = ""
        cSql = cSql & "       tesmovbancos.id_cuenta          AS id_cuenta2, "
        cSql = cSql & "       tesmovbancos.movimiento         AS movimiento2, "
        cSql = cSql & "       tesmovbancos.autonumsuc         AS autonumsuc2, "
        cSql = cSql & "       tesmovbancos.fecha              AS fecha2, "
        cSql = cSql & "       tesmovbancos.periodo            AS periodo2, "
        cSql = cSql & "       tesmovbancos.clave              AS clave2, "
        cSql = cSql & "       tesmovbancos.sistema            AS sistema2, "
        cSql = cSql & "       tesmovbancos.referencia         AS referencia2, "
        cSql = cSql & "       tesmovbancos.cargo              AS cargo2,"
        cSql = cSql & "       tesmovbancos.abono              AS abono2, "
        cSql = cSql & "       tesmovbancos.saldo              AS saldo2, "
        cSql = cSql & "       tesmovbancos.concepto           AS concepto2, "
        cSql = cSql & "       tesmovbancos.periodo_conc       AS periodo_conc2, "
        cSql = cSql & "       tesmovbancos.folio_conc         AS folio_conc2, "
        cSql = cSql & "       tesmovbancos.fecha_conc         AS fecha_conc2, "
        cSql = cSql & "       tesmovbancos.poliza             AS poliza2, "
        cSql = cSql & "       tesmovbancos.fecha_poliza       AS fecha_poliza2, "
        cSql = cSql & "       tesmovbancos.folio_aclaracion   AS folio_aclaracion2, "
        cSql = cSql & "       tesmovbancos.fum                AS fum2, "
        cSql = cSql & "       tesmovbancos.id_usuario         AS id_usuario2, "
        cSql = cSql & "       tesmovbancos.nombre             AS nombre2 "

    End Sub

    ''' <summary>
    ''' Checks the typed or chosen account when the combo loses focus. Its first four characters
    ''' must match a row in CtaBancos, and the user must have that account in GruposCtas. Either
    ''' failure shows a message and puts focus back on the combo.
    ''' </summary>
    Private Sub CboCuentaConsulta_LostFocus(sender As Object, e As EventArgs) Handles CboCuentaConsulta.LostFocus
        id_Cuenta = Mid(Trim(CboCuentaConsulta.Text), 1, 4)
        If Len(Trim(id_Cuenta)) = 0 Then
            MsgBox("Debe especificar el número de cuenta o seleccionar la cuenta.", MsgBoxStyle.Critical, Text)
            CboCuentaConsulta.Focus()
            Exit Sub
        End If

        Dim Sql As String
        Dim cmdAux As SqlCommand
        Dim rs As SqlDataReader

        Sql = ""
        Sql = Sql & " Select * From CtaBancos Where Id_cuenta = @id_cuenta"

        cmdAux = New SqlCommand(Sql, Glb_cnnServer)
        cmdAux.Parameters.AddWithValue("@id_cuenta", Trim(id_Cuenta))
        rs = cmdAux.ExecuteReader

        If Not (rs.HasRows) Then
            rs.Close()
            rs = Nothing
            MsgBox("La Cuenta especificada " & id_Cuenta & " no existe.", MsgBoxStyle.Critical, Text)
            CboCuentaConsulta.Focus()
        Else

            rs.Read()
            ' Account details from CtaBancos are kept in fields and passed to pubCtaBancos, which
            ' returns the display text written back into the combo.
            Id_Empresa = Trim(rs("id_empresa"))
            Id_Sucursal = Trim(rs("id_sucursal"))
            Id_Banco = Trim(rs("id_banco"))
            Cuenta = Trim(rs("cuenta"))
            Moneda = Trim(rs("moneda"))
            sCuenta = pubCtaBancos(id_Cuenta, Cuenta, Id_Banco, Id_Empresa, Id_Sucursal, Moneda)
            CboCuentaConsulta.Text = sCuenta
            rs.Close()
            rs = Nothing
            cmdAux = Nothing

            Sql = ""
            Sql = Sql & " Select Id_Cuenta  "
            Sql = Sql & " From GruposCtas   "
            Sql = Sql & " Where Id_cuenta = @id_cuenta "
            ' Access is granted only when the account is in a group for the logged-in user.
            Sql = Sql & " And id_usuario  = @usuario"

            cmdAux = New SqlCommand(Sql, Glb_cnnServer)
            cmdAux.Parameters.AddWithValue("@id_cuenta", Trim(id_Cuenta))
            cmdAux.Parameters.AddWithValue("@usuario", Trim(Glb_Usuario))
            rs = cmdAux.ExecuteReader

            If Not (rs.HasRows) Then
                rs.Close()
                rs = Nothing
                MsgBox("El Usuario '" & Trim(Glb_Usuario) & "' no tiene acceso a la Cuenta especificada " & Trim(id_Cuenta) & " no existe.", MsgBoxStyle.Critical, Text)
                CboCuentaConsulta.Focus()
            Else
                rs.Close()
                rs = Nothing
                cmdAux = Nothing
                Dim xFechConciliacion As String
                ' Reads the FECHA_CONC parameter for this account under TESORERIA, passing
                ' yesterday's date in "yyyy/MM/dd" as the default.
                xFechConciliacion = pubParametroAuto("FECHA_CONC", Format(id_Cuenta, "{0:0000}"), "", "", "TESORERIA", "Fecha Actual de Conciliación",
                Format(DateAdd(DateInterval.Day, -1, Date.Today), "yyyy/MM/dd"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unreconciles the folio chosen by a grid click. It requires a selection and a Yes answer,
    ''' then calls TES_SP_DesConciliacionBancaria with the folio and id_Cuenta.
    ''' </summary>
    Private Sub Cmd_Desconciliar_Click(sender As Object, e As EventArgs) Handles Cmd_Desconciliar.Click

        If Len(Trim(txtSelecFolio.Text)) = 0 Then
            MsgBox("Debe seleccionar un movimiento a desconciliar, haciendo clic en el renglón deseado.", MsgBoxStyle.Critical, Text)
            Exit Sub
        End If
        If MsgBox("Desea desconciliar éste movimiento con Folio de Conciliacion  '" & Trim(txtSelecFolio.Text) & "' ?", vbYesNo, "Desconciliar") = vbNo Then
            Exit Sub
        End If
        'Aqui lo de desconciliar

        If TES_SP_DesConciliacionBancaria(txtSelecFolio.Text, id_Cuenta) = False Then
            ' On a False result the routine stops without a message here and the grid is not
            ' reloaded.
            Exit Sub
        End If

        Me.Cursor = Cursors.Default
        MsgBox("Movimiento Desconciliado", MsgBoxStyle.Information, Text)
        ' Reloading runs the query again and clears txtSelecFolio, so the same folio cannot be
        ' sent twice by mistake.
        Rellena_Grid()
    End Sub

    Private Sub Cmd_DesconciliaTodos_Click(sender As Object, e As EventArgs) Handles Cmd_DesconciliaTodos.Click

    End Sub

    Private Sub CmdRefrescar_Click(sender As Object, e As EventArgs) Handles CmdRefrescar.Click
        Rellena_Grid()
    End Sub

    Private Sub CmdReporte_Click(sender As Object, e As EventArgs) Handles CmdReporte.Click


    End Sub


    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Keeps the tab filling the height below the query frame and the grid 40 pixels shorter than
    ''' the tab. A 600-pixel form with a 120-pixel frame gives a 440-pixel tab and a 400-pixel grid.
    ''' Errors are ignored so resizing never shows a message.
    ''' </summary>
    Private Sub frmMovConciliados_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged

        On Error Resume Next
        SsTab.Height = Me.Height - FrameConsultas.Height - 40
        Grid.Height = SsTab.Height - 40

    End Sub

    Private Sub CboCuentaConsulta_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboCuentaConsulta.SelectedIndexChanged

    End Sub


    ''' <summary>
    ''' Row index -1 is the header row; clicking it clears the selection so Cmd_Desconciliar refuses
    ''' to run.
    ''' </summary>
    Private Sub Grid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellClick
        If e.RowIndex >= 0 Then
            ' Every row of a folio shows the same value, so clicking any of them selects the whole
            ' reconciliation for unreconciling.
            txtSelecFolio.Text = Grid.Rows(e.RowIndex).Cells.Item("ColFolioCon").Value
        Else
            txtSelecFolio.Text = ""
            Exit Sub
        End If
    End Sub

    Private Sub Grid_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles Grid.RowsAdded
        ' The books and bank colors match the Bisque and LemonChiffon totals boxes. The charge and
        ' credit cells are tinted on every row, whatever its origin. One event can cover several
        ' rows, so each row of the batch is colored.
        For i As Integer = e.RowIndex To e.RowIndex + e.RowCount - 1
            ' ClaveBanco holds the text '1' or '2'; the comparison with 1 relies on late-bound
            ' conversion.
            If Grid.Rows(i).Cells.Item("ColClaveBanco").Value = 1 Then
                Grid.Rows(i).DefaultCellStyle.BackColor = Color.Bisque
            Else
                Grid.Rows(i).DefaultCellStyle.BackColor = Color.LemonChiffon
            End If
            Grid.Rows(i).Cells.Item("ColFolioCon").Style.BackColor = Color.White
            Grid.Rows(i).Cells.Item("ColFecha").Style.BackColor = Color.White
            Grid.Rows(i).Cells.Item("ColCargo").Style.BackColor = Color.LightCoral
            Grid.Rows(i).Cells.Item("ColAbono").Style.BackColor = Color.LightGreen
        Next
    End Sub

    ''' <summary>
    ''' Exports what the grid shows, not the underlying query. Grid cells are first copied into a
    ''' DataSet table with one column per header text. That table is then written cell by cell to a
    ''' new workbook and saved to the chosen file, which is reopened for the user.
    ''' </summary>
    Private Sub BtnExporta_a_Excel_Click(sender As Object, e As EventArgs) Handles BtnExporta_a_Excel.Click
        If Grid.RowCount = 0 Then Exit Sub

        SaveFileDialog1.Filter = "Excel Worksheets|*.xls"

        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim Excel As Microsoft.Office.Interop.Excel.Application = Nothing
            Try

                Me.Cursor = Cursors.WaitCursor

                If Grid.Columns.Count = 0 Or Grid.Rows.Count = 0 Then Exit Sub
                '---------------------------------------
                Dim Data As DataSet = New DataSet()
                Dim Row As DataRow

                Data.Tables.Add()

                For Posi = 0 To Grid.ColumnCount - 1
                    ' Header texts become the column names and the header row in Excel, so two
                    ' columns with the same header text would make Columns.Add fail.
                    Data.Tables(0).Columns.Add(Grid.Columns(Posi).HeaderText)
                Next
                For row1 = 0 To Grid.RowCount - 1

                    Row = Data.Tables(0).NewRow()

                    For col = 0 To Grid.Columns.Count - 1

                        ' Copies by column position, so hidden grid columns are exported too.
                        Row(col) = Grid.Rows(row1).Cells(col).Value

                    Next

                    Data.Tables(0).Rows.Add(Row)
                Next

                Dim Workbook As Microsoft.Office.Interop.Excel.Workbook
                Dim WorkSheet As Microsoft.Office.Interop.Excel.Worksheet
                Dim dt As DataTable = Data.Tables(0)
                Dim intCol As Integer = 0
                Dim intRow As Integer = 0

                '---------------------------------------------------------
                Excel = New Microsoft.Office.Interop.Excel.Application

                Workbook = Excel.Workbooks.Add()
                WorkSheet = Workbook.ActiveSheet()
                intCol = 0
                intRow = 0

                For Each column As DataColumn In dt.Columns
                    intCol += 1

                    ' Excel.Cells refers to the active sheet of the new workbook. Row 1 holds the
                    ' headers, so data starts at row 2, e.g. the first grid row goes to row 2.
                    Excel.Cells(1, intCol) = column.ColumnName

                Next
                'Llenamos los datos
                For Each dRow As DataRow In dt.Rows

                    intRow += 1
                    intCol = 0

                    For Each column As DataColumn In dt.Columns
                        intCol += 1

                        Excel.Cells(intRow + 1, intCol) = dRow(column.ColumnName)

                    Next

                Next

                WorkSheet.PageSetup.Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlLandscape
                WorkSheet.PageSetup.PaperSize = Microsoft.Office.Interop.Excel.XlPaperSize.xlPaperLegal
                ' Bolds the header row; landscape legal paper leaves room for the wide column set
                ' when printed.
                WorkSheet.Rows.Item(1, Type.Missing).Font.Bold = 1


                ' open this file really quick to see if it's already opened
                WorkSheet.Columns.AutoFit()

                ' Any existing file is deleted before SaveAs so Excel does not stop on its
                ' overwrite prompt. If the file is locked, File.Delete raises and the outer Catch
                ' shows the message and quits Excel, so nothing is saved.
                Dim fichero As String = SaveFileDialog1.FileName
                Dim yaExiste As Boolean = False
                Try
                    ' OpenWrite creates the file when it does not exist, so the Exists check below
                    ' finds it in either case and deletes it. An error here is ignored.
                    Dim fs As IO.FileStream = IO.File.OpenWrite(fichero)
                    fs.Close()
                Catch ex As Exception
                    yaExiste = False
                End Try
                ' now see if it already exists

                If IO.File.Exists(fichero) Then
                    ' yes, file exists...delete it!

                    IO.File.Delete(fichero)

                End If

                Me.Cursor = Cursors.Default


                ' The file is saved with the name chosen in the dialog, whose filter offers .xls.
                Workbook.SaveAs(fichero)
                MessageBox.Show("El documento fue exportado correctamente.", "Mensaje", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                ' The saved file is reopened in the same Excel instance and shown, leaving Excel
                ' running for the user.
                Excel.Workbooks.Open(fichero)
                Excel.Visible = True

            Catch ex As Exception

                Me.Cursor = Cursors.Default
                ' On any failure the hidden Excel instance is closed, if it was started, so no
                ' background process is left.
                If Not Excel Is Nothing Then Excel.Quit()
                MessageBox.Show(ex.Message, "SISTEMA INTEGRADO DE ADMINISTRACION DE PERSONAL", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            ' Shown when the save dialog is cancelled; nothing is written.
            MessageBox.Show("No se Exporto ninguna informacion a Excel ", "Mensaje", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        End If

    End Sub

    Private Sub Grid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellContentClick

    End Sub

End Class
