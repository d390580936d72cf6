' ==========================================================================================
' Compile-only placeholders, replaced by issue 7 (reports, stamping and mail of cobranza):
' FrmReporte, dsClientes, CfdiTimbrar, SP_ReporteCFDI_33_C, NumeroaPesos, imgToByteConverter,
' FrmSelContactos. Also temporary placeholders of conciliación's pubRellenarCboCtaBancos and
' ChecaPermisoDeUsuario until they land on main. None of them does the real work.
' ==========================================================================================
Imports System.Data.SqlClient

Partial Public Class dsClientes
    Inherits DataSet

    Public Class rptPolizasDataTable
        Inherits DataTable
    End Class

    Public Class RptCFDI_33CDataTable
        Inherits DataTable
    End Class
End Class

Public Class FrmReporte
    Inherits Form
    Public Visor As New CrystalDecisions.Windows.Forms.CrystalReportViewer
End Class

Public Class FrmSelContactos
    Inherits Form
    Public txtCodigoCliProv As New TextBox
    Public chkTipo As New CheckBox
End Class

Public Module CfdiTimbrar
    Public Sub GeneraXML_Pagos_v40(ByVal Movimiento As String, ByVal IdCliente As String, ByVal Prueba As Boolean)
    End Sub

    Public Sub CancelacionFiscalV4(ByVal Prueba As Boolean, ByVal Movimiento As String, ByVal UUID As String)
    End Sub

    Public Function DescargarXML(ByVal Movimiento As String) As String
        Return ""
    End Function
End Module

Partial Module Conexiones
    Public Function SP_ReporteCFDI_33_C(ByVal Movimiento As String) As SqlDataReader
        Return Nothing
    End Function

    Public Function NumeroaPesos(ByVal Importe As Object, ByVal Moneda As String) As String
        Return ""
    End Function

    Public Function imgToByteConverter(ByVal Imagen As Image) As Byte()
        Return Nothing
    End Function
End Module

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
