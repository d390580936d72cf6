''' <summary>
''' Picks a salesperson for frmComisiones: double-click or Aceptar leaves the choice in
''' sId_VendedorSel and sNombre_VendedorSel; closing without one leaves both blank.
''' </summary>
Public Class frmSelVendedor
    Inherits Form

    Friend WithEvents dgv_Vendedores As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Friend WithEvents btn_Aceptar As New Button With {.Text = "Aceptar", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "Seleccionar vendedor"
        Size = New Size(480, 400)
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        Controls.Add(dgv_Vendedores)
        Controls.Add(btn_Aceptar)
    End Sub

    ''' <summary>
    ''' Load fires once per form instance, so the blanks and the list are set only the first time
    ''' that instance is displayed.
    ''' </summary>
    Private Sub frmSelVendedor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        sId_VendedorSel = ""
        sNombre_VendedorSel = ""
        Dim dt As New DataTable
        Using da As New SqlClient.SqlDataAdapter("SELECT Id_Vendedor, Nombre, Region FROM com.Vendedores ORDER BY Nombre", Glb_cnnServer)
            da.Fill(dt)
        End Using
        dgv_Vendedores.DataSource = dt
    End Sub

    ''' <summary>
    ''' This also handles a double-click on a cell. With no current row it still closes, leaving the
    ''' blanks set in Load.
    ''' </summary>
    Private Sub btn_Aceptar_Click(sender As Object, e As EventArgs) Handles btn_Aceptar.Click, dgv_Vendedores.CellDoubleClick
        If dgv_Vendedores.CurrentRow IsNot Nothing Then
            ' Cells are taken by position: 0 and 1 are Id_Vendedor and Nombre only while the
            ' SELECT keeps that column order.
            sId_VendedorSel = Trim(dgv_Vendedores.CurrentRow.Cells(0).Value)
            sNombre_VendedorSel = Trim(dgv_Vendedores.CurrentRow.Cells(1).Value)
        End If
        Close()
    End Sub
End Class
