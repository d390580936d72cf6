''' <summary>Customers whose payments earn no commission (com.ClientesSCOM).</summary>
Public Class frmModal_ClientesSCOM
    Inherits frmModal_ExclusionSCOM

    Public Sub New()
        MyBase.New("Clientes sin comisión", "com.ClientesSCOM", "Id_Cliente", "SELECT Id_Cliente, Nombre FROM Clientes ORDER BY Nombre")
    End Sub
End Class
