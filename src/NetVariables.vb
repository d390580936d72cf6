''' <summary>
''' Session and exchange globals. The screens read them bare (Glb_Id_Empresa) and as
''' NetVariables.Glb_Id_Empresa. CargarSesion fills the session ones at start.
''' </summary>
Public Module NetVariables
    ' Session: user and company
    Public Glb_Usuario As String = ""
    ''' <summary>
    ''' CargarSesion sets this from the settings, and queries elsewhere use it trimmed as the
    ''' company filter.
    ''' </summary>
    Public Glb_Id_Empresa As String = ""
    Public GLb_NombreEmpresa As String = ""
    Public Glb_TipoPerfil As String = ""
    Public Glb_GrupoUsuario As String = ""
    Public Glb_MailUsuario As String = ""
    Public Glb_TipoSucursales_Clientes As String = ""
    ''' <summary>
    ''' This starts as "NO", and CargarSesion does not change it.
    ''' </summary>
    Public Supervisor As String = "NO"
    Public AccionClientes As Integer

    ' Reports and mail
    Public NombreReporteCrystal As String = ""
    Public GlbRutaAccesoReportes As String = ""
    Public Glb_Modulo As String = ""
    Public Glb_Prefijo_Reporte As String = ""
    Public Glb_MailVendedor As String = ""
    Public sDominioMail As String = ""
    Public sMailDWH As String = ""
    Public sPassDWHMail As String = ""
    ''' <summary>
    ''' One list instance for the whole program. FrmSelContactos clears and refills it, so readers
    ''' see only the latest selection.
    ''' </summary>
    Public Glb_ContactosEmail As New List(Of String)
    ''' <summary>
    ''' FrmSelContactos keeps this equal to the list's count when it sets it.
    ''' </summary>
    Public iContactosSeleccionados As Integer

    ' Customer chosen or looked up
    Public Glb_IdCliente As String = ""
    Public Glb_NombreCliente As String = ""
    Public Glb_RfcCliente As String = ""
    Public Glb_EstatusCliente As String = ""
    Public Glb_c_FormaDePagoCliente As String = ""
    Public Glb_c_MetodoDePagoCliente As String = ""
    Public Glb_iExisteCliente As Integer

    ' Supplier and purchase orders (compensación)
    Public Glb_Proveedor As String = ""
    Public Glb_CtaPro1 As String = ""
    Public Glb_CtaPro2 As String = ""
    Public Glb_EstatusProveedor As String = ""
    Public sOC_Sel As String = ""
    Public dTotal_OC_Sel As Double

    ' Salesperson chosen (comisiones)
    Public sId_VendedorSel As String = ""
    Public sNombre_VendedorSel As String = ""

    ' CFDI related and cancelled
    Public Glb_sUUIDRel As String = ""
    Public Glb_sCveDocumentoFacturaRel As String = ""
    Public Glb_cMotivoCANC_CFDI As String = ""
    Public Glb_UUID_Rel_CFDI As String = ""
    Public Glb_Rfc_R_Cfdi As String = ""
    Public Glb_Total_Cfdi As Double
    Public Glb_Tipo_Cfdi As String = ""

    ''' <summary>
    ''' Fills the session from the settings and the user's and company's rows.
    ''' </summary>
    Public Sub CargarSesion()
        ' The settings are copied first because the query below uses Glb_Usuario and
        ' Glb_Id_Empresa as its parameters.
        Glb_Usuario = My.Settings.Usuario
        Glb_Id_Empresa = My.Settings.Empresa
        GlbRutaAccesoReportes = My.Settings.RutaReportes
        Glb_Modulo = My.Settings.Modulo
        Glb_Prefijo_Reporte = My.Settings.PrefijoReporte
        Glb_TipoSucursales_Clientes = My.Settings.TipoSucursalesClientes
        sDominioMail = My.Settings.DominioMail
        sMailDWH = My.Settings.MailDWH
        sPassDWHMail = My.Settings.PassDWHMail
        Glb_MailVendedor = My.Settings.MailVendedor

        ' This joins the two tables filtered to one user and one company, and only the first row
        ' is read. If either id has no row, nothing is returned, and the profile, group, mail and
        ' company name keep their earlier values.
        Dim Cmd As New SqlClient.SqlCommand("SELECT u.Nombre, u.TipoPerfil, u.Grupo, u.Mail, e.Nombre FROM Usuarios u, Empresas e WHERE u.Id_Usuario = @Usuario AND e.Id_Empresa = @Empresa", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Usuario", Glb_Usuario)
        Cmd.Parameters.AddWithValue("@Empresa", Glb_Id_Empresa)
        Using dr As SqlClient.SqlDataReader = Cmd.ExecuteReader
            If dr.Read Then
                ' Fields are read by position because both tables return a column called Nombre.
                ' Ordinal 0, the user's name, is not used, and ordinals 1 to 4 map to profile,
                ' group, mail and company name.
                Glb_TipoPerfil = dr(1).ToString.Trim
                Glb_GrupoUsuario = dr(2).ToString.Trim
                Glb_MailUsuario = dr(3).ToString.Trim
                GLb_NombreEmpresa = dr(4).ToString.Trim
            End If
        End Using
    End Sub
End Module
