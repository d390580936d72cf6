' Declares the grid columns, selection controls, file dialogs and private working state for a
' Windows Forms form, as one part of a partial class. Each control field is Friend WithEvents, so
' any Handles clause on these names is attached and detached automatically whenever the field is
' reassigned. The private fields hold a working DataRow, four DataTables, Excel interop objects
' and two pairs of dates. None of them is initialized here, so reference fields start as Nothing
' and Date fields start as Date.MinValue until they are assigned.
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPolizasRebates
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' A DataGridViewColumn instance can belong to only one DataGridView at a time; adding it to a
    ''' second grid throws InvalidOperationException.
    ''' </summary>
    Friend WithEvents ColIDCliente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColCliente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColImg As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' A button column raises no click event of its own, so clicks on its cells arrive through the
    ''' owning grid's CellClick or CellContentClick events, with e.ColumnIndex identifying the
    ''' column.
    ''' </summary>
    Friend WithEvents ColVerIMG As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ColSubirImg As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ColPeriodoF As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CboPeriodoD As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Cold_Sucursal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_Cliente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_Factura As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_Folio As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_Fecha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_articulo_proveedor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_articulo_interno As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_descripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_dscto_proveedor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_dscto_interno As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_facturado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_reclamado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_Importe As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_IVA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cold_Total As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRArticulo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRDescripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRDescto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRCantidad As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRImporte As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRIVA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRRTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chkPeriodo As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Radio buttons clear each other on check only when they share the same parent container.
    ''' </summary>
    Friend WithEvents optPendienteCPolizaPro As System.Windows.Forms.RadioButton
    Friend WithEvents optPendientePolizaPro As System.Windows.Forms.RadioButton
    Friend WithEvents chkPendientes As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' ShowDialog returns DialogResult.OK only when the user confirms a file, and FileName should
    ''' be read only in that case.
    ''' </summary>
    Friend WithEvents OpenXML As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ColRTipoRebate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRNumContrato As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRNomContrato As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRNumArt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRImporte As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRIVA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRFechaInicio As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRFechaFin As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColREstatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRNota As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRPolizaPro As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ColRCPolizaPro As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ColRPolizaNCR As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ColNCR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColUUIDNCR As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ColRIdUsuario As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Dialogo As System.Windows.Forms.SaveFileDialog

    ''' <summary>
    ''' A DataRow can only come from a DataTable's NewRow, so it carries that table's column schema.
    ''' </summary>
    Private RowTemDetalle As DataRow

    ''' <summary>
    ''' All four tables are Nothing until assigned, and touching Rows or Columns before then throws
    ''' NullReferenceException.
    ''' </summary>
    Private dtRebatesDet As DataTable
    Private dtRebatesConfig As DataTable
    Private dtRebatesReclamoResumen As DataTable
    Private dtRebatesReclamoDetalle As DataTable
    Private NombreHoja As String
    ''' <summary>
    ''' Inside this class, an unqualified Control refers to this Int32 field, so the WinForms type
    ''' must be written as System.Windows.Forms.Control.
    ''' </summary>
    Private Control As Int32
    ''' <summary>
    ''' These are COM references, and the Excel process keeps running until Application.Quit is
    ''' called and the references are released, so the three are handled together.
    ''' </summary>
    Private XlApp As Excel.Application
    Private xlWorkBook As Excel.Workbook
    Private xlWorkSheet As Excel.Worksheet

    '----Variables Globales para  Detalle Rebate
    ''' <summary>
    ''' Until assigned, these dates hold Date.MinValue (1/1/0001), not an empty value.
    ''' </summary>
    Private FechaInicio As Date
    ''' <summary>
    ''' Like FechaInicio, it defaults to Date.MinValue, so a range made of two unassigned dates
    ''' contains only Date.MinValue itself.
    ''' </summary>
    Private FechaFin As Date
    ''' <summary>
    ''' Starts as Nothing, so calling an instance method on it before assignment throws
    ''' NullReferenceException.
    ''' </summary>
    Private TipoRebate As String

    ' ----- Variables Agrupadas por contrato 

    '----- Bandera

    Private fechainicioFacturas As Date
    ''' <summary>
    ''' This pair is separate from FechaInicio and FechaFin, so assigning one pair leaves the other
    ''' unchanged, and both pairs start at Date.MinValue.
    ''' </summary>
    Private fechafinFacturas As Date
End Class
