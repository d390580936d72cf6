Imports System.Data.SqlClient

''' <summary>
''' Data functions of the screens. Glb_cnnServer is the shared connection.
''' </summary>
Public Module Conexiones
    Private cnnServer As SqlConnection

    ''' <summary>
    ''' The shared open connection, built from the CadenaConexion setting. Code that closed or
    ''' disposed it gets a new one on the next call.
    ''' </summary>
    Public Function Glb_cnnServer() As SqlConnection
        If cnnServer Is Nothing OrElse cnnServer.State <> ConnectionState.Open Then
            Dim Cadena As String = Environment.GetEnvironmentVariable("TORREVIO_CNN")
            If String.IsNullOrEmpty(Cadena) Then Cadena = My.Settings.CadenaConexion
            cnnServer = New SqlConnection(Cadena)
            cnnServer.Open()
        End If
        Return cnnServer
    End Function
End Module
