''' <summary>
''' Main window: the menu opens each screen as an MDI child.
''' </summary>
Public Class MdiPrincipal

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' CargarSesion must run first, since the title reads the company name and user that it fills.
    ''' </summary>
    Private Sub MdiPrincipal_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargarSesion()
        Me.Text = My.Application.Info.ProductName & " - " & GLb_NombreEmpresa & " - " & Glb_Usuario
    End Sub

    ''' <summary>
    ''' Every menu click creates a new instance, so choosing the same entry twice opens two windows.
    ''' </summary>
    Private Sub AbrirPantalla(ByVal Pantalla As Form)
        ' MdiParent is set before Show so the screen opens inside the main window rather than as a
        ' separate top-level form.
        Pantalla.MdiParent = Me
        Pantalla.Show()
    End Sub

    Private Sub mnuAbcRebates_Click(sender As Object, e As EventArgs) Handles mnuAbcRebates.Click
        AbrirPantalla(New frmAbcRebates)
    End Sub

    Private Sub mnuPolizasRebates_Click(sender As Object, e As EventArgs) Handles mnuPolizasRebates.Click
        AbrirPantalla(New frmPolizasRebates)
    End Sub

    Private Sub mnuRegistroCobranza_Click(sender As Object, e As EventArgs) Handles mnuRegistroCobranza.Click
        AbrirPantalla(New frmRegistroCobranza)
    End Sub

    Private Sub mnuRegistroCompensasion_Click(sender As Object, e As EventArgs) Handles mnuRegistroCompensasion.Click
        AbrirPantalla(New frmRegistroCompensasion)
    End Sub

    Private Sub mnuCalculoComisiones_Click(sender As Object, e As EventArgs) Handles mnuCalculoComisiones.Click
        AbrirPantalla(New frmComisiones)
    End Sub

    Private Sub mnuConciliacionManual_Click(sender As Object, e As EventArgs) Handles mnuConciliacionManual.Click
        AbrirPantalla(New frmConciliacionManual)
    End Sub

    Private Sub mnuMovConciliados_Click(sender As Object, e As EventArgs) Handles mnuMovConciliados.Click
        AbrirPantalla(New frmMovConciliados)
    End Sub
End Class
