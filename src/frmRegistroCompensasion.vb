Imports System


#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmRegistroCompensasion
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container for designer-created components that are not controls. It starts as Nothing and is
    ''' only non-null once something is added to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' At class level, Dim declares Private fields without WithEvents. No Handles clause can target
    ''' them, and their state lasts as long as the form instance.
    ''' </summary>
    Dim MovimientoCob As String
    Dim EstatusMovimientoCob As String
    Dim NumDocto As String
    Dim Movimiento As String
    Dim sEstatusCotizacion As String
    ''' <summary>
    ''' An Integer field starts at 0 until it is assigned, so 0 is what any code reading it before
    ''' assignment will see.
    ''' </summary>
    Dim AccionMovimientoCob As Integer
    ''' <summary>
    ''' The transaction lives at form level, so it outlives the method that opens it. Starting
    ''' another transaction overwrites this reference and leaves the earlier one unreachable unless
    ''' it was committed or rolled back first.
    ''' </summary>
    Dim Transa As SqlClient.SqlTransaction
    ''' <summary>
    ''' A DataRow belongs to the table that created it. Holding it here keeps that table reachable
    ''' while the form lives.
    ''' </summary>
    Dim rowTemp As DataRow
    Dim rowTempCredito As DataRow
    ''' <summary>
    ''' Also starts at 0 until assigned.
    ''' </summary>
    Dim iSelectTab As Integer
    ''' <summary>
    ''' SizeF is a structure, so this field starts as a zero width and height, never Nothing.
    ''' </summary>
    Dim SizeAux As SizeF
End Class
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
