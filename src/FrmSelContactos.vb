Imports System.Data.SqlClient

''' <summary>
''' Chooses which contacts of a customer (chkTipo checked) or supplier (txtCodigoCliProv) get a
''' mail: Aceptar leaves their addresses in Glb_ContactosEmail and their count in
''' iContactosSeleccionados; Cancelar leaves both empty.
''' </summary>
Public Class FrmSelContactos
    Inherits Form

    ''' <summary>
    ''' The caller sets txtCodigoCliProv and chkTipo before showing the form. The user cannot change
    ''' them (read-only, disabled), and Load builds its query from them.
    ''' </summary>
    Public txtCodigoCliProv As New TextBox With {.Name = "txtCodigoCliProv", .ReadOnly = True, .Location = New Point(12, 12), .Width = 150}
    Public chkTipo As New CheckBox With {.Name = "chkTipo", .Text = "Cliente", .Location = New Point(175, 12), .Enabled = False}
    Public Grid As New DataGridView With {.Name = "Grid", .Location = New Point(12, 42), .Size = New Size(460, 220), .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Public WithEvents cmdAceptar As New Button With {.Name = "cmdAceptar", .Text = "Aceptar", .Location = New Point(316, 272)}
    Public WithEvents cmdCancelar As New Button With {.Name = "cmdCancelar", .Text = "Cancelar", .Location = New Point(397, 272)}

    Public Sub New()
        Text = "Seleccionar Contactos"
        ClientSize = New Size(484, 306)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ' Rows.Add in Load passes values by position, so the column order must stay selection,
        ' name, email.
        Grid.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = "ColSel", .HeaderText = "", .FillWeight = 15})
        Grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "ColNombre", .HeaderText = "Nombre", .ReadOnly = True})
        Grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "ColEmail", .HeaderText = "Correo", .ReadOnly = True})
        Controls.AddRange({txtCodigoCliProv, chkTipo, Grid, cmdAceptar, cmdCancelar})
        AcceptButton = cmdAceptar
        CancelButton = cmdCancelar
    End Sub

    ''' <summary>
    ''' The shared results are cleared first. Closing through Cancelar, Escape or the window's close
    ''' box therefore leaves an empty list and a count of 0.
    ''' </summary>
    Private Sub FrmSelContactos_Load(sender As Object, e As EventArgs) Handles Me.Load
        Glb_ContactosEmail.Clear()
        iContactosSeleccionados = 0
        Dim Cmd As New SqlCommand("SELECT Nombre, Email FROM Contactos WHERE Tipo = @Tipo AND Codigo = @Codigo ORDER BY Numero", Glb_cnnServer)
        ' A checked box means customer contacts ("C"); an unchecked box means supplier contacts
        ' ("P").
        Cmd.Parameters.AddWithValue("@Tipo", If(chkTipo.Checked, "C", "P"))
        Cmd.Parameters.AddWithValue("@Codigo", txtCodigoCliProv.Text.Trim)
        Grid.Rows.Clear()
        Using dr As SqlDataReader = Cmd.ExecuteReader
            While dr.Read
                Grid.Rows.Add(False, dr!Nombre.ToString.Trim, dr!Email.ToString.Trim)
            End While
        End Using
    End Sub

    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click
        ' EndEdit commits a checkbox cell still in edit mode; without it, the last click before
        ' Aceptar could be lost.
        Grid.EndEdit()
        For Each Fila As DataGridViewRow In Grid.Rows
            ' Rows start with False, so only rows the user ticked add their address, in grid
            ' order.
            If CBool(Fila.Cells("ColSel").Value) Then Glb_ContactosEmail.Add(Fila.Cells("ColEmail").Value.ToString)
        Next
        ' Because the list was emptied at Load, the count equals the number of ticked rows.
        iContactosSeleccionados = Glb_ContactosEmail.Count
        Close()
    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click
        Close()
    End Sub
End Class
