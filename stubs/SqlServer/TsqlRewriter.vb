' Test stand-in for Microsoft SQL Server: this program speaks the TDS protocol to SqlClient
' and forwards every query to PostgreSQL. This file turns T-SQL text into PostgreSQL text
' with a small tokenizer: it splits a batch into statements and rewrites the T-SQL-only
' constructs that the client program sends (see Rewrite for the list).
Imports System.Globalization
Imports System.Text

Public Enum TK
    Ws      ' white space and comments
    Word    ' identifier or keyword
    QIdent  ' [name] or "name"; Text holds the bare name
    Str     ' 'literal' (N prefix dropped), Text includes the quotes
    Num
    Var     ' @name, @@name
    Op
End Enum

Public Class Tok
    Public Kind As TK
    Public Text As String
    Public Sub New(kind As TK, text As String)
        Me.Kind = kind : Me.Text = text
    End Sub
    Public ReadOnly Property Upper As String
        Get
            Return Text.ToUpperInvariant()
        End Get
    End Property
    Public Function IsOp(s As String) As Boolean
        Return Kind = TK.Op AndAlso Text = s
    End Function
    Public Function IsWord(ParamArray words As String()) As Boolean
        Return Kind = TK.Word AndAlso Array.IndexOf(words, Upper) >= 0
    End Function
End Class

Public Enum StmtKind
    Normal
    Skip
    BeginTran
    CommitTran
    RollbackTran
End Enum

''' <summary>One rewritten statement.</summary>
Public Class PgStatement
    Public Sql As String
    Public Kind As StmtKind
    Public Verb As String = ""                         ' SELECT, INSERT, UPDATE, DELETE...
    Public Params As New List(Of Object)               ' what $1, $2... refer to, in order
    Public Names As New Dictionary(Of String, String)  ' lower-case name -> spelling in the T-SQL
End Class

Public Class TsqlRewriter
    Private Shared ReadOnly Keywords As New HashSet(Of String)(("SELECT FROM WHERE AND OR NOT IN IS LIKE ILIKE THEN ELSE WHEN CASE BY ON AS SET " &
        "VALUES INTO ESCAPE RETURN PRINT EXEC EXECUTE BETWEEN HAVING TOP DISTINCT UNION ALL ANY SOME EXISTS JOIN " &
        "COLLATE WITH DEFAULT IF WHILE BEGIN DECLARE INSERT UPDATE DELETE ORDER GROUP LIMIT INNER LEFT RIGHT OUTER " &
        "FULL CROSS ASC DESC TRAN TRANSACTION COMMIT ROLLBACK PERCENT TIES").Split(" "c))
    Private Shared ReadOnly StatementStarts As New HashSet(Of String)(("SELECT INSERT UPDATE DELETE SET DECLARE BEGIN COMMIT " &
        "ROLLBACK EXEC EXECUTE TRUNCATE IF PRINT USE").Split(" "c))
    Private Shared ReadOnly Hints As New HashSet(Of String)(("NOLOCK READUNCOMMITTED UPDLOCK ROWLOCK HOLDLOCK PAGLOCK " &
        "TABLOCK TABLOCKX XLOCK READPAST NOWAIT READCOMMITTED REPEATABLEREAD SERIALIZABLE").Split(" "c))
    Private Shared ReadOnly DateStyles As New Dictionary(Of Integer, String) From {
        {101, "MM/DD/YYYY"}, {102, "YYYY.MM.DD"}, {103, "DD/MM/YYYY"}, {104, "DD.MM.YYYY"}, {105, "DD-MM-YYYY"},
        {108, "HH24:MI:SS"}, {110, "MM-DD-YYYY"}, {111, "YYYY/MM/DD"}, {112, "YYYYMMDD"}, {114, "HH24:MI:SS:MS"},
        {120, "YYYY-MM-DD HH24:MI:SS"}, {121, "YYYY-MM-DD HH24:MI:SS.MS"}, {23, "YYYY-MM-DD"}, {126, "YYYY-MM-DD""T""HH24:MI:SS.MS"}}
    Private Shared ReadOnly DateParts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"d", "day"}, {"dd", "day"}, {"day", "day"}, {"m", "month"}, {"mm", "month"}, {"month", "month"},
        {"yy", "year"}, {"yyyy", "year"}, {"year", "year"}, {"hh", "hour"}, {"hour", "hour"}, {"mi", "minute"},
        {"n", "minute"}, {"minute", "minute"}, {"ss", "second"}, {"s", "second"}, {"second", "second"},
        {"wk", "week"}, {"ww", "week"}, {"week", "week"}, {"q", "quarter"}, {"qq", "quarter"}, {"quarter", "quarter"},
        {"dw", "weekday"}, {"weekday", "weekday"}, {"dy", "dayofyear"}, {"y", "dayofyear"}, {"dayofyear", "dayofyear"},
        {"ms", "millisecond"}, {"millisecond", "millisecond"}}

    ' ================= tokenizer =================
    Public Shared Function Tokenize(s As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0, n = s.Length
        While i < n
            Dim c = s(i), st = i
            Dim nx = If(i + 1 < n, s(i + 1), ChrW(0))
            If Char.IsWhiteSpace(c) Then
                While i < n AndAlso Char.IsWhiteSpace(s(i)) : i += 1 : End While
                r.Add(New Tok(TK.Ws, s.Substring(st, i - st)))
            ElseIf c = "-"c AndAlso nx = "-"c Then
                While i < n AndAlso s(i) <> vbLf : i += 1 : End While
                r.Add(New Tok(TK.Ws, " "))
            ElseIf c = "/"c AndAlso nx = "*"c Then
                Dim e = s.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(e < 0, n, e + 2)
                r.Add(New Tok(TK.Ws, " "))
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c) Then
                If c <> "'"c Then i += 1 : st = i
                i += 1
                While i < n
                    If s(i) = "'"c Then
                        If i + 1 < n AndAlso s(i + 1) = "'"c Then i += 2 : Continue While
                        i += 1 : Exit While
                    End If
                    i += 1
                End While
                r.Add(New Tok(TK.Str, s.Substring(st, i - st)))
            ElseIf c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, """"c), sb As New StringBuilder()
                i += 1
                While i < n
                    If s(i) = close Then
                        If i + 1 < n AndAlso s(i + 1) = close Then sb.Append(close) : i += 2 : Continue While
                        i += 1 : Exit While
                    End If
                    sb.Append(s(i)) : i += 1
                End While
                r.Add(New Tok(TK.QIdent, sb.ToString()))
            ElseIf c = "@"c Then
                i += 1
                If i < n AndAlso s(i) = "@"c Then i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "_"c OrElse s(i) = "#"c OrElse s(i) = "$"c) : i += 1 : End While
                r.Add(New Tok(TK.Var, s.Substring(st, i - st)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "_"c OrElse s(i) = "#"c OrElse s(i) = "$"c) : i += 1 : End While
                r.Add(New Tok(TK.Word, s.Substring(st, i - st)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(nx)) Then
                While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "."c OrElse
                        ((s(i) = "+"c OrElse s(i) = "-"c) AndAlso (s(i - 1) = "e"c OrElse s(i - 1) = "E"c))) : i += 1 : End While
                r.Add(New Tok(TK.Num, s.Substring(st, i - st)))
            Else
                Dim two = If(i + 1 < n, s.Substring(i, 2), "")
                Dim len = If(Array.IndexOf({"<=", ">=", "<>", "!=", "::", "||"}, two) >= 0, 2, 1)
                r.Add(New Tok(TK.Op, s.Substring(i, len))) : i += len
            End If
        End While
        Return r
    End Function

    ' ================= batch splitting =================
    ''' <summary>Splits at ';' and, SQL Server style, where a new statement keyword starts at top level.</summary>
    Public Shared Function Split(toks As List(Of Tok)) As List(Of List(Of Tok))
        Dim all As New List(Of List(Of Tok)), cur As New List(Of Tok), depth = 0
        For Each t In toks
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If depth = 0 AndAlso t.IsOp(";") Then all.Add(cur) : cur = New List(Of Tok) : Continue For
            If depth = 0 AndAlso t.Kind = TK.Word AndAlso StatementStarts.Contains(t.Upper) AndAlso StartsNew(cur, t.Upper) Then
                all.Add(cur) : cur = New List(Of Tok)
            End If
            cur.Add(t)
        Next
        all.Add(cur)
        all.RemoveAll(Function(l) l.All(Function(x) x.Kind = TK.Ws))
        Return all
    End Function

    Private Shared Function StartsNew(cur As List(Of Tok), kw As String) As Boolean
        Dim sig = cur.Where(Function(x) x.Kind <> TK.Ws).ToList()
        If sig.Count = 0 Then Return False
        Dim first = sig(0).Upper, prev = sig(sig.Count - 1)
        If prev.Kind = TK.Op OrElse prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT", "THEN", "ELSE", "AS", "FOR", "ON", "OF",
                                             "AFTER", "INSTEAD") Then
            Return prev.IsOp(")") AndAlso first <> "IF" AndAlso Not (kw = "SELECT" AndAlso first = "INSERT" AndAlso Not HasValues(cur))
        End If
        If first = "IF" OrElse first = "WITH" OrElse first = "CREATE" Then Return False
        If kw = "SELECT" AndAlso first = "INSERT" Then Return HasValues(cur)
        If kw = "SET" AndAlso first = "UPDATE" Then Return False
        Return True
    End Function

    Private Shared Function HasValues(cur As List(Of Tok)) As Boolean
        Return cur.Any(Function(x) x.IsWord("VALUES"))
    End Function

    ' ================= statement rewriting =================
    ''' <summary>
    ''' Rewrites one T-SQL statement for PostgreSQL. <paramref name="vars"/> maps lower-case
    ''' parameter names (with @) to the bound values; references become $1, $2...
    ''' Done: TOP n / TOP (n) -> LIMIT (TOP 100 PERCENT dropped); 'alias' and [alias] -> "alias";
    ''' [name] -> "name" (lower case); N'x' -> 'x'; LIKE -> ILIKE; ISNULL -> COALESCE;
    ''' CONVERT(type, x[, style]) -> CAST / to_char; CAST type names; DATEDIFF/DATEADD/DATEPART/
    ''' DATENAME datepart -> 'day'...; IIF -> CASE; @@IDENTITY, SCOPE_IDENTITY() -> lastval();
    ''' NEWID() -> gen_random_uuid(); COUNT(x) -> CAST(COUNT(x) AS int); WITH (NOLOCK) and other
    ''' table hints removed. SET, USE, PRINT, BEGIN/END are skipped; BEGIN TRAN/COMMIT/ROLLBACK
    ''' are reported through Kind.
    ''' </summary>
    Public Shared Function Rewrite(toks As List(Of Tok), vars As IDictionary(Of String, Object)) As PgStatement
        Dim r As New PgStatement()
        Dim sig = toks.Where(Function(x) x.Kind <> TK.Ws).ToList()
        Dim w0 = If(sig.Count > 0 AndAlso sig(0).Kind = TK.Word, sig(0).Upper, "")
        Dim w1 = If(sig.Count > 1 AndAlso sig(1).Kind = TK.Word, sig(1).Upper, "")
        r.Verb = w0
        Select Case w0
            ' These statements run nothing here. A USE leaves the database as it is, and a SET
            ' neither changes a session option nor assigns a variable, unlike in SQL Server.
            Case "", "SET", "USE", "END", "PRINT" : r.Kind = StmtKind.Skip : Return r
            Case "BEGIN" : r.Kind = If(w1 = "TRAN" OrElse w1 = "TRANSACTION", StmtKind.BeginTran, StmtKind.Skip) : Return r
            Case "COMMIT" : r.Kind = StmtKind.CommitTran : Return r
            Case "ROLLBACK" : r.Kind = StmtKind.RollbackTran : Return r
        End Select
        ' Result column names get back the spelling of the T-SQL: an alias wins over earlier uses.
        Dim prevSig As Tok = Nothing
        For Each t In sig
            Dim key = t.Text.ToLowerInvariant()
            If t.Kind = TK.QIdent OrElse (t.Kind = TK.Word AndAlso Not Keywords.Contains(t.Upper) AndAlso
                    (Not r.Names.ContainsKey(key) OrElse prevSig.IsWord("AS") OrElse prevSig.Kind = TK.Str OrElse EndsExpression(prevSig))) Then
                r.Names(key) = t.Text
            End If
            prevSig = t
        Next
        Dim ctx As New Ctx With {.Vars = vars, .Stmt = r}
        Dim o = Transform(toks, 0, toks.Count, ctx)
        r.Sql = String.Concat(o.Select(Function(x) x.Text)).Trim()
        Return r
    End Function

    Private Class Ctx
        Public Vars As IDictionary(Of String, Object)
        Public Stmt As PgStatement
        Public ParamIndex As New Dictionary(Of String, Integer)
    End Class

    ''' <summary>Transforms toks(a..b-1), one parenthesis level; nested groups recurse.</summary>
    Private Shared Function Transform(t As List(Of Tok), a As Integer, b As Integer, c As Ctx) As List(Of Tok)
        Dim o As New List(Of Tok), limit As List(Of Tok) = Nothing, i = a
        While i < b
            Dim k = t(i)
            Dim prev = LastSig(o)
            If k.IsOp("(") Then
                Dim j = Match(t, i, b)
                Dim fname = If(prev IsNot Nothing AndAlso prev.Kind = TK.Word, prev.Upper, "")
                Dim args = SplitArgs(t, i + 1, j)
                If IsHintGroup(t, i + 1, j) Then
                    If prev IsNot Nothing AndAlso prev.IsWord("WITH") Then o.Remove(prev)
                ElseIf fname = "CONVERT" AndAlso args.Count >= 2 Then
                    o.Remove(prev) : o.AddRange(ConvertX(t, args, c))
                ElseIf fname = "CAST" Then
                    Dim asAt = -1
                    For p = args(0).Item1 To args(0).Item2 - 1
                        If t(p).IsWord("AS") AndAlso Depth(t, args(0).Item1, p) = 0 Then asAt = p
                    Next
                    o.Add(Op("("))
                    If asAt < 0 Then
                        o.AddRange(Transform(t, i + 1, j, c))
                    Else
                        o.AddRange(Transform(t, i + 1, asAt, c)) : o.Add(W(" AS ")) : o.Add(W(MapType(t, asAt + 1, j)))
                    End If
                    o.Add(Op(")"))
                ElseIf (fname = "DATEDIFF" OrElse fname = "DATEADD" OrElse fname = "DATEPART" OrElse fname = "DATENAME") AndAlso args.Count >= 2 Then
                    Dim partTok = t.Skip(args(0).Item1).Take(args(0).Item2 - args(0).Item1).FirstOrDefault(Function(x) x.Kind <> TK.Ws)
                    o.Add(Op("("))
                    If partTok IsNot Nothing AndAlso partTok.Kind = TK.Word Then
                        Dim part As String = Nothing
                        o.Add(New Tok(TK.Str, "'" & If(DateParts.TryGetValue(partTok.Text, part), part, partTok.Text.ToLowerInvariant()) & "'"))
                        o.AddRange(Transform(t, args(0).Item2, j, c))
                    Else
                        o.AddRange(Transform(t, i + 1, j, c))
                    End If
                    o.Add(Op(")"))
                ElseIf fname = "IIF" AndAlso args.Count = 3 Then
                    o.Remove(prev) : o.Add(W("CASE WHEN "))
                    o.AddRange(Transform(t, args(0).Item1, args(0).Item2, c)) : o.Add(W(" THEN "))
                    o.AddRange(Transform(t, args(1).Item1, args(1).Item2, c)) : o.Add(W(" ELSE "))
                    o.AddRange(Transform(t, args(2).Item1, args(2).Item2, c)) : o.Add(W(" END"))
                ElseIf fname = "SCOPE_IDENTITY" Then
                    ' PostgreSQL's lastval() returns the latest value drawn from any sequence in
                    ' the session. SQL Server's SCOPE_IDENTITY() is limited to identity values
                    ' inserted in the current scope.
                    o.Remove(prev) : o.Add(W("lastval()"))
                ElseIf fname = "COUNT" AndAlso Not (NextSig(t, j + 1, b) >= 0 AndAlso t(NextSig(t, j + 1, b)).IsWord("OVER")) Then
                    o.Remove(prev) : o.Add(W("CAST(" & prev.Text)) : o.Add(Op("("))  ' T-SQL COUNT is int, PostgreSQL's bigint
                    o.AddRange(Transform(t, i + 1, j, c)) : o.Add(W(") AS int)"))
                ElseIf fname = "NEWID" Then
                    o.Remove(prev) : o.Add(W("gen_random_uuid()"))
                Else
                    o.Add(Op("(")) : o.AddRange(Transform(t, i + 1, j, c)) : o.Add(Op(")"))
                End If
                i = j + 1 : Continue While
            End If
            If k.IsWord("TOP") AndAlso prev IsNot Nothing AndAlso prev.IsWord("SELECT", "DISTINCT", "ALL") Then
                Dim p = NextSig(t, i + 1, b), expr As List(Of Tok)
                If p < 0 Then Exit While
                If t(p).IsOp("(") Then
                    Dim j = Match(t, p, b) : expr = Transform(t, p, j + 1, c) : p = j + 1
                Else
                    expr = New List(Of Tok) From {Transform(t, p, p + 1, c)(0)} : p += 1
                End If
                Dim q = NextSig(t, p, b)
                ' Any TOP n PERCENT is dropped here, not only TOP 100 PERCENT, so every row comes
                ' back, whereas SQL Server returns n percent of the rows.
                If q >= 0 AndAlso t(q).IsWord("PERCENT") Then p = q + 1 : expr = Nothing
                q = NextSig(t, p, b)
                If q >= 0 AndAlso t(q).IsWord("WITH") Then
                    Dim q2 = NextSig(t, q + 1, b)
                    ' WITH TIES is only skipped, so the LIMIT cuts at exactly n rows. SQL Server
                    ' also returns the rows that tie with the last one on the ORDER BY values.
                    If q2 >= 0 AndAlso t(q2).IsWord("TIES") Then p = q2 + 1
                End If
                If expr IsNot Nothing Then limit = expr
                i = p : Continue While
            End If
            Select Case k.Kind
                Case TK.Str
                    If prev IsNot Nothing AndAlso (prev.IsWord("AS") OrElse EndsExpression(prev)) Then
                        Dim name = k.Text.Substring(1, k.Text.Length - 2).Replace("''", "'")
                        If Not prev.IsWord("AS") Then o.Add(W(" AS "))
                        o.Add(QuoteAlias(name, c))
                    Else
                        o.Add(k)
                    End If
                Case TK.QIdent
                    o.Add(QuoteAlias(k.Text, c))
                Case TK.Var
                    Dim key = k.Text.ToLowerInvariant()
                    If c.Vars IsNot Nothing AndAlso c.Vars.ContainsKey(key) Then
                        If Not c.ParamIndex.ContainsKey(key) Then
                            c.Stmt.Params.Add(c.Vars(key)) : c.ParamIndex(key) = c.Stmt.Params.Count
                        End If
                        o.Add(New Tok(TK.Var, "$" & c.ParamIndex(key).ToString()))
                    ElseIf key = "@@identity" Then
                        o.Add(W("lastval()"))
                    Else
                        o.Add(k)
                    End If
                Case TK.Word
                    Select Case k.Upper
                        ' Every LIKE becomes case-insensitive here, whereas in SQL Server the case
                        ' sensitivity of LIKE follows the collation in effect.
                        Case "LIKE" : o.Add(W("ILIKE"))
                        ' COALESCE takes the result type of highest precedence among its
                        ' arguments, while SQL Server's ISNULL returns the type of its first
                        ' argument, so the type or length of the result can differ.
                        Case "ISNULL" : o.Add(W("COALESCE"))
                        Case Else : o.Add(k)
                    End Select
                Case Else
                    o.Add(k)
            End Select
            i += 1
        End While
        If limit IsNot Nothing Then o.Add(W(" LIMIT ")) : o.AddRange(limit)
        Return o
    End Function

    Private Shared Function ConvertX(t As List(Of Tok), args As List(Of Tuple(Of Integer, Integer)), c As Ctx) As List(Of Tok)
        Dim pgType = MapType(t, args(0).Item1, args(0).Item2)
        Dim expr = Transform(t, args(1).Item1, args(1).Item2, c)
        Dim o As New List(Of Tok), fmt As String = Nothing, style As Integer
        If args.Count > 2 AndAlso Integer.TryParse(String.Concat(t.Skip(args(2).Item1).Take(args(2).Item2 - args(2).Item1).Select(Function(x) x.Text)).Trim(), style) Then
            ' A style missing from DateStyles leaves fmt unset, so the value is only cast and its
            ' text does not follow that style as SQL Server's CONVERT would.
            DateStyles.TryGetValue(style, fmt)
        End If
        Dim isText = pgType.StartsWith("varchar") OrElse pgType.StartsWith("char") OrElse pgType = "text"
        o.Add(W("CAST("))
        If fmt IsNot Nothing AndAlso isText Then
            o.Add(W("to_char(")) : o.AddRange(expr) : o.Add(W(", '" & fmt.Replace("'", "''") & "')"))
        ElseIf fmt IsNot Nothing AndAlso (pgType = "timestamp" OrElse pgType = "date") Then
            o.Add(W("to_timestamp(")) : o.AddRange(expr) : o.Add(W(", '" & fmt.Replace("'", "''") & "')"))
        Else
            o.AddRange(expr)
        End If
        o.Add(W(" AS " & pgType & ")"))
        Return o
    End Function

    ''' <summary>Maps a T-SQL type name (with its length/precision) to a PostgreSQL one.</summary>
    Private Shared Function MapType(t As List(Of Tok), a As Integer, b As Integer) As String
        Dim sig = t.Skip(a).Take(b - a).Where(Function(x) x.Kind <> TK.Ws).ToList()
        If sig.Count = 0 Then Return ""
        Dim name = sig(0).Text.ToLowerInvariant()
        Dim arg = String.Concat(sig.Skip(1).Select(Function(x) x.Text)).ToLowerInvariant()
        Select Case name
            Case "datetime", "smalldatetime", "datetime2" : Return "timestamp"
            Case "datetimeoffset" : Return "timestamptz"
            Case "nvarchar", "varchar" : Return If(arg = "(max)", "text", "varchar" & arg)
            Case "nchar", "char" : Return "char" & arg
            Case "ntext", "text" : Return "text"
            Case "tinyint" : Return "smallint"
            Case "bit" : Return "boolean"
            Case "money", "smallmoney" : Return "numeric(19,4)"
            ' Any length given with float is dropped and the result is always double precision,
            ' whereas SQL Server stores float(1) to float(24) as the four-byte real.
            Case "float" : Return "double precision"
            Case "uniqueidentifier" : Return "uuid"
            Case "varbinary", "binary", "image" : Return "bytea"
            Case Else : Return name & arg
        End Select
    End Function

    Private Shared Function QuoteAlias(name As String, c As Ctx) As Tok
        c.Stmt.Names(name.ToLowerInvariant()) = name
        Return New Tok(TK.QIdent, """" & name.ToLowerInvariant().Replace("""", """""") & """")
    End Function

    ''' <summary>True when a string literal right after this token can only be a column alias.</summary>
    Private Shared Function EndsExpression(p As Tok) As Boolean
        Return p.IsOp(")") OrElse p.Kind = TK.QIdent OrElse p.Kind = TK.Num OrElse
            (p.Kind = TK.Word AndAlso (Not Keywords.Contains(p.Upper) OrElse p.IsWord("END", "NULL")))
    End Function

    Private Shared Function IsHintGroup(t As List(Of Tok), a As Integer, b As Integer) As Boolean
        Dim sig = t.Skip(a).Take(b - a).Where(Function(x) x.Kind <> TK.Ws).ToList()
        Return sig.Count > 0 AndAlso sig.All(Function(x) x.IsOp(",") OrElse (x.Kind = TK.Word AndAlso Hints.Contains(x.Upper))) AndAlso
            sig.Any(Function(x) x.Kind = TK.Word)
    End Function

    ' ---- small helpers ----
    Private Shared Function W(s As String) As Tok
        Return New Tok(TK.Word, s)
    End Function
    Private Shared Function Op(s As String) As Tok
        Return New Tok(TK.Op, s)
    End Function
    Private Shared Function LastSig(o As List(Of Tok)) As Tok
        For i = o.Count - 1 To 0 Step -1
            If o(i).Kind <> TK.Ws Then Return o(i)
        Next
        Return Nothing
    End Function
    Private Shared Function NextSig(t As List(Of Tok), i As Integer, b As Integer) As Integer
        While i < b
            If t(i).Kind <> TK.Ws Then Return i
            i += 1
        End While
        Return -1
    End Function
    ''' <summary>Index of the ')' matching the '(' at i (or b - 1 when unbalanced).</summary>
    Private Shared Function Match(t As List(Of Tok), i As Integer, b As Integer) As Integer
        Dim d = 0
        For j = i To b - 1
            If t(j).IsOp("(") Then d += 1
            If t(j).IsOp(")") Then d -= 1 : If d = 0 Then Return j
        Next
        Return b - 1
    End Function
    Private Shared Function Depth(t As List(Of Tok), a As Integer, p As Integer) As Integer
        Dim d = 0
        For j = a To p - 1
            If t(j).IsOp("(") Then d += 1
            If t(j).IsOp(")") Then d -= 1
        Next
        Return d
    End Function
    ''' <summary>Top-level comma-separated ranges of toks(a..b-1).</summary>
    Private Shared Function SplitArgs(t As List(Of Tok), a As Integer, b As Integer) As List(Of Tuple(Of Integer, Integer))
        Dim r As New List(Of Tuple(Of Integer, Integer)), d = 0, st = a
        For j = a To b - 1
            If t(j).IsOp("(") Then d += 1
            If t(j).IsOp(")") Then d -= 1
            If d = 0 AndAlso t(j).IsOp(",") Then r.Add(Tuple.Create(st, j)) : st = j + 1
        Next
        r.Add(Tuple.Create(st, b))
        Return r
    End Function
End Class
