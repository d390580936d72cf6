''' <summary>
''' Supplier search: lists the suppliers whose name or key contains what is typed; Aceptar returns
''' the chosen one in Glb_Proveedor (empty when the dialog is left without choosing).
''' </summary>
Public Class frmSelProveedor
    Inherits Form

    Friend WithEvents TxtBuscar As New TextBox With {.Location = New Point(10, 10), .Width = 400}
    Friend WithEvents Grid As New DataGridView With {.Location = New Point(10, 40), .Size = New Size(560, 300), .ReadOnly = True,
        .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
    Friend WithEvents cmdAceptar As New Button With {.Text = "Aceptar", .Location = New Point(390, 350)}
    Friend WithEvents cmdCancelar As New Button With {.Text = "Cancelar", .Location = New Point(480, 350)}

    Public Sub New()
        Text = "Seleccionar Proveedor"
        ClientSize = New Size(580, 385)
        Controls.AddRange(New Control() {TxtBuscar, Grid, cmdAceptar, cmdCancelar})
    End Sub

    ''' <summary>
    ''' Each time the form is shown, the previous answer is cleared and the list is reloaded. With
    ''' an empty box the pattern is just %%, which lists every supplier whose name or key is not
    ''' null.
    ''' </summary>
    Private Sub frmSelProveedor_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        Glb_Proveedor = ""
        Buscar()
    End Sub

    ''' <summary>
    ''' Every keystroke reruns the query and replaces the grid's table.
    ''' </summary>
    Private Sub TxtBuscar_TextChanged(sender As Object, e As EventArgs) Handles TxtBuscar.TextChanged
        Buscar()
    End Sub

    Private Sub Buscar()
        ' Casting the key to text lets a typed fragment of the number match as well: 12 finds keys
        ' 112 and 1205 as well as names containing 12.
        Dim Cmd As New SqlClient.SqlCommand("SELECT Id_Proveedor AS Proveedor, Nombre, Estatus FROM Proveedores WHERE Nombre LIKE @Texto OR CAST(Id_Proveedor AS varchar(20)) LIKE @Texto ORDER BY Nombre", Glb_cnnServer)
        ' The text is not escaped, so a % or _ typed by the user also acts as a LIKE wildcard.
        Cmd.Parameters.AddWithValue("@Texto", "%" & TxtBuscar.Text.Trim & "%")
        Dim Dt As New DataTable
        Using Da As New SqlClient.SqlDataAdapter(Cmd)
            Da.Fill(Dt)
        End Using
        Grid.DataSource = Dt
    End Sub

    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click, Grid.CellDoubleClick
        If Grid.CurrentRow Is Nothing Then Exit Sub
        ' Proveedor is the query's alias for Id_Proveedor.
        Glb_Proveedor = Grid.CurrentRow.Cells("Proveedor").Value.ToString.Trim
        Close()
    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click
        Close()
    End Sub
End Class
