Imports System.Data.SqlClient

''' <summary>
''' The customer's stamped documents of the type in txtTipoDoctoDefault (invoices) and the currency
''' in txtMonedaDefault, to relate to a payment. Aceptar or a double click returns the chosen one in
''' Glb_sUUIDRel and Glb_sCveDocumentoFacturaRel; both stay empty when nothing is chosen.
''' </summary>
Public Class frmSelCFDiaRelacionar
    Inherits Form
    Friend WithEvents txtId_Cliente As New TextBox With {.Location = New Point(70, 10), .Size = New Size(100, 20), .ReadOnly = True}
    Friend WithEvents cboSucursal As New ComboBox With {.Location = New Point(250, 10), .Size = New Size(100, 21), .Enabled = False}
    Friend WithEvents txtMonedaDefault As New TextBox With {.Location = New Point(360, 10), .Size = New Size(50, 20), .ReadOnly = True}
    Friend WithEvents txtSucursalDefault As New TextBox With {.Visible = False}
    Friend WithEvents txtTipoDoctoDefault As New TextBox With {.Location = New Point(420, 10), .Size = New Size(100, 20), .ReadOnly = True}
    Friend WithEvents Grid As New DataGridView With {.Location = New Point(12, 40), .Size = New Size(560, 300), .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    Friend WithEvents cmdAceptar As New Button With {.Text = "Aceptar", .Location = New Point(410, 350)}
    Friend WithEvents cmdCancelar As New Button With {.Text = "Cancelar", .Location = New Point(495, 350)}

    Public Sub New()
        Text = "CFDI a relacionar"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(585, 384)
        Controls.Add(New Label With {.Text = "Cliente :", .Location = New Point(12, 13), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Sucursal :", .Location = New Point(185, 13), .AutoSize = True})
        Controls.AddRange({txtId_Cliente, cboSucursal, txtMonedaDefault, txtSucursalDefault, txtTipoDoctoDefault, Grid, cmdAceptar, cmdCancelar})
        CancelButton = cmdCancelar
    End Sub

    ''' <summary>
    ''' VisibleChanged fires on hide as well as on show, so this guard keeps the query and the
    ''' clearing of the globals to the moment the dialog appears.
    ''' </summary>
    Private Sub frmSelCFDiaRelacionar_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        ' The globals are cleared on every show, so Cancelar, Esc or closing the window leaves
        ' them empty rather than holding a previous pick.
        Glb_sUUIDRel = ""
        Glb_sCveDocumentoFacturaRel = ""
        ' Coalesce treats a NULL UUID as empty, so only stamped documents pass. Cancelled ones are
        ' dropped, and the newest appear first. Glb_cnnServer must already be open, because
        ' ExecuteReader is called without opening it.
        Dim Cmd As New SqlCommand("Select Cve_Documento, Fecha, CFDI_UUID, c_Moneda, Total From CLI_EdoCta Where Id_Empresa = @Empresa And Id_Cliente = @Cliente " &
            " And TipoDoc = @Tipo And c_Moneda = @Moneda And Coalesce(CFDI_UUID,'') <> '' And sEstatus <> 'CANCELADO' Order By Fecha Desc", Glb_cnnServer)
        ' The caller must fill the customer, type and currency boxes before showing the form.
        ' Their trimmed text is compared as-is, so an empty box matches only rows whose value is
        ' empty.
        Cmd.Parameters.AddWithValue("@Empresa", Trim(Glb_Id_Empresa))
        Cmd.Parameters.AddWithValue("@Cliente", Trim(txtId_Cliente.Text))
        Cmd.Parameters.AddWithValue("@Tipo", Trim(txtTipoDoctoDefault.Text))
        Cmd.Parameters.AddWithValue("@Moneda", Trim(txtMonedaDefault.Text))
        Dim dt As New DataTable
        ' The Using block closes the reader once the table is loaded, which frees the shared
        ' connection for its next command.
        Using dr As SqlDataReader = Cmd.ExecuteReader
            dt.Load(dr)
        End Using
        Grid.DataSource = dt
    End Sub

    ''' <summary>
    ''' The same handler serves the button and a double click. Full-row selection makes CurrentRow
    ''' the document the user picked, and the check covers an empty grid.
    ''' </summary>
    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click, Grid.CellDoubleClick
        If Grid.CurrentRow Is Nothing Then Exit Sub
        ' Cell names are the column aliases of the SELECT above, so renaming a column there breaks
        ' this lookup.
        Glb_sUUIDRel = Trim(Grid.CurrentRow.Cells("CFDI_UUID").Value.ToString)
        Glb_sCveDocumentoFacturaRel = Trim(Grid.CurrentRow.Cells("Cve_Documento").Value.ToString)
        Close()
    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click
        Close()
    End Sub
End Class
