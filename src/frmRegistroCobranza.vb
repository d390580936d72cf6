' Declares, as the designer-generated half of a Windows Forms form, the columns of a data grid and
' the private fields the form keeps between events. Most columns are plain text columns, while
' ColAutorizado, ColPoliza and ColCPoliza are button columns. Being Friend WithEvents, the columns
' are reachable from other code in the same assembly.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegistroCobranza
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' A button column, so its cells draw as clickable buttons rather than editable text.
    ''' </summary>
    Friend WithEvents ColAutorizado As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ColId_Cuenta As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColCuenta As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDescripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColMovimiento As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColId_Sucursal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColEstatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColUUID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColAcuseCANC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColFecha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColFechaContable As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColId_Cliente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColNombreCliente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColTipo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColMoneda As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColTC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColConcepto As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' ColPoliza and ColCPoliza are the other two button columns in the grid.
    ''' </summary>
    Friend WithEvents ColPoliza As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ColCPoliza As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ColFum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColId_Usuario As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRFC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColcMotivoCANC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColUUID_RelCANC As System.Windows.Forms.DataGridViewTextBoxColumn

    ''' <summary>
    ''' These strings have no initializer, so each is Nothing until code assigns it.
    ''' </summary>
    Private MovimientoCob As String
    Private EstatusMovimientoCob As String
    Private NumDocto As String
    Private Movimiento As String

    Private sEstatusCotizacion As String

    ''' <summary>
    ''' Starts at 0 until assigned.
    ''' </summary>
    Private AccionMovimientoCob As Integer
    ''' <summary>
    ''' Nothing until a transaction is assigned; as a field it can outlive one method, so commit or
    ''' rollback need not happen where it began.
    ''' </summary>
    Private Transa As SqlClient.SqlTransaction

    ''' <summary>
    ''' Both DataRow fields start as Nothing.
    ''' </summary>
    Private rowTemp As DataRow
    Private rowTempCredito As DataRow


    Private iSelectTab As Integer


    ''' <summary>
    ''' As a SizeF structure it starts with zero width and zero height, not Nothing.
    ''' </summary>
    Private SizeAux As SizeF

End Class
