' Plain stand-in for SAP Crystal Reports' PDF export, not a renderer: writes lines of text as a
' minimal valid PDF (Helvetica 8 pt, Letter pages of 50 lines, long lines wrapped).
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Namespace CrystalDecisions.CrystalReports.Engine
    Friend Module PdfSencillo
        Private Const LineasPorPagina As Integer = 50
        Private Const Ancho As Integer = 125

        Function Genera(lineas As List(Of String)) As Byte()
            ' Wrap long lines, then cut into pages.
            Dim cortas As New List(Of String)
            For Each l In lineas
                Dim s = If(l, "")
                Do
                    cortas.Add(s.Substring(0, Math.Min(Ancho, s.Length)))
                    s = s.Substring(Math.Min(Ancho, s.Length))
                Loop While s.Length > 0
            Next
            Dim paginas As New List(Of List(Of String))
            For i = 0 To cortas.Count - 1 Step LineasPorPagina
                paginas.Add(cortas.GetRange(i, Math.Min(LineasPorPagina, cortas.Count - i)))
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
            Dim kids = String.Join(" ", Enumerable.Range(0, paginas.Count).Select(Function(p) (4 + 2 * p) & " 0 R"))
            objeto("<< /Type /Catalog /Pages 2 0 R >>")
            objeto("<< /Type /Pages /Kids [" & kids & "] /Count " & paginas.Count & " >>")
            objeto("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
            For p = 0 To paginas.Count - 1
                Dim contenido As New StringBuilder("BT /F1 8 Tf 10 TL 36 756 Td" & vbLf)
                For Each l In paginas(p)
                    contenido.Append("(" & Escapa(l) & ") Tj T*" & vbLf)
                Next
                contenido.Append("ET")
                objeto("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (5 + 2 * p) & " 0 R >>")
                objeto("<< /Length " & Latin1(contenido.ToString()).Length & " >>" & vbLf & "stream" & vbLf & contenido.ToString() & vbLf & "endstream")
            Next

            Dim xref = ms.Position
            escribe("xref" & vbLf & "0 " & (offsets.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                escribe(o.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            escribe("trailer" & vbLf & "<< /Size " & (offsets.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            Return ms.ToArray()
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
