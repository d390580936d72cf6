' Placeholders until main has them: compile-only stand-ins for the pieces the collections issue (6)
' and the reports issue (7) write. Delete each one as soon as main has the real one.

Partial Module Conexiones
    Public Function CLI_SP_ModificaRegistroPago(ByVal Valores() As String) As String()
        Throw New NotImplementedException
    End Function
    Public Function CLI_SP_ActualizaRegCobranza(ByVal Movimiento As String) As String()
        Throw New NotImplementedException
    End Function
    Public Function CLI_SP_CancelaRegistroCobranza(ByVal Movimiento As String, ByVal Razon As String) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function DameEstatusCLI_EdoCta(ByVal Movimiento As String) As String()
        Throw New NotImplementedException
    End Function
    Public Function ExisteCliSolicitudAutorizacion(ByVal Movimiento As String, ByVal Tabla As String, ByVal Accion As String) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function SP_Desaplicar_TesoCaptura(ByVal Movimiento As String, ByVal Numero As Integer) As Boolean
        Throw New NotImplementedException
    End Function
    Public Sub CargarBancos(ByVal cbo As ComboBox)
    End Sub
End Module

Public Module VOficina
    Public Sub EvaluarAcciones(ByVal Pantalla As String, ByVal ParamArray Botones() As Button)
    End Sub
    Public Function DameEstatusDeposito(ByVal Movimiento As String) As String
        Throw New NotImplementedException
    End Function
End Module

Public Class frmSelCliente
    Inherits Form
End Class

Public Class frmCliAplicacion
    Inherits Form
    Friend TxtCveMovimiento, txtCliente, txtOpcion As New TextBox
End Class

Public Class FrmCliSolicitaAutorizacion
    Inherits Form
    Friend txtTipoAutorizacion, txtDocumento, txtId_Cliente, TxtCliente, txt_Id_Sucursal, txtTotal, txtTabla, txtMovimiento, txtConcepto, txtFechaSolicitud As New TextBox
End Class

Public Class frmVerCtbPoliza
    Inherits Form
    Friend CmbEmpresa As New ComboBox
    Friend TxtPoliza, TxtAccion As New TextBox
End Class

Public Class FrmReporte
    Inherits Form
    Friend Visor As New CrystalDecisions.Windows.Forms.CrystalReportViewer
End Class

Public Class dsClientes
    Public Class rptPolizasDataTable
        Inherits DataTable
    End Class
End Class
