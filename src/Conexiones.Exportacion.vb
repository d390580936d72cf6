''' <summary>
''' Export of a grid to an .xlsx file (EPPlus), as the screens' "Exportar a Excel" buttons ask.
''' </summary>
Partial Module Conexiones

    ''' <summary>
    ''' Asks where to save, then writes the grid's visible columns as shown: the header texts in a
    ''' bold first row and one row per grid row below.
    ''' </summary>
    Public Sub Exporta_a_Excel(ByVal Grid As DataGridView)
        On Error GoTo FalloExporta

        Dim Dialogo As New SaveFileDialog
        Dialogo.Filter = "Libro de Excel|*.xlsx"
        Dialogo.DefaultExt = "xlsx"
        Dialogo.FileName = "Export.xlsx"
        If Dialogos.PedirArchivo(Dialogo) <> DialogResult.OK Then Exit Sub

        Dim Columnas = Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
        Using Paquete As New OfficeOpenXml.ExcelPackage()
            Dim Hoja = Paquete.Workbook.Worksheets.Add("Hoja1")
            Dim Renglon As Integer = 1
            For Col = 1 To Columnas.Count
                Hoja.Cells(1, Col).Value = Columnas(Col - 1).HeaderText
            Next
            For Each Fila As DataGridViewRow In Grid.Rows
                If Fila.Visible And Not Fila.IsNewRow Then
                    Renglon = Renglon + 1
                    For Col = 1 To Columnas.Count
                        Dim Valor = Fila.Cells(Columnas(Col - 1).Index).Value
                        Hoja.Cells(Renglon, Col).Value = If(IsDBNull(Valor), Nothing, Valor)
                        If TypeOf Valor Is Date Then Hoja.Cells(Renglon, Col).Style.Numberformat.Format = "dd/mm/yyyy"
                    Next
                End If
            Next
            If Columnas.Count > 0 Then
                Hoja.Cells(1, 1, 1, Columnas.Count).Style.Font.Bold = True
                Hoja.Cells(1, 1, Renglon, Columnas.Count).AutoFitColumns()
            End If
            Paquete.SaveAs(New IO.FileInfo(Dialogo.FileName))
        End Using
        Exit Sub

FalloExporta:
        MsgBox(Err.Description, MsgBoxStyle.Critical, "Error ( Exporta_a_Excel )")
    End Sub

End Module
