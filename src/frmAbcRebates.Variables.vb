' Holds the rebate form's per-instance working state, initialized to empty strings, zero counters
' and False, plus construction and disposal.
Partial Public Class frmAbcRebates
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
    ''' <summary>
    ''' Field initializers run before the constructor body, so each form instance gets its own
    ''' worker before InitializeComponent.
    ''' </summary>
    Dim miBackWorker As miBackWorker = New miBackWorker()
    Dim rutaXMLIMAGE As String = ""
    Dim tipeFile As String = ""


    Dim iOcupado As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose, and only if any were created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Being in Finally, base disposal still runs when releasing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
