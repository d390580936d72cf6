''' <summary>
''' MsgBox, InputBox and MessageBox.Show of the screens pass through here. In the program they show
''' the usual dialog. A test sets Mensajes to a list: then each message is recorded there and the
''' answer comes from Respuestas (OK, or Yes for a question, when none is queued).
''' </summary>
Public Module Dialogos
    Public Mensajes As List(Of String)
    Public Respuestas As New Queue(Of Object)
    Public RespuestasArchivo As New Queue(Of String)

    Public Function MsgBox(ByVal Prompt As Object, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As Object = Nothing) As MsgBoxResult
        If Mensajes Is Nothing Then Return Interaction.MsgBox(Prompt, Buttons, Title)
        Mensajes.Add(CStr(Prompt))
        If Respuestas.Count > 0 Then Return CType(Respuestas.Dequeue, MsgBoxResult)
        If (Buttons And 7) = MsgBoxStyle.YesNo OrElse (Buttons And 7) = MsgBoxStyle.YesNoCancel Then Return MsgBoxResult.Yes
        Return MsgBoxResult.Ok
    End Function

    Public Function InputBox(ByVal Prompt As String, Optional ByVal Title As String = "", Optional ByVal DefaultResponse As String = "") As String
        If Mensajes Is Nothing Then Return Interaction.InputBox(Prompt, Title, DefaultResponse)
        Mensajes.Add(Prompt)
        If Respuestas.Count > 0 Then Return CStr(Respuestas.Dequeue)
        Return DefaultResponse
    End Function

    ''' <summary>
    ''' Shows a file dialog; in a test the next name in RespuestasArchivo answers it.
    ''' </summary>
    Public Function PedirArchivo(ByVal Dialogo As FileDialog) As DialogResult
        If Mensajes Is Nothing OrElse RespuestasArchivo.Count = 0 Then Return Dialogo.ShowDialog()
        Dialogo.FileName = RespuestasArchivo.Dequeue
        Return DialogResult.OK
    End Function
End Module

Public Class MessageBox
    Public Shared Function Show(ByVal Text As String, Optional ByVal Caption As String = "", Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.None, Optional ByVal DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        If Mensajes Is Nothing Then Return System.Windows.Forms.MessageBox.Show(Text, Caption, Buttons, Icon, DefaultButton)
        Mensajes.Add(Text)
        If Respuestas.Count > 0 Then Return CType(Respuestas.Dequeue, DialogResult)
        Return DialogResult.OK
    End Function
End Class
