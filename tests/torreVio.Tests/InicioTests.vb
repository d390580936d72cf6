''' <summary>
''' Starts MdiPrincipal on a prepared database and checks the administrator user, the company name,
''' the MDI container, the logo and five menu items, then that the rebates menu opens frmAbcRebates
''' as the only child.
''' </summary>
Public Class InicioTests
    <Fact>
    Public Sub ArrancaConElUsuarioDeLaBaseYSuMenu()
        Preparar()
        Using Principal As New MdiPrincipal
            Principal.Show()
            Esperar()
            Assert.Equal("ADMINISTRADOR", CStr(Escalar("SELECT Nombre FROM Usuarios WHERE Id_Usuario = @p0", Glb_Usuario)))
            Assert.NotEqual("", GLb_NombreEmpresa)
            Assert.True(Principal.IsMdiContainer)
            Assert.NotNull(Principal.PicLogo.Image)
            Assert.Equal(5, Principal.MenuPrincipal.Items.Count)
            Principal.mnuAbcRebates.PerformClick()
            Esperar()
            Assert.IsType(Of frmAbcRebates)(Principal.MdiChildren.Single)
        End Using
    End Sub
End Class
