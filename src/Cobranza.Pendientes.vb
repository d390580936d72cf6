' ==========================================================================================
' Temporary placeholders of conciliación's pubRellenarCboCtaBancos and ChecaPermisoDeUsuario
' until they land on main.
' ==========================================================================================
Imports System.Data.SqlClient

' Temporary, until conciliación's (Conexiones.3.vb) reach main: same signatures and tables.
Partial Module Conexiones
    Public Sub pubRellenarCboCtaBancos(ByVal Cbo As ComboBox, ByVal Usuario As String, ByVal Todas As Boolean, ByVal Id_Sucursal As String, ByVal Moneda As String)
        Dim dt As New DataTable
        dt.Columns.Add("Id_Cuenta", GetType(Integer))
        dt.Columns.Add("Descripcion", GetType(String))
        If Todas Then dt.Rows.Add(0, "TODAS")
        Dim Cmd As New SqlCommand("Select B.Id_Cuenta, B.Cuenta, B.Id_Banco, B.Moneda From CtaBancos B Inner Join GruposCtas G on G.Id_Cuenta = B.Id_Cuenta Where G.Id_Usuario = @Usuario And B.Id_Empresa = @Empresa Order By B.Id_Cuenta", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Usuario", Trim(Usuario))
        Cmd.Parameters.AddWithValue("@Empresa", Trim(Glb_Id_Empresa))
        Using dr As SqlDataReader = Cmd.ExecuteReader
            While dr.Read
                dt.Rows.Add(dr!Id_Cuenta, Format(Val(dr!Id_Cuenta.ToString), "0000") & " " & Trim(dr!Id_Banco.ToString) & " " & Trim(dr!Cuenta.ToString) & " " & Trim(dr!Moneda.ToString))
            End While
        End Using
        Cbo.DataSource = Nothing
        Cbo.DisplayMember = "Descripcion"
        Cbo.ValueMember = "Id_Cuenta"
        Cbo.DataSource = dt
    End Sub

    Public Function ChecaPermisoDeUsuario(ByVal Usuario As String, ByVal Permiso As String) As Boolean
        Dim Cmd As New SqlCommand("Select Count(*) From PermisosUsuarios Where Id_Usuario = @Usuario And Permiso = @Permiso", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Usuario", Trim(Usuario))
        Cmd.Parameters.AddWithValue("@Permiso", Trim(Permiso))
        Return CInt(Cmd.ExecuteScalar) > 0
    End Function
End Module
