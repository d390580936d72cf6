' Sets up display styles for the three rebate grids and builds the empty in-memory tables for
' rebate articles, configuration and claim summary and detail rows. FormateaGrid only changes cell
' styles of columns that already exist in the grids. Creardtable gives the form's table fields
' new, empty tables with fixed schemas on every call. Rows held in the previous tables are then no
' longer reached through those fields. The refresh button only hands off to RellenadgvRebates.
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class frmPolizasRebates
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so that methods of the class can attach to their events with Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents Button1 As Button
    Private WithEvents BtnImportarXML As Button

#Region "Formatea Grid"
    ''' <summary>
    ''' Quantity, discount and money columns are right-aligned so figures line up by their last
    ''' digit. Each name must match a column in its grid: the name lookup yields Nothing for an
    ''' unknown name, and setting its style then throws a NullReferenceException.
    ''' </summary>
    Private Sub FormateaGrid()

        'formatear a alineacion derecha columnas de montos
        dgvRebates.Columns("ColRImporte").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvRebates.Columns("ColRIva").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvRebates.Columns("ColRTotal").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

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

        ' The supplier article and supplier discount columns get a light background and navy text
        ' to set them apart. The discount column keeps the right alignment set above, since only
        ' colors change here.
        dgvDetalleRebates.Columns("Cold_articulo_proveedor").DefaultCellStyle.BackColor = Color.WhiteSmoke
        dgvDetalleRebates.Columns("Cold_articulo_proveedor").DefaultCellStyle.ForeColor = Color.Navy
        dgvDetalleRebates.Columns("Cold_dscto_proveedor").DefaultCellStyle.BackColor = Color.WhiteSmoke
        dgvDetalleRebates.Columns("Cold_dscto_proveedor").DefaultCellStyle.ForeColor = Color.Navy

    End Sub
#End Region

#Region "tablas"
    ''' <summary>
    ''' The tables get columns only, with no primary keys or constraints. Duplicate articles,
    ''' branches or customers are therefore accepted as rows are added.
    ''' </summary>
    Public Sub Creardtable()
        dtRebatesDet = New DataTable("dtRebatesDet")
        dtRebatesConfig = New DataTable("dtRebatesConfig")
        dtRebatesReclamoResumen = New DataTable("dtRebatesReclamoResumen")
        dtRebatesReclamoDetalle = New DataTable("dtRebatesReclamoDetalle")

        dtRebatesDet.Columns.Add("Articulo_Proveedor", GetType(String))
        dtRebatesDet.Columns.Add("Articulo_Interno", GetType(String))
        dtRebatesDet.Columns.Add("Descripcion", GetType(String))
        ' Cantidad_Proveedor is typed String while Cantidad_Interno and Rebate are Double. Values
        ' in the first keep their text form and need converting before any arithmetic.
        dtRebatesDet.Columns.Add("Cantidad_Proveedor", GetType(String))
        dtRebatesDet.Columns.Add("Cantidad_Interno", GetType(Double))
        dtRebatesDet.Columns.Add("Rebate", GetType(Double))

        dtRebatesConfig.Columns.Add("Id_Sucursal", GetType(String))
        dtRebatesConfig.Columns.Add("Id_cliente", GetType(String))
        dtRebatesConfig.Columns.Add("Nombre", GetType(String))

        dtRebatesReclamoResumen.Columns.Add("articulo", GetType(String))
        dtRebatesReclamoResumen.Columns.Add("descripcion", GetType(String))
        ' dscto and reclamo are Decimal while importe, iva and total are Double. Deriving the
        ' money columns from them therefore means converting between Decimal and Double.
        dtRebatesReclamoResumen.Columns.Add("dscto", GetType(Decimal))
        dtRebatesReclamoResumen.Columns.Add("reclamo", GetType(Decimal))
        dtRebatesReclamoResumen.Columns.Add("importe", GetType(Double))
        dtRebatesReclamoResumen.Columns.Add("iva", GetType(Double))
        dtRebatesReclamoResumen.Columns.Add("total", GetType(Double))

        ' Unlike the summary, each detail row records the branch, customer, invoice, folio, date
        ' and period it comes from, along with both supplier and internal article and discount.
        ' fecha is the only Date column.
        dtRebatesReclamoDetalle.Columns.Add("id_sucursal", GetType(String))
        dtRebatesReclamoDetalle.Columns.Add("cliente", GetType(String))
        dtRebatesReclamoDetalle.Columns.Add("factura", GetType(String))
        dtRebatesReclamoDetalle.Columns.Add("folio", GetType(String))
        dtRebatesReclamoDetalle.Columns.Add("fecha", GetType(Date))
        dtRebatesReclamoDetalle.Columns.Add("periodo", GetType(String))
        dtRebatesReclamoDetalle.Columns.Add("articulo_proveedor", GetType(String))
        dtRebatesReclamoDetalle.Columns.Add("articulo_interno", GetType(String))
        dtRebatesReclamoDetalle.Columns.Add("descripcion", GetType(String))
        dtRebatesReclamoDetalle.Columns.Add("dscto", GetType(Decimal))
        dtRebatesReclamoDetalle.Columns.Add("dscto_interno", GetType(Decimal))
        dtRebatesReclamoDetalle.Columns.Add("cantidad_interno", GetType(Decimal))
        dtRebatesReclamoDetalle.Columns.Add("facturado", GetType(Decimal))
        dtRebatesReclamoDetalle.Columns.Add("reclamado", GetType(Decimal))
        dtRebatesReclamoDetalle.Columns.Add("importe", GetType(Double))
        dtRebatesReclamoDetalle.Columns.Add("iva", GetType(Double))
        dtRebatesReclamoDetalle.Columns.Add("total", GetType(Double))
    End Sub
#End Region

#Region "BOTON"
    ''' <summary>
    ''' Refreshing reruns only RellenadgvRebates. It does not call Creardtable or FormateaGrid
    ''' again.
    ''' </summary>
    Private Sub cmdRefrescar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefrescar.Click
        RellenadgvRebates()
    End Sub
#End Region

End Class
