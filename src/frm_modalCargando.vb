''' <summary>
''' The "loading" notice frmComisiones shows from its BackgroundWorker (ShowDialog on the worker's
''' thread) until the handler reports 100 (Close on the screen's thread). A short job can report
''' before the worker got to show it: that Close waits and closes the notice as soon as it shows,
''' so the worker always ends.
''' </summary>
Public Class frm_modalCargando
    Inherits Form

    Private CierresPendientes As Integer
    Private Abierto As Boolean

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(220, 60)
        ShowInTaskbar = False
        TopMost = True
        Controls.Add(New Label With {.Text = "Cargando...", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub

    Public Shadows Sub Close()
        SyncLock Me
            If Not Abierto Then
                CierresPendientes += 1
                Exit Sub
            End If
        End SyncLock
        MyBase.Close()
    End Sub

    Private Sub frm_modalCargando_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        Dim Cerrar As Boolean
        SyncLock Me
            Abierto = Visible
            If Abierto And CierresPendientes > 0 Then
                CierresPendientes -= 1
                Cerrar = True
            End If
        End SyncLock
        If Cerrar Then MyBase.Close()
    End Sub
End Class
