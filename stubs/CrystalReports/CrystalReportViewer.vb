' Plain stand-in for SAP Crystal Reports' viewer (CrystalDecisions.Windows.Forms), not a renderer:
' the rows of the ReportDocument given as ReportSource are shown in a DataGridView filling the control.
Imports System.Data
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine

Namespace CrystalDecisions.Windows.Forms
    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .Name = "Grid"}
        Private _reportSource As Object

        Public Sub New()
            Controls.Add(Grid)
        End Sub

        Public Property ReportSource As Object
            Get
                Return _reportSource
            End Get
            Set(value As Object)
                _reportSource = value
                Dim doc = TryCast(value, ReportDocument)
                Dim tabla = If(doc Is Nothing OrElse doc.Tablas.Count = 0, Nothing, doc.Tablas(0))
                ' A Byte() column holds a picture (a QR, a logo): shown as one, as Mono makes no column for it.
                Dim imagenes = If(tabla Is Nothing, New DataColumn() {}, tabla.Columns.Cast(Of DataColumn)().Where(Function(c) c.DataType Is GetType(Byte())).ToArray())
                Grid.RowTemplate.Height = If(imagenes.Length > 0, 100, 22)
                Grid.DataSource = tabla
                For Each c In imagenes
                    If Not Grid.Columns.Contains(c.ColumnName) Then
                        Grid.Columns.Add(New DataGridViewImageColumn With {.Name = c.ColumnName, .HeaderText = c.ColumnName,
                            .DataPropertyName = c.ColumnName, .ImageLayout = DataGridViewImageCellLayout.Zoom})
                    End If
                Next
            End Set
        End Property
    End Class
End Namespace
