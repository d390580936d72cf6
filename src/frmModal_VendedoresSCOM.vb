''' <summary>Salespeople who earn no commission (com.VendedoresSCOM).</summary>
Public Class frmModal_VendedoresSCOM
    Inherits frmModal_ExclusionSCOM

    Public Sub New()
        ' Salespeople are picked from com.Vendedores by name and excluded by Id_Vendedor.
        MyBase.New("Vendedores sin comisión", "com.VendedoresSCOM", "Id_Vendedor", "SELECT Id_Vendedor, Nombre FROM com.Vendedores ORDER BY Nombre")
    End Sub
End Class
