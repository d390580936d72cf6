' PLACEHOLDER until the shared helpers land on main: stands in for ChecaPermisoDeUsuario
' (conciliación, Conexiones.3.vb) and pubRellenarCboSucursales (cobranza, Conexiones.4.vb).
' Delete this file when they are on main.
Partial Module Conexiones
    Public Function ChecaPermisoDeUsuario(ByVal Usuario As String, ByVal Permiso As String) As Boolean
        Dim Cmd As New SqlClient.SqlCommand("SELECT count(*) FROM PermisosUsuarios WHERE Id_Usuario = @Usuario AND Permiso = @Permiso", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Usuario", Usuario)
        Cmd.Parameters.AddWithValue("@Permiso", Permiso)
        Return Cmd.ExecuteScalar() > 0
    End Function

    Public Sub pubRellenarCboSucursales(ByVal cbo As ComboBox, ByVal Todas As Boolean, ByVal Tipo As String)
        cbo.Items.Clear()
        If Todas Then cbo.Items.Add("TODAS")
        Dim Cmd As New SqlClient.SqlCommand("SELECT Id_Sucursal FROM Sucursales WHERE Tipo = @Tipo ORDER BY Id_Sucursal", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Tipo", Tipo)
        Using dr = Cmd.ExecuteReader
            While dr.Read
                cbo.Items.Add(dr(0).ToString.Trim)
            End While
        End Using
        If cbo.Items.Count > 0 Then cbo.SelectedIndex = 0
    End Sub
End Module
