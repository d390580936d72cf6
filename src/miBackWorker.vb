''' <summary>
''' The small "processing" window the screens show during a long task: IniciarModal opens it on
''' top of the active window, CancelarModal closes it.
''' </summary>
Public Class miBackWorker
    Private Ventana As Form

    Public Sub IniciarModal(ByVal Tipo As Integer)
        CancelarModal()
        Ventana = New Form With {.Text = "Procesando", .FormBorderStyle = FormBorderStyle.FixedToolWindow, .ControlBox = False,
                                 .StartPosition = FormStartPosition.CenterScreen, .Size = New Size(260, 90), .TopMost = True, .ShowInTaskbar = False}
        Ventana.Controls.Add(New Label With {.Text = "Procesando, espere por favor...", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
        Ventana.Show()
        Ventana.Refresh()
    End Sub

    Public Sub CancelarModal()
        If Ventana IsNot Nothing Then Ventana.Close()
        Ventana = Nothing
    End Sub
End Class
