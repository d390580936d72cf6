Imports System.Data.SqlClient

''' <summary>
''' Office helpers the screens share: button permissions per screen, a deposit's status and a
''' picture's bytes.
''' </summary>
Public Module VOficina

    ''' <summary>
    ''' Enables each action button only when the user holds that action for the screen
    ''' (UsuariosAcciones rows: NUEVO, MODIFICAR, CONSULTAR, ELIMINAR).
    ''' </summary>
    Public Sub EvaluarAcciones(ByVal Pantalla As String, ByVal cmdNuevo As Button, ByVal cmdModificar As Button, ByVal cmdConsultar As Button, ByVal cmdEliminar As Button)
        Dim Acciones As New List(Of String)
        Dim Cmd As New SqlCommand("SELECT Accion FROM UsuariosAcciones WHERE Id_Usuario = @Usuario AND Pantalla = @Pantalla", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Usuario", Glb_Usuario.Trim)
        Cmd.Parameters.AddWithValue("@Pantalla", Pantalla)
        Using dr As SqlDataReader = Cmd.ExecuteReader
            While dr.Read
                Acciones.Add(dr(0).ToString.Trim.ToUpper)
            End While
        End Using
        cmdNuevo.Enabled = Acciones.Contains("NUEVO")
        cmdModificar.Enabled = Acciones.Contains("MODIFICAR")
        cmdConsultar.Enabled = Acciones.Contains("CONSULTAR")
        cmdEliminar.Enabled = Acciones.Contains("ELIMINAR")
    End Sub

    ''' <summary>
    ''' Status (sEstatus) of a document of the company in CLI_EdoCta; "" when it does not exist.
    ''' </summary>
    Public Function DameEstatusDeposito(ByVal Movimiento As String) As String
        Dim Cmd As New SqlCommand("SELECT sEstatus FROM CLI_EdoCta WHERE Id_Empresa = @Empresa AND Cve_Documento = @Movimiento", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Empresa", Glb_Id_Empresa.Trim)
        Cmd.Parameters.AddWithValue("@Movimiento", If(Movimiento, "").Trim)
        Dim Estatus As Object = Cmd.ExecuteScalar
        If Estatus Is Nothing OrElse IsDBNull(Estatus) Then Return ""
        Return Estatus.ToString.Trim
    End Function

    ''' <summary>
    ''' The picture shown in a PictureBox as JPEG bytes (Nothing when it shows none).
    ''' </summary>
    Public Function DameFoto(ByVal Imagen As PictureBox) As Byte()
        If Imagen.Image Is Nothing Then Return Nothing
        Using ms As New IO.MemoryStream
            Imagen.Image.Save(ms, Imaging.ImageFormat.Jpeg)
            Return ms.ToArray
        End Using
    End Function
End Module
