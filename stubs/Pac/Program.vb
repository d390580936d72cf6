' Stand-in for the PAC (authorised CFDI stamping provider), for tests only.
' Serves POST /timbrar and POST /cancelar on 127.0.0.1 (port: first argument, env PAC_PORT or 8089).
Imports System.IO
Imports System.Net
Imports System.Text

Module Program
    Sub Main(args As String())
        Dim puerto = If(args.Length > 0, args(0), If(Environment.GetEnvironmentVariable("PAC_PORT"), "8089"))
        Dim carpeta = If(Environment.GetEnvironmentVariable("PAC_DATA"), "/tmp/pac")
        Dim pac As New Timbrador(carpeta)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & puerto & "/")
        listener.Start()
        Console.WriteLine("PAC de prueba en http://127.0.0.1:" & puerto & "/ (datos en " & carpeta & ")")
        Do
            Dim ctx = listener.GetContext()
            Dim r As Respuesta
            Try
                Dim cuerpo As Byte()
                Using ms As New MemoryStream()
                    ctx.Request.InputStream.CopyTo(ms)
                    cuerpo = ms.ToArray()
                End Using
                Dim ruta = ctx.Request.Url.AbsolutePath.TrimEnd("/"c).ToLowerInvariant()
                If ctx.Request.HttpMethod <> "POST" Then
                    r = New Respuesta(405, "Solo POST")
                ElseIf ruta = "/timbrar" Then
                    r = pac.Timbrar(cuerpo)
                ElseIf ruta = "/cancelar" Then
                    ' Fields from the query string, then from a form body.
                    Dim campos = Web.HttpUtility.ParseQueryString(ctx.Request.Url.Query)
                    campos.Add(Web.HttpUtility.ParseQueryString(Encoding.UTF8.GetString(cuerpo)))
                    r = pac.Cancelar(campos("rfcEmisor"), campos("uuid"), campos("motivo"), campos("folioSustitucion"))
                Else
                    r = New Respuesta(404, "Ruta desconocida")
                End If
            Catch ex As Exception
                r = New Respuesta(500, ex.Message)
            End Try
            Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " -> " & r.Estado)
            Dim bytes = Encoding.UTF8.GetBytes(r.Texto)
            ctx.Response.StatusCode = r.Estado
            ctx.Response.ContentType = If(r.EsXml, "application/xml; charset=utf-8", "text/plain; charset=utf-8")
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Loop
    End Sub
End Module

Public Class Respuesta
    Public ReadOnly Estado As Integer
    Public ReadOnly Texto As String
    Public ReadOnly EsXml As Boolean

    Public Sub New(estado As Integer, texto As String, Optional esXml As Boolean = False)
        Me.Estado = estado
        Me.Texto = texto
        Me.EsXml = esXml
    End Sub
End Class
