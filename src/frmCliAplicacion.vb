Imports System.Data.SqlClient

''' <summary>
''' Applies a payment's balance to the customer's open invoices: lists the invoices of the
''' payment's currency with a balance, and Aplicar records one CLIAPLICACION row per invoice with
''' an amount in ColImporte (parcialidad numbered per invoice) and lowers the invoice's balance.
''' The amounts may not exceed the payment's balance nor each invoice's.
''' </summary>
Public Class frmCliAplicacion
    Inherits Form
    ''' <summary>
    ''' Every query here reads the payment key from this read-only box, and nothing in this class
    ''' fills it, so it must hold a value before the form becomes visible.
    ''' </summary>
    Friend WithEvents TxtCveMovimiento As New TextBox With {.Location = New Point(80, 10), .Size = New Size(110, 20), .ReadOnly = True}
    ''' <summary>
    ''' The customer key limits the invoice list in the VisibleChanged handler, and like the payment
    ''' key it has to be set before the form is shown.
    ''' </summary>
    Friend WithEvents txtCliente As New TextBox With {.Location = New Point(250, 10), .Size = New Size(90, 20), .ReadOnly = True}
    Friend WithEvents txtSucursal As New TextBox With {.Location = New Point(410, 10), .Size = New Size(60, 20), .ReadOnly = True}
    Friend WithEvents txtOpcion As New TextBox With {.Location = New Point(480, 10), .Size = New Size(90, 20), .ReadOnly = True}
    Friend WithEvents txtSaldo As New TextBox With {.Location = New Point(80, 38), .Size = New Size(110, 20), .ReadOnly = True}
    ''' <summary>
    ''' Users cannot add or delete rows, so the rows are always the invoices from the last query and
    ''' only their amounts change.
    ''' </summary>
    Friend WithEvents Grid As New DataGridView With {.Location = New Point(12, 68), .Size = New Size(660, 280),
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
    Friend WithEvents cmdAplicar As New Button With {.Text = "Aplicar", .Location = New Point(510, 358)}
    Friend WithEvents cmdCerrar As New Button With {.Text = "Cerrar", .Location = New Point(595, 358)}
    ''' <summary>
    ''' Currency of the payment. SaldoPago sets it, and the invoice query then uses it to list only
    ''' invoices in that currency. It stays empty until SaldoPago finds the payment.
    ''' </summary>
    Private Moneda As String = ""

    ''' <summary>
    ''' The controls and the six grid columns are all created here. CancelButton makes the Escape
    ''' key trigger Cerrar.
    ''' </summary>
    Public Sub New()
        Text = "Aplicación de Saldos"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(685, 392)
        Controls.Add(New Label With {.Text = "Movimiento :", .Location = New Point(8, 13), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Cliente :", .Location = New Point(200, 13), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Sucursal :", .Location = New Point(350, 13), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Saldo :", .Location = New Point(8, 41), .AutoSize = True})
        Controls.AddRange({TxtCveMovimiento, txtCliente, txtSucursal, txtOpcion, txtSaldo, Grid, cmdAplicar, cmdCerrar})
        CancelButton = cmdCerrar
        ' The handlers look up each column by its internal name, so renaming one here breaks them.
        ' Only ColImporte is left editable.
        For Each Col In {New With {.Nombre = "ColDocumento", .Titulo = "Documento"}, New With {.Nombre = "ColFecha", .Titulo = "Fecha"},
                         New With {.Nombre = "ColVence", .Titulo = "Vence"}, New With {.Nombre = "ColTotal", .Titulo = "Total"},
                         New With {.Nombre = "ColSaldo", .Titulo = "Saldo"}, New With {.Nombre = "ColImporte", .Titulo = "Importe a aplicar"}}
            Grid.Columns.Add(Col.Nombre, Col.Titulo)
            Grid.Columns(Col.Nombre).ReadOnly = Col.Nombre <> "ColImporte"
        Next
    End Sub

    ''' <summary>The payment's total less its active applications.</summary>
    Private Function SaldoPago(ByVal Cnn As SqlConnection, ByVal Trans As SqlTransaction) As Decimal
        ' Active applications have Estatus 1 and name this payment in Cve_Aplico, which are
        ' exactly the rows Aplicar inserts. Coalesce turns no applications into 0, so a payment of
        ' 1000 with active abonos of 300 and 200 returns 500.
        Dim Cmd As New SqlCommand("Select S.c_Moneda, S.Total - (Select Coalesce(Sum(Abono),0) From CLIAPLICACION Where Cve_Aplico = S.Cve_Documento And Estatus = 1) " &
            " From CLI_EdoCta S Where S.Id_Empresa = @Empresa And S.Cve_Documento = @Movimiento", Cnn, Trans)
        Cmd.Parameters.AddWithValue("@Empresa", Trim(Glb_Id_Empresa))
        Cmd.Parameters.AddWithValue("@Movimiento", Trim(TxtCveMovimiento.Text))
        ' When the payment is not found, the result is 0 and Moneda keeps its previous value.
        Using dr As SqlDataReader = Cmd.ExecuteReader
            If Not dr.Read Then Return 0
            Moneda = Trim(dr(0).ToString)
            Return CDec(dr(1))
        End Using
    End Function

    ''' <summary>
    ''' VisibleChanged also fires when the form is hidden, and that case is ignored. SaldoPago must
    ''' run first because it sets the Moneda used as a query parameter.
    ''' </summary>
    Private Sub frmCliAplicacion_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        txtSaldo.Text = FormatNumber(SaldoPago(Glb_cnnServer, Nothing), 2)
        ' Order By 3 sorts by due date, which falls back to the invoice date, so the earliest-due
        ' invoices come first, with ties broken by document key.
        Dim Cmd As New SqlCommand("Select Cve_Documento, Fecha, Coalesce(FechaVence, Fecha) As FechaVence, Total, Saldo From CLI_EdoCta Where Id_Empresa = @Empresa And Id_Cliente = @Cliente " &
            " And TipoDoc = 'FACTURA' And sEstatus <> 'CANCELADO' And Saldo > 0 And c_Moneda = @Moneda Order By 3, Cve_Documento", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Empresa", Trim(Glb_Id_Empresa))
        Cmd.Parameters.AddWithValue("@Cliente", Trim(txtCliente.Text))
        Cmd.Parameters.AddWithValue("@Moneda", Moneda)
        Grid.Rows.Clear()
        Using dr As SqlDataReader = Cmd.ExecuteReader
            While dr.Read
                ' Total and Saldo are stored as text formatted in the current culture, and Aplicar
                ' turns Saldo back into a number with CDec in that same culture. The amount cell
                ' starts empty.
                Grid.Rows.Add(Trim(dr!Cve_Documento), Format(dr!Fecha, "dd/MM/yyyy"), Format(dr!FechaVence, "dd/MM/yyyy"), FormatNumber(dr!Total, 2), FormatNumber(dr!Saldo, 2), "")
            End While
        End Using
    End Sub

    Private Sub cmdAplicar_Click(sender As Object, e As EventArgs) Handles cmdAplicar.Click
        Dim Aplicar As New List(Of KeyValuePair(Of String, Decimal))
        ' Blank, non-numeric, zero or negative amounts are skipped without a message. One amount
        ' above its invoice's balance aborts the click before anything is written.
        For Each Fila As DataGridViewRow In Grid.Rows
            Dim Importe As String = If(Fila.Cells("ColImporte").Value, "").ToString
            If IsNumeric(Importe) AndAlso CDec(Importe) > 0 Then
                If CDec(Importe) > CDec(Fila.Cells("ColSaldo").Value) Then
                    MsgBox("El importe a aplicar a " & Fila.Cells("ColDocumento").Value & " excede su saldo", MsgBoxStyle.Exclamation, Text)
                    Exit Sub
                End If
                Aplicar.Add(New KeyValuePair(Of String, Decimal)(Fila.Cells("ColDocumento").Value.ToString, CDec(Importe)))
            End If
        Next
        If Aplicar.Count = 0 Then
            MsgBox("Captura el importe a aplicar en las facturas", MsgBoxStyle.Exclamation, Text)
            Exit Sub
        End If

        ' The payment balance is re-read inside the transaction, so the total check uses the same
        ' connection and transaction as the writes. For a balance of 500, amounts of 300 and 250
        ' (550 in all) are rejected and nothing is written.
        Dim Trans As SqlTransaction = Glb_cnnServer.BeginTransaction
        Try
            If Aplicar.Sum(Function(a) a.Value) > SaldoPago(Trans.Connection, Trans) Then
                Trans.Rollback()
                MsgBox("Los importes a aplicar exceden el saldo del movimiento", MsgBoxStyle.Exclamation, Text)
                Exit Sub
            End If
            For Each a In Aplicar
                ' Numero continues the movement's own sequence (the maximum plus 1). Parcialidad
                ' counts the invoice's active applications plus 1, so an invoice with two earlier
                ' active applications gets 3. If no CLI_EdoCta row matches the invoice key, no row
                ' is inserted.
                Dim Cmd As New SqlCommand("Insert Into CLIAPLICACION (Id_Empresa, Cve_Movimiento, Numero, Fecha_Documento, Fecha_Aplicacion, Cve_Documento, Parcialidad, Cve_Aplico, " &
                    " Cargo, Abono, Estatus, Id_Usuario, Fum) " &
                    " Select F.Id_Empresa, @Movimiento, (Select Coalesce(Max(Numero),0) + 1 From CLIAPLICACION Where Cve_Movimiento = @Movimiento), F.Fecha, getdate(), F.Cve_Documento, " &
                    " (Select Count(*) + 1 From CLIAPLICACION Where Cve_Documento = F.Cve_Documento And Estatus = 1), @Movimiento, 0, @Importe, 1, @Usuario, getdate() " &
                    " From CLI_EdoCta F Where F.Cve_Documento = @Factura", Trans.Connection, Trans)
                Cmd.Parameters.AddWithValue("@Movimiento", Trim(TxtCveMovimiento.Text))
                Cmd.Parameters.AddWithValue("@Factura", a.Key)
                Cmd.Parameters.AddWithValue("@Importe", a.Value)
                Cmd.Parameters.AddWithValue("@Usuario", Trim(Glb_Usuario))
                Cmd.ExecuteNonQuery()
                ' The same command and its parameters are reused. SQL Server evaluates both
                ' expressions against the balance before the update, so a balance of 200 paid with
                ' 200 becomes 0 and FechaPago is set to now.
                Cmd.CommandText = "Update CLI_EdoCta Set Saldo = Saldo - @Importe, FechaPago = Case When Saldo - @Importe <= 0 Then getdate() Else FechaPago End Where Cve_Documento = @Factura"
                Cmd.ExecuteNonQuery()
            Next
            Trans.Commit()
        Catch ex As Exception
            ' Any failure undoes every insert and update from this click, and the form stays open
            ' with the amounts as entered.
            Trans.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( Aplicar )")
            Exit Sub
        End Try
        ' The form closes only after a successful commit.
        Close()
    End Sub

    Private Sub cmdCerrar_Click(sender As Object, e As EventArgs) Handles cmdCerrar.Click
        Close()
    End Sub
End Class
