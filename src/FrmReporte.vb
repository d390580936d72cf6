''' <summary>
''' The report window: Visor shows the ReportDocument given as its ReportSource.
''' </summary>
Public Class FrmReporte
    Inherits Form

    Public Visor As New CrystalDecisions.Windows.Forms.CrystalReportViewer With {.Name = "Visor", .Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Reporte"
        Size = New Size(900, 600)
        Controls.Add(Visor)
    End Sub
End Class
