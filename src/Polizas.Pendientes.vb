' Placeholders until main has them: compile-only stand-ins for pieces other issues write
' (RBT_CalcularCobroRebate, RBT_VerDetalle: rebates, issue 9; VOficina.DameFoto, frmVerCtbPoliza:
' collections, issue 6). Delete each one as soon as main has the real one.
Partial Module Conexiones
    Public Function RBT_CalcularCobroRebate(ByVal Numero As String) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function RBT_VerDetalle(ByVal Numero As String) As DataSet
        Throw New NotImplementedException
    End Function
End Module

Partial Module VOficina
    Public Function DameFoto(ByVal Imagen As PictureBox) As Byte()
        Throw New NotImplementedException
    End Function
End Module

Partial Public Class frmVerCtbPoliza
    Inherits Form
    Friend CmbEmpresa As New ComboBox
    Friend TxtPoliza, TxtAccion As New TextBox
End Class
