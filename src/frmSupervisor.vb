Imports System.Data.SqlClient

''' <summary>
''' Asks for a supervisor's user and password. Supervisor becomes "SI" only when that user's
''' password matches and the user holds the permission in txtPermisoAutorizacion; otherwise "NO".
''' </summary>
Public Class frmSupervisor
    Inherits Form
    ''' <summary>
    ''' This holds the permission to check. It is read-only here, so it is set from outside before
    ''' the dialog is shown, and its text also goes into the error message.
    ''' </summary>
    Friend WithEvents txtPermisoAutorizacion As New TextBox With {.Location = New Point(110, 12), .Size = New Size(180, 20), .ReadOnly = True}
    Friend WithEvents txtUsuario As New TextBox With {.Location = New Point(110, 40), .Size = New Size(180, 20)}
    Friend WithEvents txtPassword As New TextBox With {.Location = New Point(110, 68), .Size = New Size(180, 20), .PasswordChar = "*"c}
    Friend WithEvents cmdAceptar As New Button With {.Text = "Aceptar", .Location = New Point(110, 100)}
    Friend WithEvents cmdCancelar As New Button With {.Text = "Cancelar", .Location = New Point(200, 100)}

    Public Sub New()
        Text = "Autorización de Supervisor"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(310, 140)
        Controls.Add(New Label With {.Text = "Permiso :", .Location = New Point(12, 15), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Usuario :", .Location = New Point(12, 43), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Contraseña :", .Location = New Point(12, 71), .AutoSize = True})
        Controls.AddRange({txtPermisoAutorizacion, txtUsuario, txtPassword, cmdAceptar, cmdCancelar})
        ' Enter runs Aceptar and Esc runs Cancelar. Closing with the title bar's X runs neither,
        ' so Supervisor keeps the value it already had.
        AcceptButton = cmdAceptar
        CancelButton = cmdCancelar
    End Sub

    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click
        ' ExecuteScalar needs Glb_cnnServer already open. The user key is trimmed, but the
        ' password is compared exactly as typed, spaces included.
        Dim Cmd As New SqlCommand("Select Count(*) From Usuarios Where Id_Usuario = @Usuario And Password = @Password", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Usuario", Trim(txtUsuario.Text))
        Cmd.Parameters.AddWithValue("@Password", txtPassword.Text)
        ' AndAlso skips the permission check when no user row matched.
        If CInt(Cmd.ExecuteScalar) > 0 AndAlso ChecaPermisoDeUsuario(txtUsuario.Text, txtPermisoAutorizacion.Text) Then
            Supervisor = "SI"
        Else
            Supervisor = "NO"
            MsgBox("Usuario o contraseña incorrectos, o el usuario no tiene el permiso " & txtPermisoAutorizacion.Text, MsgBoxStyle.Critical, Text)
        End If
        ' The password box is emptied whether or not the check passed, so a reused instance does
        ' not show it again.
        txtPassword.Text = ""
        Close()
    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click
        Supervisor = "NO"
        txtPassword.Text = ""
        Close()
    End Sub
End Class
