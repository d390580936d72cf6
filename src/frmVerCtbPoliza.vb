Imports System.Data.SqlClient

''' <summary>
''' Shows a voucher of the company in CmbEmpresa: the header (Polizas) and its lines (PolizasDet
''' with the account names); a voucher not yet posted shows its capture lines (PolizasCapturaDet).
''' TxtAccion "CONSULTA" only shows.
''' </summary>
Public Class frmVerCtbPoliza
    Inherits Form
    Friend WithEvents CmbEmpresa As New ComboBox With {.Location = New Point(75, 10), .Size = New Size(80, 21), .Enabled = False}
    Friend WithEvents TxtPoliza As New TextBox With {.Location = New Point(225, 10), .Size = New Size(130, 20), .ReadOnly = True}
    Friend WithEvents TxtAccion As New TextBox With {.Location = New Point(365, 10), .Size = New Size(90, 20), .ReadOnly = True}
    Friend WithEvents txtFecha As New TextBox With {.Location = New Point(75, 38), .Size = New Size(80, 20), .ReadOnly = True}
    Friend WithEvents txtEstatus As New TextBox With {.Location = New Point(225, 38), .Size = New Size(130, 20), .ReadOnly = True}
    Friend WithEvents txtConcepto As New TextBox With {.Location = New Point(75, 66), .Size = New Size(600, 20), .ReadOnly = True}
    Friend WithEvents Grid As New DataGridView With {.Location = New Point(12, 96), .Size = New Size(663, 260), .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
    Friend WithEvents cmdCerrar As New Button With {.Text = "Cerrar", .Location = New Point(600, 366)}

    Public Sub New()
        Text = "Póliza Contable"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(690, 400)
        Controls.Add(New Label With {.Text = "Empresa :", .Location = New Point(12, 13), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Póliza :", .Location = New Point(170, 13), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Fecha :", .Location = New Point(12, 41), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Estatus :", .Location = New Point(170, 41), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Concepto :", .Location = New Point(12, 69), .AutoSize = True})
        Controls.AddRange({CmbEmpresa, TxtPoliza, TxtAccion, txtFecha, txtEstatus, txtConcepto, Grid, cmdCerrar})
        CancelButton = cmdCerrar
    End Sub

    Private Function Leer(ByVal Sql As String) As DataTable
        Dim Cmd As New SqlCommand(Sql, Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Empresa", Trim(CmbEmpresa.Text))
        Cmd.Parameters.AddWithValue("@Poliza", Trim(TxtPoliza.Text))
        Dim dt As New DataTable
        Using dr As SqlDataReader = Cmd.ExecuteReader
            dt.Load(dr)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Everything is reloaded each time the form becomes visible. Hiding also raises this event,
    ''' hence the early exit.
    ''' </summary>
    Private Sub frmVerCtbPoliza_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        Dim Encabezado As DataTable = Leer("Select Fecha, Estatus, Concepto From Polizas Where Id_Empresa = @Empresa And Poliza = @Poliza")
        ' A header row in Polizas means the voucher is posted and its lines come from PolizasDet.
        ' No header means it is still being captured.
        If Encabezado.Rows.Count > 0 Then
            ' The date is shown as a two-digit day, two-digit month and four-digit year separated
            ' by slashes.
            txtFecha.Text = Format(Encabezado.Rows(0)!Fecha, "dd/MM/yyyy")
            txtEstatus.Text = Trim(Encabezado.Rows(0)!Estatus.ToString)
            txtConcepto.Text = Trim(Encabezado.Rows(0)!Concepto.ToString)
            ' The left join keeps a line whose account is missing from CuentasCtb, and Coalesce
            ' gives it an empty name. The join matches on company as well as account.
            Grid.DataSource = Leer("Select D.Renglon, D.Id_CuentaCtb As Cuenta, Coalesce(C.Nombre,'') As Nombre, D.Debe, D.Haber, D.Referencia, D.Concepto From PolizasDet D " &
                " Left Join CuentasCtb C On C.Id_Empresa = D.Id_Empresa And C.Id_CuentaCtb = D.Id_CuentaCtb Where D.Id_Empresa = @Empresa And D.Poliza = @Poliza Order By D.Renglon")
        Else
            txtFecha.Text = ""
            ' The status is set to CAPTURA here rather than read from any table.
            txtEstatus.Text = "CAPTURA"
            txtConcepto.Text = ""
            ' This query filters only by Poliza, not by company, and takes the account name stored
            ' with the line in NomCuenta. Its aliases match the posted query, so the grid gets the
            ' same columns either way.
            Grid.DataSource = Leer("Select Renglon, Id_CuentaCtb As Cuenta, NomCuenta As Nombre, Debe, Haber, Referencia, Concepto From PolizasCapturaDet Where Poliza = @Poliza Order By Renglon")
        End If
    End Sub

    Private Sub cmdCerrar_Click(sender As Object, e As EventArgs) Handles cmdCerrar.Click
        Close()
    End Sub
End Class
