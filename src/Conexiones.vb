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

    ''' <summary>
    ''' The QR code of a text (the CFDI verification chain) as an image.
    ''' </summary>
    Public Function GeneraQR(ByVal Texto As String) As Image
        Using Generador As New QRCoder.QRCodeGenerator
            Using Codigo As New QRCoder.PngByteQRCode(Generador.CreateQrCode(Texto, QRCoder.QRCodeGenerator.ECCLevel.Q))
                Return Image.FromStream(New IO.MemoryStream(Codigo.GetGraphic(4)))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' An image's bytes as PNG, for the reports' image columns and PDFs.
    ''' </summary>
    Public Function ImageToByteArray(ByVal Imagen As Image) As Byte()
        Using ms As New IO.MemoryStream
            Imagen.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray
        End Using
    End Function
End Module
