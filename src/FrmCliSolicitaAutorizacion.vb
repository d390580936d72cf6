Imports System.Data.SqlClient

''' <summary>
''' Asks for the authorization of an action on a customer document (CANCELAR a posted payment):
''' Enviar saves the request (CLI_SolicitudAutorizacion, PENDIENTE) with its SAT cancellation
''' motive and reason, and marks the document with the pending action (TempAccion, TempAutorizado
''' 'NO', c_ClaveCancelacion, RazonCancelacion) until someone authorizes it.
''' </summary>
Public Class FrmCliSolicitaAutorizacion
    Inherits Form
    ''' <summary>
    ''' Every text box is made read-only in New, so the caller must fill them before showing the
    ''' form, because Enviar saves whatever they hold.
    ''' </summary>
    Friend WithEvents txtTipoAutorizacion As New TextBox
    Friend WithEvents txtTabla As New TextBox
    Friend WithEvents txtMovimiento As New TextBox
    Friend WithEvents txtDocumento As New TextBox
    Friend WithEvents txtId_Cliente As New TextBox
    Friend WithEvents TxtCliente As New TextBox
    Friend WithEvents txt_Id_Sucursal As New TextBox
    Friend WithEvents txtTotal As New TextBox
    Friend WithEvents txtConcepto As New TextBox
    Friend WithEvents txtFechaSolicitud As New TextBox
    ''' <summary>
    ''' DropDownList limits the motive to the four listed items, and Enviar relies on each item
    ''' starting with its two-character code.
    ''' </summary>
    Friend WithEvents cboMotivo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    ''' <summary>
    ''' The reason is capped at 200 characters as typed.
    ''' </summary>
    Friend WithEvents txtRazon As New TextBox With {.Multiline = True, .MaxLength = 200}
    Friend WithEvents cmdEnviar As New Button With {.Text = "Enviar solicitud"}
    Friend WithEvents cmdCancelar As New Button With {.Text = "Cancelar"}

    Public Sub New()
        Text = "Solicitud de Autorización"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(470, 420)
        ' Campos and Titulos are parallel arrays: index i gives row i a label and a field, 27
        ' pixels apart. For example, Motivo SAT at i = 10 sits at y = 12 + 270 = 282. A new field
        ' must go into both arrays at the same position.
        Dim Campos() As Control = {txtTipoAutorizacion, txtTabla, txtMovimiento, txtDocumento, txtId_Cliente, TxtCliente, txt_Id_Sucursal, txtTotal, txtConcepto, txtFechaSolicitud, cboMotivo}
        Dim Titulos() As String = {"Autorización", "Tabla", "Movimiento", "Documento", "Cliente", "Nombre", "Sucursal", "Total", "Concepto", "Fecha", "Motivo SAT"}
        For i As Integer = 0 To Campos.Length - 1
            Controls.Add(New Label With {.Text = Titulos(i) & " :", .Location = New Point(12, 15 + i * 27), .AutoSize = True})
            Campos(i).Bounds = New Rectangle(110, 12 + i * 27, 345, 20)
            ' Only the text boxes become read-only, so the combo box stays selectable.
            If TypeOf Campos(i) Is TextBox Then DirectCast(Campos(i), TextBox).ReadOnly = True
            Controls.Add(Campos(i))
        Next
        cboMotivo.Items.AddRange(New Object() {"01 - Comprobante emitido con errores con relación", "02 - Comprobante emitido con errores sin relación",
                                               "03 - No se llevó a cabo la operación", "04 - Operación nominativa relacionada en una factura global"})
        Controls.Add(New Label With {.Text = "Razón :", .Location = New Point(12, 315), .AutoSize = True})
        txtRazon.Bounds = New Rectangle(110, 312, 345, 60)
        cmdEnviar.Bounds = New Rectangle(250, 382, 110, 28)
        cmdCancelar.Bounds = New Rectangle(370, 382, 85, 28)
        Controls.AddRange({txtRazon, cmdEnviar, cmdCancelar})
        ' Escape fires cmdCancelar, which closes the form without saving.
        CancelButton = cmdCancelar
    End Sub

    ''' <summary>
    ''' Each time the form becomes visible, the motive and reason are cleared so a reused instance
    ''' does not carry the last request's answers. The document fields are not reset here.
    ''' </summary>
    Private Sub FrmCliSolicitaAutorizacion_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        cboMotivo.SelectedIndex = -1
        txtRazon.Text = ""
    End Sub

    Private Sub cmdEnviar_Click(sender As Object, e As EventArgs) Handles cmdEnviar.Click
        ' Or evaluates both sides, and either an unselected motive or a blank reason stops the
        ' send before any database work.
        If cboMotivo.SelectedIndex < 0 Or Trim(txtRazon.Text) = "" Then
            MsgBox("Indica el motivo de cancelacion del SAT y la razon de la solicitud", MsgBoxStyle.Exclamation, Text)
            Exit Sub
        End If
        ' This takes the item's first two characters. For example, "02 - Comprobante emitido con
        ' errores sin relación" gives "02", which is stored both as c_Motivo and as
        ' c_ClaveCancelacion.
        Dim Motivo As String = Microsoft.VisualBasic.Left(cboMotivo.Text, 2)
        ' The insert and the update share one transaction on the global connection, so either both
        ' rows change or neither does.
        Dim Trans As SqlTransaction = Glb_cnnServer.BeginTransaction
        Try
            Dim Cmd As New SqlCommand("Insert Into CLI_SolicitudAutorizacion (Id_Empresa, Tabla, Movimiento, TipoAutorizacion, Documento, Id_Cliente, Id_Sucursal, Total, Concepto, " &
                " c_Motivo, Razon, FechaSolicitud, Id_Usuario, Estatus) Values (@Empresa, @Tabla, @Movimiento, @Tipo, @Documento, @Cliente, @Sucursal, @Total, @Concepto, " &
                " @Motivo, @Razon, getdate(), @Usuario, 'PENDIENTE')", Trans.Connection, Trans)
            Cmd.Parameters.AddWithValue("@Empresa", Trim(Glb_Id_Empresa))
            Cmd.Parameters.AddWithValue("@Tabla", Trim(txtTabla.Text))
            Cmd.Parameters.AddWithValue("@Movimiento", Trim(txtMovimiento.Text))
            Cmd.Parameters.AddWithValue("@Tipo", Trim(txtTipoAutorizacion.Text))
            Cmd.Parameters.AddWithValue("@Documento", Trim(txtDocumento.Text))
            Cmd.Parameters.AddWithValue("@Cliente", Trim(txtId_Cliente.Text))
            Cmd.Parameters.AddWithValue("@Sucursal", Trim(txt_Id_Sucursal.Text))
            ' A total that is not numeric is stored as 0 instead of failing the conversion.
            Cmd.Parameters.AddWithValue("@Total", If(IsNumeric(txtTotal.Text), CDec(txtTotal.Text), 0D))
            Cmd.Parameters.AddWithValue("@Concepto", Trim(txtConcepto.Text))
            Cmd.Parameters.AddWithValue("@Motivo", Motivo)
            Cmd.Parameters.AddWithValue("@Razon", Trim(txtRazon.Text))
            Cmd.Parameters.AddWithValue("@Usuario", Trim(Glb_Usuario))
            Cmd.ExecuteNonQuery()
            ' The same command and parameter set is reused. The update touches only @Tipo,
            ' @Motivo, @Razon, @Empresa and @Movimiento, and it finds the document by
            ' Cve_Documento equal to the Movimiento text, not the Documento text.
            Cmd.CommandText = "Update CLI_EdoCta Set TempAccion = @Tipo, TempAutorizado = 'NO', c_ClaveCancelacion = @Motivo, RazonCancelacion = @Razon " &
                " Where Id_Empresa = @Empresa And Cve_Documento = @Movimiento"
            ' If no CLI_EdoCta row matches, this affects zero rows without an error, and the
            ' request is still committed.
            Cmd.ExecuteNonQuery()
            Trans.Commit()
        Catch ex As Exception
            ' Rolling back also undoes the request insert. The form stays open with its inputs
            ' intact, so the user can try again.
            Trans.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( Solicitud de Autorizacion )")
            Exit Sub
        End Try
        ' This point is reached only after a successful commit.
        MsgBox("La solicitud de autorizacion del movimiento " & Trim(txtMovimiento.Text) & " ha sido enviada", MsgBoxStyle.Information, Text)
        Close()
    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click
        Close()
    End Sub
End Class
