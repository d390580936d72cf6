''' <summary>Articles whose sale earns no commission (com.ArticulosSCOM).</summary>
Public Class frmModal_ArticulosSCOM
    Inherits frmModal_ExclusionSCOM

    Public Sub New()
        MyBase.New("Artículos sin comisión", "com.ArticulosSCOM", "Articulo", "SELECT Articulo, max(Descripcion) AS Descripcion FROM FacturasDet GROUP BY Articulo ORDER BY Articulo")
    End Sub
End Class
