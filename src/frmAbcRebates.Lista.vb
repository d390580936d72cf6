' Lists the current company's rebate contracts in a grid and prepares the grids and in-memory
' tables that the rest of the form uses. On load, the status combo is filled, the four tables are
' created and the grids are styled; then RellenadgvRebates runs once, and the refresh button runs
' it again. RellenadgvRebates gets its SELECT text from EstableceSql, whose filters depend on the
' status combo and the period checkbox. It runs that text on the shared server connection and adds
' one grid row per contract, coloured by status. EstableceSqlDetalle builds the detail query for
' the contract held in NumeroContrato.
#Region "IMPORTACIONES"
Imports System.Data.SqlClient

#End Region

Partial Public Class frmAbcRebates
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These buttons are declared WithEvents so that Handles clauses can attach to them; none of
    ''' them is created in this code.
    ''' </summary>
    Private WithEvents btnFinalizarRebate As Button
    Private WithEvents btnEliminarRebate As Button
    Private WithEvents BtnXML As Button

    ''' <summary>
    ''' Right-aligns the numeric columns of the three grids and shows supplier-side columns in Navy
    ''' on WhiteSmoke. Columns are looked up by their designer name, and a name that does not match
    ''' returns Nothing, so the property access throws; renaming a grid column needs the same change
    ''' here.
    ''' </summary>
    Private Sub FormateaGrid()
#Region "ALINEADO A LA DERECHA"
        dgvRebateArticulos.Columns("Colcantidad_proveedor").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvRebateArticulos.Columns("Colcantidad_interno").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvRebateArticulos.Columns("Colporcentaje_rebate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvRebateArticulos.Columns("Colarticulo_proveedor").DefaultCellStyle.BackColor = Color.WhiteSmoke
        dgvRebateArticulos.Columns("Colarticulo_proveedor").DefaultCellStyle.ForeColor = Color.Navy

        dgvResumenRebate.Columns("ColRRDescto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvResumenRebate.Columns("ColRRCantidad").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvResumenRebate.Columns("ColRRImporte").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvResumenRebate.Columns("ColRRIva").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvResumenRebate.Columns("ColRRTotal").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        dgvDetalleRebates.Columns("Cold_dscto_proveedor").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvDetalleRebates.Columns("Cold_dscto_interno").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvDetalleRebates.Columns("Cold_facturado").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvDetalleRebates.Columns("Cold_reclamado").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvDetalleRebates.Columns("Cold_importe").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvDetalleRebates.Columns("Cold_iva").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvDetalleRebates.Columns("Cold_total").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        dgvDetalleRebates.Columns("Cold_articulo_proveedor").DefaultCellStyle.BackColor = Color.WhiteSmoke
        dgvDetalleRebates.Columns("Cold_articulo_proveedor").DefaultCellStyle.ForeColor = Color.Navy
        dgvDetalleRebates.Columns("Cold_dscto_proveedor").DefaultCellStyle.BackColor = Color.WhiteSmoke
        dgvDetalleRebates.Columns("Cold_dscto_proveedor").DefaultCellStyle.ForeColor = Color.Navy
        dgvRebateArticulos.Columns("Colcantidad_proveedor").DefaultCellStyle.BackColor = Color.WhiteSmoke
        dgvRebateArticulos.Columns("Colcantidad_proveedor").DefaultCellStyle.ForeColor = Color.Navy
        dgvRebateArticulos.Columns("Colunidad_proveedor").DefaultCellStyle.BackColor = Color.WhiteSmoke
        dgvRebateArticulos.Columns("Colunidad_proveedor").DefaultCellStyle.ForeColor = Color.Navy
        dgvRebateArticulos.Columns("Colporcentaje_rebate").DefaultCellStyle.BackColor = Color.WhiteSmoke
        dgvRebateArticulos.Columns("Colporcentaje_rebate").DefaultCellStyle.ForeColor = Color.Navy

#End Region
    End Sub

    ''' <summary>
    ''' Creates the four in-memory tables with fixed column names and types, replacing any earlier
    ''' instances, so calling it again discards their rows. Code that fills them must use these
    ''' names, and a value that cannot convert to a column's type, such as text into
    ''' Cantidad_Interno, fails when the row is set.
    ''' </summary>
    Sub Creardtable()
        Me.dtRebatesDet = New DataTable("dtRebatesDet")
        Me.dtRebatesConfig = New DataTable("dtRebatesConfig")
        Me.dtRebatesReclamoResumen = New DataTable("dtRebatesReclamoResumen")
        Me.dtRebatesReclamoDetalle = New DataTable("dtRebatesReclamoDetalle")

        Me.dtRebatesDet.Columns.Add("Articulo_Proveedor", GetType(String))
        Me.dtRebatesDet.Columns.Add("Articulo_Interno", GetType(String))
        Me.dtRebatesDet.Columns.Add("Descripcion", GetType(String))
        Me.dtRebatesDet.Columns.Add("Cantidad_Proveedor", GetType(String))
        Me.dtRebatesDet.Columns.Add("Cantidad_Interno", GetType(Double))
        Me.dtRebatesDet.Columns.Add("Rebate", GetType(Double))

        Me.dtRebatesConfig.Columns.Add("Id_Sucursal", GetType(String))
        Me.dtRebatesConfig.Columns.Add("Id_cliente", GetType(String))
        Me.dtRebatesConfig.Columns.Add("Nombre", GetType(String))

        ' The claim summary and detail tables keep discounts and quantities as Decimal and the
        ' money columns importe, iva and total as Double.
        Me.dtRebatesReclamoResumen.Columns.Add("articulo", GetType(String))
        Me.dtRebatesReclamoResumen.Columns.Add("descripcion", GetType(String))
        Me.dtRebatesReclamoResumen.Columns.Add("dscto", GetType(Decimal))
        Me.dtRebatesReclamoResumen.Columns.Add("reclamo", GetType(Decimal))
        Me.dtRebatesReclamoResumen.Columns.Add("importe", GetType(Double))
        Me.dtRebatesReclamoResumen.Columns.Add("iva", GetType(Double))
        Me.dtRebatesReclamoResumen.Columns.Add("total", GetType(Double))


        Me.dtRebatesReclamoDetalle.Columns.Add("id_sucursal", GetType(String))
        Me.dtRebatesReclamoDetalle.Columns.Add("cliente", GetType(String))
        Me.dtRebatesReclamoDetalle.Columns.Add("factura", GetType(String))
        Me.dtRebatesReclamoDetalle.Columns.Add("folio", GetType(String))
        Me.dtRebatesReclamoDetalle.Columns.Add("fecha", GetType(DateTime))
        Me.dtRebatesReclamoDetalle.Columns.Add("periodo", GetType(String))
        Me.dtRebatesReclamoDetalle.Columns.Add("articulo_proveedor", GetType(String))
        Me.dtRebatesReclamoDetalle.Columns.Add("articulo_interno", GetType(String))
        Me.dtRebatesReclamoDetalle.Columns.Add("descripcion", GetType(String))
        Me.dtRebatesReclamoDetalle.Columns.Add("dscto", GetType(Decimal))
        Me.dtRebatesReclamoDetalle.Columns.Add("dscto_interno", GetType(Decimal))
        Me.dtRebatesReclamoDetalle.Columns.Add("cantidad_interno", GetType(Decimal))
        Me.dtRebatesReclamoDetalle.Columns.Add("facturado", GetType(Decimal))
        Me.dtRebatesReclamoDetalle.Columns.Add("reclamado", GetType(Decimal))
        Me.dtRebatesReclamoDetalle.Columns.Add("importe", GetType(Double))
        Me.dtRebatesReclamoDetalle.Columns.Add("iva", GetType(Double))
        Me.dtRebatesReclamoDetalle.Columns.Add("total", GetType(Double))
    End Sub

    ''' <summary>
    ''' Reruns the contract query with whatever the status combo, period checkbox and date picker
    ''' currently hold.
    ''' </summary>
    Private Sub cmdRefrescar_Click(sender As Object, e As EventArgs) Handles cmdRefrescar.Click
        RellenadgvRebates()
    End Sub

    ''' <summary>
    ''' Builds the contract query by appending WHERE clauses; RellenadgvRebates supplies a value for
    ''' every parameter named here.
    ''' </summary>
    Private Function EstableceSql() As String
        Dim Sql As String = ""
        Sql = " Select  id_empresa,	NumeroContrato,	NombreContrato,TipoRebate,fechainicio,	fechafin,	Estatus, id_usuario , "
        ' NumArt counts the contract's detail rows that have a non-null articulo_proveedor, and
        ' becomes 0 when there is no result.
        Sql &= " Coalesce(( select NumArt from ( select  top 1 count(articulo_proveedor)'NumArt' "
        Sql &= " From rbt.RbtRebatesDet Rd   "
        Sql &= " where Rd.NumeroContrato=R.NumeroContrato "
        Sql &= " ) X ),0) 'NumArt',"
        ' Sum over no rows gives NULL, so Coalesce makes a contract with no claimed rows show a
        ' total of 0.
        Sql &= " Coalesce((select Sum(D.Total)  "
        Sql &= " From rbt.RbtRebateReclamado D "
        Sql &= " Where D.NumeroContrato=R.NumeroContrato ),0) as Total "
        Sql &= " From rbt.RbtRebates R "

        Sql &= " Where Id_Empresa = @Id_Empresa"

        If cmbEstatusConsulta.SelectedValue <> 0 Then
            Sql = Sql & " and estatus = @Estatus"
        End If

        ' With the period box checked, only contracts whose fechainicio and fechafin both fall on
        ' or after the chosen day D are listed, so a contract that started before D is dropped
        ' even while it is still running.
        If chkPeriodo.Checked = True Then
            Sql = Sql & " And fechainicio >= @FechaIni "
            Sql = Sql & "  And @FechaIni <=fechafin  "
        Else

        End If

        Return Sql
    End Function

    ''' <summary>
    ''' Runs the contract query again and rebuilds dgvRebates from scratch. Any runtime error jumps
    ''' to L0, which restores the cursor, closes the reader and reports Err.Description, leaving the
    ''' grid filled as far as the loop got.
    ''' </summary>
    Public Sub RellenadgvRebates()
        On Error GoTo L0

        Dim strsql As String = ""
        Dim Sql As SqlCommand
        Dim rs As SqlDataReader

        Dim Fila As Integer = 0
        Dim xTotal As Double

        strsql = EstableceSql()

        Sql = New SqlCommand(strsql, Conexiones.Glb_cnnServer)
        ' All three parameters are added every time, whether or not the built text uses them.
        Sql.Parameters.AddWithValue("@Id_Empresa", Glb_Id_Empresa.Trim())
        Sql.Parameters.AddWithValue("@Estatus", cmbEstatusConsulta.Text)
        ' .Date drops the time part, so comparisons are against midnight of the picked day.
        Sql.Parameters.AddWithValue("@FechaIni", DpFechaIni.Value.Date)
        rs = Sql.ExecuteReader
        Fila = 0

        Me.Cursor = Cursors.WaitCursor

        ' The grid is cleared before reading, so a query with no rows leaves it empty.
        dgvRebates.Rows.Clear()

        If rs.HasRows = True Then
            Do While rs.Read = True
                ' Values must follow dgvRebates' column order. The total is passed through
                ' FormatCurrency with two decimals in the current culture, and dates are formatted
                ' as dd/MM/yyyy.
                Me.dgvRebates.Rows.Add(Trim(rs("NumeroContrato")), Trim(rs("NombreContrato")), Trim(rs("TipoRebate")), Trim(rs("NumArt")),
                                        FormatCurrency(rs("total"), 2), Format(rs("fechainicio"), "dd/MM/yyyy"),
                                        Format(rs("fechafin"), "dd/MM/yyyy"), Trim(rs("estatus")), Trim(rs("id_usuario")))

                ' The row just added is the last one, so Rows.Count - 1 addresses it. Status is
                ' compared after trimming and upper-casing, so letter case in the table does not
                ' matter; a status outside these four keeps the grid's default style.
                If Trim(rs("Estatus")).ToUpper = "CAPTURA" Then
                    dgvRebates.Rows(dgvRebates.Rows.Count - 1).DefaultCellStyle.BackColor = Color.WhiteSmoke
                    dgvRebates.Rows(dgvRebates.Rows.Count() - 1).DefaultCellStyle.ForeColor = Color.Black
                    dgvRebates.Rows(dgvRebates.Rows.Count - 1).Cells("ColEstatus").Style.BackColor = Color.DarkGray
                    dgvRebates.Rows(dgvRebates.Rows.Count - 1).Cells("ColEstatus").Style.ForeColor = Color.White
                Else
                    If Trim(rs("Estatus")).ToUpper = "AUTORIZADO" Then
                        dgvRebates.Rows(dgvRebates.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightYellow
                        dgvRebates.Rows(dgvRebates.Rows.Count() - 1).DefaultCellStyle.ForeColor = Color.Black
                        dgvRebates.Rows(dgvRebates.Rows.Count - 1).Cells("ColEstatus").Style.BackColor = Color.LightGreen
                        dgvRebates.Rows(dgvRebates.Rows.Count - 1).Cells("ColEstatus").Style.ForeColor = Color.DarkGreen
                    Else
                        If Trim(rs("Estatus")).ToUpper = "FINALIZADO" Then
                            dgvRebates.Rows(dgvRebates.Rows.Count - 1).DefaultCellStyle.BackColor = Color.White
                            dgvRebates.Rows(dgvRebates.Rows.Count() - 1).DefaultCellStyle.ForeColor = Color.Black
                            dgvRebates.Rows(dgvRebates.Rows.Count - 1).Cells("ColEstatus").Style.BackColor = Color.White
                            dgvRebates.Rows(dgvRebates.Rows.Count - 1).Cells("ColEstatus").Style.ForeColor = Color.Navy
                        Else
                            If Trim(rs("Estatus")).ToUpper = "CANCELADO" Then
                                dgvRebates.Rows(dgvRebates.Rows.Count - 1).DefaultCellStyle.BackColor = Color.Maroon
                                dgvRebates.Rows(dgvRebates.Rows.Count() - 1).DefaultCellStyle.ForeColor = Color.White
                                dgvRebates.Rows(dgvRebates.Rows.Count - 1).Cells("ColEstatus").Style.BackColor = Color.White
                                dgvRebates.Rows(dgvRebates.Rows.Count - 1).Cells("ColEstatus").Style.ForeColor = Color.DarkRed
                            End If
                        End If
                    End If
                End If
            Loop

        End If
        Me.Cursor = Cursors.Default
        ' The reader is closed before another command uses the shared connection, because a
        ' SqlConnection normally allows only one open reader at a time.
        rs.Close()

        rs = Nothing
        Sql = Nothing

        Exit Sub
' Handles any runtime error above; rs is tested because the failure may come before ExecuteReader
' has returned.
L0:
        Me.Cursor = Cursors.Default
        Sql = Nothing
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        ' The title names the method, so the user can tell which load failed.
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenadgvRebates )")
    End Sub

    Private Function EstableceSqlDetalle() As String
        Dim Sql As String = ""
        ' Puts the contract number into the text as a literal. Nothing becomes an empty string,
        ' and each single quote is doubled so the value stays inside the quotes; for example, A'1
        ' becomes 'A''1'.
        Sql = "Select * From rbt.RbtRebatesDet Where NumeroContrato ='" & If(NumeroContrato, "").Replace("'", "''") & "'"

        Return Sql
    End Function

    Private Sub frmAbcRebates_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ComboSource As New Dictionary(Of Integer, String)()

        ComboSource.Add(1, "CAPTURA")
        ComboSource.Add(2, "AUTORIZADO")
        ComboSource.Add(3, "FINALIZADO")
        ComboSource.Add(4, "CANCELADO")
        ComboSource.Add(0, "TODOS")
        ' Binding a Dictionary through a BindingSource exposes KeyValuePair items, which is why
        ' Value is used for display and Key becomes SelectedValue.
        cmbEstatusConsulta.DataSource = New BindingSource(ComboSource, Nothing)
        cmbEstatusConsulta.DisplayMember = "Value"
        cmbEstatusConsulta.ValueMember = "Key"
        cmbEstatusConsulta.SelectedValue = 0

        Creardtable()
        FormateaGrid()
        RellenadgvRebates()
    End Sub

    Private Sub cmdEliminar_Click(sender As Object, e As EventArgs)

    End Sub

End Class
