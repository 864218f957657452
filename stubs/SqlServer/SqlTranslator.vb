' Stands in for Microsoft SQL Server's T-SQL parser: splits a batch into statements and rewrites each one into
' PostgreSQL where functions in compat.sql cannot help (TOP, [brackets], WITH (NOLOCK), N'..', dbo. and db.dbo.
' names, #temp tables, @@IDENTITY, CONVERT, DATEADD(dd, ..), T-SQL type names in DDL, @variables -> $n).

Public Class Tok
    Public Kind As Char ' w word, i [ident] or "ident", s string, n number, v @var, t #temp, o operator
    Public Text As String

    Public ReadOnly Property Up As String
        Get
            Return If(Kind = "w"c, Text.ToUpperInvariant(), "")
        End Get
    End Property

    Public Function [Is](ParamArray words As String()) As Boolean
        Return Kind = "w"c AndAlso words.Contains(Up)
    End Function

    Public Function IsOp(s As String) As Boolean
        Return Kind = "o"c AndAlso Text = s
    End Function
End Class

Public Class SqlTranslator
    Private Shared ReadOnly StatementWords As String() = {"SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER",
        "TRUNCATE", "IF", "ELSE", "BEGIN", "END", "DECLARE", "SET", "EXEC", "EXECUTE", "PRINT", "RETURN", "WHILE", "USE",
        "GO", "COMMIT", "ROLLBACK"}
    Private Shared ReadOnly PgReserved As String() = {"all", "analyse", "analyze", "and", "any", "array", "as", "asc",
        "both", "case", "cast", "check", "collate", "column", "constraint", "create", "current_date", "current_user",
        "default", "deferrable", "desc", "distinct", "do", "else", "end", "except", "false", "fetch", "for", "foreign",
        "from", "grant", "group", "having", "in", "initially", "intersect", "into", "lateral", "leading", "limit", "not",
        "null", "offset", "on", "only", "or", "order", "placing", "primary", "references", "returning", "select",
        "session_user", "some", "symmetric", "table", "then", "to", "trailing", "true", "union", "unique", "user", "using",
        "variadic", "when", "where", "window", "with"}

    Public Shared Function Tokenize(sql As String) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim i = 0
        While i < sql.Length
            Dim c = sql(i)
            Dim start = i
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf : i += 1 : End While
            ElseIf c = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(e < 0, sql.Length, e + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1 : start = i
                i += 1
                While i < sql.Length
                    If sql(i) = "'"c Then
                        If i + 1 < sql.Length AndAlso sql(i + 1) = "'"c Then i += 2 : Continue While
                        Exit While
                    End If
                    i += 1
                End While
                i += 1
                r.Add(New Tok With {.Kind = "s"c, .Text = sql.Substring(start, Math.Min(i, sql.Length) - start)})
            ElseIf c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, """"c)
                ' A bracketed or double-quoted name ends at the first closing ] or quote, whereas
                ' SQL Server reads ]] inside brackets, and "" inside quotes, as one character of
                ' the name.
                Dim e = sql.IndexOf(close, i + 1)
                If e < 0 Then e = sql.Length
                r.Add(New Tok With {.Kind = "i"c, .Text = sql.Substring(i + 1, e - i - 1)})
                i = e + 1
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < sql.Length AndAlso Char.IsDigit(sql(i + 1))) Then
                While i < sql.Length AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                If i < sql.Length AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < sql.Length AndAlso
                   (Char.IsDigit(sql(i + 1)) OrElse sql(i + 1) = "-"c) Then
                    i += 2
                    While i < sql.Length AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                End If
                r.Add(New Tok With {.Kind = "n"c, .Text = sql.Substring(start, i - start)})
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                i += 1
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "@"c OrElse
                                              sql(i) = "#"c OrElse sql(i) = "$"c) : i += 1 : End While
                Dim kind = If(c = "@"c, "v"c, If(c = "#"c, "t"c, "w"c))
                r.Add(New Tok With {.Kind = kind, .Text = sql.Substring(start, i - start)})
            Else
                Dim two = If(i + 1 < sql.Length, sql.Substring(i, 2), "")
                If two = "<>" OrElse two = "<=" OrElse two = ">=" OrElse two = "!=" OrElse two = "||" OrElse two = "::" Then
                    i += 2
                Else
                    i += 1
                End If
                r.Add(New Tok With {.Kind = "o"c, .Text = sql.Substring(start, i - start)})
            End If
        End While
        Return r
    End Function

    ''' <summary>Splits a batch into statements; IF, ELSE, BEGIN and END stand as statements of their own.</summary>
    Public Shared Function Split(toks As List(Of Tok)) As List(Of List(Of Tok))
        Dim result As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        Dim depth = 0, caseDepth = 0
        Dim insertOpen = False, updateOpen = False
        Dim flush = Sub()
                        If cur.Count > 0 Then result.Add(cur)
                        cur = New List(Of Tok)
                        caseDepth = 0
                    End Sub
        For i = 0 To toks.Count - 1
            Dim t = toks(i)
            Dim prev = If(cur.Count > 0, cur(cur.Count - 1), Nothing)
            Dim nxt = If(i + 1 < toks.Count, toks(i + 1), Nothing)
            If t.IsOp(";") AndAlso depth = 0 Then flush() : Continue For
            If depth = 0 AndAlso t.Kind = "w"c AndAlso StatementWords.Contains(t.Up) AndAlso cur.Count > 0 Then
                Dim boundary = True
                If (t.Up = "END" OrElse t.Up = "ELSE") AndAlso caseDepth > 0 Then boundary = False
                If t.Up = "SELECT" AndAlso prev IsNot Nothing AndAlso prev.Is("UNION", "ALL", "EXCEPT", "INTERSECT") Then boundary = False
                If (t.Up = "SELECT" OrElse t.Up = "EXEC" OrElse t.Up = "EXECUTE") AndAlso insertOpen Then boundary = False
                If t.Up = "SET" AndAlso updateOpen Then boundary = False
                If t.Up = "IF" AndAlso prev IsNot Nothing AndAlso prev.Is("TABLE", "PROC", "PROCEDURE", "VIEW", "INDEX", "FUNCTION", "TRIGGER") Then boundary = False
                If (t.Up = "ALTER" OrElse t.Up = "DROP") AndAlso nxt IsNot Nothing AndAlso nxt.Is("COLUMN", "CONSTRAINT") Then boundary = False
                If (t.Up = "UPDATE" OrElse t.Up = "DELETE" OrElse t.Up = "SET") AndAlso prev IsNot Nothing AndAlso prev.Is("ON", "DELETE", "UPDATE") Then boundary = False
                If boundary Then flush()
            End If
            If cur.Count = 0 Then
                insertOpen = t.Is("INSERT")
                updateOpen = t.Is("UPDATE")
            ElseIf depth = 0 AndAlso t.Is("SELECT", "VALUES", "EXEC", "EXECUTE") Then
                insertOpen = False
            ElseIf depth = 0 AndAlso t.Is("SET") Then
                updateOpen = False
            End If
            If t.Is("CASE") Then caseDepth += 1
            If t.Is("END") AndAlso caseDepth > 0 Then
                caseDepth -= 1
                cur.Add(t)
                Continue For
            End If
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth = Math.Max(0, depth - 1)
            cur.Add(t)
            If cur.Count = 2 AndAlso cur(0).Is("CREATE", "ALTER") AndAlso t.Is("PROC", "PROCEDURE", "FUNCTION", "TRIGGER", "VIEW") Then
                cur.AddRange(toks.Skip(i + 1))
                flush()
                Exit For
            End If
            If cur.Count = 1 AndAlso (t.Is("ELSE", "END", "GO") OrElse (t.Is("BEGIN") AndAlso Not (nxt IsNot Nothing AndAlso nxt.Is("TRAN", "TRANSACTION")))) Then flush()
        Next
        flush()
        Return result
    End Function

    ' ---- rewriting one statement ----
    Private ReadOnly bind As Func(Of String, String)
    Private ReadOnly ddl As Boolean
    Public RowCount As Long
    Public ReadOnly Names As New Dictionary(Of String, String)

    Public Sub New(statement As List(Of Tok), binder As Func(Of String, String), rowCount As Long)
        bind = binder
        Me.RowCount = rowCount
        ddl = statement.Count > 1 AndAlso statement(0).Is("CREATE", "ALTER", "DECLARE") AndAlso
              (statement(0).Is("DECLARE") OrElse statement(1).Is("TABLE"))
        For Each t In statement
            If (t.Kind = "w"c OrElse t.Kind = "i"c) AndAlso Not Names.ContainsKey(t.Text.ToLowerInvariant()) Then Names(t.Text.ToLowerInvariant()) = t.Text
        Next
    End Sub

    Public Shared Function Ident(name As String) As String
        Dim n = name.ToLowerInvariant()
        If System.Text.RegularExpressions.Regex.IsMatch(n, "^[a-z_][a-z0-9_$]*$") AndAlso Not PgReserved.Contains(n) Then Return n
        Return """" & n.Replace("""", """""") & """"
    End Function

    Private Shared Function FindClose(t As List(Of Tok), open As Integer) As Integer
        Dim d = 0
        For i = open To t.Count - 1
            If t(i).IsOp("(") Then d += 1
            If t(i).IsOp(")") Then
                d -= 1
                If d = 0 Then Return i
            End If
        Next
        Return t.Count - 1
    End Function

    ''' <summary>Arguments of a call whose "(" is at open: token ranges (start, end exclusive).</summary>
    Private Shared Function Args(t As List(Of Tok), open As Integer, close As Integer) As List(Of (Integer, Integer))
        Dim r As New List(Of (Integer, Integer))
        Dim d = 0, s = open + 1
        For i = open + 1 To close - 1
            If t(i).IsOp("(") Then d += 1
            If t(i).IsOp(")") Then d -= 1
            If t(i).IsOp(",") AndAlso d = 0 Then r.Add((s, i)) : s = i + 1
        Next
        r.Add((s, close))
        Return r
    End Function

    ''' <summary>A T-SQL type name at t(i) in PostgreSQL; i moves past a "(n)" it drops.</summary>
    Private Shared Function MapType(t As List(Of Tok), ByRef i As Integer) As String
        Dim name = t(i).Text.ToLowerInvariant()
        Dim pg As String = Nothing
        Select Case name
            Case "nvarchar", "varchar", "nchar", "char", "ntext", "text", "sysname", "xml" : pg = "citext"
            Case "datetime", "smalldatetime", "datetime2" : pg = "timestamp"
            Case "bit" : pg = "boolean"
            Case "tinyint" : pg = "smallint"
            Case "money" : pg = "numeric(19,4)"
            Case "smallmoney" : pg = "numeric(10,4)"
            Case "float" : pg = "double precision"
            Case "image", "varbinary", "binary" : pg = "bytea"
            Case "uniqueidentifier" : pg = "uuid"
        End Select
        If pg Is Nothing Then Return Nothing
        ' The "(n)" or "(p,s)" after the type is dropped, so a character column gets no length
        ' limit. SQL Server would reject a value too long for the column.
        If i + 1 < t.Count AndAlso t(i + 1).IsOp("(") Then i = FindClose(t, i + 1)
        Return pg
    End Function

    Private Shared Function IsType(t As List(Of Tok), i As Integer) As Boolean
        Return MapType(t, i) IsNot Nothing
    End Function

    Public Function Translate(t As List(Of Tok)) As String
        t = JoinTarget(t)
        ' ALTER TABLE x ALTER COLUMN c type [NOT] NULL  ->  ALTER TABLE x ALTER COLUMN c TYPE type
        If t.Count > 6 AndAlso t(0).Is("ALTER") AndAlso t(1).Is("TABLE") AndAlso t(3).Is("ALTER") AndAlso t(4).Is("COLUMN") Then
            t = New List(Of Tok)(t)
            ' NULL and NOT NULL are stripped, so this ALTER COLUMN changes only the type and keeps
            ' the column's nullability, whereas in SQL Server the same statement sets nullability
            ' too.
            While t.Count > 6 AndAlso t(t.Count - 1).Is("NULL")
                t.RemoveAt(t.Count - 1)
                If t(t.Count - 1).Is("NOT") Then t.RemoveAt(t.Count - 1)
            End While
            t.Insert(6, New Tok With {.Kind = "w"c, .Text = "TYPE"})
        End If
        Return Emit(t, 0, t.Count)
    End Function

    Private Shared Function TopLevel(t As List(Of Tok), from As Integer, ParamArray words As String()) As Integer
        Dim d = 0
        For i = from To t.Count - 1
            If t(i).IsOp("(") Then d += 1
            If t(i).IsOp(")") Then d -= 1
            If d = 0 AndAlso t(i).Is(words) Then Return i
        Next
        Return t.Count
    End Function

    ''' <summary>UPDATE a SET a.x = .. FROM T1 x JOIN T2 a ON c WHERE w  ->  UPDATE T2 AS a SET x = .. FROM T1 x WHERE (c) AND (w);
    ''' DELETE a FROM .. likewise with USING.</summary>
    Private Shared Function JoinTarget(s As List(Of Tok)) As List(Of Tok)
        Dim isDelete = s.Count > 3 AndAlso s(0).Is("DELETE") AndAlso Not s(1).Is("FROM") AndAlso s(2).Is("FROM")
        If Not (isDelete OrElse (s.Count > 3 AndAlso s(0).Is("UPDATE") AndAlso s(2).Is("SET"))) Then Return s
        Dim tgt = s(1).Text.ToLowerInvariant()
        Dim fromAt = If(isDelete, 2, TopLevel(s, 3, "FROM"))
        If fromAt >= s.Count Then Return s
        Dim whereAt = TopLevel(s, fromAt + 1, "WHERE")
        Dim f = s.GetRange(fromAt + 1, whereAt - fromAt - 1)
        Dim isBreak = Function(k As Tok) k.Is("INNER", "LEFT", "RIGHT", "FULL", "CROSS", "JOIN", "WHERE") OrElse k.IsOp(",")
        ' find the table reference named or aliased like the target
        Dim refAt = -1, refEnd = -1
        Dim d = 0
        For i = 0 To f.Count - 1
            If f(i).IsOp("(") Then d += 1
            If f(i).IsOp(")") Then d -= 1
            If d <> 0 OrElse Not (i = 0 OrElse f(i - 1).Is("JOIN") OrElse f(i - 1).IsOp(",")) Then Continue For
            Dim e = i + 1
            While e + 1 < f.Count AndAlso f(e).IsOp(".") : e += 2 : End While
            Dim hasAlias = e < f.Count AndAlso Not isBreak(f(e)) AndAlso Not f(e).Is("ON", "WITH")
            If hasAlias AndAlso f(e).Is("AS") Then e += 1
            Dim name = If(hasAlias, f(e).Text, f(e - 1).Text).ToLowerInvariant()
            If name = tgt Then refAt = i : refEnd = If(hasAlias, e + 1, e) : Exit For
        Next
        If refAt < 0 Then Return s
        Dim target = f.GetRange(refAt, refEnd - refAt)
        Dim conds As New List(Of List(Of Tok))
        Dim rest As New List(Of Tok)
        Dim onEnd = Function(from As Integer) As Integer
                        Dim dd = 0
                        For j = from To f.Count - 1
                            If f(j).IsOp("(") Then dd += 1
                            If f(j).IsOp(")") Then dd -= 1
                            If dd = 0 AndAlso isBreak(f(j)) Then Return j
                        Next
                        Return f.Count
                    End Function
        If refAt = 0 Then
            Dim j = refEnd
            If j < f.Count AndAlso f(j).IsOp(",") Then
                rest = f.Skip(j + 1).ToList()
            ElseIf j < f.Count Then
                Dim joinAt = TopLevel(f, j, "JOIN")
                Dim onAt = TopLevel(f, joinAt, "ON")
                Dim e = onEnd(onAt + 1)
                rest = f.GetRange(joinAt + 1, onAt - joinAt - 1).Concat(f.Skip(e)).ToList()
                conds.Add(f.GetRange(onAt + 1, e - onAt - 1))
            End If
        Else
            Dim startAt = refAt - 1
            While startAt > 0 AndAlso f(startAt - 1).Is("INNER", "LEFT", "RIGHT", "OUTER", "FULL", "CROSS") : startAt -= 1 : End While
            If f(refAt - 1).IsOp(",") Then startAt = refAt - 1
            Dim e = refEnd
            If e < f.Count AndAlso f(e).Is("ON") Then
                Dim ce = onEnd(e + 1)
                conds.Add(f.GetRange(e + 1, ce - e - 1))
                e = ce
            End If
            rest = f.Take(startAt).Concat(f.Skip(e)).ToList()
        End If
        If whereAt < s.Count Then conds.Add(s.Skip(whereAt + 1).ToList())
        Dim w = Function(x As String) New Tok With {.Kind = "w"c, .Text = x}
        Dim op = Function(x As String) New Tok With {.Kind = "o"c, .Text = x}
        Dim r As New List(Of Tok)
        Dim tableToks = target.TakeWhile(Function(k) Not k.Is("AS")).ToList()
        If target.Count > 1 AndAlso Not target(target.Count - 1).Is("AS") Then tableToks = target.Take(target.Count - 1).Where(Function(k) Not k.Is("AS")).ToList()
        If target.Count = 1 Then tableToks = target
        r.AddRange(If(isDelete, {w("DELETE"), w("FROM")}, {w("UPDATE")}))
        r.AddRange(tableToks)
        If target.Count > 1 Then r.Add(w("AS")) : r.Add(target(target.Count - 1))
        If Not isDelete Then
            ' SET a.x = .. -> SET x = ..
            Dim dd = 0
            For j = 2 To fromAt - 1
                If s(j).IsOp("(") Then dd += 1
                If s(j).IsOp(")") Then dd -= 1
                If dd = 0 AndAlso j + 2 < fromAt AndAlso (s(j - 1).Is("SET") OrElse s(j - 1).IsOp(",")) AndAlso s(j + 1).IsOp(".") AndAlso
                   s(j).Text.ToLowerInvariant() = tgt Then Continue For
                If dd = 0 AndAlso s(j).IsOp(".") AndAlso j > 2 AndAlso s(j - 1).Text.ToLowerInvariant() = tgt AndAlso
                   (s(j - 2).Is("SET") OrElse s(j - 2).IsOp(",")) Then Continue For
                r.Add(s(j))
            Next
        End If
        If rest.Count > 0 Then r.Add(w(If(isDelete, "USING", "FROM"))) : r.AddRange(rest)
        If conds.Count > 0 Then
            r.Add(w("WHERE"))
            For k = 0 To conds.Count - 1
                If k > 0 Then r.Add(w("AND"))
                r.Add(op("(")) : r.AddRange(conds(k)) : r.Add(op(")"))
            Next
        End If
        Return r
    End Function

    Private Function Emit(t As List(Of Tok), from As Integer, till As Integer) As String
        Dim o As New StringBuilder()
        Dim limits As New Dictionary(Of Integer, String)
        Dim depth = 0
        Dim add = Sub(s As String)
                      If o.Length > 0 AndAlso o(o.Length - 1) <> "."c AndAlso s <> "." Then o.Append(" "c)
                      o.Append(s)
                  End Sub
        Dim i = from
        While i < till
            Dim k = t(i)
            Dim nx = If(i + 1 < till, t(i + 1), New Tok With {.Kind = "o"c, .Text = ""})
            Dim u = k.Up
            Dim isName = k.Kind = "w"c OrElse k.Kind = "i"c
            ' names: db.dbo.x, db..x, dbo.x, sys.x, INFORMATION_SCHEMA.x
            If isName AndAlso nx.IsOp(".") AndAlso i + 2 < till Then
                Dim a = k.Text.ToLowerInvariant()
                If i + 3 < till AndAlso ((t(i + 2).Kind <> "o"c AndAlso t(i + 2).Text.ToLowerInvariant() = "dbo" AndAlso t(i + 3).IsOp(".")) OrElse t(i + 2).IsOp(".")) Then
                    Dim j = If(t(i + 2).IsOp("."), i + 3, i + 4)
                    If j < till AndAlso t(j).Kind = "t"c Then
                        add(Ident(t(j).Text))
                    ElseIf a = "tempdb" Then
                        add(Ident(t(j).Text))
                    Else
                        add(Ident(a)) : add(".") : add(Ident(t(j).Text))
                    End If
                    i = j + 1 : Continue While
                End If
                If a = "dbo" Then i += 2 : Continue While
                If a = "sys" OrElse a = "information_schema" Then
                    add("compat." & a & "_" & t(i + 2).Text.ToLowerInvariant())
                    i += 3 : Continue While
                End If
            End If
            Select Case k.Kind
                Case "s"c
                    add(k.Text)
                Case "n"c
                    add(k.Text)
                Case "i"c
                    If ddl AndAlso i > from AndAlso (t(i - 1).Kind = "w"c OrElse t(i - 1).Kind = "i"c) AndAlso IsType(t, i) Then
                        add(MapType(t, i))
                    Else
                        add(Ident(k.Text))
                    End If
                Case "t"c
                    add(Ident(k.Text))
                Case "v"c
                    Dim vu = k.Text.ToUpperInvariant()
                    If vu = "@@IDENTITY" Then
                        add("lastval()")
                    ElseIf vu = "@@ROWCOUNT" Then
                        ' @@ROWCOUNT becomes the number handed to the constructor, the same
                        ' everywhere in the statement, not a count refreshed after each statement
                        ' as in SQL Server.
                        add(RowCount.ToString())
                    ElseIf vu = "@@TRANCOUNT" OrElse vu = "@@ERROR" Then
                        ' Both are always 0 here, whereas SQL Server gives the number of open
                        ' transactions and the error number of the last statement.
                        add("0")
                    ElseIf vu = "@@SPID" Then
                        add("pg_backend_pid()")
                    ElseIf vu = "@@VERSION" Then
                        add("'Microsoft SQL Server (LORVAVEX stand-in over PostgreSQL)'")
                    Else
                        add(bind(k.Text.Substring(1)))
                    End If
                Case "o"c
                    If k.Text = "(" Then
                        depth += 1
                        add("(")
                    ElseIf k.Text = ")" Then
                        If limits.ContainsKey(depth) Then add("LIMIT " & limits(depth)) : limits.Remove(depth)
                        depth -= 1
                        add(")")
                    Else
                        add(k.Text)
                    End If
                Case Else ' word
                    If u = "TOP" AndAlso i > from AndAlso (t(i - 1).Is("SELECT", "DISTINCT", "ALL")) Then
                        Dim n As String
                        If nx.IsOp("(") Then
                            Dim c = FindClose(t, i + 1)
                            n = Emit(t, i + 2, c)
                            i = c + 1
                        Else
                            n = If(nx.Kind = "v"c, bind(nx.Text.Substring(1)), nx.Text)
                            i += 2
                        End If
                        ' PERCENT is skipped, so TOP 10 PERCENT yields LIMIT 10 rows rather than
                        ' ten percent of the rows as in SQL Server.
                        If i < till AndAlso t(i).Is("PERCENT") Then i += 1
                        limits(depth) = n
                        Continue While
                    ElseIf (u = "WITH" AndAlso nx.IsOp("(") AndAlso i + 2 < till AndAlso (t(i + 2).Is("NOLOCK", "ROWLOCK", "UPDLOCK", "READPAST", "HOLDLOCK", "TABLOCK", "INDEX") OrElse ddl)) Then
                        ' Table hints are removed and have no effect on locking; inside DDL any
                        ' WITH ( .. ) list is removed whatever it holds.
                        i = FindClose(t, i + 1) + 1 : Continue While
                    ElseIf u = "COLLATE" Then
                        ' COLLATE and the collation name after it are dropped, so the comparison
                        ' uses the column's own collation instead of the one SQL Server would
                        ' apply.
                        i += 2 : Continue While
                    ElseIf u = "CONVERT" AndAlso nx.IsOp("(") Then
                        Dim c = FindClose(t, i + 1)
                        Dim a = Args(t, i + 1, c)
                        Dim ti = a(0).Item1
                        Dim pgType = MapType(t, ti)
                        If pgType Is Nothing Then pgType = Emit(t, a(0).Item1, a(0).Item2)
                        ' Only the first two CONVERT arguments are used. A third, the style SQL
                        ' Server applies when formatting dates and numbers as text, is ignored.
                        add("CAST((" & Emit(t, a(1).Item1, a(1).Item2) & ") AS " & pgType & ")")
                        i = c + 1 : Continue While
                    ElseIf (u = "DATEADD" OrElse u = "DATEDIFF" OrElse u = "DATEPART" OrElse u = "DATENAME") AndAlso nx.IsOp("(") Then
                        Dim c = FindClose(t, i + 1)
                        Dim a = Args(t, i + 1, c)
                        Dim parts As New List(Of String) From {"'" & t(a(0).Item1).Text.Trim("'"c).ToUpperInvariant() & "'"}
                        For Each r In a.Skip(1)
                            Dim e = Emit(t, r.Item1, r.Item2)
                            parts.Add(If(u = "DATEADD" AndAlso parts.Count = 1, e, "(" & e & ")::text"))
                        Next
                        add(If(u = "DATENAME", "datepart", u.ToLowerInvariant()) & "(" & String.Join(", ", parts) & ")")
                        i = c + 1 : Continue While
                    ElseIf (u = "YEAR" OrElse u = "MONTH" OrElse u = "DAY") AndAlso nx.IsOp("(") Then
                        Dim c = FindClose(t, i + 1)
                        ' as DATEPART(u, x), the same expression for a GROUP BY that names one and a select list the other
                        add("datepart('" & u & "', (" & Emit(t, i + 2, c) & ")::text)")
                        i = c + 1 : Continue While
                    ElseIf u = "COUNT" AndAlso nx.IsOp("(") Then
                        Dim c = FindClose(t, i + 1)
                        add("CAST(count(" & Emit(t, i + 2, c) & ") AS int)")
                        i = c + 1 : Continue While
                    ElseIf u = "SCOPE_IDENTITY" AndAlso nx.IsOp("(") Then
                        ' SCOPE_IDENTITY and @@IDENTITY both become lastval(), the last sequence
                        ' value of the session. Unlike in SQL Server, SCOPE_IDENTITY here does not
                        ' ignore values generated in triggers or other scopes.
                        add("lastval()")
                        i = FindClose(t, i + 1) + 1 : Continue While
                    ElseIf u = "TABLE" AndAlso i > from AndAlso t(i - 1).Is("CREATE") AndAlso nx.Kind = "t"c Then
                        add("TEMP TABLE")
                    ElseIf u = "INTO" AndAlso nx.Kind = "t"c AndAlso Not t(from).Is("INSERT") Then
                        add("INTO TEMP TABLE")
                    ElseIf u = "DELETE" AndAlso i = from AndAlso Not nx.Is("FROM") Then
                        add("DELETE FROM")
                    ElseIf ddl AndAlso u = "IDENTITY" Then
                        ' numeric(p,0) / decimal(p,0) IDENTITY: PostgreSQL's identity columns are integers.
                        Dim whole = System.Text.RegularExpressions.Regex.Match(o.ToString(), "(numeric|decimal)\s*\(\s*\d+\s*(,\s*0\s*)?\)\s*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        If whole.Success Then o.Length = whole.Index : add("bigint")
                        ' IDENTITY(seed, increment) loses its arguments, so the column counts from
                        ' 1 by 1 whatever seed and step the T-SQL named.
                        add("GENERATED BY DEFAULT AS IDENTITY")
                        If nx.IsOp("(") Then i = FindClose(t, i + 1)
                    ElseIf ddl AndAlso (u = "CLUSTERED" OrElse u = "NONCLUSTERED" OrElse u = "ASC" OrElse u = "DESC") Then
                        ' dropped
                    ElseIf ddl AndAlso (u = "ON" OrElse u = "TEXTIMAGE_ON") AndAlso (nx.Text.ToUpperInvariant() = "PRIMARY") Then
                        i += 1
                    ElseIf i > from AndAlso (ddl OrElse (t(i - 1).Is("AS") AndAlso (nx.IsOp("(") OrElse nx.IsOp(")")))) AndAlso (t(i - 1).Kind = "w"c OrElse t(i - 1).Kind = "i"c OrElse t(i - 1).Kind = "v"c) AndAlso IsType(t, i) Then
                        Dim j = i
                        add(MapType(t, j))
                        i = j
                    Else
                        add(k.Text)
                    End If
            End Select
            i += 1
        End While
        If limits.ContainsKey(depth) Then add("LIMIT " & limits(depth))
        Return o.ToString()
    End Function
End Class
