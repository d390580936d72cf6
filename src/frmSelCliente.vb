Imports System.Data.SqlClient

''' <summary>
''' Customer search: lists the customers whose key, name or RFC contain the text (of the branch in
''' txtId_Sucursal when chkValidaSucursal is checked, of the status in cmbEstatus unless TODOS).
''' Aceptar or a double click returns the chosen one in Glb_IdCliente and Glb_NombreCliente.
''' </summary>
Public Class frmSelCliente
    Inherits Form
    Friend WithEvents txtBuscar As New TextBox With {.Location = New Point(70, 10), .Size = New Size(250, 20)}
    Friend WithEvents cmdBuscar As New Button With {.Text = "Buscar", .Location = New Point(330, 8)}
    Friend WithEvents chkValidaSucursal As New CheckBox With {.Text = "Sólo de la sucursal", .Location = New Point(12, 38), .Size = New Size(140, 20)}
    Friend WithEvents txtId_Sucursal As New TextBox With {.Location = New Point(155, 38), .Size = New Size(80, 20)}
    Friend WithEvents cmbEstatus As New ComboBox With {.Location = New Point(330, 38), .Size = New Size(120, 21)}
    Friend WithEvents Grid As New DataGridView With {.Location = New Point(12, 68), .Size = New Size(560, 300), .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    Friend WithEvents cmdAceptar As New Button With {.Text = "Aceptar", .Location = New Point(410, 378)}
    Friend WithEvents cmdCancelar As New Button With {.Text = "Cancelar", .Location = New Point(495, 378)}

    Public Sub New()
        Text = "Seleccionar Cliente"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(585, 412)
        cmbEstatus.Items.AddRange(New Object() {"TODOS", "ACTIVO", "INACTIVO"})
        cmbEstatus.Text = "TODOS"
        Controls.Add(New Label With {.Text = "Buscar :", .Location = New Point(12, 13), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Estatus :", .Location = New Point(270, 41), .AutoSize = True})
        Controls.AddRange({txtBuscar, cmdBuscar, chkValidaSucursal, txtId_Sucursal, cmbEstatus, Grid, cmdAceptar, cmdCancelar})
        ' Enter runs a new search, not Aceptar. Only the button or a double click returns a
        ' customer.
        AcceptButton = cmdBuscar
        CancelButton = cmdCancelar
    End Sub

    ''' <summary>
    ''' A search runs each time the dialog appears. With an empty search box the pattern becomes
    ''' "%%", which lists every customer whose key, name or RFC is not NULL.
    ''' </summary>
    Private Sub frmSelCliente_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Visible Then Buscar()
    End Sub

    Private Sub cmdBuscar_Click(sender As Object, e As EventArgs) Handles cmdBuscar.Click
        Buscar()
    End Sub

    Private Sub Buscar()
        ' Wrapping the text in % makes LIKE a contains test on any of the three columns. A % or _
        ' typed by the user also acts as a wildcard.
        Dim Sql As String = "Select Id_Cliente, Nombre, Rfc, Estatus From Clientes Where (Id_Cliente Like @Texto Or Nombre Like @Texto Or Rfc Like @Texto) "
        If UCase(Trim(cmbEstatus.Text)) <> "TODOS" And Trim(cmbEstatus.Text) <> "" Then Sql = Sql & " And Estatus = @Estatus "
        ' The branch filter needs both the box checked and a branch id. For example, checked with
        ' an empty id still searches all branches.
        If chkValidaSucursal.Checked And Trim(txtId_Sucursal.Text) <> "" Then Sql = Sql & " And Id_Sucursal = @Sucursal "
        Dim Cmd As New SqlCommand(Sql & " Order By Nombre", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Texto", "%" & Trim(txtBuscar.Text) & "%")
        ' Both parameters are always added. When their clause was not appended, the statement
        ' simply does not reference them.
        Cmd.Parameters.AddWithValue("@Estatus", Trim(cmbEstatus.Text))
        Cmd.Parameters.AddWithValue("@Sucursal", Trim(txtId_Sucursal.Text))
        Dim dt As New DataTable
        Using dr As SqlDataReader = Cmd.ExecuteReader
            dt.Load(dr)
        End Using
        Grid.DataSource = dt
    End Sub

    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click, Grid.CellDoubleClick
        If Grid.CurrentRow Is Nothing Then Exit Sub
        ' Unlike the invoice picker, this form never clears Glb_IdCliente or Glb_NombreCliente. A
        ' cancelled search therefore leaves whatever values they held before.
        Glb_IdCliente = Trim(Grid.CurrentRow.Cells("Id_Cliente").Value.ToString)
        Glb_NombreCliente = Trim(Grid.CurrentRow.Cells("Nombre").Value.ToString)
        Close()
    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click
        Close()
    End Sub
End Class
