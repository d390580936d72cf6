' Stands in for Microsoft Office Excel's interop assembly (Microsoft.Office.Interop.Excel):
' a test stand-in backed by EPPlus. The Xl enums the screens name or import, with Excel's values.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlPageOrientation
        xlPortrait = 1
        xlLandscape = 2
    End Enum

    Public Enum XlPaperSize
        xlPaperLegal = 5
    End Enum

    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum

    ' Imported by frmAbcRebates.vb; none of their members is used.
    Public Enum XlHorizontalAlignment
        xlHAlignCenter = -4108
    End Enum

    Public Enum XlVAlign
        xlVAlignCenter = -4108
    End Enum

    Public Enum XlFileFormat
        xlOpenXMLWorkbook = 51
    End Enum

    Public Enum XlBordersIndex
        xlEdgeBottom = 9
    End Enum

End Namespace
