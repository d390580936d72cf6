' Plain stand-in for SAP Crystal Reports' PDF export, not a renderer: writes lines of text as a
' minimal valid PDF (Helvetica 8 pt, Letter pages of 50 lines, long lines wrapped); a picture
' (Byte()) among them is drawn as an image, at most 100 pt high.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text

Namespace CrystalDecisions.CrystalReports.Engine
    Friend Module PdfSencillo
        Private Const LineasPorPagina As Integer = 50
        Private Const Ancho As Integer = 125

        ''' <summary>A picture as JPEG, with its size in pixels and on the page (points).</summary>
        Private Class Foto
            Public Jpeg As Byte()
            Public Pixeles As Size
            Public Puntos As SizeF
            Public Numero As Integer
        End Class

        Function Genera(lineas As List(Of Object)) As Byte()
            ' Wrap long lines and turn pictures into JPEG (the same bytes give one image); then cut
            ' into pages of 50 lines' height (10 pt a line).
            Dim cortas As New List(Of Object)
            Dim fotos As New Dictionary(Of String, Foto)
            For Each l In lineas
                If TypeOf l Is Byte() Then
                    Dim clave = Convert.ToBase64String(DirectCast(l, Byte()))
                    If Not fotos.ContainsKey(clave) Then fotos(clave) = AFoto(DirectCast(l, Byte()), fotos.Count)
                    If fotos(clave) IsNot Nothing Then cortas.Add(fotos(clave))
                    Continue For
                End If
                Dim s = If(CStr(l), "")
                Do
                    cortas.Add(s.Substring(0, Math.Min(Ancho, s.Length)))
                    s = s.Substring(Math.Min(Ancho, s.Length))
                Loop While s.Length > 0
            Next
            Dim imagenes = fotos.Values.Where(Function(f) f IsNot Nothing).ToList()
            Dim paginas As New List(Of List(Of Object)) From {New List(Of Object)}
            Dim libre As Single = LineasPorPagina * 10
            For Each c In cortas
                Dim alto = If(TypeOf c Is Foto, DirectCast(c, Foto).Puntos.Height, 10)
                If alto > libre AndAlso paginas.Last().Count > 0 Then
                    paginas.Add(New List(Of Object))
                    libre = LineasPorPagina * 10
                End If
                paginas.Last().Add(c)
                libre -= alto
            Next

            Dim ms As New MemoryStream
            Dim offsets As New List(Of Long)
            Dim escribe = Sub(texto As String)
                              Dim b = Latin1(texto)
                              ms.Write(b, 0, b.Length)
                          End Sub
            Dim objeto = Sub(cuerpo As String)
                             offsets.Add(ms.Position)
                             escribe((offsets.Count) & " 0 obj" & vbLf & cuerpo & vbLf & "endobj" & vbLf)
                         End Sub

            escribe("%PDF-1.4" & vbLf & "%" & ChrW(226) & ChrW(227) & ChrW(207) & ChrW(211) & vbLf)
            Dim primera = 4 + imagenes.Count
            Dim kids = String.Join(" ", Enumerable.Range(0, paginas.Count).Select(Function(p) (primera + 2 * p) & " 0 R"))
            objeto("<< /Type /Catalog /Pages 2 0 R >>")
            objeto("<< /Type /Pages /Kids [" & kids & "] /Count " & paginas.Count & " >>")
            objeto("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
            For Each f In imagenes
                offsets.Add(ms.Position)
                escribe((offsets.Count) & " 0 obj" & vbLf & "<< /Type /XObject /Subtype /Image /Width " & f.Pixeles.Width & " /Height " & f.Pixeles.Height &
                        " /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /DCTDecode /Length " & f.Jpeg.Length & " >>" & vbLf & "stream" & vbLf)
                ms.Write(f.Jpeg, 0, f.Jpeg.Length)
                escribe(vbLf & "endstream" & vbLf & "endobj" & vbLf)
            Next
            Dim recursos = "/Font << /F1 3 0 R >> /XObject << " & String.Join(" ", imagenes.Select(Function(f) "/Im" & f.Numero & " " & (4 + imagenes.IndexOf(f)) & " 0 R")) & " >>"
            For p = 0 To paginas.Count - 1
                Dim contenido As New StringBuilder
                Dim y As Single = 756
                For Each c In paginas(p)
                    If TypeOf c Is Foto Then
                        Dim f = DirectCast(c, Foto)
                        y -= f.Puntos.Height
                        contenido.Append(String.Format(Globalization.CultureInfo.InvariantCulture, "q {0:0.##} 0 0 {1:0.##} 36 {2:0.##} cm /Im{3} Do Q", f.Puntos.Width, f.Puntos.Height, y, f.Numero) & vbLf)
                    Else
                        contenido.Append("BT /F1 8 Tf 36 " & y.ToString(Globalization.CultureInfo.InvariantCulture) & " Td (" & Escapa(CStr(c)) & ") Tj ET" & vbLf)
                        y -= 10
                    End If
                Next
                objeto("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << " & recursos & " >> /Contents " & (primera + 1 + 2 * p) & " 0 R >>")
                objeto("<< /Length " & Latin1(contenido.ToString()).Length & " >>" & vbLf & "stream" & vbLf & contenido.ToString() & "endstream")
            Next

            Dim xref = ms.Position
            escribe("xref" & vbLf & "0 " & (offsets.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                escribe(o.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            escribe("trailer" & vbLf & "<< /Size " & (offsets.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            Return ms.ToArray()
        End Function

        ' The picture on white as JPEG, 0.75 pt a pixel, at most 100 pt high and 540 wide; Nothing
        ' when the bytes are not a picture.
        Private Function AFoto(datos As Byte(), numero As Integer) As Foto
            Try
                Using entrada As New MemoryStream(datos), img = Image.FromStream(entrada), bmp As New Bitmap(img.Width, img.Height, PixelFormat.Format24bppRgb), salida As New MemoryStream
                    Using g = Graphics.FromImage(bmp)
                        g.Clear(Color.White)
                        g.DrawImage(img, 0, 0, img.Width, img.Height)
                    End Using
                    bmp.Save(salida, ImageFormat.Jpeg)
                    Dim escala = Math.Min(0.75F, Math.Min(100.0F / img.Height, 540.0F / img.Width))
                    Return New Foto With {.Jpeg = salida.ToArray(), .Pixeles = img.Size, .Puntos = New SizeF(img.Width * escala, img.Height * escala), .Numero = numero}
                End Using
            Catch ex As ArgumentException
                Return Nothing
            End Try
        End Function

        Private Function Escapa(s As String) As String
            Dim sb As New StringBuilder
            For Each c In s
                If c = "\"c OrElse c = "("c OrElse c = ")"c Then sb.Append("\"c)
                sb.Append(If(Char.IsControl(c), " "c, c))
            Next
            Return sb.ToString()
        End Function

        ' Characters above 255 have no place in WinAnsi: they print as "?".
        Private Function Latin1(s As String) As Byte()
            Return s.Select(Function(c) CByte(If(AscW(c) < 256, AscW(c), 63))).ToArray()
        End Function
    End Module
End Namespace
