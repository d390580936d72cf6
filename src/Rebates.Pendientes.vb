' PLACEHOLDER, compile-only: stands in for shared helpers other issues write (ChecaPermisoDeUsuario:
' conciliación, Conexiones.3.vb; pubRellenarCboSucursales: cobranza, Conexiones.4.vb). Delete this
' file when they are on main.
Partial Module Conexiones
    Public Function ChecaPermisoDeUsuario(ByVal Usuario As String, ByVal Permiso As String) As Boolean
        Return False
    End Function

    Public Sub pubRellenarCboSucursales(ByVal cbo As ComboBox, ByVal Todas As Boolean, ByVal Tipo As String)
    End Sub
End Module
