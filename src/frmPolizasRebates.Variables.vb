' Holds the form's state fields (string fields start empty, counters and totals at zero, the flag
' False), builds the designer controls on construction, and frees the component container before
' the base form's own disposal.
Imports System.Drawing.Drawing2D
Partial Public Class frmPolizasRebates
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    Dim NumeroContrato As String = ""
    Dim NombreContrato As String = ""
    Dim EstatusRebate As String = ""
    Dim Poliza As String = ""
    Dim dNumNotas As Double = 0
    Dim dNotasTotal As Double = 0
    Dim dRebateTotal As Double = 0
    Dim dNotasSinCPoliza As Double = 0
    Dim rbtCargado As Boolean = False
    Dim rebate As String = ""
    Dim iOpcConsultarDatosRebate As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base Dispose run even if disposing the components throws.
        Try
            ' Components are released only on an explicit Dispose call, and only when the
            ' container was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
