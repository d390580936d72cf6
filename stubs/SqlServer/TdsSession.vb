' Test stand-in for Microsoft SQL Server: this program speaks the TDS protocol to SqlClient
' and forwards every query to PostgreSQL (one Npgsql connection per TDS connection).
' This file serves one client connection: PRELOGIN, LOGIN7, SQL batches, RPC
' (sp_executesql and stored procedures), transaction manager requests and attention.
'
' Stored procedure convention: an RPC call of procedure schema.Name with input parameters
' @A, @B and output parameters @X, @Y runs
'     SELECT * FROM schema.name(a => $1, b => $2)
' so the PostgreSQL FUNCTION must have input parameters named like the T-SQL ones (without @,
' any case) and return its outputs as OUT parameters (or a one-row TABLE) named like the
' T-SQL output parameters without @. When every returned column matches an output parameter,
' the first row fills them (RETURNVALUE tokens); otherwise the rows are sent as a result set.
' RETURNSTATUS is always 0. Output parameters are never passed in as arguments.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Npgsql
Imports NpgsqlTypes

''' <summary>A parameter received in an RPC request.</summary>
Public Class RpcParam
    Public Name As String
    Public Ordinal As Integer
    Public IsOutput As Boolean
    Public TdsType As Integer
    Public MaxLen As Integer
    Public Prec As Integer
    Public Scale As Integer
    Public Value As Object = DBNull.Value
    Public Cat As Char  ' S string, I integer, D decimal, F float, B bit, T date/time, X binary, G guid
End Class

''' <summary>A fully read PostgreSQL result.</summary>
Public Class PgResult
    Public Names As String()     ' Nothing when the statement returned no columns
    Public Types As Type()
    Public PgTypes As String()
    Public Rows As New List(Of Object())
    Public Affected As Integer = -1
End Class

Public Class TdsSession
    Public Shared LogSql As Boolean
    Private Shared _lastTx As Long
    Private Shared ReadOnly Retryable As String() = {"42883", "42804", "42P18", "42P08", "42725"}
    Private ReadOnly _client As TcpClient
    Private ReadOnly _net As NetworkStream
    Private ReadOnly _w As TdsWriter
    Private ReadOnly _pgCnn As String
    Private _pg As NpgsqlConnection
    Private _txId As Long   ' 0 = no open transaction

    Public Sub New(client As TcpClient, pgCnn As String)
        _client = client : _net = client.GetStream() : _w = New TdsWriter(_net) : _pgCnn = pgCnn
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type = 0, status = 0
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                If LogSql Then Console.WriteLine("TDS message type " & type & " status " & status & " bytes " & msg.Length)
                ' A reset-connection request only rolls back an open transaction here. SQL Server
                ' also resets the rest of the session state, such as temporary tables and SET
                ' options.
                If (status And &H8) <> 0 AndAlso _txId <> 0 Then Exec("ROLLBACK") : _txId = 0 ' reset connection
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : If Not Login(msg) Then Exit Do
                    Case 1 : Batch(msg)
                    Case 3 : Rpc(msg)
                    Case 14 : TransactionRequest(msg)
                    ' Messages are read only after the previous request has been fully answered.
                    ' An attention therefore cancels nothing and just gets a DONE with the
                    ' attention bit, whereas SQL Server stops the running request.
                    Case 6 : _w.Done(&HFD, &H20, 0, 0) : _w.EndMessage()
                    Case Else : _w.Message(&HAA, 50000, 16, "TDS message type " & type & " is not supported") : _w.Done(&HFD, 2, 0, 0) : _w.EndMessage()
                End Select
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            If _pg IsNot Nothing Then _pg.Dispose()
            _client.Close()
        End Try
    End Sub

    ' ================= packets =================
    ''' <summary>Reads packets up to End Of Message; returns the joined payload, Nothing at end of stream.</summary>
    Private Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream(), hdr(7) As Byte, first = True
        Do
            If Not ReadExact(hdr) Then Return Nothing
            Dim len = hdr(2) * 256 + hdr(3)
            If first Then type = hdr(0) : status = hdr(1) : first = False
            Dim body(len - 9) As Byte
            If Not ReadExact(body) Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (hdr(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadExact(b As Byte()) As Boolean
        Dim got = 0
        While got < b.Length
            Dim n = _net.Read(b, got, b.Length - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' ================= login =================
    Private Sub PreLogin()
        Dim opts = New(Integer, Byte())() {(0, New Byte() {16, 0, 7, &HD0, 0, 0}), (1, New Byte() {2}), (2, New Byte() {0}),
                                           (3, New Byte() {0, 0, 0, 0}), (4, New Byte() {0})}
        Dim off = opts.Length * 5 + 1
        For Each o In opts
            _w.U8(o.Item1) : _w.U8(off >> 8) : _w.U8(off) : _w.U8(0) : _w.U8(o.Item2.Length) : off += o.Item2.Length
        Next
        _w.U8(&HFF)
        For Each o In opts : _w.Bytes(o.Item2) : Next
        _w.EndMessage()
    End Sub

    Private Function Login(m As Byte()) As Boolean
        Dim str = Function(at As Integer) Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, at), BitConverter.ToUInt16(m, at + 2) * 2)
        Dim pkt = BitConverter.ToInt32(m, 8)
        If pkt < 512 OrElse pkt > 32767 Then pkt = 4096
        ' The login's user name and password are never checked, and the requested database is only
        ' echoed back in the ENVCHANGE. The PostgreSQL connection string alone decides where
        ' queries go, whereas SQL Server authenticates the login and switches to the requested
        ' database.
        Dim db = str(68)
        Try
            _pg = New NpgsqlConnection(_pgCnn)
            _pg.Open()
        Catch ex As Exception
            _w.Message(&HAA, 18456, 14, "Login failed: " & ex.Message) : _w.Done(&HFD, 2, 0, 0) : _w.EndMessage()
            Return False
        End Try
        _w.EnvChange(1, TdsWriter.BVar(If(db = "", _pg.Database, db)), TdsWriter.BVar("master"))
        _w.EnvChange(7, TdsWriter.BVarBytes(TdsWriter.Collation), TdsWriter.NoValue)
        _w.LoginAck()
        _w.EnvChange(4, TdsWriter.BVar(pkt.ToString()), TdsWriter.BVar("4096"))
        _w.Done(&HFD, 0, 0, 0)
        _w.EndMessage()
        _w.PacketSize = pkt
        Return True
    End Function

    ' ================= requests =================
    Private Sub Batch(m As Byte())
        Dim b As New Buf(m) : b.SkipHeaders()
        Dim ok = RunBatch(b.UStr(b.Left \ 2), Nothing, False)
        _w.Done(&HFD, If(ok, 0, 2), 0, 0) : _w.EndMessage()
    End Sub

    Private Sub Rpc(m As Byte())
        Dim b As New Buf(m) : b.SkipHeaders()
        Dim nameLen = b.U16(), name As String, procId = 0
        If nameLen = &HFFFF Then procId = b.U16() : name = "" Else name = b.UStr(nameLen)
        b.U16() ' option flags
        Dim ps As New List(Of RpcParam)
        Try
            While b.Left > 0 AndAlso b.Peek() <> &H80 AndAlso b.Peek() <> &HFF
                ps.Add(ReadParam(b, ps.Count))
            End While
        Catch ex As Exception
            Fail(ex) : _w.Done(&HFE, 2, 0, 0) : _w.EndMessage()
            Return
        End Try
        Dim bare = name.Replace("[", "").Replace("]", "").ToLowerInvariant()
        Dim ok As Boolean
        If procId = 10 OrElse bare = "sp_executesql" OrElse bare.EndsWith(".sp_executesql") Then
            Dim vars As New Dictionary(Of String, Object)
            For Each p In ps.Skip(2)
                If p.Name <> "" Then vars(p.Name.ToLowerInvariant()) = p
            Next
            ok = ps.Count > 0 AndAlso RunBatch(TdsWriter.AsText(ps(0).Value), vars, True)
            If ok Then ReturnOutputs(ps, Nothing)
        ElseIf procId <> 0 Then
            ' Only procedure id 10 (sp_executesql) is handled. Other numbered system procedures,
            ' such as sp_prepexec, end in this error, though SQL Server accepts them.
            ok = Fail(New NotSupportedException("RPC procedure id " & procId & " is not supported"))
        Else
            ok = RunProc(bare, ps)
        End If
        _w.Done(&HFE, If(ok, 0, 2), 0, 0) : _w.EndMessage()
    End Sub

    Private Sub TransactionRequest(m As Byte())
        Dim b As New Buf(m) : b.SkipHeaders()
        Dim kind = b.U16(), ok = True
        Try
            Select Case kind
                ' The isolation level and name carried by the begin request are not read. The
                ' transaction runs at whatever level the PostgreSQL connection currently uses,
                ' while SQL Server applies the requested level.
                Case 5 : BeginTx()
                Case 7, 8
                    b.UStr(b.U8()) ' transaction name
                    Dim flags = If(b.Left > 0, b.U8(), 0)
                    ok = EndTx(kind = 7)
                    If ok AndAlso (flags And 1) <> 0 Then BeginTx()
                ' Other requests, including save-transaction, get an error here, though SQL Server
                ' supports them.
                Case Else : ok = Fail(New NotSupportedException("Transaction manager request " & kind & " is not supported"))
            End Select
        Catch ex As Exception
            ok = Fail(ex)
        End Try
        _w.Done(&HFD, If(ok, 0, 2), 0, 0) : _w.EndMessage()
    End Sub

    Private Sub BeginTx()
        ' A second begin while a transaction is open does not nest. PostgreSQL stays in the same
        ' transaction and only _txId changes, so the next commit or rollback ends all the work.
        ' SQL Server would only decrement @@TRANCOUNT on an inner commit.
        Exec("BEGIN")
        _txId = Interlocked.Increment(_lastTx)
        _w.EnvChange(8, TdsWriter.BVarBytes(BitConverter.GetBytes(_txId)), TdsWriter.NoValue)
    End Sub

    Private Function EndTx(commit As Boolean) As Boolean
        If _txId = 0 Then
            Return Fail(New InvalidOperationException(If(commit, "The COMMIT", "The ROLLBACK") & " TRANSACTION request has no corresponding BEGIN TRANSACTION."))
        End If
        Dim old = TdsWriter.BVarBytes(BitConverter.GetBytes(_txId))
        _txId = 0
        Try
            Exec(If(commit, "COMMIT", "ROLLBACK"))
        Catch ex As Exception
            _w.EnvChange(10, TdsWriter.NoValue, old)
            Return Fail(ex)
        End Try
        _w.EnvChange(If(commit, 9, 10), TdsWriter.NoValue, old)
        Return True
    End Function

    ' ================= execution =================
    ''' <summary>Runs the statements of a T-SQL batch; writes their results. False after an error.</summary>
    Private Function RunBatch(text As String, vars As Dictionary(Of String, Object), inProc As Boolean) As Boolean
        Dim doneTok = If(inProc, &HFF, &HFD)
        For Each toks In TsqlRewriter.Split(TsqlRewriter.Tokenize(text))
            Dim st = TsqlRewriter.Rewrite(toks, vars)
            If LogSql AndAlso st.Kind = StmtKind.Normal Then Console.WriteLine("SQL: " & st.Sql)
            Try
                Select Case st.Kind
                    Case StmtKind.Skip : Continue For
                    Case StmtKind.BeginTran : BeginTx() : _w.Done(doneTok, 1, 0, 0) : Continue For
                    Case StmtKind.CommitTran, StmtKind.RollbackTran
                        If Not EndTx(st.Kind = StmtKind.CommitTran) Then Return False
                        _w.Done(doneTok, 1, 0, 0) : Continue For
                End Select
                Dim res = Execute(st.Sql, st.Params)
                If res.Names IsNot Nothing Then
                    WriteResult(res, st.Names)
                    _w.Done(doneTok, &H11, &HC1, res.Rows.Count)
                Else
                    Dim cmd = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, st.Verb)
                    _w.Done(doneTok, If(res.Affected >= 0, &H11, 1), If(cmd < 0, 0, &HC3 + cmd), Math.Max(res.Affected, 0))
                End If
            Catch ex As Exception
                ' The first failing statement ends the whole batch, and the statements after it
                ' are not run. SQL Server goes on after many statement-level errors unless
                ' XACT_ABORT is on.
                Return Fail(ex)
            End Try
        Next
        Return True
    End Function

    ''' <summary>Calls a PostgreSQL function for an RPC stored procedure call (see the file header).</summary>
    Private Function RunProc(name As String, ps As List(Of RpcParam)) As Boolean
        Dim ins = ps.Where(Function(p) Not p.IsOutput).ToList()
        Dim outs = ps.Where(Function(p) p.IsOutput).ToList()
        Dim args = ins.Select(Function(p, k) """" & p.Name.TrimStart("@"c).ToLowerInvariant() & """ => $" & (k + 1).ToString())
        Dim sql = "SELECT * FROM " & name & "(" & String.Join(", ", args) & ")"
        If LogSql Then Console.WriteLine("PROC: " & sql)
        Dim res As PgResult
        Try
            res = Execute(sql, ins.Cast(Of Object).ToList())
        Catch ex As Exception
            Return Fail(ex)
        End Try
        Dim outMode = outs.Count > 0 AndAlso res.Names IsNot Nothing AndAlso
            res.Names.All(Function(n) outs.Any(Function(o) String.Equals(o.Name.TrimStart("@"c), n, StringComparison.OrdinalIgnoreCase)))
        If res.Names IsNot Nothing AndAlso Not outMode AndAlso Not (res.Names.Length = 1 AndAlso res.PgTypes(0) = "void") Then
            WriteResult(res, New Dictionary(Of String, String))
            _w.Done(&HFF, &H11, &HC1, res.Rows.Count)
        End If
        ReturnOutputs(ps, If(outMode, res, Nothing))
        Return True
    End Function

    ''' <summary>RETURNSTATUS 0, then a RETURNVALUE for each output parameter.</summary>
    Private Sub ReturnOutputs(ps As List(Of RpcParam), res As PgResult)
        _w.U8(&H79) : _w.U32(0)
        For Each p In ps.Where(Function(x) x.IsOutput)
            Dim v = p.Value
            If res IsNot Nothing Then
                Dim col = Array.FindIndex(res.Names, Function(n) String.Equals(n, p.Name.TrimStart("@"c), StringComparison.OrdinalIgnoreCase))
                v = If(res.Rows.Count > 0, res.Rows(0)(col), DBNull.Value)
            End If
            _w.ReturnValue(p.Ordinal, p.Name, ParamColType(p, v), v)
        Next
    End Sub

    ''' <summary>Runs one statement; inside a transaction a savepoint keeps the transaction usable after
    ''' an error. Type errors are retried with the parameters sent as untyped, then as text.</summary>
    Private Function Execute(sql As String, ps As List(Of Object)) As PgResult
        Dim mode = 0
        Do
            If _txId <> 0 Then Exec("SAVEPOINT tds_sp")
            Try
                Dim r = Query(sql, ps, mode)
                If _txId <> 0 Then Exec("RELEASE SAVEPOINT tds_sp")
                Return r
            Catch ex As Exception
                If _txId <> 0 Then Exec("ROLLBACK TO SAVEPOINT tds_sp; RELEASE SAVEPOINT tds_sp")
                Dim pe = TryCast(ex, PostgresException)
                If LogSql AndAlso pe IsNot Nothing Then Console.WriteLine("  " & pe.SqlState & " in mode " & mode)
                If pe Is Nothing OrElse ps.Count = 0 OrElse mode = 2 OrElse Not Retryable.Contains(pe.SqlState) Then Throw
                mode += 1
            End Try
        Loop
    End Function

    Private Function Query(sql As String, ps As List(Of Object), mode As Integer) As PgResult
        Using cmd As New NpgsqlCommand(sql, _pg)
            For Each p As RpcParam In ps
                cmd.Parameters.Add(ToNpgsql(p, mode))
            Next
            Using rd = cmd.ExecuteReader()
                Dim res As New PgResult()
                If rd.FieldCount > 0 Then
                    Dim n = rd.FieldCount
                    res.Names = New String(n - 1) {} : res.Types = New Type(n - 1) {} : res.PgTypes = New String(n - 1) {}
                    For i = 0 To n - 1
                        res.Names(i) = rd.GetName(i) : res.PgTypes(i) = rd.GetDataTypeName(i)
                        res.Types(i) = If(res.PgTypes(i) = "void", GetType(String), rd.GetFieldType(i))
                    Next
                    While rd.Read()
                        Dim vals(n - 1) As Object
                        For i = 0 To n - 1
                            vals(i) = If(res.PgTypes(i) = "void" OrElse rd.IsDBNull(i), DBNull.Value, rd.GetValue(i))
                        Next
                        res.Rows.Add(vals)
                    End While
                End If
                rd.Close()
                res.Affected = rd.RecordsAffected
                Return res
            End Using
        End Using
    End Function

    ''' <summary>Mode 0: strings untyped (PostgreSQL infers them), others typed; mode 1: all untyped; mode 2: strings as text.</summary>
    Private Shared Function ToNpgsql(p As RpcParam, mode As Integer) As NpgsqlParameter
        Dim v = p.Value, np As New NpgsqlParameter()
        If p.Cat = "X"c Then np.NpgsqlDbType = NpgsqlDbType.Bytea : np.Value = v : Return np
        If mode = 1 OrElse ((p.Cat = "S"c OrElse p.Cat = "G"c) AndAlso mode = 0) Then
            np.NpgsqlDbType = NpgsqlDbType.Unknown
            np.Value = If(TypeOf v Is DBNull, v, TdsWriter.AsText(v))
            Return np
        End If
        Select Case p.Cat
            Case "S"c, "G"c : np.NpgsqlDbType = NpgsqlDbType.Text : If Not TypeOf v Is DBNull Then v = TdsWriter.AsText(v)
            Case "I"c : np.NpgsqlDbType = If(p.MaxLen = 8, NpgsqlDbType.Bigint, NpgsqlDbType.Integer) : If Not TypeOf v Is DBNull Then v = If(p.MaxLen = 8, CObj(CLng(v)), CObj(CInt(v)))
            Case "D"c : np.NpgsqlDbType = NpgsqlDbType.Numeric
            Case "F"c : np.NpgsqlDbType = NpgsqlDbType.Double : If Not TypeOf v Is DBNull Then v = CDbl(v)
            Case "B"c : np.NpgsqlDbType = NpgsqlDbType.Boolean
            Case "T"c : np.NpgsqlDbType = NpgsqlDbType.Timestamp : If Not TypeOf v Is DBNull Then v = DateTime.SpecifyKind(CDate(v), DateTimeKind.Unspecified)
        End Select
        np.Value = v
        Return np
    End Function

    Private Sub Exec(sql As String)
        Using cmd As New NpgsqlCommand(sql, _pg)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Sends an ERROR token (50000, severity 16) with the PostgreSQL message; returns False.</summary>
    Private Function Fail(ex As Exception) As Boolean
        Dim pe = TryCast(ex, PostgresException)
        Dim msg = If(pe IsNot Nothing, pe.MessageText, ex.Message)
        If LogSql Then Console.WriteLine("ERROR: " & msg)
        ' Every error carries number 50000 and severity 16. Client code that tests
        ' SqlException.Number for SQL Server numbers, such as duplicate-key errors, will not
        ' match.
        _w.Message(&HAA, 50000, 16, msg)
        Return False
    End Function

    ' ================= result sets =================
    Private Sub WriteResult(res As PgResult, names As Dictionary(Of String, String))
        Dim n = res.Names.Length, cols(n - 1) As ColType, shown(n - 1) As String
        For i = 0 To n - 1
            cols(i) = ColumnType(res, i)
            Dim spelled As String = Nothing
            shown(i) = If(res.Names(i) = "?column?", "", If(names.TryGetValue(res.Names(i), spelled), spelled, res.Names(i)))
        Next
        _w.ColMetadata(cols, shown)
        For Each r In res.Rows : _w.Row(cols, r) : Next
    End Sub

    Private Shared Function ColumnType(res As PgResult, i As Integer) As ColType
        Dim t = res.Types(i), pgType = res.PgTypes(i)
        Dim m = Regex.Match(pgType, "\((\d+)(?:,(\d+))?\)")
        If t Is GetType(Boolean) Then Return New ColType(ColKind.Bit)
        ' A PostgreSQL smallint column is sent as a 4-byte int, so the client reads Int32 where a
        ' SQL Server smallint column would give Int16.
        If t Is GetType(Short) OrElse t Is GetType(Integer) OrElse t Is GetType(Byte) Then Return New ColType(ColKind.Int, 4)
        If t Is GetType(Long) Then Return New ColType(ColKind.Int, 8)
        If t Is GetType(Double) Then Return New ColType(ColKind.Float, 8)
        If t Is GetType(Single) Then Return New ColType(ColKind.Float, 4)
        If t Is GetType(DateTime) OrElse t Is GetType(DateTimeOffset) OrElse t Is GetType(DateOnly) Then Return New ColType(ColKind.DateTime)
        If t Is GetType(Byte()) Then Return New ColType(ColKind.VarBinaryMax)
        If t Is GetType(Decimal) Then
            Dim scale = 0
            If m.Groups(2).Success Then
                scale = CInt(m.Groups(2).Value)
            Else
                For Each r In res.Rows
                    If TypeOf r(i) Is Decimal Then scale = Math.Max(scale, (Decimal.GetBits(CDec(r(i)))(3) >> 16) And &HFF)
                Next
            End If
            Return New ColType(ColKind.Dec, 0, Math.Min(scale, 28))
        End If
        If m.Success AndAlso Not m.Groups(2).Success AndAlso CInt(m.Groups(1).Value) <= 4000 Then
            Return New ColType(ColKind.NVarChar, CInt(m.Groups(1).Value) * 2)
        End If
        Return New ColType(ColKind.NVarCharMax)
    End Function

    ''' <summary>The TDS type of an output parameter, following the type the client declared.</summary>
    Private Shared Function ParamColType(p As RpcParam, v As Object) As ColType
        Select Case p.Cat
            Case "I"c : Return New ColType(ColKind.Int, If(p.MaxLen = 0, 4, p.MaxLen))
            Case "B"c : Return New ColType(ColKind.Bit)
            Case "F"c : Return New ColType(ColKind.Float, 8)
            Case "D"c : Return New ColType(ColKind.Dec, 0, p.Scale, Math.Max(p.Prec, 1))
            Case "T"c : Return New ColType(ColKind.DateTime)
            Case "X"c : Return New ColType(ColKind.VarBinaryMax)
        End Select
        Dim bytes = If(p.TdsType = &HE7 OrElse p.TdsType = &HEF, p.MaxLen, p.MaxLen * 2)
        Dim needed = If(TypeOf v Is DBNull OrElse v Is Nothing, 0, TdsWriter.AsText(v).Length * 2)
        If p.MaxLen = &HFFFF OrElse bytes > 8000 OrElse bytes <= 0 OrElse needed > bytes Then Return New ColType(ColKind.NVarCharMax)
        Return New ColType(ColKind.NVarChar, bytes)
    End Function

    ' ================= RPC parameter decoding =================
    Private Shared Function ReadParam(b As Buf, ordinal As Integer) As RpcParam
        Dim p As New RpcParam With {.Ordinal = ordinal}
        p.Name = b.UStr(b.U8())
        p.IsOutput = (b.U8() And 1) <> 0
        Dim t = b.U8() : p.TdsType = t
        Dim fixedLen = Array.IndexOf({&H30, &H32, &H34, &H38, &H3A, &H3B, &H3C, &H3D, &H3E, &H7A, &H7F}, t)
        Dim data As Byte() = Nothing
        Dim plp = False, charType = False
        If fixedLen >= 0 Then
            p.MaxLen = {1, 1, 2, 4, 4, 4, 8, 8, 8, 4, 8}(fixedLen)
            data = b.Bytes(p.MaxLen)
        ElseIf Array.IndexOf({&H24, &H26, &H68, &H6D, &H6E, &H6F}, t) >= 0 Then
            p.MaxLen = b.U8() : data = b.Bytes(b.U8())
        ElseIf t = &H6A OrElse t = &H6C Then
            p.MaxLen = b.U8() : p.Prec = b.U8() : p.Scale = b.U8() : data = b.Bytes(b.U8())
        ElseIf t = &H28 Then
            data = b.Bytes(b.U8())
        ElseIf t = &H29 OrElse t = &H2A OrElse t = &H2B Then
            p.Scale = b.U8() : data = b.Bytes(b.U8())
        ElseIf Array.IndexOf({&HA5, &HA7, &HAD, &HAF, &HE7, &HEF}, t) >= 0 Then
            p.MaxLen = b.U16()
            ' The five collation bytes are skipped, and Decode always reads single-byte text as
            ' code page 1252. SQL Server uses the code page of the collation that was sent.
            If t = &HA7 OrElse t = &HAF OrElse t = &HE7 OrElse t = &HEF Then b.Bytes(5) : charType = True
            If p.MaxLen = &HFFFF Then
                plp = True
            Else
                Dim n = b.U16() : data = If(n = &HFFFF, Nothing, b.Bytes(n))
            End If
        ElseIf t = &H22 OrElse t = &H23 OrElse t = &H63 Then
            p.MaxLen = b.I32()
            If t <> &H22 Then b.Bytes(5) : charType = True
            Dim n = b.I32() : data = If(n = -1, Nothing, b.Bytes(n))
        ElseIf t = &HF1 Then
            If b.U8() = 1 Then b.UStr(b.U8()) : b.UStr(b.U8()) : b.UStr(b.U16())
            plp = True : charType = True
        Else
            ' sql_variant, user-defined and table-valued parameters end here with an error, though
            ' SQL Server accepts them.
            Throw New NotSupportedException("Parameter type 0x" & t.ToString("X2") & " is not supported")
        End If
        If plp Then
            Dim total = b.I64()
            If total <> -1 Then
                Dim ms As New MemoryStream()
                Do
                    Dim n = b.I32() : If n = 0 Then Exit Do
                    ms.Write(b.Bytes(n), 0, n)
                Loop
                data = ms.ToArray()
            End If
        End If
        Decode(p, t, data, charType)
        Return p
    End Function

    Private Shared Sub Decode(p As RpcParam, t As Integer, d As Byte(), charType As Boolean)
        Dim isNull = d Is Nothing OrElse (d.Length = 0 AndAlso Not charType AndAlso Not Array.IndexOf({&HA5, &HAD, &H22}, t) >= 0)
        Select Case t
            Case &H26, &H30, &H34, &H38, &H7F
                p.Cat = "I"c
                If p.MaxLen = 0 Then p.MaxLen = If(d Is Nothing, 4, d.Length)
                If Not isNull Then p.Value = If(d.Length = 1, CLng(d(0)), If(d.Length = 2, BitConverter.ToInt16(d, 0), If(d.Length = 4, BitConverter.ToInt32(d, 0), BitConverter.ToInt64(d, 0))))
            Case &H68, &H32
                p.Cat = "B"c : If Not isNull Then p.Value = d(0) <> 0
            Case &H6D, &H3B, &H3E
                p.Cat = "F"c : If Not isNull Then p.Value = If(d.Length = 4, CDbl(BitConverter.ToSingle(d, 0)), BitConverter.ToDouble(d, 0))
            Case &H6E, &H3C, &H7A
                p.Cat = "D"c : p.Prec = 19 : p.Scale = 4
                If Not isNull Then p.Value = If(d.Length = 4, BitConverter.ToInt32(d, 0), (CLng(BitConverter.ToInt32(d, 0)) << 32) Or BitConverter.ToUInt32(d, 4)) / 10000D
            Case &H6A, &H6C
                p.Cat = "D"c
                If Not isNull Then
                    Dim digits = New Numerics.BigInteger(d.Skip(1).Concat({CByte(0)}).ToArray()).ToString().PadLeft(p.Scale + 1, "0"c)
                    If p.Scale > 0 Then digits = digits.Insert(digits.Length - p.Scale, ".")
                    p.Value = Decimal.Parse(If(d(0) = 0, "-", "") & digits, CultureInfo.InvariantCulture)
                End If
            Case &H6F, &H3D, &H3A
                p.Cat = "T"c
                If Not isNull Then
                    If d.Length = 4 Then
                        p.Value = New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(d, 0)).AddMinutes(BitConverter.ToUInt16(d, 2))
                    Else
                        p.Value = New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d, 0)).AddTicks(CLng(BitConverter.ToUInt32(d, 4)) * 100000 \ 3)
                    End If
                End If
            Case &H28, &H29, &H2A, &H2B
                p.Cat = If(t = &H29, "S"c, "T"c)
                If Not isNull Then
                    Dim timeLen = If(t = &H28, 0, If(p.Scale <= 2, 3, If(p.Scale <= 4, 4, 5)))
                    Dim ticks As Long = 0
                    For k = timeLen - 1 To 0 Step -1 : ticks = ticks * 256 + d(k) : Next
                    For k = p.Scale To 6 : ticks *= 10 : Next
                    If t = &H29 Then p.Value = TimeSpan.FromTicks(ticks).ToString() : Return
                    Dim days = d(timeLen) Or (CInt(d(timeLen + 1)) << 8) Or (CInt(d(timeLen + 2)) << 16)
                    Dim dt = New DateTime(1, 1, 1).AddDays(days).AddTicks(ticks)
                    If t = &H2B Then dt = dt.AddMinutes(BitConverter.ToInt16(d, timeLen + 3))
                    p.Value = dt
                End If
            Case &H24
                p.Cat = "G"c : If Not isNull Then p.Value = New Guid(d)
            Case &HA5, &HAD, &H22
                p.Cat = "X"c : If Not isNull Then p.Value = d
            Case Else
                p.Cat = "S"c
                If Not isNull Then
                    Dim s = If(t = &HA7 OrElse t = &HAF OrElse t = &H23, Encoding.GetEncoding(1252).GetString(d), Encoding.Unicode.GetString(d))
                    p.Value = s.TrimStart(ChrW(&HFEFF))
                End If
        End Select
    End Sub

    ''' <summary>Little-endian reader over a request payload.</summary>
    Private Class Buf
        Private ReadOnly D As Byte()
        Private P As Integer
        Public Sub New(data As Byte())
            D = data
        End Sub
        Public ReadOnly Property Left As Integer
            Get
                Return D.Length - P
            End Get
        End Property
        Public Function Peek() As Integer
            Return D(P)
        End Function
        Public Function U8() As Integer
            P += 1 : Return D(P - 1)
        End Function
        Public Function U16() As Integer
            P += 2 : Return BitConverter.ToUInt16(D, P - 2)
        End Function
        Public Function I32() As Integer
            P += 4 : Return BitConverter.ToInt32(D, P - 4)
        End Function
        Public Function I64() As Long
            P += 8 : Return BitConverter.ToInt64(D, P - 8)
        End Function
        Public Function Bytes(n As Integer) As Byte()
            Dim r(n - 1) As Byte
            Array.Copy(D, P, r, 0, n) : P += n
            Return r
        End Function
        Public Function UStr(chars As Integer) As String
            P += chars * 2 : Return Encoding.Unicode.GetString(D, P - chars * 2, chars * 2)
        End Function
        ''' <summary>Skips ALL_HEADERS (TDS 7.2+) at the start of batch, RPC and transaction requests.</summary>
        Public Sub SkipHeaders()
            If D.Length >= 4 Then
                Dim total = BitConverter.ToInt32(D, 0)
                If total >= 4 AndAlso total <= D.Length Then P = total
            End If
        End Sub
    End Class
End Class
