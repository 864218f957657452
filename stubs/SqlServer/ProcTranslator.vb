' Stands in for Microsoft SQL Server's CREATE / ALTER PROCEDURE (the procedures that users write in T-SQL, e.g. the
' calculation concepts that 046 CLS_ProceduresDbBAL creates as usp_Name): a PostgreSQL function of the same name, its
' @parameters named without @ (OUTPUT ones as OUT), its body in PL/pgSQL. The body may hold DECLARE, SET @x = ..,
' SELECT @x = .. FROM .., IF / ELSE / WHILE with BEGIN .. END or one statement, RETURN, INSERT / UPDATE / DELETE, and
' SELECTs that return rows (refcursors, as the procedures in db/ return result sets). Each piece of SQL goes through
' SqlTranslator; parameters are written qualified with the function's name and variables with the block's label, so
' that they are not taken for columns.

Public Class ProcTranslator
    Private Const Label As String = "body"
    Public ReadOnly Schema, Name, Sql As String
    Private ReadOnly func As String
    Private ReadOnly params As New HashSet(Of String)
    Private ReadOnly locals As New HashSet(Of String)
    Private ReadOnly decls As New StringBuilder()
    Private ReadOnly out As New StringBuilder()
    Private ReadOnly hasOut As Boolean
    Private cursors As Integer
    Private ReadOnly stmts As List(Of List(Of Tok))

    ''' <summary>s: CREATE|ALTER PROC[EDURE] name [(] @p type [= default] [OUTPUT], ... [)] [WITH ..] AS body.</summary>
    Public Sub New(s As List(Of Tok), defaultSchema As String)
        Dim i = 2
        Dim parts = ReadName(s, i)
        Name = parts(parts.Count - 1)
        Schema = If(parts.Count >= 3, parts(0).ToLowerInvariant(), defaultSchema)
        func = SqlTranslator.Ident(Name)
        Dim args As New List(Of String)
        Dim defaulted = False
        If i < s.Count AndAlso s(i).IsOp("(") Then i += 1
        While i < s.Count AndAlso s(i).Kind = "v"c
            Dim p = s(i).Text.TrimStart("@"c).ToLowerInvariant()
            i += 1
            If i < s.Count AndAlso s(i).Is("AS") Then i += 1
            Dim type = PgType(s, i)
            Dim def As String = Nothing, isOut = False
            While i < s.Count AndAlso Not (s(i).IsOp(",") OrElse s(i).IsOp(")") OrElse s(i).Is("AS", "WITH", "FOR"))
                If s(i).Is("OUTPUT", "OUT") Then isOut = True
                If s(i).IsOp("=") Then
                    Dim e = i + 1
                    While e < s.Count AndAlso Not (s(e).IsOp(",") OrElse s(e).IsOp(")") OrElse s(e).Is("AS", "WITH", "FOR", "OUTPUT", "OUT", "READONLY")) : e += 1 : End While
                    def = Expr(s.GetRange(i + 1, e - i - 1))
                    i = e - 1
                End If
                i += 1
            End While
            If isOut Then
                hasOut = True
                args.Add("OUT " & SqlTranslator.Ident(p) & " " & type)
            Else
                defaulted = defaulted OrElse def IsNot Nothing
                args.Add(SqlTranslator.Ident(p) & " " & type & If(defaulted, " DEFAULT " & If(def, "NULL"), ""))
            End If
            params.Add(p)
            If i < s.Count AndAlso s(i).IsOp(",") Then i += 1
        End While
        If i < s.Count AndAlso s(i).IsOp(")") Then i += 1
        While i < s.Count AndAlso Not (s(i).Is("AS") AndAlso Not s(i - 1).Is("EXEC", "EXECUTE")) : i += 1 : End While ' WITH RECOMPILE, ..
        If i >= s.Count Then Throw New ApplicationException("Incorrect syntax near '" & Name & "': AS expected.")
        stmts = SqlTranslator.Split(s.Skip(i + 1).ToList())
        Dim k = 0
        While k < stmts.Count : k = Statement(k) : End While
        Dim body = "#variable_conflict use_column" & vbLf & "<<" & Label & ">>" & vbLf & "DECLARE" & vbLf & decls.ToString() &
                   "BEGIN" & vbLf & out.ToString() & "END " & Label & ";"
        Sql = "CREATE FUNCTION " & SqlTranslator.Ident(Schema) & "." & func & "(" & String.Join(", ", args) & ")" &
              If(hasOut, "", If(cursors > 0, " RETURNS SETOF refcursor", " RETURNS void")) &
              " LANGUAGE plpgsql AS '" & body.Replace("'", "''") & "'"
    End Sub

    ''' <summary>[db.][dbo.]name at s(i) (db..name too); i moves past it.</summary>
    Public Shared Function ReadName(s As List(Of Tok), ByRef i As Integer) As List(Of String)
        If i >= s.Count OrElse (s(i).Kind <> "w"c AndAlso s(i).Kind <> "i"c) Then Throw New ApplicationException("Incorrect syntax: procedure name expected.")
        Dim parts As New List(Of String) From {s(i).Text}
        i += 1
        While i + 1 < s.Count AndAlso s(i).IsOp(".")
            i += 1
            If s(i).IsOp(".") Then parts.Add("dbo") : Continue While
            parts.Add(s(i).Text)
            i += 1
        End While
        Return parts
    End Function

    ''' <summary>Writes statement i (with its body when IF / WHILE / BEGIN); returns the index of the next one.</summary>
    Private Function Statement(i As Integer) As Integer
        Dim s = stmts(i)
        If s(0).Is("IF") Then
            Line("IF " & Expr(s.Skip(1).ToList()) & " THEN")
            Dim j = Block(i + 1)
            If j < stmts.Count AndAlso stmts(j)(0).Is("ELSE") Then
                Line("ELSE")
                j = Block(j + 1)
            End If
            Line("END IF;")
            Return j
        ElseIf s(0).Is("WHILE") Then
            Line("WHILE " & Expr(s.Skip(1).ToList()) & " LOOP")
            Dim j = Block(i + 1)
            Line("END LOOP;")
            Return j
        ElseIf s(0).Is("BEGIN") AndAlso s.Count = 1 Then
            Line("BEGIN")
            Dim j = Block(i)
            Line("END;")
            Return j
        ElseIf s(0).Is("DECLARE") Then
            Declaration(s)
        ElseIf s(0).Is("SET") AndAlso s.Count > 3 AndAlso s(1).Kind = "v"c Then
            Dim value = If(s(2).IsOp("="), s.Skip(3), {s(1), s(2)}.Concat(s.Skip(4))) ' SET @x += 1
            Line(Variable(s(1).Text.Substring(1)) & " := " & Expr(value.ToList()) & ";")
        ElseIf s(0).Is("RETURN") Then
            Line("RETURN;")
        ElseIf s(0).Is("SELECT") Then
            Line(SelectStatement(s))
        ElseIf s(0).Is("EXEC", "EXECUTE") AndAlso s.Count > 1 AndAlso s(1).Kind <> "v"c Then
            Line(ExecStatement(s))
        ElseIf Not s(0).Is("END", "ELSE", "PRINT", "SET", "BEGIN", "COMMIT", "ROLLBACK", "GO") Then
            ' SET NOCOUNT and other options, BEGIN TRAN / COMMIT: the function runs in one transaction
            Line(Expr(s) & ";")
        End If
        Return i + 1
    End Function

    ''' <summary>The body of an IF / ELSE / WHILE: a BEGIN .. END block or one statement.</summary>
    Private Function Block(i As Integer) As Integer
        If i >= stmts.Count Then Return i
        If Not (stmts(i)(0).Is("BEGIN") AndAlso stmts(i).Count = 1) Then Return Statement(i)
        Dim j = i + 1
        While j < stmts.Count AndAlso Not stmts(j)(0).Is("END")
            j = Statement(j)
        End While
        Return j + 1
    End Function

    ''' <summary>SELECT @a = x, @b = y FROM .. -> SELECT x, y FROM .. INTO a, b; without assignments a result set.</summary>
    Private Function SelectStatement(s As List(Of Tok)) As String
        Dim listAt = 1
        If listAt < s.Count AndAlso s(listAt).Is("DISTINCT", "ALL") Then listAt += 1
        If listAt + 1 < s.Count AndAlso s(listAt).Is("TOP") Then
            listAt += 2
            If s(listAt - 1).IsOp("(") Then listAt = s.FindIndex(listAt, Function(x) x.IsOp(")")) + 1
        End If
        Dim targets As New List(Of String)
        Dim t As New List(Of Tok)
        Dim depth = 0
        For j = 0 To s.Count - 1
            If depth = 0 AndAlso s(j).Kind = "v"c AndAlso j + 1 < s.Count AndAlso s(j + 1).IsOp("=") AndAlso (j = listAt OrElse s(j - 1).IsOp(",")) Then
                targets.Add(Variable(s(j).Text.Substring(1)))
                j += 1
                Continue For
            End If
            If s(j).IsOp("(") Then depth += 1
            If s(j).IsOp(")") Then depth -= 1
            t.Add(s(j))
        Next
        ' SELECT .. INTO #t FROM ..: PL/pgSQL reads SELECT INTO as variables, so the table comes from CREATE TEMP TABLE AS
        Dim into = t.FindIndex(Function(x) x.Is("INTO"))
        If targets.Count = 0 AndAlso into > 0 AndAlso into + 1 < t.Count AndAlso t(into + 1).Kind = "t"c Then
            Dim name = Expr(t.GetRange(into + 1, 1))
            t.RemoveRange(into, 2)
            Return "CREATE TEMP TABLE " & name & " AS " & Expr(t) & ";"
        End If
        Dim q = Expr(t)
        If targets.Count > 0 Then Return q & " INTO " & String.Join(", ", targets) & ";"
        If hasOut Then Return "PERFORM " & q.Substring(6) & ";"
        cursors += 1
        Dim c = "rs$" & cursors
        decls.Append("  " & c & " refcursor;" & vbLf)
        Return c & " := NULL; OPEN " & c & " FOR " & q & "; RETURN NEXT " & c & ";"
    End Function

    ''' <summary>EXEC name [@p =] v, ..: calls the procedure's function; its result sets (refcursors) are this one's.</summary>
    Private Function ExecStatement(s As List(Of Tok)) As String
        Dim i = 1
        Dim parts = ReadName(s, i)
        Dim name = SqlTranslator.Ident(parts(parts.Count - 1))
        Dim args As New List(Of String)
        While i < s.Count
            Dim e = i, depth = 0
            While e < s.Count AndAlso Not (depth = 0 AndAlso s(e).IsOp(","))
                If s(e).IsOp("(") Then depth += 1
                If s(e).IsOp(")") Then depth -= 1
                e += 1
            End While
            If s(i).Kind = "v"c AndAlso i + 1 < e AndAlso s(i + 1).IsOp("=") Then
                args.Add(SqlTranslator.Ident(s(i).Text.TrimStart("@"c)) & " => " & Expr(s.GetRange(i + 2, e - i - 2)))
            Else
                args.Add(Expr(s.GetRange(i, e - i)))
            End If
            i = e + 1
        End While
        Dim fn = name & "(" & String.Join(", ", args) & ")"
        cursors += 1
        Return "IF (SELECT p.prorettype = 'refcursor'::regtype FROM pg_proc p WHERE p.proname = '" & name.Trim(""""c) & "' LIMIT 1) THEN " &
               "RETURN QUERY SELECT * FROM " & fn & "; ELSE PERFORM " & fn & "; END IF;"
    End Function

    ''' <summary>DECLARE @a int, @b varchar(10) = 'x': declared in the block, assigned where the DECLARE stands.</summary>
    Private Sub Declaration(s As List(Of Tok))
        Dim j = 1
        While j < s.Count AndAlso s(j).Kind = "v"c
            Dim n = s(j).Text.TrimStart("@"c).ToLowerInvariant()
            j += 1
            If j < s.Count AndAlso s(j).Is("AS") Then j += 1
            locals.Add(n)
            decls.Append("  " & SqlTranslator.Ident(n) & " " & PgType(s, j) & ";" & vbLf)
            Dim e = j, depth = 0
            While e < s.Count AndAlso Not (depth = 0 AndAlso s(e).IsOp(","))
                If s(e).IsOp("(") Then depth += 1
                If s(e).IsOp(")") Then depth -= 1
                e += 1
            End While
            If j < e AndAlso s(j).IsOp("=") Then Line(Variable(n) & " := " & Expr(s.GetRange(j + 1, e - j - 1)) & ";")
            j = e + 1
        End While
    End Sub

    ''' <summary>The T-SQL type at s(i) as a PostgreSQL type; i moves past it and its "(n)".</summary>
    Private Shared Function PgType(s As List(Of Tok), ByRef i As Integer) As String
        Dim t = If(i < s.Count, s(i).Text.ToUpperInvariant(), "")
        i += 1
        If i < s.Count AndAlso s(i).IsOp("(") Then i = s.FindIndex(i, Function(x) x.IsOp(")")) + 1
        If i = 0 Then i = s.Count
        Select Case t
            Case "INT", "INTEGER", "SMALLINT", "TINYINT", "BIT" : Return "integer"
            Case "BIGINT" : Return "bigint"
            Case "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY", "FLOAT", "REAL" : Return "numeric"
            Case "DATETIME", "DATE", "SMALLDATETIME", "DATETIME2" : Return "timestamp"
            Case Else : Return "citext"
        End Select
    End Function

    ''' <summary>@x in PL/pgSQL: a parameter qualified with the function's name, a variable with the block's label.</summary>
    Private Function Variable(name As String) As String
        Dim n = name.ToLowerInvariant()
        If params.Contains(n) Then Return func & "." & SqlTranslator.Ident(n)
        If locals.Contains(n) Then Return Label & "." & SqlTranslator.Ident(n)
        Return SqlTranslator.Ident(n)
    End Function

    Private Function Expr(t As List(Of Tok)) As String
        Return New SqlTranslator(t, AddressOf Variable, 0).Translate(t)
    End Function

    Private Sub Line(text As String)
        out.Append("  ").Append(text).Append(vbLf)
    End Sub
End Class
