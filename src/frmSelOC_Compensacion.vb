''' <summary>
''' The supplier's purchase orders still pending for the branch (none of them already in a
''' compensation that is not cancelled). Aceptar returns the chosen order in sOC_Sel and its total
''' in dTotal_OC_Sel; sOC_Sel stays empty when the dialog is left without choosing.
''' </summary>
Public Class frmSelOC_Compensacion
    Inherits Form

    Friend TxtProovedor As New TextBox With {.Location = New Point(10, 10), .Width = 80, .ReadOnly = True}
    Friend TxtNombreProveedor As New TextBox With {.Location = New Point(95, 10), .Width = 320, .ReadOnly = True}
    Friend Txt_Id_Sucursal As New TextBox With {.Location = New Point(420, 10), .Width = 80, .ReadOnly = True}
    Friend WithEvents Grid As New DataGridView With {.Location = New Point(10, 40), .Size = New Size(560, 300), .ReadOnly = True,
        .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
    Friend WithEvents cmdAceptar As New Button With {.Text = "Aceptar", .Location = New Point(390, 350)}
    Friend WithEvents cmdCancelar As New Button With {.Text = "Cancelar", .Location = New Point(480, 350)}

    Public Sub New()
        Text = "Ordenes de Compra Pendientes"
        ClientSize = New Size(580, 385)
        Controls.AddRange(New Control() {TxtProovedor, TxtNombreProveedor, Txt_Id_Sucursal, Grid, cmdAceptar, cmdCancelar})
    End Sub

    ''' <summary>
    ''' This runs on every show, and hiding raises it too, hence the early exit. Clearing sOC_Sel
    ''' and dTotal_OC_Sel first is what leaves them empty when the user cancels or closes the
    ''' window.
    ''' </summary>
    Private Sub frmSelOC_Compensacion_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        sOC_Sel = ""
        dTotal_OC_Sel = 0
        ' NOT EXISTS drops an order that CLI_CompensacionOC links to a document whose CLI_EdoCta
        ' row is not CANCELADO. An order whose only compensations are cancelled appears again.
        ' Rows come oldest first.
        Dim Sql As String = "SELECT O.Id_OC AS OC, O.Fecha, O.Total FROM OrdenesCompra O" &
            " WHERE O.Id_Empresa = @Empresa AND O.Id_Sucursal = @Sucursal AND O.Id_Proveedor = @Proveedor AND O.Estatus = 'PENDIENTE'" &
            " AND NOT EXISTS (SELECT 1 FROM CLI_CompensacionOC X INNER JOIN CLI_EdoCta E ON E.Cve_Documento = X.Cve_Documento" &
            " WHERE X.Id_Empresa = O.Id_Empresa AND X.Id_OC = O.Id_OC AND E.sEstatus <> 'CANCELADO') ORDER BY O.Fecha"
        Dim Cmd As New SqlClient.SqlCommand(Sql, Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Empresa", Glb_Id_Empresa)
        Cmd.Parameters.AddWithValue("@Sucursal", Txt_Id_Sucursal.Text.Trim)
        Cmd.Parameters.AddWithValue("@Proveedor", TxtProovedor.Text.Trim)
        Dim Dt As New DataTable
        Using Da As New SqlClient.SqlDataAdapter(Cmd)
            Da.Fill(Dt)
        End Using
        Grid.DataSource = Dt
    End Sub

    ''' <summary>
    ''' This also handles a double-click on a cell. CurrentRow is Nothing when the grid has no rows,
    ''' and then the dialog stays open.
    ''' </summary>
    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click, Grid.CellDoubleClick
        If Grid.CurrentRow Is Nothing Then Exit Sub
        ' The cell names OC and Total are the aliases given in the query, so renaming them there
        ' breaks these lookups.
        sOC_Sel = Grid.CurrentRow.Cells("OC").Value.ToString.Trim
        dTotal_OC_Sel = Grid.CurrentRow.Cells("Total").Value
        Close()
    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click
        Close()
    End Sub
End Class
