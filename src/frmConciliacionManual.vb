' Lets a user pair unreconciled book (Libros) movements with bank (Bancos) movements for one bank
' account, then sends the pairs to TES_SP_ConciliacionBancaria. A refresh loads both grids through
' RellenaGrid and locks the account combo. Double-clicking a row toggles its ColConciliar mark
' between empty and "SI" and mirrors that choice into dtLibrosTemp or dtBancosTemp; the two
' automatic pairing routines fill the same marks and tables. MostrarTotales recomputes the totals
' text boxes from those tables after every change, and Conciliar reads the text boxes rather than
' the tables, so the two must stay in step. CrearDtTemp has to run before any of this because
' every path dereferences the two tables.
Imports System.Data.SqlClient
Public Class frmConciliacionManual

    ''' <summary>
    ''' "SI" when the CONCILIACION_FORZADA parameter of the current account allows forced
    ''' reconciliation; it is read at load and read again on each Conciliar click, so a change of
    ''' account is picked up at that point.
    ''' </summary>
    Dim Forzada As String
    ''' <summary>
    ''' Cargo, Abono and Movimiento hold the values of the row last double-clicked in either grid.
    ''' The amounts are parsed back from the formatted cell text through Valor and then copied into
    ''' the new temp row.
    ''' </summary>
    Dim Cargo As Decimal
    Dim Abono As Decimal
    Dim Movimiento As String
    ''' <summary>
    ''' Val of the first four characters of the combo text, so a non-numeric prefix gives 0. It is
    ''' formatted back with "0000" as the key for parameter lookups; for example, 7 becomes "0007".
    ''' </summary>
    Dim Id_Cuenta As Integer

    ''' <summary>
    ''' Uppercased CONCILIAR_ENTREGADO parameter, read on each refresh; EstableceSql adds its cheque
    ''' filter to the books query only when this is "SI".
    ''' </summary>
    Dim pCONC_ENTREGADO As String

    ''' <summary>
    ''' Selections pending conciliation, one row per marked grid row. They live until a conciliation
    ''' succeeds or a refresh or Limpiar clears them.
    ''' </summary>
    Dim dtBancosTemp As DataTable = Nothing
    ''' <summary>
    ''' Same columns as dtBancosTemp (see CrearDtTemp); both tables are handed together to
    ''' TES_SP_ConciliacionBancaria.
    ''' </summary>
    Dim dtLibrosTemp As DataTable = Nothing

    ''' <summary>
    ''' Poliza and poliza date of the most recently selected book movement. Bank selections copy
    ''' them, so every bank row in a batch ends up carrying the poliza of the last book row picked.
    ''' </summary>
    Dim FechaPolizaABancos As Date
    Dim PolizaABancos As String
    ''' <summary>
    ''' Bank date of the most recently selected bank movement, stamped onto every selected book row.
    ''' A default DateTime is used when no bank row is selected yet.
    ''' </summary>
    Dim FechaBancoALibros As Date
    ''' <summary>
    ''' Scratch row shared by every routine that appends to the two temp tables; it is always
    ''' replaced with NewRow before it is filled.
    ''' </summary>
    Dim RowTemDetalle As DataRow

    ''' <summary>
    ''' Locks taken from the first book row picked in a batch: client, form of payment and movement
    ''' key. Later picks are checked against them, and they are cleared when the batch is
    ''' conciliated, refreshed, cleared, or its last book mark is removed.
    ''' </summary>
    Dim sel_Id_Cliente As String
    Dim sel_FormaPago As String
    Dim sel_ClaveMovto As String

    ''' <summary>
    ''' Sets alignment for every known column of both grids: amounts right-aligned, everything else
    ''' centred. Each column name must exist in the designer, otherwise the lookup throws.
    ''' </summary>
    Private Sub FormateaGrid()
        ' On a missing column the handler shows the message and skips every remaining formatting
        ' line, so later columns stay unformatted.
        On Error GoTo L0

        '------------------------------------------------------------------------------
        GridLibros.Columns("ColConciliarLibros").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridLibros.Columns("ColReferenciaLibros").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridLibros.Columns("ColFechaLibros").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridLibros.Columns("ColFechaLibrosBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridLibros.Columns("ColMovimientoLibros").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridLibros.Columns("ColCargoLibros").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        GridLibros.Columns("ColAbonoLibros").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        GridLibros.Columns("ColAutonumSucLibros").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridLibros.Columns("ColClaveLibros").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridLibros.Columns("ColPolizaLibros").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridLibros.Columns("ColFechaPolizaLibros").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        GridLibros.DefaultCellStyle.Font = New Font("Arial", 8.25, FontStyle.Regular)

        '------------------------------------------------------------------------------
        GridBancos.Columns("ColConciliarBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridBancos.Columns("ColReferenciaBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridBancos.Columns("ColFechaBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridBancos.Columns("ColFechaBancosBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridBancos.Columns("ColMovimientoBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter


        GridBancos.Columns("ColCargoBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        GridBancos.Columns("ColAbonoBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        GridBancos.Columns("ColAutoNumSucBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridBancos.Columns("ColClaveBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridBancos.Columns("ColPolizaBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        GridBancos.Columns("ColFechaPolizaBancos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        GridBancos.DefaultCellStyle.Font = New Font("Arial", 8.25, FontStyle.Regular)
        '------------------------------------------------------------------------------

        Exit Sub
' Errors are only reported, so the form still opens with default styling.
L0:     MsgBox(Err.Description, MsgBoxStyle.Critical, "Error ( FormateaGrid )")
    End Sub
    ''' <summary>
    ''' Builds the two selection tables with identical schemas. Column names and types form the
    ''' contract read by TES_SP_ConciliacionBancaria and by the Compute expressions in
    ''' MostrarTotales, so renaming a column breaks both.
    ''' </summary>
    Sub CrearDtTemp()
        dtLibrosTemp = New DataTable("dtLibrosTemp")
        dtBancosTemp = New DataTable("dtBancosTemp")

        ' Define DataTable column names. 
        dtLibrosTemp.Columns.Add("Id_Cuenta", GetType(Integer))
        dtLibrosTemp.Columns.Add("Movimiento", GetType(String))
        ' Amounts are stored as Double although the form fields are Decimal; assignment converts
        ' them implicitly.
        dtLibrosTemp.Columns.Add("Cargos", GetType(Double))
        dtLibrosTemp.Columns.Add("Abonos", GetType(Double))
        dtLibrosTemp.Columns.Add("Poliza", GetType(String))
        dtLibrosTemp.Columns.Add("FechaPoliza", GetType(Date))
        dtLibrosTemp.Columns.Add("FechaBanco", GetType(Date))


        dtBancosTemp.Columns.Add("Id_Cuenta", GetType(Integer))
        dtBancosTemp.Columns.Add("Movimiento", GetType(String))
        dtBancosTemp.Columns.Add("Cargos", GetType(Double))
        dtBancosTemp.Columns.Add("Abonos", GetType(Double))
        dtBancosTemp.Columns.Add("Poliza", GetType(String))
        dtBancosTemp.Columns.Add("FechaPoliza", GetType(Date))
        dtBancosTemp.Columns.Add("FechaBanco", GetType(Date))

    End Sub


    Private Function EstableceSql(ByVal Tabla As String) As String
        Dim Sql As String
        Dim vValorMinimo As Decimal
        Dim vValorMaximo As Decimal

        vValorMinimo = 0
        vValorMaximo = 0

        If IsNumeric(TxtValorMinimo.Text) Then
            vValorMinimo = TxtValorMinimo.Text
        Else
            vValorMinimo = 0
        End If

        If IsNumeric(TxtValorMaximo.Text) Then
            vValorMaximo = TxtValorMaximo.Text
        Else
            vValorMaximo = 0
        End If

        Sql = " Select T.fecha,coalesce(T.referencia,'')referencia,T.Cargo,T.Abono,T.Concepto,T.Nombre,T.Clave,T.Sistema,T.movimiento,T.autonumsuc,T.Poliza,T.Fecha_Poliza,"
        If Tabla = "TESMOVLIBROS" Then
            Sql = Sql & " , Coalesce(C.Id_Cliente,'') Id_Cliente "
            Sql = Sql & " From TesMovLibros  T "
            Sql = Sql & " Left Join  Cli_Edocta C on Coalesce(T.Folio_Aclaracion,'') = C.Cve_Documento "
        Else
            Sql = Sql & " From TesMovBancos T "
        End If
        Sql = Sql & " Where  T.id_empresa = '" & Replace(Trim(Glb_Id_Empresa), "'", "''") & "'"
        Sql = Sql & " and T.id_cuenta = '" & Trim(Id_Cuenta) & "'"
        Sql = Sql & " And T.Folio_conc = '-' "

        If (pCONC_ENTREGADO = "SI") And (Trim(UCase(Tabla)) = "TESMOVLIBROS") Then
            Sql = Sql + " And (T.clave in ('CHEQUE', 'CHMANUAL') "
            Sql = Sql + " And T.folio_aclaracion = 'ENTREGADO' "
            Sql = Sql + " Or  T.clave not in ('CHEQUE', 'CHMANUAL'))"
        End If

        If vValorMinimo <> 0 Or vValorMaximo <> 0 Then
            Sql = Sql & " And ((T.Cargo >=  " & vValorMinimo & " And T.Cargo <=  " & vValorMaximo & ") "
            Sql = Sql & " Or (T.Abono >=  " & vValorMinimo & " And T.Abono <=  " & vValorMaximo & ")) "
        End If
        Sql = Sql & " Order By T.Fecha Desc, T.Movimiento Asc "

        Return Sql
    End Function

    ''' <summary>
    ''' Reloads one grid from the stored procedure. The Tabla argument picks the source and also the
    ''' column layout: book rows carry extra client and payment columns. Rows are added
    ''' positionally, so the value order must match the designer column order.
    ''' </summary>
    Private Sub RellenaGrid(ByVal Tabla As String, ByVal Grid As DataGridView)
        On Error GoTo L0

        Me.Cursor = Cursors.Default

        Dim rsTemp As SqlDataReader
        Dim vValorMinimo As Decimal
        Dim vValorMaximo As Decimal

        Dim vFecha As String
        vValorMinimo = 0
        vValorMaximo = 0

        ' Min/max amount filters fall back to 0 when the text is not numeric, and the procedure
        ' receives them as given.
        If IsNumeric(TxtValorMinimo.Text) Then
            vValorMinimo = TxtValorMinimo.Text
        Else
            vValorMinimo = 0
        End If

        If IsNumeric(TxtValorMaximo.Text) Then
            vValorMaximo = TxtValorMaximo.Text
        Else
            vValorMaximo = 0
        End If
        ' Cleared before fetching, so an empty result leaves an empty grid instead of stale rows.
        Grid.Rows.Clear()

        ' "B" requests bank movements and anything else requests book movements. The account is
        ' passed as trimmed text.
        rsTemp = TES_SPR_Listar_LibrosBancos(Trim(Id_Cuenta), vValorMinimo, vValorMaximo, IIf(UCase(Tabla) = "TESMOVBANCOS", "B", "L"))

        If Not rsTemp.HasRows Then
            rsTemp.Close()
            rsTemp = Nothing

            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        While rsTemp.Read


            ' Book rows put their own date into the fourth position and append client, RFC and
            ' form-of-payment fields. Bank rows leave the fourth position empty and stop after the
            ' poliza date.
            If Trim(Tabla) = "TESMOVLIBROS" Then
                vFecha = Format(rsTemp!Fecha, "yyyy/MM/dd")

                ' The first value is the ColConciliar mark, starting empty (unselected). Amounts
                ' are stored as text with two decimals and later converted back when rows are
                ' selected or matched.
                Grid.Rows.Add("", Format(rsTemp!fecha, "yyyy/MM/dd"), Trim(rsTemp!referencia), Trim(vFecha), FormatNumber(rsTemp!Cargo, 2, , , vbUseDefault), FormatNumber(rsTemp!Abono, 2, , , vbUseDefault),
                              Trim(rsTemp!Concepto), Trim(rsTemp!Nombre), Trim(rsTemp!Clave), Trim(rsTemp!Sistema), Trim(rsTemp!movimiento), Trim(rsTemp!autonumsuc), Trim(rsTemp!Poliza),
                              Format(rsTemp!Fecha_Poliza, "yyyy/MM/dd"), Trim(rsTemp!Id_Cliente), Trim(rsTemp!Cliente), Trim(rsTemp!RFC), Trim(rsTemp!c_Forma_Pago), Trim(rsTemp!Forma_Pago))

            Else
                vFecha = ""
                Grid.Rows.Add("", Format(rsTemp!fecha, "yyyy/MM/dd"), Trim(rsTemp!referencia), Trim(vFecha), FormatNumber(rsTemp!Cargo, 2, , , vbUseDefault), FormatNumber(rsTemp!Abono, 2, , , vbUseDefault),
                              Trim(rsTemp!Concepto), Trim(rsTemp!Nombre), Trim(rsTemp!Clave), Trim(rsTemp!Sistema), Trim(rsTemp!movimiento), Trim(rsTemp!autonumsuc), Trim(rsTemp!Poliza),
                              Format(rsTemp!Fecha_Poliza, "yyyy/MM/dd"))

            End If

            ' Maximum is raised before Value so Value never exceeds Maximum, which ProgressBar
            ' would reject; the bar therefore stays full while rows stream in.
            Barra.Maximum = Barra.Value + 1
            Barra.Value = Barra.Value + 1
        End While

        rsTemp.Close()
        rsTemp = Nothing

        Me.Cursor = Cursors.Default

        Me.Cursor = Cursors.Default
        Exit Sub
L0:     Me.Cursor = Cursors.Default
        ' rsTemp is still Nothing if the failure happened before the reader was returned, hence
        ' the check.
        If Not rsTemp Is Nothing Then rsTemp.Close()
        MsgBox(Err.Description, MsgBoxStyle.Critical, "Error ( RellenaGrid )")

    End Sub
    Private Sub CalcularTotales()


    End Sub
    ''' <summary>
    ''' Rebuilds the totals boxes from the selection tables. Counts use Compute over Movimiento,
    ''' sums use the Cargos and Abonos columns, and each side's total is the absolute value of
    ''' charges minus credits. Conciliar, Refrescar and both automatic routines read these boxes, so
    ''' this must run after each selection change.
    ''' </summary>
    Private Sub MostrarTotales()
        Dim vLibros As Double
        Dim vBancos As Double

        vLibros = 0
        vBancos = 0

        ' Compute("sum(...)") on an empty table returns DBNull, which FormatNumber cannot format.
        ' The empty case therefore writes zeros explicitly.
        If dtLibrosTemp.Rows.Count <= 0 Then
            Txt_NumCargosLibros.Text = FormatNumber(0, 2)
            Txt_NumAbonosLibros.Text = FormatNumber(0, 2)
            Txt_CargosLibros.Text = FormatNumber(0, 2)
            Txt_AbonosLibros.Text = FormatNumber(0, 2)
        Else
            Txt_NumCargosLibros.Text = FormatNumber(dtLibrosTemp.Compute("count(Movimiento)", ""), 2)
            Txt_NumAbonosLibros.Text = FormatNumber(dtLibrosTemp.Compute("count(Movimiento)", "Abonos <> 0"), 2)
            Txt_CargosLibros.Text = FormatNumber(dtLibrosTemp.Compute("sum(Cargos)", ""), 2)
            Txt_AbonosLibros.Text = FormatNumber(dtLibrosTemp.Compute("sum(Abonos)", ""), 2)
        End If

        If dtBancosTemp.Rows.Count <= 0 Then
            Txt_NumCargosBancos.Text = FormatNumber(0, 2)
            Txt_NumAbonosBancos.Text = FormatNumber(0, 2)
            Txt_CargosBancos.Text = FormatNumber(0, 2)
            Txt_AbonosBancos.Text = FormatNumber(0, 2)
        Else
            Txt_NumCargosBancos.Text = FormatNumber(dtBancosTemp.Compute("count(Movimiento)", "Cargos <> 0"), 2)
            Txt_NumAbonosBancos.Text = FormatNumber(dtBancosTemp.Compute("count(Movimiento)", "Abonos <> 0"), 2)
            Txt_CargosBancos.Text = FormatNumber(dtBancosTemp.Compute("sum(Cargos)", ""), 2)
            Txt_AbonosBancos.Text = FormatNumber(dtBancosTemp.Compute("sum(Abonos)", ""), 2)
        End If

        ' FormatNumber returns text that is implicitly converted back to Double, so vLibros and
        ' vBancos are rounded to two decimals.
        vLibros = FormatNumber(Math.Abs(CDbl(Txt_CargosLibros.Text) - CDbl(Txt_AbonosLibros.Text)), 2)
        vBancos = FormatNumber(Math.Abs(CDbl(Txt_CargosBancos.Text) - CDbl(Txt_AbonosBancos.Text)), 2)

        Txt_TotalLibros.Text = FormatNumber(Math.Abs(CDbl(Txt_CargosLibros.Text) - CDbl(Txt_AbonosLibros.Text)), 2)
        Txt_TotalBancos.Text = FormatNumber(Math.Abs(CDbl(Txt_CargosBancos.Text) - CDbl(Txt_AbonosBancos.Text)), 2)
        ' Difference of the two absolute nets. For example, books 1,500.00 charges and 200.00
        ' credits give 1,300.00, and bank 1,300.00 charges give 1,300.00, so the difference shows
        ' 0.00.
        Txt_Diferencia.Text = FormatNumber(Math.Abs(vLibros - vBancos), 2)
    End Sub


    ''' <summary>
    ''' Re-enables the account combo that a refresh locks, and drops the selection and its filters.
    ''' </summary>
    Private Sub Limpiar()
        ' Grid rows go first, then the tables, then the locks; MostrarTotales then shows zeros
        ' because both tables are empty.
        GridLibros.Rows.Clear()
        GridBancos.Rows.Clear()
        dtLibrosTemp.Rows.Clear()
        dtBancosTemp.Rows.Clear()
        sel_Id_Cliente = ""
        sel_FormaPago = ""
        sel_ClaveMovto = ""
        MostrarTotales()
        CboCuentaConsulta.Enabled = True
        CboCuentaConsulta.Focus()
    End Sub

    Private Function QuitaMovimiento(ByRef Lista As ListBox, ByVal Movimiento As String) As Boolean
        On Error GoTo L0

        Dim vElemento As String
        Dim vItem As Integer
        QuitaMovimiento = False

        With Lista
            For vItem = 0 To .Items.Count - 1

                vElemento = Mid(.Items.Item(vItem), 1, 10)
                If vElemento = Movimiento Then
                    .Items.RemoveAt(vItem)
                    QuitaMovimiento = True
                    Exit For
                End If
            Next
        End With

        Exit Function
L0:     MsgBox(Err.Description, MsgBoxStyle.Critical, "Error (Quita Movimiento)")
    End Function

    ''' <summary>
    ''' Validates the selection and sends both selection tables to TES_SP_ConciliacionBancaria. When
    ''' that returns True, the batch is cleared and both grids are reloaded so the reconciled
    ''' movements drop out.
    ''' </summary>
    Private Sub Cmd_Conciliar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmd_Conciliar.Click
        Dim strConfirmacion As String
        Dim diferencia As Decimal

        ' Exits only when every totals box is blank; after MostrarTotales has run they always hold
        ' text, so normally this passes.
        If Len(Trim(Txt_NumCargosLibros.Text)) <= 0 And Len(Trim(Txt_AbonosLibros.Text)) <= 0 And Len(Trim(Txt_CargosLibros.Text)) <= 0 And Len(Trim(Txt_AbonosLibros.Text)) <= 0 And
            Len(Trim(Txt_CargosBancos.Text)) <= 0 And Len(Trim(Txt_AbonosBancos.Text)) = 0 And Len(Trim(Txt_CargosBancos.Text)) <= 0 And Len(Trim(Txt_AbonosBancos.Text)) = 0 Then
            Exit Sub
        End If

        ' Signed net of books minus signed net of bank, unlike Txt_Diferencia, which compares
        ' absolute values. For example, books with 800.00 charges and 300.00 credits give 500, and
        ' bank with 500.00 charges gives 500, so the difference is 0 and the batch may proceed.
        diferencia = CDbl(Txt_CargosLibros.Text) - CDbl(Txt_AbonosLibros.Text) - (CDbl(Txt_CargosBancos.Text) - CDbl(Txt_AbonosBancos.Text))

        strConfirmacion = "NO"

        Forzada = PubParametro("CONCILIACION_FORZADA", Nothing, Format(Id_Cuenta, "0000"), "", "", "")
        If Forzada <> "SI" Then
            ' Without forced mode, each side needs at least one selected movement by count and the
            ' signed nets must be equal.
            If CDbl(Txt_NumCargosLibros.Text) = 0 And CDbl(Txt_NumAbonosLibros.Text) = 0 Then
                MsgBox("No se puede conciliar, no existe ningún movimiento en Tesorería seleccionado.", MsgBoxStyle.Exclamation, Me.Text)
                Exit Sub
            End If
            If CDbl(Txt_NumCargosBancos.Text) = 0 And CDbl(Txt_NumAbonosBancos.Text) = 0 Then
                MsgBox("No se puede conciliar, no existe ningún movimiento en Bancos seleccionado.", MsgBoxStyle.Exclamation, Me.Text)
                Exit Sub
            End If

            If diferencia <> 0 Then
                MsgBox("No se puede conciliar ésta partida, el neto entre cargos y abonos de Tesorería no coincide contra el neto en Bancos.", MsgBoxStyle.Critical, Me.Text)
                Exit Sub
            End If
        Else
            ' In forced mode the per-side count checks are skipped. A nonzero difference still
            ' shows a message and ends the click without reconciling.
            If diferencia <> 0 Then
                MsgBox("Advertencia!!, " + " el neto entre cargos y abonos de Tesorería no coincide contra el neto en Bancos." & " no es posible continuar ", MsgBoxStyle.YesNo, "Conciliación con Descuadre")

                Exit Sub
            End If
        End If
        Me.Cursor = Cursors.Default

        On Error GoTo L0
        ' Errors raised by the call jump to L0, which only reports them; the selection and the
        ' grids stay as they were, so the user can retry.
        If TES_SP_ConciliacionBancaria(dtLibrosTemp, dtBancosTemp, Id_Cuenta) Then
            sel_Id_Cliente = ""
            sel_FormaPago = ""
            sel_ClaveMovto = ""

            ' The tables are cleared before the reload so MostrarTotales afterwards shows zeros
            ' for the new, empty batch.
            Me.dtLibrosTemp.Rows.Clear()
            Me.dtBancosTemp.Rows.Clear()
            RellenaGrid("TESMOVLIBROS", GridLibros)
            RellenaGrid("TESMOVBANCOS", GridBancos)
            MostrarTotales()


            Me.Cursor = Cursors.Default
        End If
        Exit Sub

L0:     Me.Cursor = Cursors.Default
        MsgBox(Err.Description, MsgBoxStyle.Critical, "Error al conciliar ( Roll Back Efectuado )")
    End Sub

    Private Sub Cmd_Limpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmd_Limpiar.Click
        Limpiar()
    End Sub

    ''' <summary>
    ''' Prepares the grids, fills the account list for the user, selects the first account and loads
    ''' its data, then creates the selection tables.
    ''' </summary>
    Private Sub frmConciliacionManual_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormateaGrid()
        pubRellenarCboCtaBancos(CboCuentaConsulta, Glb_Usuario, False, "", "")
        ' The default cut-off date is yesterday; the account's FECHA_CONC parameter overwrites it
        ' when the first account is loaded.
        DpFechaFin.Value = Format(DateAdd(DateInterval.Day, -1, Date.Today), "yyyy/MM/dd")

        If CboCuentaConsulta.Items.Count >= 1 Then
            CboCuentaConsulta.SelectedIndex = 0
            ' LostFocus is raised by hand because setting SelectedIndex does not trigger it, and
            ' it validates the account and sets DpFechaFin.
            Call CboCuentaConsulta_LostFocus(sender, e)
        End If
        Id_Cuenta = Val(Mid(Trim(CboCuentaConsulta.Text), 1, 4))

        Forzada = PubParametro("CONCILIACION_FORZADA", Nothing, Format(Id_Cuenta, "0000"), "", "", "")
        ' Runs last; nothing before it touches dtLibrosTemp or dtBancosTemp, but every selection,
        ' totals or clear action afterwards needs them.
        CrearDtTemp()
    End Sub

    Private Sub CmdSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSalir.Click


        Me.Close()


    End Sub

    ''' <summary>
    ''' Reloads both grids for the account currently in the combo and discards any pending selection
    ''' after confirmation. It then disables the combo so the loaded rows stay tied to a single
    ''' account until Limpiar.
    ''' </summary>
    Private Sub CmdRefrescar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdRefrescar.Click

        ' Recomputed first so the check below reflects the tables rather than stale box text.
        MostrarTotales()

        If CDbl(Txt_NumCargosLibros.Text) <> 0 Or CDbl(Txt_NumAbonosLibros.Text) <> 0 Or
            CDbl(Txt_NumCargosLibros.Text) <> 0 Or CDbl(Txt_NumAbonosLibros.Text) <> 0 Or
            CDbl(Txt_CargosBancos.Text) <> 0 Or CDbl(Txt_NumAbonosBancos.Text) <> 0 Or
            CDbl(Txt_NumCargosBancos.Text) <> 0 Or CDbl(Txt_NumAbonosBancos.Text) <> 0 Then
            If MsgBox("Tiene movimientos para conciliar seleccionados, si refresca la información perderá ésta selección. Desea Continuar?",
                       MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Cuidado, existen movimientos seleccionados.") = MsgBoxResult.Yes Then
            Else
                Exit Sub
            End If
        End If

        ' The account is re-read here because the user may have changed the combo since load; the
        ' EstableceSql flag is refreshed for the same account.
        Id_Cuenta = Val(Mid(Trim(CboCuentaConsulta.Text), 1, 4))
        GridLibros.Rows.Clear()
        GridBancos.Rows.Clear()

        pCONC_ENTREGADO = UCase(PubParametro("CONCILIAR_ENTREGADO", Nothing, Format(Id_Cuenta, "0000"), "", "", ""))
        ' Tables are cleared before MostrarTotales so the boxes drop to zero before the reload
        ' starts.
        dtBancosTemp.Rows.Clear()
        dtLibrosTemp.Rows.Clear()

        Me.MostrarTotales()
        ' Starts at 0; RellenaGrid raises Maximum with each row, and the bar is set to full when
        ' both grids are done.
        Barra.Value = 0
        Call RellenaGrid("TESMOVLIBROS", GridLibros)
        Call RellenaGrid("TESMOVBANCOS", GridBancos)
        Barra.Value = Barra.Maximum
        If CboCuentaConsulta.Enabled Then CboCuentaConsulta.Enabled = False
    End Sub

    ''' <summary>
    ''' Splits the tab area into two side-by-side grids that follow the form size.
    ''' </summary>
    Private Sub frmConciliacionManual_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Resume Next lets layout continue when a size becomes invalid, for instance when
        ' minimizing drives heights negative.
        On Error Resume Next
        SSTab.Width = Me.Width
        SSTab.Height = Me.Height - Me.FrameConsultas.Height - 40

        GridLibros.Visible = True
        GridBancos.Visible = True

        GridLibros.Height = SSTab.Height - 40
        ' Each grid gets half the width minus 20. With a 1000-wide tab each grid is 480 wide, and
        ' the bank grid starts at 1000 - 480 - 35 = 485.
        GridLibros.Width = CInt(SSTab.Width / 2 - 20)
        GridLibros.Location = New Point(0, 0)

        GridBancos.Height = SSTab.Height - 40
        GridBancos.Width = CInt(SSTab.Width / 2 - 20)
        GridBancos.Location = New Point(SSTab.Width - GridLibros.Width - 35, 0)

    End Sub

    ''' <summary>
    ''' Validates the account typed or picked in the combo against CtaBancos and loads its current
    ''' reconciliation date into DpFechaFin. Id_Cuenta is set even when validation fails.
    ''' </summary>
    Private Sub CboCuentaConsulta_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboCuentaConsulta.LostFocus
        On Error GoTo L0

        Dim Sql As String
        Dim NumCuenta As String
        Dim rsTemp As SqlDataReader
        Dim cmdTemp As SqlCommand
        ' Only the first four characters are the account number; the rest of the combo text is the
        ' description.
        Dim Cuenta As String = Mid(Trim(CboCuentaConsulta.Text), 1, 4)

        Id_Cuenta = Val(Cuenta)

        If Len(Trim(Cuenta)) = 0 Then

            MsgBox("Debe especificar el número de cuenta o seleccionar la cuenta.",
                MsgBoxStyle.Critical, Me.Text)

            CboCuentaConsulta.Focus()
            Exit Sub
        End If

        ' The account number is passed as a parameter rather than concatenated.
        Sql = "Select * From CtaBancos Where id_cuenta = @id_cuenta"

        cmdTemp = New SqlCommand(Sql, Glb_cnnServer())
        cmdTemp.Parameters.AddWithValue("@id_cuenta", Trim(Id_Cuenta))
        rsTemp = cmdTemp.ExecuteReader

        If Not rsTemp.HasRows Then
            rsTemp.Close()
            rsTemp = Nothing
            cmdTemp = Nothing

            MsgBox("La Cuenta especificada " & Id_Cuenta & " no existe.",
                MsgBoxStyle.Critical, Me.Text)
            CboCuentaConsulta.Focus()

            Exit Sub
        End If

        rsTemp.Read()

        Sql = rsTemp!id_banco
        NumCuenta = rsTemp!cuenta
        Cuenta = rsTemp!Nombre

        rsTemp.Close()
        rsTemp = Nothing
        cmdTemp = Nothing

        ' FECHA_CONC is looked up per four-digit account, with yesterday in "yyyy/MM/dd" as the
        ' fallback value passed in.
        DpFechaFin.Value = Format(CDate(PubParametroAuto("FECHA_CONC", Format(Id_Cuenta, "0000"), "", "", "TESORERIA", "Fecha Actual de Conciliación", Format(DateAdd(DateInterval.Day, -1, Date.Today), "yyyy/MM/dd"))), "yyyy/MM/dd")

        ' Jumps over the error handler so the normal path ends without showing a message.
        GoTo salida
L0:
        Me.Cursor = Cursors.Default
        If Not rsTemp Is Nothing Then rsTemp.Close()
        MsgBox(Err.Description, MsgBoxStyle.Critical, "Error ( TraerDatosCuenta )")
salida:
    End Sub

    ''' <summary>
    ''' Toggles one book row in or out of the batch. Adding enforces the locks held in
    ''' sel_Id_Cliente, sel_FormaPago and sel_ClaveMovto, and may require supervisor approval
    ''' through frmSupervisor. The handler also cross-stamps poliza and bank dates between the two
    ''' selection tables and recomputes totals.
    ''' </summary>
    Private Sub GridLibros_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridLibros.CellDoubleClick
        ''' --- Si hay movimientos marcados se amarran manualmente dos o mas movimientos
        ''' --- Si quieres amarrar sin marcar entonces solo amarra con la que cae en doble clic 

        If (e.RowIndex) >= 0 Then


            Dim _Cuenta_Mov_Libro As Integer = 0
            Dim _Tipo_Libros As String = ""

            ' Row values are read into the shared fields before any check, so they are replaced
            ' even when the click is rejected.
            Movimiento = GridLibros.Rows(e.RowIndex).Cells("ColMovimientoLibros").Value.ToString()
            Cargo = Valor(GridLibros.Rows(e.RowIndex).Cells.Item("ColCargoLibros").Value.ToString())
            Abono = Valor(GridLibros.Rows(e.RowIndex).Cells.Item("ColAbonoLibros").Value.ToString())
            FechaPolizaABancos = CDate(GridLibros.Rows(e.RowIndex).Cells.Item("ColFechaPolizaLibros").Value.ToString())
            PolizaABancos = GridLibros.Rows(e.RowIndex).Cells.Item("ColPolizaLibros").Value.ToString()

            _Tipo_Libros = GridLibros.Rows(e.RowIndex).Cells("ColClaveLibros").Value.ToString()

            ' Number of book rows currently marked "SI"; the IIf result 1 or 0 is converted to
            ' Boolean for the filter.
            _Cuenta_Mov_Libro = GridLibros.Rows.Cast(Of DataGridViewRow)().Where(Function(row) IIf(row.Cells("ColConciliarLibros").Value IsNot Nothing AndAlso row.Cells("ColConciliarLibros").Value.ToString = "SI", 1, 0)).Count

            ' The client lock is taken only when the batch has no marked book rows. Form of
            ' payment and movement key are locked by the first pick and kept until cleared.
            If Len(Trim(sel_Id_Cliente)) <= 0 And _Cuenta_Mov_Libro <= 0 Then
                sel_Id_Cliente = GridLibros.Rows(e.RowIndex).Cells("Col_Id_Cliente").Value.ToString()
            End If
            If Len(Trim(sel_FormaPago)) <= 0 Then sel_FormaPago = GridLibros.Rows(e.RowIndex).Cells("Col_c_FormaPago").Value.ToString()
            If Len(Trim(sel_ClaveMovto)) <= 0 Then sel_ClaveMovto = GridLibros.Rows(e.RowIndex).Cells.Item("ColClaveLibros").Value.ToString()

            ' Mixing movement keys needs the CONCILIAR_DIF_TIPO permission only when one of the
            ' two keys is "TESO"; other key mismatches pass silently.
            If _Tipo_Libros <> sel_ClaveMovto And (UCase(_Tipo_Libros) = "TESO" Or UCase(sel_ClaveMovto) = "TESO") Then
                MsgBox("Requieres Permiso para Conciliar registros de Diferente Tipo ", MsgBoxStyle.Exclamation, "Atencion !!")
                frmSupervisor.txtPermisoAutorizacion.Text = "CONCILIAR_DIF_TIPO"
                frmSupervisor.ShowDialog()

                If Supervisor <> "SI" Then
                    MsgBox("No Tienes Permiso para Conciliar registros de Diferente Tipo ", MsgBoxStyle.Critical, "Permiso Denegado")
                    Exit Sub
                Else
                    ' The global Supervisor flag is reset right after use so one approval does not
                    ' carry over to the next check.
                    Supervisor = "NO"
                End If
            End If

            ' "YA" rows cannot be toggled; empty means unselected and "SI" means selected.
            If Trim(GridLibros.Rows(GridLibros.CurrentCell.RowIndex).Cells.Item("ColConciliarLibros").Value.ToString()) <> "YA" Then
                If Trim(GridLibros.Rows(GridLibros.CurrentCell.RowIndex).Cells.Item("ColConciliarLibros").Value.ToString()) = "" Then

                    If Trim(UCase(_Tipo_Libros)) = "TESO" Then
                        ' A "TESO" row for a different client than the locked one needs
                        ' CONCILIACION_FORZADA approval, unless a client is locked and the locked
                        ' form of payment is "01".
                        If Trim(sel_Id_Cliente) <> Trim(GridLibros.Rows(e.RowIndex).Cells("Col_Id_Cliente").Value.ToString()) Then
                            If Trim(sel_FormaPago) <> "01" Or Trim(sel_Id_Cliente) = "" Then
                                MsgBox("Requieres Permiso para conciliar registros para diferentes Cliente que su forma de pago difiera de [Efectivo] ", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation, "Atención!!")
                                frmSupervisor.txtPermisoAutorizacion.Text = "CONCILIACION_FORZADA"
                                frmSupervisor.ShowDialog()
                                If Supervisor <> "SI" Then
                                    MsgBox("No Tienes Permiso para realizar una Conciliación Forzada", MsgBoxStyle.Critical, "Permiso Denegado")
                                    Exit Sub
                                Else
                                    Supervisor = "NO"
                                End If
                            End If

                        End If

                    End If


                    GridLibros.Rows(GridLibros.CurrentCell.RowIndex).Cells.Item("ColConciliarLibros").Value = "SI"

                    RowTemDetalle = dtLibrosTemp.NewRow()
                    RowTemDetalle.Item("Movimiento") = Movimiento
                    RowTemDetalle.Item("Id_Cuenta") = Id_Cuenta
                    RowTemDetalle.Item("Cargos") = Cargo
                    RowTemDetalle.Item("Abonos") = Abono

                    ' The book row inherits the bank date of the last bank selection, or a default
                    ' DateTime when no bank row is picked yet.
                    If dtBancosTemp.Rows.Count > 0 Then
                        FechaBancoALibros = CDate(dtBancosTemp.Rows(dtBancosTemp.Rows.Count - 1).Item("FechaBanco"))
                    Else
                        FechaBancoALibros = New DateTime
                    End If

                    RowTemDetalle.Item("FechaPoliza") = FechaPolizaABancos
                    RowTemDetalle.Item("Poliza") = PolizaABancos
                    RowTemDetalle.Item("FechaBanco") = FechaBancoALibros

                    dtLibrosTemp.Rows.Add(RowTemDetalle)

                    ' Every pending bank row is re-stamped with this book row's poliza, so the
                    ' whole batch shares the poliza of the last book pick.
                    For Each rowTempBancos As DataRow In dtBancosTemp.Rows
                        rowTempBancos.Item("FechaPoliza") = FechaPolizaABancos
                        rowTempBancos.Item("Poliza") = PolizaABancos
                    Next

                Else


                    ' Unmarking the only marked book row releases all three locks, so the next
                    ' pick starts a fresh batch.
                    If _Cuenta_Mov_Libro = 1 Then
                        sel_Id_Cliente = ""
                        sel_FormaPago = ""
                        sel_ClaveMovto = ""
                    End If
                    GridLibros.Rows(GridLibros.CurrentCell.RowIndex).Cells.Item("ColConciliarLibros").Value = ""

                    ' Deleting rows in the Added state removes them from the table outright, so
                    ' counts and sums in MostrarTotales no longer include them.
                    For Each rowTemp As DataRow In dtLibrosTemp.Select("Movimiento='" & Movimiento & "'")
                        rowTemp.Delete()
                    Next
                End If
            End If


            MostrarTotales()
        End If
    End Sub

    ''' <summary>
    ''' Bank-side twin of the book handler without any lock or permission checks. It inherits the
    ''' last book pick's poliza and pushes its own bank date onto every pending book row.
    ''' </summary>
    Private Sub GridBancos_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridBancos.CellDoubleClick

        If (e.RowIndex) >= 0 Then

            Movimiento = GridBancos.Rows(e.RowIndex).Cells("ColMovimientoBancos").Value.ToString()
            Cargo = Valor(GridBancos.Rows(e.RowIndex).Cells.Item("ColCargoBancos").Value.ToString())
            Abono = Valor(GridBancos.Rows(e.RowIndex).Cells.Item("ColAbonoBancos").Value.ToString())
            ' The bank date comes from the row's own date column and becomes the new shared
            ' FechaBancoALibros.
            FechaBancoALibros = CDate(GridBancos.Rows(e.RowIndex).Cells("ColFechaBancos").Value)

            If Trim(GridBancos.Rows(GridBancos.CurrentCell.RowIndex).Cells.Item("ColConciliarBancos").Value.ToString()) <> "YA" Then
                If Trim(GridBancos.Rows(GridBancos.CurrentCell.RowIndex).Cells.Item("ColConciliarBancos").Value.ToString()) = "" Then

                    GridBancos.Rows(GridBancos.CurrentCell.RowIndex).Cells.Item("ColConciliarBancos").Value = "SI"

                    RowTemDetalle = dtBancosTemp.NewRow()
                    RowTemDetalle.Item("Movimiento") = Movimiento
                    RowTemDetalle.Item("Id_Cuenta") = Id_Cuenta
                    RowTemDetalle.Item("Cargos") = Cargo
                    RowTemDetalle.Item("Abonos") = Abono

                    ' A bank row picked before any book row gets a default date and an empty
                    ' poliza; a later book pick overwrites both through its re-stamping loop.
                    If dtLibrosTemp.Rows.Count > 0 Then
                        FechaPolizaABancos = CDate(dtLibrosTemp.Rows(dtLibrosTemp.Rows.Count - 1).Item("FechaPoliza"))
                        PolizaABancos = dtLibrosTemp.Rows(dtLibrosTemp.Rows.Count - 1).Item("Poliza")
                    Else
                        FechaPolizaABancos = New DateTime
                        PolizaABancos = vbNullString
                    End If

                    RowTemDetalle.Item("FechaPoliza") = FechaPolizaABancos
                    RowTemDetalle.Item("Poliza") = PolizaABancos
                    RowTemDetalle.Item("FechaBanco") = FechaBancoALibros

                    dtBancosTemp.Rows.Add(RowTemDetalle)

                    ' Every pending book row takes this bank date, so the batch carries the date
                    ' of the last bank pick.
                    For Each rowTempLibros As DataRow In dtLibrosTemp.Rows

                        rowTempLibros.Item("FechaBanco") = FechaBancoALibros

                    Next

                Else

                    GridBancos.Rows(GridBancos.CurrentCell.RowIndex).Cells.Item("ColConciliarBancos").Value = ""

                    For Each rowTemp As DataRow In dtBancosTemp.Select("Movimiento='" & Movimiento & "'")
                        rowTemp.Delete()
                    Next

                End If
            End If

            MostrarTotales()
        End If
    End Sub

    Private Sub DesactivarSeleccionadosLibrosyBancos()
        Dim vRow As Integer

        Cargo = 0
        Abono = 0

        vRow = 0
        While vRow < GridLibros.Rows.Count
            If Trim(GridLibros.Rows(vRow).Cells("ColConciliarLibros").Value.ToString()) <> "YA" Then

                If Trim(GridLibros.Rows.Item(vRow).Cells.Item("ColConciliarLibros").Value.ToString()) = "SI" Then
                    GridLibros.Rows(vRow).Cells.Item("ColConciliarLibros").Value = ""
                End If
            Else
                GridLibros.Rows.RemoveAt(vRow)
            End If
            vRow = vRow + 1
        End While

        vRow = 0
        While vRow < GridBancos.Rows.Count
            If Trim(GridBancos.Rows(vRow).Cells("ColConciliarBancos").Value.ToString()) <> "YA" Then

                If Trim(GridBancos.Rows.Item(vRow).Cells.Item("ColConciliarBancos").Value.ToString()) = "SI" Then
                    GridBancos.Rows(vRow).Cells.Item("ColConciliarBancos").Value = ""
                End If
            Else
                GridBancos.Rows.RemoveAt(vRow)
            End If
            vRow = vRow + 1
        End While
    End Sub

    ''' <summary>
    ''' Pairs unmarked book and bank rows whose charge and credit amounts are both equal. It works
    ''' greedily after sorting both grids newest first, records each pair in both selection tables
    ''' and marks both rows "SI".
    ''' </summary>
    Private Sub AmarrarPorCargosyAbonos()
        Dim vCargos As Decimal
        Dim vAbonos As Decimal
        Dim vMovimiento As String

        Dim vCargosBancos As Decimal
        Dim vAbonosBancos As Decimal
        Dim vMovimientoBancos As String

        Dim vItemLibros As Integer
        Dim vItemBancos As Integer

        Dim vPoliza As String
        Dim vPolizaFecha As Date
        Dim vFechaBancos As Date

        Dim vEstadoLibros As String
        Dim vEstadoBancos As String

        Dim vLibrosConciliado As String
        Dim vLibrosClave As String

        ' Sorting first fixes which candidate wins: the newest unmarked bank row with matching
        ' amounts is taken.
        GridLibros.Sort(ColFechaLibros, System.ComponentModel.ListSortDirection.Descending)
        GridBancos.Sort(ColFechaBancos, System.ComponentModel.ListSortDirection.Descending)

        ' Runs only when no selection is pending; any nonzero count or amount in the totals ends
        ' the routine silently.
        If CDbl(Txt_NumCargosLibros.Text) <> 0 Or CDbl(Txt_AbonosLibros.Text) <> 0 Or
            CDbl(Txt_CargosLibros.Text) <> 0 Or CDbl(Txt_AbonosLibros.Text) <> 0 Or
            CDbl(Txt_CargosBancos.Text) <> 0 Or CDbl(Txt_AbonosBancos.Text) <> 0 Or
            CDbl(Txt_CargosBancos.Text) <> 0 Or CDbl(Txt_AbonosBancos.Text) <> 0 Then
            Exit Sub
        End If

        If MsgBox("Deseas que el sistema realice el amarre de forma automatica " & vbCr +
                  "de los movimientos en libros listos para la conciliacion ?" & vbCr +
                  "Los movimientos seleccionados manualmente se resetearan" + vbCr +
                  "en las tablas para ser seleccionados automaticamente",
                  MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirmar amarre automatico de Movimientos a Conciliar") = MsgBoxResult.Yes Then

            vCargos = 0
            vAbonos = 0
            vMovimiento = ""

            vCargosBancos = 0
            vAbonosBancos = 0
            vMovimientoBancos = ""

            vItemLibros = 0
            vItemBancos = 0

            vPoliza = ""
            vPolizaFecha = New Date

            vPoliza = ""
            vPolizaFecha = New Date
            vFechaBancos = New Date

            vEstadoLibros = ""
            vEstadoBancos = ""

            vLibrosConciliado = ""
            vLibrosClave = ""

        Else
            Exit Sub
        End If

        Barra.Value = 0

        ' For each unmarked book row, bank rows are scanned from the top; a bank row marked in an
        ' earlier pass is skipped.
        While vItemLibros < GridLibros.Rows.Count
            vEstadoLibros = Trim(GridLibros.Rows.Item(vItemLibros).Cells.Item("ColConciliarLibros").Value.ToString())

            If vEstadoLibros = "SI" Or vEstadoLibros = "YA" Then
            Else
                vLibrosClave = Trim(GridLibros.Rows(vItemLibros).Cells.Item("ColClaveLibros").Value.ToString())
                ' Grid text such as "1,250.00" is converted implicitly to Decimal for the
                ' comparison, so equal formatted amounts compare equal.
                vCargos = Trim(GridLibros.Rows(vItemLibros).Cells.Item("ColCargoLibros").Value.ToString())
                vAbonos = Trim(GridLibros.Rows(vItemLibros).Cells.Item("ColAbonoLibros").Value.ToString())
                vPoliza = Trim(GridLibros.Rows(vItemLibros).Cells.Item("ColPolizaLibros").Value.ToString())
                vPolizaFecha = CDate(Trim(GridLibros.Rows(vItemLibros).Cells.Item("ColFechaPolizaLibros").Value))

                While vItemBancos < GridBancos.Rows.Count

                    vEstadoBancos = Trim(GridBancos.Rows.Item(vItemBancos).Cells.Item("ColConciliarBancos").Value.ToString())

                    If Trim(vEstadoBancos) = "SI" Or Trim(vEstadoBancos) = "YA" Then
                    Else
                        vFechaBancos = CDate(Trim(GridBancos.Rows(vItemBancos).Cells.Item("ColFechaBancos").Value))
                        vCargosBancos = Trim(GridBancos.Rows.Item(vItemBancos).Cells.Item("ColCargoBancos").Value.ToString())
                        vAbonosBancos = Trim(GridBancos.Rows(vItemBancos).Cells.Item("ColAbonoBancos").Value.ToString())

                        ' For example, two book rows of 1,250.00 charge each take a different bank
                        ' row of 1,250.00, because the first bank match is already "SI" when the
                        ' second book row scans.
                        If vCargos = vCargosBancos And vAbonos = vAbonosBancos Then

                            vMovimiento = GridLibros.Rows.Item(vItemLibros).Cells.Item("ColMovimientoLibros").Value.ToString()
                            vCargos = Valor(GridLibros.Rows(vItemLibros).Cells.Item("ColCargoLibros").Value.ToString())
                            vAbonos = Valor(GridLibros.Rows(vItemLibros).Cells.Item("ColAbonoLibros").Value.ToString())

                            RowTemDetalle = dtLibrosTemp.NewRow()
                            RowTemDetalle.Item("Movimiento") = vMovimiento
                            RowTemDetalle.Item("Id_Cuenta") = Id_Cuenta
                            RowTemDetalle.Item("Cargos") = vCargos
                            RowTemDetalle.Item("Abonos") = vAbonos
                            RowTemDetalle.Item("FechaPoliza") = vPolizaFecha
                            RowTemDetalle.Item("Poliza") = vPoliza
                            ' The book row gets the matched bank date, and the bank row below gets
                            ' the book poliza, so both sides of a pair share poliza and date.
                            RowTemDetalle.Item("FechaBanco") = vFechaBancos
                            dtLibrosTemp.Rows.Add(RowTemDetalle)

                            vMovimientoBancos = GridBancos.Rows(vItemBancos).Cells.Item("ColMovimientoBancos").Value.ToString()
                            vCargosBancos = Valor(GridBancos.Rows.Item(vItemBancos).Cells.Item("ColCargoBancos").Value.ToString())
                            vAbonosBancos = Valor(GridBancos.Rows(vItemBancos).Cells.Item("ColAbonoBancos").Value.ToString())

                            RowTemDetalle = dtBancosTemp.NewRow()
                            RowTemDetalle.Item("Movimiento") = vMovimientoBancos
                            RowTemDetalle.Item("Id_Cuenta") = Id_Cuenta
                            RowTemDetalle.Item("Cargos") = vCargosBancos
                            RowTemDetalle.Item("Abonos") = vAbonosBancos
                            RowTemDetalle.Item("FechaPoliza") = vPolizaFecha
                            RowTemDetalle.Item("Poliza") = vPoliza
                            RowTemDetalle.Item("FechaBanco") = vFechaBancos
                            dtBancosTemp.Rows.Add(RowTemDetalle)

                            GridLibros.Rows.Item(vItemLibros).Cells.Item("ColConciliarLibros").Value = "SI"
                            GridBancos.Rows.Item(vItemBancos).Cells.Item("ColConciliarBancos").Value = "SI"

                            ' The grid cells are updated too, so the user sees the cross-stamped
                            ' poliza and bank date before reconciling.
                            GridBancos.Rows(vItemBancos).Cells.Item("ColPolizaBancos").Value = vPoliza
                            GridBancos.Rows(vItemBancos).Cells.Item("ColFechaPolizaBancos").Value = vPolizaFecha
                            GridLibros.Rows(vItemLibros).Cells.Item("ColFechaLibrosBancos").Value = vFechaBancos

                            ' Only the inner loop ends; the bank index is reset below so the next
                            ' book row scans from the top again.
                            Exit While
                        End If
                    End If
                    vItemBancos = vItemBancos + 1
                End While
            End If
            vItemLibros = vItemLibros + 1
            vItemBancos = 0

        End While
        CalcularTotales()
        MostrarTotales()
    End Sub

    ''' <summary>
    ''' Like AmarrarPorCargosyAbonos, but a pair also needs the same movement key and a matching
    ''' reference. The first seven characters of the bank reference must equal the trimmed book
    ''' reference.
    ''' </summary>
    Private Sub AmarrarPorReferencia()

        Dim vCargos As Decimal
        Dim vAbonos As Decimal
        Dim vMovimiento As String

        Dim vCargosBancos As Decimal
        Dim vAbonosBancos As Decimal
        Dim vMovimientoBancos As String

        Dim vItemLibros As Integer
        Dim vItemBancos As Integer

        Dim vEstadoLibros As String
        Dim vEstadoBancos As String

        Dim vRefFiltroLibros As String
        Dim vRefFiltroBancos As String
        Dim vBancosClave As String
        Dim vLibrosClave As String

        GridLibros.Sort(ColFechaLibros, System.ComponentModel.ListSortDirection.Descending)
        GridBancos.Sort(ColFechaBancos, System.ComponentModel.ListSortDirection.Descending)
        If CDbl(Txt_NumCargosLibros.Text) <> 0 Or CDbl(Txt_AbonosLibros.Text) <> 0 Or
            CDbl(Txt_CargosLibros.Text) <> 0 Or CDbl(Txt_AbonosLibros.Text) <> 0 Or
            CDbl(Txt_CargosBancos.Text) <> 0 Or CDbl(Txt_AbonosBancos.Text) <> 0 Or
            CDbl(Txt_CargosBancos.Text) <> 0 Or CDbl(Txt_AbonosBancos.Text) <> 0 Then
            Exit Sub
        End If

        If MsgBox("Deseas que el sistema realice el amarre de forma automatica " & vbCr +
                  "de los movimientos en libros listos para la conciliacion ?" & vbCr +
                  "Los movimientos seleccionados manualmente se resetearan" + vbCr +
                  "en las tablas para ser seleccionados automaticamente",
                  MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirmar amarre automatico de Movimientos a Conciliar") = MsgBoxResult.Yes Then

            vCargos = 0
            vAbonos = 0
            vMovimiento = ""

            vCargosBancos = 0
            vAbonosBancos = 0
            vMovimientoBancos = ""

            vItemLibros = 0
            vItemBancos = 0

            vEstadoLibros = ""
            vEstadoBancos = ""

            vRefFiltroLibros = ""
            vRefFiltroBancos = ""
            vBancosClave = ""
            vLibrosClave = ""

        Else
            Exit Sub
        End If

        Barra.Value = 0

        While vItemLibros < GridLibros.Rows.Count
            vEstadoLibros = Trim(GridLibros.Rows.Item(vItemLibros).Cells.Item("ColConciliarLibros").Value.ToString())

            If vEstadoLibros = "SI" Or vEstadoLibros = "YA" Then
            Else
                vRefFiltroLibros = Trim(GridLibros.Rows(vItemLibros).Cells.Item("ColReferenciaLibros").Value.ToString())
                vLibrosClave = Trim(GridLibros.Rows(vItemLibros).Cells.Item("ColClaveLibros").Value.ToString())

                vCargos = Trim(GridLibros.Rows(vItemLibros).Cells.Item("ColCargoLibros").Value.ToString())
                vAbonos = Trim(GridLibros.Rows(vItemLibros).Cells.Item("ColAbonoLibros").Value.ToString())

                ' These are the form-level fields also used by the double-click handlers, so after
                ' a run they hold the last scanned book row's poliza and date.
                PolizaABancos = Trim(GridLibros.Rows(vItemLibros).Cells.Item("ColPolizaLibros").Value.ToString())
                FechaPolizaABancos = CDate(Trim(GridLibros.Rows(vItemLibros).Cells.Item("ColFechaPolizaLibros").Value.ToString()))

                ' For this company and account 8 the book reference is rebuilt as "10" plus five
                ' characters from position 4; for example, "ABC12345" becomes "1012345" before the
                ' comparison.
                If Glb_Id_Empresa = "GANADERIA" And Id_Cuenta = "8" Then
                    vRefFiltroLibros = "10" + Mid(Trim(vRefFiltroLibros), 4, 5)
                End If


                While vItemBancos < GridBancos.Rows.Count

                    vEstadoBancos = Trim(GridBancos.Rows.Item(vItemBancos).Cells.Item("ColConciliarBancos").Value.ToString())

                    If Trim(vEstadoBancos) = "SI" Or Trim(vEstadoBancos) = "YA" Then
                    Else
                        FechaBancoALibros = CDate(Trim(GridBancos.Rows(vItemBancos).Cells.Item("ColFechaBancos").Value.ToString()))
                        ' Only the leading seven characters of the bank reference take part, so a
                        ' longer bank reference can still match a seven-character book reference.
                        vRefFiltroBancos = Mid(Trim(GridBancos.Rows(vItemBancos).Cells.Item("ColReferenciaBancos").Value.ToString()), 1, 7)

                        vBancosClave = Trim(GridBancos.Rows(vItemBancos).Cells.Item("ColClaveBancos").Value.ToString())
                        vCargosBancos = Trim(GridBancos.Rows.Item(vItemBancos).Cells.Item("ColCargoBancos").Value.ToString())
                        vAbonosBancos = Trim(GridBancos.Rows(vItemBancos).Cells.Item("ColAbonoBancos").Value.ToString())

                        ' All four must hold: same key, same reference, same charge and same
                        ' credit.
                        If vLibrosClave = vBancosClave And vRefFiltroBancos = vRefFiltroLibros And vCargos = vCargosBancos And vAbonos = vAbonosBancos Then

                            If Len(vRefFiltroBancos) >= 7 Then
                                vRefFiltroBancos = Mid(vRefFiltroBancos, Len(vRefFiltroBancos) - 6, 7)
                                vBancosClave = Mid(vBancosClave, 1, 6)
                            Else
                                vRefFiltroBancos = ""
                                vBancosClave = ""
                            End If

                            vMovimiento = GridLibros.Rows(vItemLibros).Cells.Item("ColMovimientoLibros").Value.ToString()
                            vCargos = Valor(GridLibros.Rows(vItemLibros).Cells.Item("ColCargoLibros").Value.ToString())
                            vAbonos = Valor(GridLibros.Rows(vItemLibros).Cells.Item("ColAbonoLibros").Value.ToString())

                            RowTemDetalle = dtLibrosTemp.NewRow()
                            RowTemDetalle.Item("Movimiento") = vMovimiento
                            RowTemDetalle.Item("Id_Cuenta") = Id_Cuenta
                            RowTemDetalle.Item("Cargos") = vCargos
                            RowTemDetalle.Item("Abonos") = vAbonos
                            RowTemDetalle.Item("FechaPoliza") = FechaPolizaABancos
                            RowTemDetalle.Item("Poliza") = PolizaABancos
                            RowTemDetalle.Item("FechaBanco") = FechaBancoALibros
                            dtLibrosTemp.Rows.Add(RowTemDetalle)

                            vMovimientoBancos = GridBancos.Rows(vItemBancos).Cells.Item("ColMovimientoBancos").Value.ToString()
                            vCargosBancos = Valor(GridBancos.Rows.Item(vItemBancos).Cells.Item("ColCargoBancos").Value.ToString())
                            vAbonosBancos = Valor(GridBancos.Rows(vItemBancos).Cells.Item("ColAbonoBancos").Value.ToString())

                            RowTemDetalle = dtBancosTemp.NewRow()
                            RowTemDetalle.Item("Movimiento") = vMovimientoBancos
                            RowTemDetalle.Item("Id_Cuenta") = Id_Cuenta
                            RowTemDetalle.Item("Cargos") = vCargosBancos
                            RowTemDetalle.Item("Abonos") = vAbonosBancos
                            RowTemDetalle.Item("FechaPoliza") = FechaPolizaABancos
                            RowTemDetalle.Item("Poliza") = PolizaABancos
                            RowTemDetalle.Item("FechaBanco") = FechaBancoALibros
                            dtBancosTemp.Rows.Add(RowTemDetalle)

                            GridLibros.Rows.Item(vItemLibros).Cells.Item("ColConciliarLibros").Value = "SI"
                            GridBancos.Rows.Item(vItemBancos).Cells.Item("ColConciliarBancos").Value = "SI"

                            GridBancos.Rows(vItemBancos).Cells.Item("ColPolizaBancos").Value = PolizaABancos
                            GridBancos.Rows(vItemBancos).Cells.Item("ColFechaPolizaBancos").Value = FechaPolizaABancos
                            GridLibros.Rows(vItemLibros).Cells.Item("ColFechaLibrosBancos").Value = FechaBancoALibros

                            Exit While
                        End If
                    End If
                    vItemBancos = vItemBancos + 1
                End While
            End If
            vItemLibros = vItemLibros + 1
            ' The bar advances once per book row, with Maximum raised first so Value stays in
            ' range.
            Barra.Maximum = Barra.Value + 1
            Barra.Value = Barra.Value + 1
            vItemBancos = 0
        End While
        CalcularTotales()
        MostrarTotales()
    End Sub

    ''' <summary>
    ''' The reference check box picks the stricter matching rule; both routines share the same guard
    ''' and confirmation.
    ''' </summary>
    Private Sub Cmd_AmarrarMovimientos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmd_AmarrarMovimientos.Click
        If ChkUsarReferencia.Checked Then
            Call AmarrarPorReferencia()
        Else
            Call AmarrarPorCargosyAbonos()
        End If

    End Sub

    Private Sub GridLibros_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridLibros.CellContentClick

    End Sub

    Private Sub GridBancos_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridBancos.CellContentClick

    End Sub


    ''' <summary>
    ''' Exports whichever grid the radio buttons select, as currently shown, with marks and
    ''' cross-stamped values included.
    ''' </summary>
    Private Sub BtnExporta_a_Excel_Click(sender As Object, e As EventArgs) Handles BtnExporta_a_Excel.Click

        If MsgBox("Deseas exportar la informacion mostrada en el Grid a Microsoft Excel", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Exportar a Excel") = MsgBoxResult.Yes Then
            ' A wait cursor is shown during the export and reset afterwards; nothing here catches
            ' a failing export.
            Me.Cursor = Cursors.WaitCursor

            If rdoBancos.Checked = True Then
                Exporta_a_Excel(GridBancos)
            Else
                Exporta_a_Excel(GridLibros)
            End If

            Me.Cursor = Cursors.Default
        End If

    End Sub
End Class
