' Removes the selected purchase order from the list, adds up the remaining orders' values into the
' deposit total and shows it as currency.
Imports eFacturaT.Errores
Imports talraNia.cn
Imports talraNia.Fechas
Imports talraNia.Numeros
Imports talraNia.Varios
Imports Microsoft.VisualBasic.FileIO
Partial Public Class frmRegistroCompensasion
    Inherits System.Windows.Forms.Form

    Private Sub cmdQuitarOC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQuitarOC.Click
        If ds.Tables(0).Rows.Count > 0 Then
            ' Deletes the table row at the list's selected position, and the rebinding below
            ' refreshes the list.
            ds.Tables(0).Rows(LstListaOC.SelectedIndex).Delete()

            LstListaOC.DataSource = ds.Tables(0)
            LstListaOC.DisplayMember = ds.Tables(0).Columns(0).Caption
            LstListaOC.ValueMember = ds.Tables(0).Columns(1).Caption.Trim

            Dim total As Decimal = 0

            ' Selecting each item in turn makes SelectedValue return that row's second-column
            ' value, so values of 100 and 250.5 sum to 350.5.
            For i As Integer = 0 To LstListaOC.Items.Count - 1
                LstListaOC.SelectedIndex = i
                total += LstListaOC.SelectedValue
            Next
            TxtTotalDepositoPesos.Text = total
            TxtTotalDepositoPesos.Text = FormatCurrency(TxtTotalDepositoPesos.Text, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            ' Applies the total field's lost-focus handling to the new total.
            TxtTotalDeposito_LostFocus(sender, e)
        End If

    End Sub

End Class
