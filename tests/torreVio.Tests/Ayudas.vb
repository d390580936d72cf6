Imports System.Data.SqlClient
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the session, data set up through SqlClient, and answers to the dialogs
''' the screens open (MsgBox and InputBox through Dialogos; forms and file dialogs when shown).
''' </summary>
Public Module Ayudas
    ''' <summary>Answers still waiting for a dialog; a new test drops those an earlier one left.</summary>
    Private ReadOnly Pendientes As New List(Of Timer)

    Public Sub Preparar()
        For Each Reloj As Timer In Pendientes
            Reloj.Dispose()
        Next
        Pendientes.Clear()
        Dialogos.Mensajes = New List(Of String)
        Dialogos.Respuestas.Clear()
        Dialogos.RespuestasArchivo.Clear()
        NetVariables.CargarSesion()
    End Sub

    Private Function Comando(ByVal Sql As String, ByVal Valores() As Object) As SqlCommand
        Dim Cmd As New SqlCommand(Sql, Conexiones.Glb_cnnServer)
        For i As Integer = 0 To Valores.Length - 1
            Cmd.Parameters.AddWithValue("@p" & i, If(Valores(i), DBNull.Value))
        Next
        Return Cmd
    End Function

    ''' <summary>Runs SQL with values as @p0, @p1…; returns the rows it touched.</summary>
    Public Function Ejecutar(ByVal Sql As String, ParamArray Valores() As Object) As Integer
        Return Comando(Sql, Valores).ExecuteNonQuery()
    End Function

    Public Function Consultar(ByVal Sql As String, ParamArray Valores() As Object) As DataTable
        Dim dt As New DataTable
        Using da As New SqlDataAdapter(Comando(Sql, Valores))
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Public Function Escalar(ByVal Sql As String, ParamArray Valores() As Object) As Object
        Return Comando(Sql, Valores).ExecuteScalar()
    End Function

    ''' <summary>Calls a member of a screen by name, private ones too.</summary>
    Public Function Llamar(ByVal Objeto As Object, ByVal Nombre As String, ParamArray Argumentos() As Object) As Object
        Dim m As MethodInfo = Objeto.GetType().GetMethod(Nombre, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
        If m Is Nothing Then Throw New MissingMethodException(Objeto.GetType().Name, Nombre)
        Return m.Invoke(Objeto, Argumentos)
    End Function

    ''' <summary>
    ''' Answers the next form of type T that the screen shows as a dialog: once it is visible,
    ''' Accion fills it and closes it (usually by clicking its button).
    ''' </summary>
    Public Sub AlAbrir(Of T As Form)(ByVal Accion As Action(Of T), Optional ByVal Tipo As String = Nothing)
        Dim Reloj As New Timer With {.Interval = 50}
        Pendientes.Add(Reloj)
        AddHandler Reloj.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                       If TypeOf f Is T AndAlso f.Visible AndAlso (Tipo Is Nothing OrElse f.GetType.Name = Tipo) Then
                                           Pendientes.Remove(Reloj)
                                           Reloj.Dispose()
                                           Accion(DirectCast(f, T))
                                           Exit For
                                       End If
                                   Next
                               End Sub
        Reloj.Start()
    End Sub

    ''' <summary>
    ''' Answers the next open or save file dialog with Ruta, as a user types it and clicks the button
    ''' once the dialog has settled (Mono fills its name box and folder view after it shows).
    ''' </summary>
    Public Sub AlPedirArchivo(ByVal Ruta As String)
        AlAbrir(Of Form)(Sub(d)
                             Esperar(400)
                             Dim Controles = d.Controls.Cast(Of Control)()
                             Controles.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Ruta
                             Controles.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                         End Sub, "DialogForm")
    End Sub

    ''' <summary>Answers the next open or save file dialog with Cancel once it has settled.</summary>
    Public Sub AlCancelarArchivo()
        AlAbrir(Of Form)(Sub(d)
                             Esperar(400)
                             d.Controls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
                         End Sub, "DialogForm")
    End Sub

    ''' <summary>Lets pending window messages run (Load, Shown, timers).</summary>
    Public Sub Esperar(Optional ByVal Milisegundos As Integer = 100)
        Dim Fin As Date = Now.AddMilliseconds(Milisegundos)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Now < Fin
    End Sub
End Module
