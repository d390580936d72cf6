' Test stand-in for Microsoft SQL Server: this program speaks the TDS protocol to SqlClient
' and forwards every query to PostgreSQL. This file builds TDS response messages (tokens and
' typed values) and splits them into packets of the negotiated size.
Imports System.Globalization
Imports System.IO
Imports System.Numerics
Imports System.Text

''' <summary>The few TDS column types the stand-in sends.</summary>
Public Enum ColKind
    Int
    Bit
    Float
    Dec
    DateTime
    NVarChar
    NVarCharMax
    VarBinaryMax
End Enum

Public Class ColType
    Public Kind As ColKind
    Public Size As Integer      ' Int: 1/2/4/8 bytes; Float: 4/8; NVarChar: max length in bytes
    Public Prec As Integer = 38
    Public Scale As Integer
    Public Sub New(kind As ColKind, Optional size As Integer = 0, Optional scale As Integer = 0, Optional prec As Integer = 38)
        Me.Kind = kind : Me.Size = size : Me.Scale = scale : Me.Prec = prec
    End Sub
    Public ReadOnly Property DecLen As Integer
        Get
            Return If(Prec <= 9, 5, If(Prec <= 19, 9, If(Prec <= 28, 13, 17)))
        End Get
    End Property
End Class

Public Class TdsWriter
    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case/accent flags, sort id 52 (code page 1252).
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly BaseDate As New DateTime(1900, 1, 1)
    Private ReadOnly _out As Stream
    Private _buf As New MemoryStream()
    Private _packetId As Byte = 1
    Public PacketSize As Integer = 4096

    Public Sub New(out As Stream)
        _out = out
    End Sub

    ' ---- primitives (little endian) ----
    Public Sub U8(v As Integer)
        _buf.WriteByte(CByte(v And &HFF))
    End Sub
    Public Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub
    Public Sub U32(v As Long)
        Bytes(BitConverter.GetBytes(CUInt(v And &HFFFFFFFFL)))
    End Sub
    Public Sub U64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub Bytes(b As Byte())
        _buf.Write(b, 0, b.Length)
    End Sub
    Public Shared Function BVar(s As String) As Byte()
        If s.Length > 255 Then s = s.Substring(0, 255)
        Dim b = Encoding.Unicode.GetBytes(s)
        Dim r(b.Length) As Byte
        r(0) = CByte(s.Length) : b.CopyTo(r, 1)
        Return r
    End Function

    Public Shared ReadOnly NoValue As Byte() = {0}
    Public Shared Function BVarBytes(b As Byte()) As Byte()
        Return New Byte() {CByte(b.Length)}.Concat(b).ToArray()
    End Function

    ' ---- tokens ----
    Public Sub EnvChange(type As Integer, newVal As Byte(), oldVal As Byte())
        U8(&HE3) : U16(1 + newVal.Length + oldVal.Length) : U8(type) : Bytes(newVal) : Bytes(oldVal)
    End Sub

    Public Sub LoginAck()
        Dim prog = BVar("Microsoft SQL Server")
        U8(&HAD) : U16(1 + 4 + prog.Length + 4)
        U8(1) : Bytes({&H74, 0, 0, 4}) : Bytes(prog) : Bytes({16, 0, 0, 0})
    End Sub

    ''' <summary>ERROR (0xAA) or INFO (0xAB) token.</summary>
    Public Sub Message(token As Integer, number As Integer, cls As Integer, text As String)
        If text.Length > 4000 Then text = text.Substring(0, 4000)
        Dim msg = Encoding.Unicode.GetBytes(text)
        Dim srv = BVar("pgtds")
        U8(token) : U16(4 + 1 + 1 + 2 + msg.Length + srv.Length + 1 + 4)
        ' The server name is always "pgtds", the procedure name is empty and the line number is 1.
        ' SQL Server instead reports its own server name, the procedure that raised the message
        ' and the line within the batch or procedure.
        U32(number) : U8(1) : U8(cls) : U16(text.Length) : Bytes(msg) : Bytes(srv) : U8(0) : U32(1)
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
    Public Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        U8(token) : U16(status) : U16(curCmd) : U64(count)
    End Sub

    Public Sub ColMetadata(cols As ColType(), names As String())
        U8(&H81) : U16(cols.Length)
        For i = 0 To cols.Length - 1
            ' Every column goes out with user type 0 and only the nullable flag set, whatever the
            ' PostgreSQL column allows. SQL Server sets the nullable, identity and other flags
            ' from each column's definition.
            U32(0) : U16(&H1) ' user type, flags = nullable
            TypeInfo(cols(i))
            Bytes(BVar(names(i)))
        Next
    End Sub

    Public Sub Row(cols As ColType(), values As Object())
        U8(&HD1)
        For i = 0 To cols.Length - 1
            Value(cols(i), values(i))
        Next
        MaybeFlush()
    End Sub

    Public Sub ReturnValue(ordinal As Integer, name As String, c As ColType, v As Object)
        U8(&HAC) : U16(ordinal) : Bytes(BVar(name)) : U8(1) : U32(0) : U16(&H1)
        TypeInfo(c) : Value(c, v)
    End Sub

    Public Sub TypeInfo(c As ColType)
        Select Case c.Kind
            Case ColKind.Int : U8(&H26) : U8(c.Size)
            Case ColKind.Bit : U8(&H68) : U8(1)
            Case ColKind.Float : U8(&H6D) : U8(c.Size)
            Case ColKind.Dec : U8(&H6A) : U8(c.DecLen) : U8(c.Prec) : U8(c.Scale)
            Case ColKind.DateTime : U8(&H6F) : U8(8)
            Case ColKind.NVarChar : U8(&HE7) : U16(c.Size) : Bytes(Collation)
            Case ColKind.NVarCharMax : U8(&HE7) : U16(&HFFFF) : Bytes(Collation)
            Case ColKind.VarBinaryMax : U8(&HA5) : U16(&HFFFF)
        End Select
    End Sub

    Public Sub Value(c As ColType, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case c.Kind
            Case ColKind.Int
                If isNull Then U8(0) : Return
                U8(c.Size)
                Dim n = Convert.ToInt64(v, CultureInfo.InvariantCulture)
                For k = 0 To c.Size - 1 : U8(CInt((n >> (8 * k)) And &HFF)) : Next
            Case ColKind.Bit
                If isNull Then U8(0) Else U8(1) : U8(If(Convert.ToBoolean(v), 1, 0))
            Case ColKind.Float
                If isNull Then U8(0) : Return
                U8(c.Size)
                If c.Size = 4 Then Bytes(BitConverter.GetBytes(Convert.ToSingle(v))) Else Bytes(BitConverter.GetBytes(Convert.ToDouble(v)))
            Case ColKind.Dec
                If isNull Then U8(0) : Return
                Dim d = Math.Round(Convert.ToDecimal(v, CultureInfo.InvariantCulture), Math.Min(c.Scale, 28), MidpointRounding.AwayFromZero)
                Dim digits = d.ToString("F" & c.Scale.ToString(), CultureInfo.InvariantCulture).Replace(".", "").Replace("-", "")
                Dim mag = BigInteger.Parse(digits, CultureInfo.InvariantCulture).ToByteArray()
                U8(c.DecLen) : U8(If(d < 0, 0, 1))
                For k = 0 To c.DecLen - 2 : U8(If(k < mag.Length, mag(k), 0)) : Next
            Case ColKind.DateTime
                If isNull Then U8(0) : Return
                Dim d As DateTime
                If TypeOf v Is DateOnly Then
                    d = CType(v, DateOnly).ToDateTime(TimeOnly.MinValue)
                ElseIf TypeOf v Is DateTimeOffset Then
                    d = CType(v, DateTimeOffset).DateTime
                Else
                    d = Convert.ToDateTime(v)
                End If
                Dim days = (d.Date - BaseDate).Days
                Dim t300 = CLng(Math.Round((d - d.Date).Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If t300 >= 300L * 86400 Then days += 1 : t300 = 0
                U8(8) : U32(days) : U32(t300)
            Case ColKind.NVarChar
                If isNull Then U16(&HFFFF) : Return
                Dim b = Encoding.Unicode.GetBytes(AsText(v))
                U16(b.Length) : Bytes(b)
            Case ColKind.NVarCharMax, ColKind.VarBinaryMax
                If isNull Then U64(-1) : Return
                Dim b = If(c.Kind = ColKind.VarBinaryMax, CType(v, Byte()), Encoding.Unicode.GetBytes(AsText(v)))
                U64(b.Length)
                If b.Length > 0 Then U32(b.Length) : Bytes(b)
                U32(0)
        End Select
    End Sub

    Public Shared Function AsText(v As Object) As String
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.FFFFFFF", CultureInfo.InvariantCulture).TrimEnd("."c)
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ' ---- packets ----
    ''' <summary>Sends full packets while the buffer holds more than one packet's worth.</summary>
    Public Sub MaybeFlush()
        If _buf.Length >= PacketSize - 8 Then SendPackets(False)
    End Sub

    ''' <summary>Sends the rest of the message; its last packet carries End Of Message.</summary>
    Public Sub EndMessage()
        SendPackets(True)
    End Sub

    Private Sub SendPackets(final As Boolean)
        Dim data = _buf.GetBuffer()
        Dim total = CInt(_buf.Length), pos = 0, room = PacketSize - 8
        While total - pos > room OrElse (final AndAlso (pos < total OrElse total = 0))
            Dim n = Math.Min(room, total - pos)
            Dim eom = final AndAlso pos + n = total
            Dim pkt(n + 7) As Byte
            pkt(0) = 4 : pkt(1) = CByte(If(eom, 1, 0)) : pkt(2) = CByte((n + 8) >> 8) : pkt(3) = CByte((n + 8) And &HFF)
            pkt(6) = _packetId : _packetId = CByte((_packetId + 1) And &HFF)
            Array.Copy(data, pos, pkt, 8, n)
            _out.Write(pkt, 0, pkt.Length)
            pos += n
            If eom Then Exit While
        End While
        Dim rest As New MemoryStream()
        rest.Write(data, pos, total - pos)
        _buf = rest
        If final Then _out.Flush()
    End Sub
End Class
