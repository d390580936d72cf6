' Declares fields for a Windows Forms form: grid columns for invoice, client and line-item values,
' DataTables named for rebate detail, configuration and claim summary and detail, Excel interop
' objects, and two independent pairs of date fields. The designer attribute and Partial keyword
' let the rest of the class live in other files that share these fields.
Imports System.Drawing.Drawing2D
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core.XlBordersIndex
Imports Microsoft.Office.Core
Imports Microsoft.SqlServer
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Excel.XlHorizontalAlignment
Imports Microsoft.Office.Interop.Excel.XlVAlign
Imports Microsoft.Office.Core.XlBorderWeight
Imports Microsoft.Office.Interop.Excel.XlFileFormat
Imports Microsoft.Office.Interop.Excel.XlBordersIndex
Imports System.Net.Mail
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports Microsoft.VisualBasic
Imports System.Environment
Imports Microsoft.VisualBasic.Logging

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmAbcRebates
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents on each column lets methods elsewhere in the class attach to its events with
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents Cold_IVA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_Total As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRArticulo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRDescripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRDescto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRCantidad As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRImporte As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRIVA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColFactura As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColFolio As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColFecha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColSucursal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColIDCliente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColCliente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColImg As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' ColVerIMG and ColSubirImg are button columns, so their clicks reach code through the grid's
    ''' cell click events, not through the column objects.
    ''' </summary>
    Friend WithEvents ColVerIMG As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ColSubirImg As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ColPeriodoF As System.Windows.Forms.DataGridViewTextBoxColumn

    ''' <summary>
    ''' A DataRow can only be added to the table whose NewRow created it, so this row must stay
    ''' paired with that table.
    ''' </summary>
    Dim RowTemDetalle As DataRow
    ''' <summary>
    ''' These DataTable fields hold Nothing until assigned, so any read before assignment throws a
    ''' NullReferenceException.
    ''' </summary>
    Dim dtRebatesDet As System.Data.DataTable
    Dim dtRebatesConfig As System.Data.DataTable
    Dim dtRebatesReclamoResumen As System.Data.DataTable
    Dim dtRebatesReclamoDetalle As System.Data.DataTable
    Dim NombreHoja As String
    Dim Control As Integer
    'Variables de Excel
    Dim XlApp As Excel.Application
    ''' <summary>
    ''' These are COM references: an Excel process opened through them keeps running until the
    ''' workbook is closed and Quit is called on the application.
    ''' </summary>
    Dim xlWorkBook As Excel.Workbook
    Dim xlWorkSheet As Excel.Worksheet
    'variables botones configuracion
    ''' <summary>
    ''' DateTime fields start at DateTime.MinValue. Comparing against that value is the only way to
    ''' tell a date that was never assigned from one that was.
    ''' </summary>
    Dim FechaInicio As DateTime
    Dim FechaFin As DateTime
    ''' <summary>
    ''' TipoRebate starts as Nothing, not an empty string, so String.IsNullOrEmpty is the check that
    ''' covers both.
    ''' </summary>
    Dim TipoRebate As String

    ''' <summary>
    ''' This pair is separate from FechaInicio and FechaFin; assigning one pair leaves the other
    ''' unchanged.
    ''' </summary>
    Dim fechainicioFacturas As DateTime
    Dim fechafinFacturas As DateTime

End Class
