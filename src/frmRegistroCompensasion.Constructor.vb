Partial Public Class frmRegistroCompensasion
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    Dim DtPoliza As New dsClientes.rptPolizasDataTable
    Dim iOpcEx1 As Integer = 0
    Dim sPoliza As String = ""
    Dim sAutorizado As String = ""
    Dim sAccion As String = ""
    Dim ds As New DataSet

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on explicit disposal, and only if any were created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form is still released even when disposing the
            ' components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
