' Stands in for Microsoft SQL Server: one client connection. It logs the client in (Initial Catalog = schema),
' runs SQL batches, stored-procedure RPCs (= PostgreSQL functions, parameters by name), sp_executesql and bulk
' loads on PostgreSQL, and answers in TDS: rows, row counts and errors. CREATE / ALTER / DROP PROCEDURE make and
' drop those functions (ProcTranslator). Output parameters of an RPC come back as RETURNVALUE tokens: the function's
' OUT parameters by name, else the value sent.
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

''' <summary>
''' Serves one TDS client connection on top of a single PostgreSQL connection: each request message
''' is read, turned into PostgreSQL commands, and answered with one response message; every answer
''' except the pre-login reply ends with a DONE token. Batches go through a small statement
''' interpreter whose variables live in vars, which each RunBatch call replaces. Procedures resolve
''' to PostgreSQL functions through a per-session cache that is cleared whenever any session
''' creates, alters or drops a procedure. Where this differs from SQL Server is noted at the lines
''' below.
''' </summary>
Public Class TdsSession
    Private ReadOnly client As TcpClient
    Private packets As TdsPackets
    Private pg As NpgsqlConnection
    Private schema As String = "public"
    Private resp As TdsResponse
    Private doneToken As Byte = &HFD
    Private vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private rowCount As Long
    Private userTran, browse, fmtOnly As Boolean
    Private bulkTable As String
    Private ReadOnly procs As New Dictionary(Of String, ProcInfo)(StringComparer.OrdinalIgnoreCase)
    Private Shared procGeneration As Integer ' counts CREATE / ALTER / DROP PROCEDURE: every session's procs go stale
    Private seenGeneration As Integer

    ''' <summary>A T-SQL variable's value computed by PostgreSQL: passed back with its type.</summary>
    Private Class Typed
        Public Value As Object
    End Class

    Private Class ProcInfo
        Public Schema, Name, Returns As String
        Public ArgNames, ArgTypes As String()
        Public HasOut As Boolean ' OUT parameters: the function returns one row of them
    End Class

    Public Sub New(c As TcpClient)
        client = c
    End Sub

    Public Sub Run()
        Try
            packets = New TdsPackets(client.GetStream())
            Do
                Dim type As Byte, status As Byte
                Dim msg = packets.ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                resp = New TdsResponse()
                doneToken = &HFD
                If (status And &H18) <> 0 AndAlso pg IsNot Nothing Then ResetSession()
                Select Case type
                    Case 18 : packets.WriteMessage(4, PreLoginReply()) : Continue Do
                    Case 16 : Login(msg)
                    Case 1 : Batch(msg)
                    Case 3 : Rpc(msg)
                    Case 7 : BulkLoad(msg)
                    Case 14 : TransactionManager(msg)
                    Case 6 : resp.Done(&HFD, TdsResponse.DoneAttn, 0, 0)
                    Case Else : resp.Error("Unsupported TDS message type " & type, 50000) : resp.Done(&HFD, TdsResponse.DoneError, 0, 0)
                End Select
                If Not resp.HasDone Then resp.Done(&HFD, 0, 0, -1)
                packets.WriteMessage(4, resp.ToArray())
            Loop
        Catch ex As Exception
            Console.Error.WriteLine("session: " & ex.ToString())
        Finally
            pg?.Dispose()
            client.Close()
        End Try
    End Sub

    ' ---- pre-login and login ----
    Private Shared Function PreLoginReply() As Byte()
        Dim options = {(CByte(0), New Byte() {16, 0, 0, 0, 0, 0}), (CByte(1), New Byte() {2}), (CByte(2), New Byte() {0}),
                       (CByte(3), New Byte() {}), (CByte(4), New Byte() {0})}
        Dim head As New List(Of Byte)
        Dim body As New List(Of Byte)
        Dim offset = options.Length * 5 + 1
        For Each o In options
            head.AddRange({o.Item1, CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(o.Item2.Length)})
            body.AddRange(o.Item2)
            offset += o.Item2.Length
        Next
        head.Add(&HFF)
        Return head.Concat(body).ToArray()
    End Function

    Private Sub Login(msg As Byte())
        Dim r As New TdsReader(msg)
        Dim size = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(msg, 8)))
        Dim db = r.LoginField(68)
        ' SQL Server authentication: the login's password must be the PostgreSQL role's (any login name).
        If r.LoginPassword() <> New NpgsqlConnectionStringBuilder(Program.PgConnString).Password Then
            resp.Error("Login failed for user '" & r.LoginField(40) & "'.", 18456)
            resp.Done(&HFD, TdsResponse.DoneError, 0, 0)
            Return
        End If
        schema = If(db = "" OrElse {"master", "tempdb", "model", "msdb"}.Contains(db.ToLowerInvariant()), "public", db.ToLowerInvariant())
        pg = New NpgsqlConnection(Program.PgConnString)
        pg.Open()
        Using c As New NpgsqlCommand("SELECT count(*) FROM pg_namespace WHERE nspname = $1", pg)
            c.Parameters.Add(New NpgsqlParameter With {.Value = schema})
            If CLng(c.ExecuteScalar()) = 0 Then
                resp.Error("Cannot open database """ & db & """ requested by the login. The login failed.", 4060)
                resp.Done(&HFD, TdsResponse.DoneError, 0, 0)
                Return
            End If
        End Using
        PgExec("SET search_path = " & SqlTranslator.Ident(schema) & ", compat, public")
        resp.EnvChange(1, If(db = "", "master", db), "master")
        resp.CollationChange()
        resp.LoginAck()
        resp.EnvChange(4, size.ToString(), "4096")
        resp.Done(&HFD, 0, 0, 0)
        packets.PacketSize = size
    End Sub

    Private Sub ResetSession()
        If userTran Then PgExec("ROLLBACK") : userTran = False
        PgExec("DISCARD TEMP")
        browse = False : fmtOnly = False
    End Sub

    ' ---- requests ----
    ''' <summary>Transaction manager request (SqlConnection.BeginTransaction, SqlTransaction.Commit / Rollback): the session's
    ''' PostgreSQL transaction, as BEGIN TRAN / COMMIT / ROLLBACK in a batch; the client gets its transaction descriptor.</summary>
    Private Sub TransactionManager(msg As Byte())
        Dim r As New TdsReader(msg)
        r.SkipAllHeaders()
        Dim request = r.ReadUInt16()
        ' The transaction descriptor is fixed at 1 for every transaction, whereas SQL Server hands
        ' out a distinct descriptor for each transaction.
        Dim descriptor = BitConverter.GetBytes(1L)
        Try
            Select Case request
                Case 5 ' TM_BEGIN_XACT
                    If Not userTran Then PgExec("BEGIN")
                    userTran = True
                    resp.EnvChangeBinary(8, descriptor, New Byte() {})
                Case 7, 8 ' TM_COMMIT_XACT, TM_ROLLBACK_XACT
                    If userTran Then PgExec(If(request = 7, "COMMIT", "ROLLBACK"))
                    userTran = False
                    resp.EnvChangeBinary(CByte(If(request = 7, 9, 10)), New Byte() {}, descriptor)
                Case Else
                    Throw New ApplicationException("Unsupported transaction manager request " & request)
            End Select
            resp.Done(&HFD, 0, 0, -1)
        Catch ex As Exception
            SendError(ex)
        End Try
    End Sub

    Private Sub Batch(msg As Byte())
        Dim r As New TdsReader(msg)
        r.SkipAllHeaders()
        Dim text = r.ReadUnicode((msg.Length - r.Pos) \ 2)
        Program.Log("batch: " & text)
        Dim m = Regex.Match(text, "^\s*select @@trancount; SET FMTONLY ON select \* from (.+?) SET FMTONLY OFF", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim ib = Regex.Match(text, "^\s*insert bulk (.+?) \(", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Try
            If m.Success Then
                BulkMetadata(TableName(m.Groups(1).Value))
            ElseIf ib.Success Then
                bulkTable = TableName(ib.Groups(1).Value)
            Else
                RunBatch(text, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase))
            End If
        Catch ex As Exception
            SendError(ex)
        End Try
    End Sub

    Private Sub Rpc(msg As Byte())
        doneToken = &HFF
        Dim r As New TdsReader(msg)
        r.SkipAllHeaders()
        Dim nameLen = r.ReadUInt16()
        Dim name As String
        If nameLen = &HFFFF Then
            Dim id = r.ReadUInt16()
            ' Of the numbered system procedures, only sp_executesql is known. Others that SQL
            ' Server accepts by id, such as sp_prepare or sp_execute, become a name that FindProc
            ' cannot find, so the call fails.
            name = If(id = 10, "sp_executesql", "procid " & id)
        Else
            name = r.ReadUnicode(nameLen)
        End If
        ' The RPC option flags are read and then ignored. Requests for recompilation or for no
        ' metadata therefore have no effect here, unlike SQL Server.
        r.ReadUInt16() ' option flags
        Dim args As New List(Of (String, Object))
        Dim outs As New List(Of (Integer, String, TdsColumn)) ' output parameters (status fByRefValue): ordinal, name as sent, type
        While Not r.AtEnd AndAlso r.Peek() <> &H80 AndAlso r.Peek() <> &HFF AndAlso r.Peek() <> &HFE
            Dim pn = r.ReadBVarChar()
            Dim status = r.ReadByte()
            Dim c = r.ReadTypeInfo()
            If (status And 1) <> 0 Then outs.Add((args.Count, pn, c))
            args.Add((pn.TrimStart("@"c), r.ReadValue(c)))
        End While
        Dim failed = False
        Dim outValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Try
            If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Dim ps As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For Each a In args.Skip(2) : ps(a.Item1) = a.Item2 : Next
                Program.Log("sp_executesql: " & CStr(args(0).Item2) & " | " & String.Join(", ", ps.Select(Function(p) p.Key & "=" & Convert.ToString(p.Value))))
                ' As in SQL Server, SET FMTONLY / NO_BROWSETABLE inside sp_executesql last only for its batch.
                Dim antes = (browse, fmtOnly)
                failed = Not RunBatch(CStr(args(0).Item2), ps)
                browse = antes.Item1 : fmtOnly = antes.Item2
                outValues = ps
            Else
                Program.Log("rpc: " & name & " " & String.Join(", ", args.Select(Function(p) p.Item1 & "=" & Convert.ToString(p.Item2))))
                CallProcedure(name, args, Nothing, If(outs.Count > 0, outValues, Nothing))
            End If
        Catch ex As Exception
            SendError(ex)
            failed = True
        End Try
        ' The return status is always 0. A procedure's RETURN value, which SQL Server passes back
        ' in this token, is never sent.
        resp.ReturnStatus(0)
        For Each o In outs ' as SQL Server: the value the procedure left, else the one sent
            Dim v As Object = Nothing
            If Not outValues.TryGetValue(o.Item2.TrimStart("@"c), v) Then v = args(o.Item1).Item2
            If TypeOf v Is Typed Then v = CType(v, Typed).Value
            resp.ReturnValue(o.Item1, o.Item2, AsDeclared(o.Item3, v))
        Next
        resp.Done(&HFE, If(failed, TdsResponse.DoneError, 0US), 0, 0)
    End Sub

    ''' <summary>An output value in the type the client gave its parameter (PostgreSQL's types differ: float OUT is numeric).</summary>
    Private Shared Function AsDeclared(c As TdsColumn, v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return v
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Try
            Select Case c.Type
                Case &H6D, &H3E, &H3B : Return Convert.ToDouble(v, inv)
                Case &H6A, &H6C, &H6E, &H3C, &H7A : Return Convert.ToDecimal(v, inv)
                Case &H7F : Return Convert.ToInt64(v, inv)
                Case &H26, &H38 : Return If(c.MaxLen = 8, CObj(Convert.ToInt64(v, inv)), Convert.ToInt32(v, inv))
                Case &H68, &H32 : Return Convert.ToBoolean(v, inv)
                Case &HE7, &HEF, &HA7, &HAF : Return Convert.ToString(v, inv)
            End Select
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
        End Try
        Return v
    End Function

    Private Sub SendError(ex As Exception)
        Dim pe = TryCast(ex, PostgresException)
        Dim text = If(pe IsNot Nothing, pe.MessageText, ex.Message)
        Program.Log("error: " & text)
        If pe Is Nothing AndAlso Not TypeOf ex Is ApplicationException Then Console.Error.WriteLine(ex.ToString())
        ' Only PostgreSQL's undefined-table state is mapped to a SQL Server error number (208).
        ' Every other failure, including a missing procedure, is sent as 50000 rather than the
        ' number SQL Server would use.
        resp.Error(text, If(pe IsNot Nothing AndAlso pe.SqlState = "42P01", 208, 50000))
        resp.Done(doneToken, TdsResponse.DoneError, 0, 0)
        ' Any error ends an open user transaction with ROLLBACK. SQL Server, with XACT_ABORT off,
        ' leaves the transaction open after most statement-level errors.
        If userTran Then
            Try : PgExec("ROLLBACK") : Catch : End Try
            userTran = False
        End If
    End Sub

    ' ---- batches: a small interpreter for IF / ELSE / BEGIN..END / WHILE / DECLARE / SET ----
    ''' <summary>Runs a T-SQL batch; False when a statement failed (its error is already in the response).</summary>
    Private Function RunBatch(text As String, params As Dictionary(Of String, Object)) As Boolean
        vars = params
        rowCount = 0
        Dim stmts = SqlTranslator.Split(SqlTranslator.Tokenize(text))
        Try
            Dim i = 0
            While i < stmts.Count
                ExecOne(stmts, i, True)
            End While
            Return True
        Catch ex As Exception
            SendError(ex)
            Return False
        End Try
    End Function

    Private Sub ExecOne(stmts As List(Of List(Of Tok)), ByRef i As Integer, run As Boolean)
        Dim s = stmts(i)
        If s(0).Is("IF") Then
            Dim cond = run AndAlso EvalCond(s.Skip(1).ToList())
            i += 1
            If i < stmts.Count Then ExecOne(stmts, i, cond)
            If i < stmts.Count AndAlso stmts(i)(0).Is("ELSE") Then
                i += 1
                If i < stmts.Count Then ExecOne(stmts, i, run AndAlso Not cond)
            End If
        ElseIf s(0).Is("WHILE") Then
            Dim bodyAt = i + 1
            While run AndAlso EvalCond(s.Skip(1).ToList())
                Dim j = bodyAt
                ExecOne(stmts, j, True)
            End While
            i = bodyAt
            If i < stmts.Count Then ExecOne(stmts, i, False)
        ElseIf s(0).Is("BEGIN") AndAlso s.Count = 1 Then
            i += 1
            While i < stmts.Count AndAlso Not stmts(i)(0).Is("END")
                ExecOne(stmts, i, run)
            End While
            i += 1
        Else
            If run Then ExecStatement(s)
            i += 1
        End If
    End Sub

    Private Sub ExecStatement(s As List(Of Tok))
        Dim first = s(0).Up
        Dim second = If(s.Count > 1, s(1), New Tok With {.Kind = "o"c, .Text = ""})
        Select Case first
            Case "DECLARE"
                Dim j = 1
                While j < s.Count
                    Dim name = s(j).Text.TrimStart("@"c)
                    Dim e = j + 1
                    Dim depth = 0
                    While e < s.Count AndAlso Not (depth = 0 AndAlso (s(e).IsOp(",") OrElse s(e).IsOp("=")))
                        If s(e).IsOp("(") Then depth += 1
                        If s(e).IsOp(")") Then depth -= 1
                        e += 1
                    End While
                    vars(name) = New Typed With {.Value = DBNull.Value}
                    If e < s.Count AndAlso s(e).IsOp("=") Then
                        Dim v = e + 1
                        e = v
                        While e < s.Count AndAlso Not (depth = 0 AndAlso s(e).IsOp(","))
                            If s(e).IsOp("(") Then depth += 1
                            If s(e).IsOp(")") Then depth -= 1
                            e += 1
                        End While
                        vars(name) = New Typed With {.Value = Eval(s.GetRange(v, e - v))}
                    End If
                    j = e + 1
                End While
            Case "SET"
                If second.Kind = "v"c AndAlso s.Count > 3 Then
                    Dim name = second.Text.TrimStart("@"c)
                    If s(2).IsOp("=") Then
                        vars(name) = New Typed With {.Value = Eval(s.Skip(3).ToList())}
                    Else ' SET @x += expr and the like
                        vars(name) = New Typed With {.Value = Eval(New List(Of Tok) From {second, s(2)}.Concat(s.Skip(4)).ToList())}
                    End If
                ElseIf second.Is("NO_BROWSETABLE") Then
                    browse = s.Count > 2 AndAlso s(2).Is("ON")
                ElseIf second.Is("FMTONLY") Then
                    fmtOnly = s.Count > 2 AndAlso s(2).Is("ON")
                End If
            ' PRINT sends no message and RETURN does not stop execution; both are passed over. SQL
            ' Server returns PRINT text as an informational message and ends the batch or
            ' procedure at RETURN.
            Case "PRINT", "GO", "RETURN", "END", "ELSE"
            Case "USE"
                ' USE switches the schema without checking that it exists, so a name with no
                ' schema still succeeds. SQL Server fails the statement for an unknown database.
                schema = second.Text.ToLowerInvariant()
                PgExec("SET search_path = " & SqlTranslator.Ident(schema) & ", compat, public")
                resp.EnvChange(1, second.Text, "")
            Case "BEGIN", "COMMIT", "ROLLBACK"
                If first = "BEGIN" Then
                    If Not userTran Then PgExec("BEGIN")
                    userTran = True
                ElseIf userTran Then
                    PgExec(first)
                    userTran = False
                End If
            Case "EXEC", "EXECUTE"
                ExecText(s, 1)
            Case Else
                If (first = "CREATE" OrElse first = "ALTER" OrElse first = "DROP") AndAlso second.Is("PROC", "PROCEDURE") Then
                    DefineProcedure(s)
                    Return
                End If
                If (first = "CREATE" OrElse first = "ALTER" OrElse first = "DROP") AndAlso second.Is("FUNCTION", "TRIGGER") Then
                    ' CREATE, ALTER and DROP of functions and triggers are only logged and change
                    ' nothing, whereas SQL Server would create, alter or drop the object.
                    Program.Log("skipped (functions and triggers are PostgreSQL's, in db/): " & first & " " & second.Text)
                    Return
                End If
                Dim listAt = If(second.Is("TOP") AndAlso s.Count > 3 AndAlso s(2).Kind = "n"c, 3, 1) ' SELECT TOP 1 @x = ..
                If first = "SELECT" AndAlso s(listAt).Kind = "v"c AndAlso s.Count > listAt + 1 AndAlso s(listAt + 1).IsOp("=") Then
                    SelectInto(s)
                    Return
                End If
                Dim execAt = s.FindIndex(Function(k) k.Is("EXEC", "EXECUTE"))
                If first = "INSERT" AndAlso execAt > 0 Then ' INSERT INTO #t EXEC sp ...
                    Dim head = s.Take(execAt).ToList()
                    ExecText(s, execAt + 1, Translator(head, New List(Of Object)).Translate(head))
                    Return
                End If
                Dim params As New List(Of Object)
                Dim tr = Translator(s, params)
                rowCount = RunPg(tr.Translate(s), params, tr.Names)
        End Select
    End Sub

    Private Function Translator(s As List(Of Tok), params As List(Of Object)) As SqlTranslator
        Dim index As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Return New SqlTranslator(s, Function(name As String)
                                        If Not index.ContainsKey(name) Then
                                            Dim v As Object = Nothing
                                            params.Add(If(vars.TryGetValue(name, v), v, DBNull.Value))
                                            index(name) = params.Count
                                        End If
                                        Return "$" & index(name)
                                    End Function, rowCount)
    End Function

    Private Function Eval(expr As List(Of Tok)) As Object
        Dim params As New List(Of Object)
        Dim tr = Translator(expr, params)
        Dim sql = "SELECT " & tr.Translate(expr)
        Using cmd = Command(sql, params)
            Dim v = cmd.ExecuteScalar()
            Return If(v, DBNull.Value)
        End Using
    End Function

    Private Function EvalCond(cond As List(Of Tok)) As Boolean
        Dim params As New List(Of Object)
        Dim tr = Translator(cond, params)
        Using cmd = Command("SELECT CASE WHEN " & tr.Translate(cond) & " THEN 1 ELSE 0 END", params)
            Return CInt(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>SELECT @a = x, @b = y FROM ...: the variables take the last row's values.</summary>
    Private Sub SelectInto(s As List(Of Tok))
        Dim names As New List(Of String)
        Dim t As New List(Of Tok) From {s(0)}
        Dim depth = 0
        For j = 1 To s.Count - 1
            If depth = 0 AndAlso s(j).Kind = "v"c AndAlso j + 1 < s.Count AndAlso s(j + 1).IsOp("=") AndAlso (s(j - 1).Is("SELECT") OrElse s(j - 1).IsOp(",") OrElse (j = 3 AndAlso s(1).Is("TOP"))) Then
                names.Add(s(j).Text.TrimStart("@"c))
                j += 1
                Continue For
            End If
            If s(j).IsOp("(") Then depth += 1
            If s(j).IsOp(")") Then depth -= 1
            t.Add(s(j))
        Next
        Dim params As New List(Of Object)
        Dim tr = Translator(t, params)
        Using cmd = Command(tr.Translate(t), params), rd = cmd.ExecuteReader()
            While rd.Read()
                For k = 0 To Math.Min(names.Count, rd.FieldCount) - 1 : vars(names(k)) = New Typed With {.Value = rd.GetValue(k)} : Next
            End While
        End Using
    End Sub

    ''' <summary>EXEC name args as text: arguments positional or @name = value.</summary>
    Private Sub ExecText(s As List(Of Tok), at As Integer, Optional insertInto As String = Nothing)
        If at + 1 < s.Count AndAlso s(at).Kind = "v"c AndAlso s(at + 1).IsOp("=") Then at += 2
        Dim name As New StringBuilder()
        While at < s.Count AndAlso (s(at).Kind = "w"c OrElse s(at).Kind = "i"c OrElse s(at).IsOp("."))
            name.Append(s(at).Text)
            at += 1
        End While
        Dim args As New List(Of (String, Object))
        Dim depth = 0, start = at
        For j = at To s.Count
            If j < s.Count AndAlso s(j).IsOp("(") Then depth += 1
            If j < s.Count AndAlso s(j).IsOp(")") Then depth -= 1
            If j = s.Count OrElse (depth = 0 AndAlso s(j).IsOp(",")) Then
                Dim a = s.GetRange(start, j - start)
                If a.Count > 0 AndAlso a(a.Count - 1).Is("OUTPUT", "OUT") Then a.RemoveAt(a.Count - 1)
                If a.Count > 0 Then
                    Dim pn As String = Nothing
                    If a.Count > 2 AndAlso a(0).Kind = "v"c AndAlso a(1).IsOp("=") Then pn = a(0).Text.TrimStart("@"c) : a = a.Skip(2).ToList()
                    Dim v As Object
                    If a.Count = 1 AndAlso a(0).Kind = "s"c Then
                        v = a(0).Text.Substring(1, a(0).Text.Length - 2).Replace("''", "'")
                    ElseIf a.Count = 1 AndAlso a(0).Is("NULL") Then
                        v = DBNull.Value
                    Else
                        v = Eval(a)
                    End If
                    args.Add((pn, v))
                End If
                start = j + 1
            End If
        Next
        CallProcedure(name.ToString(), args, insertInto)
    End Sub

    ' ---- stored procedures = PostgreSQL functions ----
    ''' <summary>outValues (output parameters asked for): receives the function's OUT parameters, by name, instead of a result set.</summary>
    Private Sub CallProcedure(fullName As String, args As List(Of (String, Object)), Optional insertInto As String = Nothing,
                              Optional outValues As Dictionary(Of String, Object) = Nothing)
        Dim parts = fullName.Trim().Split("."c).Select(Function(p) p.Trim("["c, "]"c, " "c)).ToArray()
        Dim name = parts(parts.Length - 1)
        Dim hint = If(parts.Length >= 3 AndAlso parts(0) <> "", parts(0).ToLowerInvariant(), schema)
        Select Case name.ToLowerInvariant()
            Case "sp_databases"
                RunPg("SELECT nspname::text AS ""DATABASE_NAME"", 0 AS ""DATABASE_SIZE"", NULL::text AS ""REMARKS"" FROM pg_namespace " &
                      "WHERE nspname NOT LIKE 'pg\_%' AND nspname NOT IN ('information_schema', 'compat', 'public') ORDER BY 1", New List(Of Object), Nothing)
                Return
            Case "sp_rename"
                Dim objName = CStr(args(0).Item2), newName = CStr(args(1).Item2)
                Dim dot = objName.LastIndexOf("."c)
                If args.Count > 2 AndAlso CStr(args(2).Item2).Equals("COLUMN", StringComparison.OrdinalIgnoreCase) Then
                    PgExec("ALTER TABLE " & TableName(objName.Substring(0, dot)) & " RENAME COLUMN " & SqlTranslator.Ident(objName.Substring(dot + 1).Trim("["c, "]"c)) & " TO " & SqlTranslator.Ident(newName))
                Else
                    PgExec("ALTER TABLE " & TableName(objName) & " RENAME TO " & SqlTranslator.Ident(newName))
                End If
                Return
        End Select
        Dim f = FindProc(hint, name)
        If f Is Nothing Then Throw New ApplicationException("Could not find stored procedure '" & fullName.Trim() & "'.")
        Dim params As New List(Of Object)
        Dim list As New List(Of String)
        For k = 0 To args.Count - 1
            Dim key = If(args(k).Item1 Is Nothing, If(k < f.ArgNames.Length, f.ArgNames(k), ""), args(k).Item1.ToLowerInvariant())
            Dim idx = Array.IndexOf(f.ArgNames, key)
            If idx < 0 Then
                ' A named argument that the function lacks is dropped with only a log line. SQL
                ' Server rejects such a call with an error saying the parameter does not belong to
                ' the procedure.
                Program.Log("  parameter @" & key & " is not an argument of " & f.Name & ": left out")
                Continue For
            End If
            params.Add(args(k).Item2)
            list.Add("""" & f.ArgNames(idx) & """ => $" & params.Count & "::" & f.ArgTypes(idx))
        Next
        Dim target = """" & f.Schema & """.""" & f.Name & """(" & String.Join(", ", list) & ")"
        Dim own = Not userTran
        If own Then PgExec("BEGIN")
        Try
            If insertInto IsNot Nothing Then
                rowCount = RunPg(insertInto & " SELECT * FROM " & target, params, Nothing)
            ElseIf f.Returns = "void" Then
                Using cmd = Command("SELECT " & target, params) : cmd.ExecuteNonQuery() : End Using
            ElseIf outValues IsNot Nothing AndAlso f.HasOut Then
                Using cmd = Command("SELECT * FROM " & target, params), rd = cmd.ExecuteReader()
                    If rd.Read() Then
                        For k = 0 To rd.FieldCount - 1 : outValues(rd.GetName(k)) = rd.GetValue(k) : Next
                    End If
                End Using
            Else
                RunPg("SELECT * FROM " & target, params, Nothing)
            End If
            If own Then PgExec("COMMIT")
        Catch
            If own Then
                Try : PgExec("ROLLBACK") : Catch : End Try
            End If
            Throw
        End Try
    End Sub

    ''' <summary>CREATE / ALTER PROCEDURE: the PostgreSQL function of that name, made by ProcTranslator (ALTER replaces it);
    ''' DROP PROCEDURE [IF EXISTS] a, b: drops the functions of those names.</summary>
    Private Sub DefineProcedure(s As List(Of Tok))
        Dim own = Not userTran
        If own Then PgExec("BEGIN")
        Try
            If s(0).Is("DROP") Then
                Dim i = 2
                Dim ifExists = i + 1 < s.Count AndAlso s(i).Is("IF") AndAlso s(i + 1).Is("EXISTS")
                If ifExists Then i += 2
                Do
                    Dim parts = ProcTranslator.ReadName(s, i)
                    Dim name = parts(parts.Count - 1)
                    If DropFunctions(If(parts.Count >= 3, parts(0).ToLowerInvariant(), schema), name) = 0 AndAlso Not ifExists Then
                        Throw New ApplicationException("Cannot drop the procedure '" & name & "', because it does not exist or you do not have permission.")
                    End If
                    If i >= s.Count OrElse Not s(i).IsOp(",") Then Exit Do
                    i += 1
                Loop
            Else
                Dim p As New ProcTranslator(s, schema)
                If DropFunctions(p.Schema, p.Name) > 0 AndAlso s(0).Is("CREATE") Then
                    Throw New ApplicationException("There is already an object named '" & p.Name & "' in the database.")
                End If
                Program.Log("  pg: " & p.Sql)
                PgExec(p.Sql)
            End If
            If own Then PgExec("COMMIT")
        Catch
            If own Then
                Try : PgExec("ROLLBACK") : Catch : End Try
            End If
            Throw
        Finally
            Threading.Interlocked.Increment(procGeneration)
        End Try
    End Sub

    ''' <summary>Drops the functions named name in schema nsp; returns how many.</summary>
    Private Function DropFunctions(nsp As String, name As String) As Integer
        Dim sigs As New List(Of String)
        Using cmd As New NpgsqlCommand("SELECT p.oid::regprocedure::text FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace " &
                                       "WHERE lower(p.proname) = lower($1) AND n.nspname = $2 AND p.prokind = 'f'", pg)
            cmd.Parameters.Add(New NpgsqlParameter With {.Value = name})
            cmd.Parameters.Add(New NpgsqlParameter With {.Value = nsp})
            Using rd = cmd.ExecuteReader()
                While rd.Read() : sigs.Add(rd.GetString(0)) : End While
            End Using
        End Using
        For Each sig In sigs : PgExec("DROP FUNCTION " & sig) : Next
        Return sigs.Count
    End Function

    ' PostgreSQL keeps the first 63 characters of a name: a longer procedure name is found by them.
    Private Function FindProc(hint As String, name As String) As ProcInfo
        Dim generation = Threading.Volatile.Read(procGeneration)
        If generation <> seenGeneration Then procs.Clear() : seenGeneration = generation
        Dim key = hint & "." & name
        If procs.ContainsKey(key) Then Return procs(key)
        Const sql = "SELECT n.nspname::text, p.proname::text, format_type(p.prorettype, NULL), " &
            "array(SELECT a.nm FROM unnest(coalesce(p.proargnames, array_fill(''::text, array[p.pronargs::int])), " &
            "      coalesce(p.proargmodes::text[], array_fill('i'::text, array[p.pronargs::int]))) WITH ORDINALITY a(nm, md, o) " &
            "      WHERE a.md IN ('i', 'b', 'v') ORDER BY a.o), " &
            "array(SELECT format_type(u.t, NULL) FROM unnest(p.proargtypes::oid[]) WITH ORDINALITY u(t, o) ORDER BY u.o), " &
            "coalesce(NOT p.proretset AND p.proargmodes::text[] && array['o', 'b'], false) " &
            "FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace " &
            "WHERE lower(p.proname) = lower(left($1, 63)) AND p.prokind = 'f' AND n.nspname NOT IN ('pg_catalog', 'information_schema') " &
            "ORDER BY n.nspname = $2 DESC, n.nspname = 'public' DESC, n.nspname LIMIT 1"
        Dim info As ProcInfo = Nothing
        Using cmd As New NpgsqlCommand(sql, pg)
            cmd.Parameters.Add(New NpgsqlParameter With {.Value = name})
            cmd.Parameters.Add(New NpgsqlParameter With {.Value = hint})
            Using rd = cmd.ExecuteReader()
                If rd.Read() Then
                    info = New ProcInfo With {.Schema = rd.GetString(0), .Name = rd.GetString(1), .Returns = rd.GetString(2),
                        .ArgNames = CType(rd.GetValue(3), String()).Select(Function(a) a.ToLowerInvariant()).ToArray(),
                        .ArgTypes = CType(rd.GetValue(4), String()), .HasOut = rd.GetBoolean(5)}
                End If
            End Using
        End Using
        If info IsNot Nothing Then procs(key) = info
        Return info
    End Function

    ' ---- SqlBulkCopy ----
    Private Function TableName(text As String) As String
        Dim toks = SqlTranslator.Tokenize(text)
        Return New SqlTranslator(toks, Function(n) n, 0).Translate(toks)
    End Function

    ''' <summary>The batch SqlBulkCopy sends first: @@trancount, the table's columns, and their collations.</summary>
    Private Sub BulkMetadata(table As String)
        RunPg("SELECT 0", New List(Of Object), Nothing)
        RunPg("SELECT * FROM " & table & " LIMIT 0", New List(Of Object), Nothing, True)
        RunPg("SELECT a.attnum::int AS colid, a.attname::text AS name, NULL::bytea AS tds_collation, NULL::text AS collation " &
              "FROM pg_attribute a WHERE a.attrelid = '" & table.Replace("'", "''") & "'::regclass AND a.attnum > 0 AND NOT a.attisdropped ORDER BY a.attnum",
              New List(Of Object), Nothing)
    End Sub

    Private Sub BulkLoad(msg As Byte())
        Dim r As New TdsReader(msg)
        Dim count = 0
        Try
            Dim cols = r.ReadColMetadata()
            Dim sql = "INSERT INTO " & bulkTable & " (" & String.Join(", ", cols.Select(Function(c) SqlTranslator.Ident(c.Name))) &
                      ") VALUES (" & String.Join(", ", cols.Select(Function(c, k) "$" & (k + 1))) & ")"
            Program.Log("bulk load: " & sql)
            Dim own = Not userTran
            If own Then PgExec("BEGIN")
            Try
                While Not r.AtEnd
                    Dim tok = r.ReadByte()
                    If tok <> &HD1 Then Exit While
                    Dim values = cols.Select(Function(c) r.ReadValue(c, True)).ToList()
                    Using cmd = Command(sql, values) : cmd.ExecuteNonQuery() : End Using
                    count += 1
                End While
                If own Then PgExec("COMMIT")
            Catch
                If own Then
                    Try : PgExec("ROLLBACK") : Catch : End Try
                End If
                Throw
            End Try
            resp.Done(&HFD, TdsResponse.DoneCount, &HC3, count)
        Catch ex As Exception
            SendError(ex)
        End Try
    End Sub

    ' ---- PostgreSQL ----
    Private Sub PgExec(sql As String)
        Using cmd As New NpgsqlCommand(sql, pg) With {.CommandTimeout = 0}
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Values go as untyped text (PostgreSQL infers the type, as SQL Server converts implicitly); bytes as bytea.</summary>
    Private Function Command(sql As String, params As IList(Of Object)) As NpgsqlCommand
        Dim cmd As New NpgsqlCommand(sql, pg) With {.CommandTimeout = 0}
        For Each v In params
            Dim p As New NpgsqlParameter With {.NpgsqlDbType = NpgsqlDbType.Unknown}
            If TypeOf v Is Typed Then
                v = CType(v, Typed).Value
                If Not TypeOf v Is String AndAlso Not TypeOf v Is DBNull Then cmd.Parameters.Add(New NpgsqlParameter With {.Value = v}) : Continue For
            End If
            Select Case True
                Case v Is Nothing OrElse TypeOf v Is DBNull : p.Value = DBNull.Value
                Case TypeOf v Is Byte() : p.NpgsqlDbType = NpgsqlDbType.Bytea : p.Value = v
                Case TypeOf v Is DateTime : p.Value = CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
                Case TypeOf v Is Boolean : p.Value = If(CBool(v), "1", "0")
                Case TypeOf v Is IFormattable : p.Value = CType(v, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture)
                Case Else : p.Value = v.ToString()
            End Select
            cmd.Parameters.Add(p)
        Next
        Return cmd
    End Function

    ''' <summary>Runs one statement; result sets go to the client (refcursors are fetched). Returns the row count.</summary>
    Private Function RunPg(sql As String, params As IList(Of Object), names As Dictionary(Of String, String),
                           Optional keyInfo As Boolean = False) As Long
        Program.Log("  pg: " & sql)
        Dim cursors As New List(Of String)
        Dim count As Long = -1
        Using cmd = Command(sql, params), rd = cmd.ExecuteReader(If(keyInfo OrElse browse, Data.CommandBehavior.KeyInfo, Data.CommandBehavior.Default))
            Do
                If rd.FieldCount = 1 AndAlso rd.GetDataTypeName(0) = "refcursor" Then
                    While rd.Read() : cursors.Add(rd.GetString(0)) : End While
                ElseIf rd.FieldCount > 0 Then
                    count = SendRows(rd, names)
                End If
            Loop While rd.NextResult()
            If rd.FieldCount = 0 OrElse count < 0 Then
                count = rd.RecordsAffected
                Dim verb = sql.TrimStart().Split(" "c)(0).ToUpperInvariant()
                If count >= 0 AndAlso (verb = "INSERT" OrElse verb = "UPDATE" OrElse verb = "DELETE" OrElse verb = "SELECT") Then
                    resp.Done(doneToken, TdsResponse.DoneCount, CUShort(If(verb = "SELECT", &HC1, &HC3)), count)
                Else
                    resp.Done(doneToken, 0, 0, 0)
                End If
            End If
        End Using
        For Each c In cursors
            RunPg("FETCH ALL FROM """ & c.Replace("""", """""") & """", New List(Of Object), names)
        Next
        Return count
    End Function

    Private Function SendRows(rd As NpgsqlDataReader, names As Dictionary(Of String, String)) As Long
        Dim n = rd.FieldCount
        Dim rows As New List(Of Object())
        While rd.Read()
            Dim values(n - 1) As Object
            For k = 0 To n - 1
                Try
                    values(k) = rd.GetValue(k)
                Catch ex As InvalidCastException
                    values(k) = rd.GetFieldValue(Of String)(k)
                End Try
                If TypeOf values(k) Is DateTime AndAlso CDate(values(k)).Kind = DateTimeKind.Utc Then values(k) = CDate(values(k)).ToLocalTime()
            Next
            rows.Add(values)
        End While
        Dim schemaCols As IReadOnlyList(Of Schema.NpgsqlDbColumn) = Nothing
        If rows.Count = 0 OrElse browse Then schemaCols = rd.GetColumnSchema()
        Dim cols As New List(Of TdsColumn)
        For k0 = 0 To n - 1
            Dim k = k0
            Dim pgName = rd.GetName(k)
            Dim c As New TdsColumn With {.Name = If(pgName = "?column?", "", pgName)}
            If names IsNot Nothing AndAlso names.ContainsKey(pgName) Then c.Name = names(pgName)
            Dim type = rd.GetFieldType(k)
            Dim typeName = rd.GetDataTypeName(k)
            If type Is GetType(Integer) Then
                c.Type = &H26 : c.MaxLen = 4
            ElseIf type Is GetType(Long) Then
                c.Type = &H26 : c.MaxLen = 8
            ElseIf type Is GetType(Short) OrElse type Is GetType(Byte) Then
                c.Type = &H26 : c.MaxLen = 2
            ElseIf type Is GetType(Boolean) Then
                c.Type = &H68 : c.MaxLen = 1
            ElseIf type Is GetType(Double) Then
                c.Type = &H6D : c.MaxLen = 8
            ElseIf type Is GetType(Single) Then
                c.Type = &H6D : c.MaxLen = 4
            ElseIf type Is GetType(Decimal) Then
                ' Decimal columns always report precision 38, and a scale taken from the values
                ' sent (the column's scale, or 4, when there are no rows), capped at 28 minus the
                ' widest integer part. SQL Server instead reports the column's declared precision
                ' and scale.
                c.Type = &H6A : c.Precision = 38
                Dim scale = 0, intDigits = 1
                For Each row In rows
                    If TypeOf row(k) Is Decimal Then
                        Dim d = CDec(row(k))
                        scale = Math.Max(scale, (Decimal.GetBits(d)(3) >> 16) And &HFF)
                        intDigits = Math.Max(intDigits, Decimal.Truncate(Math.Abs(d)).ToString(Globalization.CultureInfo.InvariantCulture).Length)
                    End If
                Next
                If rows.Count = 0 Then scale = If(schemaCols(k).NumericScale, 4)
                c.Scale = CByte(Math.Min(scale, 28 - intDigits))
            ElseIf type Is GetType(DateTime) OrElse type Is GetType(DateTimeOffset) OrElse type Is GetType(DateOnly) Then
                ' PostgreSQL date (CAST(... AS DATE)) comes as DateOnly and goes as SQL Server DATE, a DateTime to the client.
                c.Type = If(typeName = "date" OrElse type Is GetType(DateOnly), CByte(&H28), CByte(&H6F)) : c.MaxLen = 8
                For Each row In rows
                    If TypeOf row(k) Is DateTimeOffset Then row(k) = CType(row(k), DateTimeOffset).LocalDateTime
                    If TypeOf row(k) Is DateOnly Then row(k) = CType(row(k), DateOnly).ToDateTime(TimeOnly.MinValue)
                Next
            ElseIf type Is GetType(Guid) Then
                c.Type = &H24 : c.MaxLen = 16
            ElseIf type Is GetType(Byte()) Then
                c.Type = &HA5 : c.MaxLen = &HFFFF
            Else
                ' Types with no mapping above, such as PostgreSQL time or interval, go to the
                ' client as varchar text, where SQL Server would send them in their own types.
                c.Type = &HE7
                For Each row In rows
                    If row(k) IsNot Nothing AndAlso Not TypeOf row(k) Is DBNull AndAlso Not TypeOf row(k) Is String Then
                        row(k) = If(TypeOf row(k) Is IFormattable, CType(row(k), IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture), row(k).ToString())
                    End If
                Next
                c.MaxLen = If(rows.Count > 0 AndAlso rows.All(Function(row) Not TypeOf row(k) Is String OrElse CStr(row(k)).Length <= 4000), 8000, &HFFFF)
            End If
            If schemaCols IsNot Nothing AndAlso (schemaCols(k).IsIdentity = True OrElse schemaCols(k).IsAutoIncrement = True) Then c.Flags = c.Flags Or &H10US
            cols.Add(c)
        Next
        resp.ColMetadata(cols)
        If browse AndAlso schemaCols IsNot Nothing Then
            Dim tables As New List(Of String)
            Dim colTable(n - 1) As Integer, colKey(n - 1) As Boolean, colBase(n - 1) As String
            For k = 0 To n - 1
                Dim t = schemaCols(k).BaseTableName
                If Not String.IsNullOrEmpty(t) Then
                    If Not tables.Contains(t) Then tables.Add(t)
                    colTable(k) = tables.IndexOf(t) + 1
                    colKey(k) = schemaCols(k).IsKey = True
                    colBase(k) = schemaCols(k).BaseColumnName
                End If
            Next
            resp.KeyInfo(tables, colTable, colKey, colBase, cols)
        End If
        If Not fmtOnly Then
            For Each row In rows : resp.Row(cols, row) : Next
        End If
        resp.Done(doneToken, TdsResponse.DoneCount, &HC1, If(fmtOnly, 0, rows.Count))
        Return rows.Count
    End Function
End Class
