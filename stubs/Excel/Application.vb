' Stands in for Microsoft Office Excel's interop assembly (Microsoft.Office.Interop.Excel):
' a test stand-in backed by EPPlus. Application, Workbooks, Workbook and Sheets, with only the
' members the screens call. Nothing is ever shown: Visible and ScreenUpdating are only kept.
Imports System.IO
Imports OfficeOpenXml

Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks
        Public Property Visible As Boolean
        Public Property ScreenUpdating As Boolean = True

        ' The active sheet of the workbook opened or added last.
        Public ReadOnly Property Cells As Range
            Get
                Return CType(Workbooks.Activo.ActiveSheet, Worksheet).Cells
            End Get
        End Property

        ''' <summary>
        ''' Every workbook is closed without saving. Real Excel asks about unsaved changes unless
        ''' its alerts are turned off.
        ''' </summary>
        Public Sub Quit()
            For Each Libro In Workbooks.Libros.ToArray()
                Libro.Close(False)
            Next
        End Sub
    End Class

    Public Class Workbooks
        Friend ReadOnly Libros As New List(Of Workbook)

        Friend Sub New()
        End Sub

        Friend ReadOnly Property Activo As Workbook
            Get
                Return Libros(Libros.Count - 1)
            End Get
        End Property

        ' A new workbook has one sheet, "Hoja1", as in a Spanish Excel.
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim Paquete As New ExcelPackage()
            Paquete.Workbook.Worksheets.Add("Hoja1")
            Return Agrega(New Workbook(Me, Paquete))
        End Function

        ' Files are read as .xlsx whatever their extension.
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing,
                             Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing,
                             Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing,
                             Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing,
                             Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook
            If Not File.Exists(Filename) Then Throw New FileNotFoundException("No se encontró " & Filename, Filename)
            Return Agrega(New Workbook(Me, New ExcelPackage(New FileInfo(Filename))))
        End Function

        Private Function Agrega(Libro As Workbook) As Workbook
            Libros.Add(Libro)
            Return Libro
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly Coleccion As Workbooks
        Friend ReadOnly Paquete As ExcelPackage
        Friend Activa As ExcelWorksheet

        Friend Sub New(Libros As Workbooks, Pck As ExcelPackage)
            Coleccion = Libros
            Paquete = Pck
            ' The first sheet always starts active. Excel instead reopens a file on the sheet that
            ' was active when it was saved.
            Activa = Pck.Workbook.Worksheets.FirstOrDefault()
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return New Worksheet(Me, Activa)
            End Get
        End Property

        ' Writes .xlsx content to the path; a path without extension gets ".xlsx", as Excel does.
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing,
                          Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing,
                          Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ConflictResolution As Object = Nothing,
                          Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing,
                          Optional Local As Object = Nothing)
            ' FileFormat, Password and the other arguments are ignored, so the content is always
            ' .xlsx. Excel writes whatever format FileFormat asks for.
            Dim Ruta As String = CStr(Filename)
            If Path.GetExtension(Ruta) = "" Then Ruta &= ".xlsx"
            Paquete.SaveAs(New FileInfo(Ruta))
        End Sub

        ''' <summary>
        ''' SaveChanges is ignored and nothing is saved. In Excel, Close(True) saves the workbook
        ''' first.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            Paquete.Dispose()
            Coleccion.Libros.Remove(Me)
        End Sub
    End Class

    ' Worksheets and Sheets of a workbook, by name or by 1-based position.
    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly Libro As Workbook

        Friend Sub New(Owner As Workbook)
            Libro = Owner
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                Dim Hojas = Libro.Paquete.Workbook.Worksheets.ToList()
                Dim Hoja As ExcelWorksheet
                If TypeOf Index Is String Then
                    Hoja = Hojas.FirstOrDefault(Function(h) String.Equals(h.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Else
                    Hoja = Hojas.ElementAtOrDefault(CInt(Index) - 1)
                End If
                If Hoja Is Nothing Then Throw New System.Runtime.InteropServices.COMException("Subíndice fuera del intervalo", &H8002000B)
                Return New Worksheet(Libro, Hoja)
            End Get
        End Property

        ' Without Before/After the new sheet goes before the active one and becomes active.
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing,
                            Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Worksheet
            Dim Hojas = Libro.Paquete.Workbook.Worksheets
            Dim n As Integer = Hojas.Count + 1
            Do While Hojas.Any(Function(h) h.Name = "Hoja" & n)
                n += 1
            Loop
            Dim Nueva = Hojas.Add("Hoja" & n)
            If Libro.Activa IsNot Nothing Then Hojas.MoveBefore(Nueva.Name, Libro.Activa.Name)
            Libro.Activa = Nueva
            Return New Worksheet(Libro, Nueva)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Libro.Paquete.Workbook.Worksheets.Select(Function(h) New Worksheet(Libro, h)).ToList().GetEnumerator()
        End Function
    End Class

End Namespace
