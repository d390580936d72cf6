' Stands in for Microsoft Office Excel's interop assembly (Microsoft.Office.Interop.Excel):
' a test stand-in backed by EPPlus. Worksheet, Range, Font and PageSetup, with only the members
' the screens call. Range.Value gives what Excel gives: Date for a date-formatted cell, Double
' for a number, String for text, Nothing for an empty cell.
Imports System.Text.RegularExpressions
Imports OfficeOpenXml

Namespace Microsoft.Office.Interop.Excel

    Public Class Worksheet
        Friend ReadOnly Libro As Workbook
        Friend ReadOnly Hoja As ExcelWorksheet

        Friend Sub New(Owner As Workbook, Sheet As ExcelWorksheet)
            Libro = Owner
            Hoja = Sheet
        End Sub

        Public Property Name As String
            Get
                Return Hoja.Name
            End Get
            Set(value As String)
                Hoja.Name = value
            End Set
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Hoja, 1, 1, ExcelPackage.MaxRows, ExcelPackage.MaxColumns)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                ' Columns, like Rows, gives the whole-sheet range. So Columns(n) is row n in this
                ' stub, unlike Excel, where it is column n.
                Return Cells
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return Cells
            End Get
        End Property

        ' Range("A1", "O1"): from the first cell to the second.
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                ' Cell1 and Cell2 must be address strings here. Excel also accepts Range objects,
                ' which CStr cannot turn into addresses.
                Dim Desde As New ExcelAddress(CStr(Cell1))
                Dim Hasta As ExcelAddress = If(Cell2 Is Nothing, Desde, New ExcelAddress(CStr(Cell2)))
                Return New Range(Hoja, Desde.Start.Row, Desde.Start.Column, Hasta.End.Row, Hasta.End.Column)
            End Get
        End Property

        Public ReadOnly Property PageSetup As New PageSetup(Me)

        Public Sub [Select]()
            Libro.Activa = Hoja
        End Sub
    End Class

    Public Class Range
        Private ReadOnly Hoja As ExcelWorksheet
        Private ReadOnly Fila1, Col1, Fila2, Col2 As Integer

        Friend Sub New(Sheet As ExcelWorksheet, F1 As Integer, C1 As Integer, F2 As Integer, C2 As Integer)
            Hoja = Sheet
            Fila1 = F1 : Col1 = C1 : Fila2 = F2 : Col2 = C2
        End Sub

        Private ReadOnly Property Celdas As ExcelRange
            Get
                Return Hoja.Cells(Fila1, Col1, Fila2, Col2)
            End Get
        End Property

        ' Cells(r, c) is the cell r, c counted from this range's first cell; Rows.Item(r) without
        ' a column is the whole row r. Assigning to it sets the cell's value.
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Dim Fila As Integer = Fila1 + CInt(RowIndex) - 1
                ' With one index, this stub gives a whole row, so Cells(n) is row n. Excel counts
                ' a single index cell by cell across the rows. Excel also accepts a column letter
                ' as ColumnIndex, which CInt rejects here.
                If ColumnIndex Is Nothing OrElse TypeOf ColumnIndex Is System.Reflection.Missing Then
                    Return New Range(Hoja, Fila, 1, Fila, ExcelPackage.MaxColumns)
                End If
                Dim Col As Integer = Col1 + CInt(ColumnIndex) - 1
                Return New Range(Hoja, Fila, Col, Fila, Col)
            End Get
            Set(value As Object)
                CType(Item(RowIndex, ColumnIndex), Range).Value = value
            End Set
        End Property

        Public Property Value As Object
            Get
                ' Only the first cell is read, even for a multi-cell range. Excel gives a
                ' two-dimensional array for such a range.
                Dim Celda = Hoja.Cells(Fila1, Col1)
                Dim v As Object = Celda.Value
                If v Is Nothing OrElse TypeOf v Is String OrElse TypeOf v Is Boolean OrElse TypeOf v Is Date Then Return v
                If Not IsNumeric(v) Then Return v.ToString()
                If EsFecha(Celda.Style.Numberformat) Then Return Date.FromOADate(CDbl(v))
                Return CDbl(v)
            End Get
            Set(value As Object)
                Celdas.Value = If(IsDBNull(value), Nothing, value)
            End Set
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Font As New Font(Me)

        Friend ReadOnly Property Estilo As OfficeOpenXml.Style.ExcelStyle
            Get
                Return Celdas.Style
            End Get
        End Property

        ' Fits the widths of the columns this range covers to the cells that hold something.
        Public Function AutoFit() As Object
            Dim Usado = Hoja.Dimension
            If Usado IsNot Nothing Then
                Hoja.Cells(Math.Max(Fila1, Usado.Start.Row), Math.Max(Col1, Usado.Start.Column),
                           Math.Min(Fila2, Usado.End.Row), Math.Min(Col2, Usado.End.Column)).AutoFitColumns()
            End If
            Return True
        End Function

        ' Built-in date/time formats (14-22, 45-47) or a custom one with day, month or year parts.
        Private Shared Function EsFecha(Formato As OfficeOpenXml.Style.ExcelNumberFormat) As Boolean
            Dim Id As Integer = Formato.NumFmtID
            If (Id >= 14 AndAlso Id <= 22) OrElse (Id >= 45 AndAlso Id <= 47) Then Return True
            Dim f As String = Regex.Replace(If(Formato.Format, ""), "\[[^\]]*\]|""[^""]*""|\\.", "").ToLowerInvariant()
            If f = "general" Then Return False
            Return f.Contains("y") OrElse f.Contains("d") OrElse (f.Contains("m") AndAlso Not f.Contains("h") AndAlso Not f.Contains("s"))
        End Function
    End Class

    Public Class Font
        Private ReadOnly Rango As Range

        Friend Sub New(Owner As Range)
            Rango = Owner
        End Sub

        Public Property Bold As Object
            Get
                Return Rango.Estilo.Font.Bold
            End Get
            Set(value As Object)
                Rango.Estilo.Font.Bold = CBool(value)
            End Set
        End Property
    End Class

    Public Class PageSetup
        Private ReadOnly Hoja As Worksheet

        Friend Sub New(Owner As Worksheet)
            Hoja = Owner
        End Sub

        Public Property Orientation As XlPageOrientation
            Get
                Return If(Hoja.Hoja.PrinterSettings.Orientation = eOrientation.Landscape, XlPageOrientation.xlLandscape, XlPageOrientation.xlPortrait)
            End Get
            Set(value As XlPageOrientation)
                Hoja.Hoja.PrinterSettings.Orientation = If(value = XlPageOrientation.xlLandscape, eOrientation.Landscape, eOrientation.Portrait)
            End Set
        End Property

        ' Excel's paper size codes are the ones EPPlus uses.
        Public Property PaperSize As XlPaperSize
            Get
                Return CType(Hoja.Hoja.PrinterSettings.PaperSize, XlPaperSize)
            End Get
            Set(value As XlPaperSize)
                Hoja.Hoja.PrinterSettings.PaperSize = CType(value, ePaperSize)
            End Set
        End Property
    End Class

End Namespace
