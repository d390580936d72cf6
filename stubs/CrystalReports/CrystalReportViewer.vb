' Plain stand-in for SAP Crystal Reports' viewer (CrystalDecisions.Windows.Forms), not a renderer:
' the rows of the ReportDocument given as ReportSource are shown in a DataGridView filling the control.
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
                Grid.DataSource = If(doc Is Nothing OrElse doc.Tablas.Count = 0, Nothing, doc.Tablas(0))
            End Set
        End Property
    End Class
End Namespace
