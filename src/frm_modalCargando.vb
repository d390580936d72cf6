''' <summary>
''' The "loading" notice frmComisiones shows from its BackgroundWorker while a job runs.
''' </summary>
Public Class frm_modalCargando
    Inherits Form

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(220, 60)
        ShowInTaskbar = False
        TopMost = True
        Controls.Add(New Label With {.Text = "Cargando...", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub
End Class
