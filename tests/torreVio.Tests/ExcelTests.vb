''' <summary>
''' A rebate sheet read through the Excel stand-in with the calls frmAbcRebates makes
''' (CargarExcel, ImportaExcel, CargarRebate), and Conexiones.Exporta_a_Excel writing a grid.
''' </summary>
Public Class ExcelTests
    ''' <summary>
    ''' Each call gives a new .xlsx path in the temp folder, so tests never share or reuse a file.
    ''' </summary>
    Private Shared Function Archivo() As String
        Return Path.Combine(Path.GetTempPath(), "torreVio_" & Guid.NewGuid().ToString("N") & ".xlsx")
    End Function

    <Fact>
    Public Sub LeeLaHojaDeRebateComoFrmAbcRebates()
        Dim Ruta = Archivo()
        ' The sheet is built with EPPlus. Row 1 holds the "Nombre Rebate" label; row 2 holds the
        ' name, contract, start and end dates and type; rows 3 and 4 each hold one article with
        ' its quantity in column 4.
        Using Paquete As New OfficeOpenXml.ExcelPackage()
            Dim H = Paquete.Workbook.Worksheets.Add("Rebate")
            H.Cells(1, 1).Value = "Nombre Rebate"
            H.Cells(2, 1).Value = "Aceites 2024" : H.Cells(2, 2).Value = "C-7" : H.Cells(2, 5).Value = "Volumen"
            H.Cells(2, 3).Value = New Date(2024, 1, 15) : H.Cells(2, 4).Value = New Date(2024, 12, 31)
            H.Cells("C2:D2").Style.Numberformat.Format = "dd/mm/yyyy"
            H.Cells(3, 1).Value = "P-1" : H.Cells(3, 2).Value = "A-1" : H.Cells(3, 3).Value = "Aceite" : H.Cells(3, 4).Value = 10 : H.Cells(3, 5).Value = 12 : H.Cells(3, 6).Value = 1.5
            H.Cells(4, 1).Value = "P-2" : H.Cells(4, 2).Value = "A-2" : H.Cells(4, 3).Value = "Grasa" : H.Cells(4, 4).Value = 20 : H.Cells(4, 5).Value = 24 : H.Cells(4, 6).Value = 2.5
            Paquete.SaveAs(New FileInfo(Ruta))
        End Using

        ' From here on the reading follows frmAbcRebates through the Excel Interop object model,
        ' opening the file without updating links and not read-only.
        Dim XlApp As New Microsoft.Office.Interop.Excel.Application
        Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook = XlApp.Workbooks.Open(Trim(Ruta), False, False)
        XlApp.ScreenUpdating = False
        Dim Hojas As New List(Of String)
        For Each xlsheet As Object In xlWorkBook.Sheets
            Hojas.Add(xlsheet.name)
        Next
        Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet = xlWorkBook.Worksheets(Hojas(0))
        xlWorkSheet.Select()

        Dim index = 1, i = 0
        Dim FechaInicio, FechaFin As DateTime
        Dim Articulos As New List(Of String)
        Dim Cantidades As New List(Of Double)
        ' The loop ends after five blank cells in a row in column 1. Any filled row resets the
        ' count, so here rows 5 to 9 end the sheet.
        Do While i < 5
            If String.IsNullOrEmpty(Trim(xlWorkSheet.Cells(index, 1).Value)) Then
                i = i + 1
            Else
                i = 0
                ' The label row moves index on to the next row, whose columns 3 and 4 give the
                ' dates. They pass through their text and are turned back into dates on
                ' assignment.
                If Trim(xlWorkSheet.Cells(index, 1).Value.ToString()) = "Nombre Rebate" Then
                    index = index + 1
                    Assert.IsType(Of Date)(xlWorkSheet.Cells(index, 3).Value)
                    Assert.Equal("C-7", Trim(xlWorkSheet.Cells(index, 2).Value.ToString()))
                    FechaInicio = Trim(xlWorkSheet.Cells(index, 3).Value.ToString())
                    FechaFin = Trim(xlWorkSheet.Cells(index, 4).Value.ToString())
                End If
                ' Only rows with a number in column 4 count as articles. Row 2's column 4 is a
                ' date, which IsNumeric rejects, so only rows 3 and 4 are added.
                If IsNumeric(xlWorkSheet.Cells(index, 4).Value) Then
                    Articulos.Add(Trim(xlWorkSheet.Cells(index, 2).Value.ToString()))
                    Cantidades.Add(Trim(xlWorkSheet.Cells(index, 4).Value.ToString()))
                End If
            End If
            index = index + 1
        Loop
        ' Closing without saving and quitting releases the workbook before the assertions run.
        xlWorkBook.Close(False)
        XlApp.Quit()

        Assert.Equal({"Rebate"}, Hojas)
        Assert.Equal(New Date(2024, 1, 15), FechaInicio)
        Assert.Equal(New Date(2024, 12, 31), FechaFin)
        Assert.Equal({"A-1", "A-2"}, Articulos)
        Assert.Equal({10.0, 20.0}, Cantidades)
    End Sub

    <Fact>
    Public Sub ExportaLasColumnasVisiblesDelGrid()
        Dim Grid As New DataGridView
        Grid.Columns.Add("Clave", "Clave")
        Grid.Columns.Add("Interno", "Interno")
        Grid.Columns.Add("Importe", "Importe")
        ' The hidden Interno column has to be left out, so Importe moves to column 2.
        Grid.Columns("Interno").Visible = False
        Grid.Rows.Add("C-1", "x", 10.5D)
        Grid.Rows.Add("C-2", "y", 20D)
        Dim Ruta = Archivo()
        ' The test sets up a new message list and a single queued path. The export takes that path
        ' from the save dialog, and any message it showed would leave the list non-empty.
        Dialogos.Mensajes = New List(Of String)
        Dialogos.RespuestasArchivo.Clear()
        Dialogos.RespuestasArchivo.Enqueue(Ruta)

        Conexiones.Exporta_a_Excel(Grid)

        Assert.Empty(Dialogos.Mensajes)
        Using Paquete As New OfficeOpenXml.ExcelPackage(New FileInfo(Ruta))
            Dim H = Paquete.Workbook.Worksheets(1)
            Assert.Equal("Clave", H.Cells(1, 1).Text)
            Assert.Equal("Importe", H.Cells(1, 2).Text)
            Assert.True(H.Cells(1, 1).Style.Font.Bold)
            Assert.Equal("C-2", H.Cells(3, 1).Text)
            Assert.Equal(10.5, CDbl(H.Cells(2, 2).Value))
            ' A header plus two rows over two visible columns gives A1:B3.
            Assert.Equal("A1:B3", H.Dimension.Address)
        End Using
    End Sub
End Class
