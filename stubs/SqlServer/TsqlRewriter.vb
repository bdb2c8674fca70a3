' The few rewrites of T-SQL text that PostgreSQL needs: EXEC, [brackets], dbo., TOP n, N'..',
' SET NOCOUNT, splitting a batch at ';', and @name parameters to $n. Text in literals is untouched.

Imports System.Text
Imports System.Text.RegularExpressions

Friend Enum TokKind
    Space
    Comment
    Str
    Bracket
    Quoted
    Word
    Param
    Num
    Sym
    Raw
End Enum

Friend Class Tok
    Public Kind As TokKind
    Public Text As String
    Public Sub New(kind As TokKind, text As String)
        Me.Kind = kind : Me.Text = text
    End Sub
    Public Function Significant() As Boolean
        Return Kind <> TokKind.Space AndAlso Kind <> TokKind.Comment
    End Function
    Public Function IsWord(w As String) As Boolean
        Return Kind = TokKind.Word AndAlso String.Equals(Text, w, StringComparison.OrdinalIgnoreCase)
    End Function
    Public Function IsSym(s As String) As Boolean
        Return Kind = TokKind.Sym AndAlso Text = s
    End Function
End Class

' One statement ready for PostgreSQL.
Friend Class PgStatement
    Public Sql As String
    Public ParamNames As New List(Of String)   ' lower-case names without @, in $n order
    Public CurCmd As UShort                      ' TDS DONE CurCmd: &HC1 select, &HC3 insert, &HC4 delete, &HC5 update
End Class

Friend Module TsqlRewriter
    Private ReadOnly PlainIdent As New Regex("^[A-Za-z_][A-Za-z0-9_]*$")

    ' PostgreSQL reserved words that are plausible identifiers; [x] of these become "x".
    Private ReadOnly Reserved As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "all", "analyse", "analyze", "and", "any", "array", "as", "asc", "both", "case", "cast", "check", "collate", "column",
        "constraint", "create", "current_date", "current_role", "current_time", "current_timestamp", "current_user", "default",
        "desc", "distinct", "do", "else", "end", "except", "false", "fetch", "for", "foreign", "from", "grant", "group", "having",
        "in", "initially", "intersect", "into", "lateral", "leading", "limit", "localtime", "not", "null", "offset", "on", "only",
        "or", "order", "placing", "primary", "references", "returning", "select", "session_user", "some", "table", "then", "to",
        "trailing", "true", "union", "unique", "user", "using", "when", "where", "window", "with"}

    ' First words that begin an ordinary statement; any other word starting a batch is a procedure name.
    Private ReadOnly StatementWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "select", "insert", "update", "delete", "with", "set", "declare", "if", "begin", "commit", "rollback", "create", "alter",
        "drop", "truncate", "merge", "exec", "execute", "values", "print", "while", "return", "grant", "revoke", "use", "save",
        "end", "show", "explain", "lock", "vacuum", "analyze", "copy", "do", "call", "fetch", "open", "close", "deallocate",
        "raiserror", "throw", "waitfor", "table", "start", "abort", "savepoint", "release", "prepare", "discard", "listen", "notify",
        "comment", "reset", "refresh", "reindex", "cluster", "checkpoint", "load", "move", "security", "import"}

    Public Function Lex(sql As String) As List(Of Tok)
        Dim toks As New List(Of Tok)
        Dim i = 0, n = sql.Length
        While i < n
            Dim c = sql(i), start = i
            If Char.IsWhiteSpace(c) Then
                While i < n AndAlso Char.IsWhiteSpace(sql(i)) : i += 1 : End While
                toks.Add(New Tok(TokKind.Space, sql.Substring(start, i - start)))
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> ControlChars.Lf : i += 1 : End While
                toks.Add(New Tok(TokKind.Comment, sql.Substring(start, i - start)))
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(e < 0, n, e + 2)
                toks.Add(New Tok(TokKind.Comment, sql.Substring(start, i - start)))
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                ' The N prefix is dropped and the literal goes on as a plain string, where SQL
                ' Server would type N'..' as nvarchar.
                If c <> "'"c Then i += 1 : start = i        ' N'..' -> '..'
                i += 1
                While i < n
                    If sql(i) = "'"c Then
                        If i + 1 < n AndAlso sql(i + 1) = "'"c Then i += 2 : Continue While
                        i += 1 : Exit While
                    End If
                    i += 1
                End While
                toks.Add(New Tok(TokKind.Str, sql.Substring(start, i - start)))
            ElseIf c = "["c Then
                Dim sb As New StringBuilder()
                i += 1
                While i < n
                    If sql(i) = "]"c Then
                        If i + 1 < n AndAlso sql(i + 1) = "]"c Then sb.Append("]"c) : i += 2 : Continue While
                        i += 1 : Exit While
                    End If
                    sb.Append(sql(i)) : i += 1
                End While
                toks.Add(New Tok(TokKind.Bracket, sb.ToString()))
            ElseIf c = """"c Then
                i += 1
                While i < n
                    If sql(i) = """"c Then
                        If i + 1 < n AndAlso sql(i + 1) = """"c Then i += 2 : Continue While
                        i += 1 : Exit While
                    End If
                    i += 1
                End While
                toks.Add(New Tok(TokKind.Quoted, sql.Substring(start, i - start)))
            ElseIf c = "@"c AndAlso i + 1 < n AndAlso (IsWordChar(sql(i + 1)) OrElse sql(i + 1) = "@"c) Then
                i += 1
                If sql(i) = "@"c Then i += 1
                While i < n AndAlso IsWordChar(sql(i)) : i += 1 : End While
                toks.Add(New Tok(TokKind.Param, sql.Substring(start, i - start)))
            ElseIf Char.IsDigit(c) Then
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                toks.Add(New Tok(TokKind.Num, sql.Substring(start, i - start)))
            ElseIf IsWordChar(c) Then
                While i < n AndAlso IsWordChar(sql(i)) : i += 1 : End While
                toks.Add(New Tok(TokKind.Word, sql.Substring(start, i - start)))
            Else
                i += 1
                toks.Add(New Tok(TokKind.Sym, c.ToString()))
            End If
        End While
        Return toks
    End Function

    Private Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "$"c
    End Function

    Private Function Join(toks As IEnumerable(Of Tok)) As String
        Dim sb As New StringBuilder()
        For Each t In toks
            sb.Append(t.Text)
        Next
        Return sb.ToString()
    End Function

    ' A name for PostgreSQL: plain names stay (PostgreSQL folds them), others are double-quoted.
    Private Function PgName(name As String) As Tok
        If PlainIdent.IsMatch(name) AndAlso Not Reserved.Contains(name) Then Return New Tok(TokKind.Word, name)
        If PlainIdent.IsMatch(name) Then name = name.ToLowerInvariant()
        Return New Tok(TokKind.Quoted, """" & name.Replace("""", """""") & """")
    End Function

    ' Brackets, dbo. and the current database's name as a qualifier.
    Private Sub FixNames(toks As List(Of Tok), database As String)
        For i = 0 To toks.Count - 1
            If toks(i).Kind = TokKind.Bracket Then toks(i) = PgName(toks(i).Text)
        Next
        Dim k = 0
        While k < toks.Count - 1
            If toks(k + 1).IsSym(".") AndAlso toks(k).IsWord("dbo") Then
                toks.RemoveRange(k, 2)
                ' db.dbo.x -> db.x ; the current database as qualifier goes too
                If k >= 2 AndAlso toks(k - 1).IsSym(".") AndAlso toks(k - 2).IsWord(database) Then toks.RemoveRange(k - 2, 2) : k -= 2
                Continue While
            End If
            If toks(k).IsSym(".") AndAlso toks(k + 1).IsSym(".") Then   ' db..x -> db.x, or x in the current database
                If k >= 1 AndAlso toks(k - 1).IsWord(database) Then toks.RemoveRange(k - 1, 3) : k -= 1 Else toks.RemoveAt(k)
                Continue While
            End If
            k += 1
        End While
    End Sub

    ' CONVERT(type[(n)], value[, style]): the type goes to the schema's convert() as text, 'VARCHAR(10)'.
    Private Sub FixConvert(toks As List(Of Tok))
        Dim i = -1
        While i < toks.Count - 1
            i += 1
            If Not toks(i).IsWord("CONVERT") Then Continue While
            Dim p = NextSig(toks, i + 1)
            Dim t = If(p < 0, -1, NextSig(toks, p + 1))
            If t < 0 OrElse Not toks(p).IsSym("(") OrElse toks(t).Kind <> TokKind.Word Then Continue While
            Dim last = t, nx = NextSig(toks, t + 1)
            If nx > 0 AndAlso toks(nx).IsSym("(") Then
                last = nx
                While last < toks.Count - 1 AndAlso Not toks(last).IsSym(")") : last += 1 : End While
            End If
            Dim typ = Join(toks.GetRange(t, last - t + 1))
            toks.RemoveRange(t, last - t + 1)
            toks.Insert(t, New Tok(TokKind.Str, "'" & typ & "'"))
        End While
    End Sub

    Private Function NextSig(toks As List(Of Tok), from As Integer) As Integer
        For i = from To toks.Count - 1
            If toks(i).Significant() Then Return i
        Next
        Return -1
    End Function

    ' EXEC name args  ->  SELECT * FROM name(args), with @p = v -> "p" => v and OUTPUT dropped.
    Private Function ExecToSelect(toks As List(Of Tok), nameStart As Integer) As List(Of Tok)
        Dim i = nameStart
        Dim nameToks As New List(Of Tok)
        While i < toks.Count AndAlso (toks(i).Kind = TokKind.Word OrElse toks(i).Kind = TokKind.Quoted OrElse toks(i).IsSym("."))
            nameToks.Add(toks(i)) : i += 1
        End While
        Dim args As New List(Of List(Of Tok)) From {New List(Of Tok)}
        Dim depth = 0
        For j = i To toks.Count - 1
            Dim t = toks(j)
            If t.IsSym("(") Then depth += 1
            If t.IsSym(")") Then depth -= 1
            If depth = 0 AndAlso t.IsSym(",") Then args.Add(New List(Of Tok)) : Continue For
            If t.Kind = TokKind.Comment Then Continue For
            args(args.Count - 1).Add(t)
        Next
        Dim result = Lex("SELECT * FROM ")
        result.AddRange(nameToks)
        result.Add(New Tok(TokKind.Sym, "("))
        Dim first = True
        For Each a In args
            While a.Count > 0 AndAlso Not a(0).Significant() : a.RemoveAt(0) : End While
            ' OUTPUT and OUT markers are stripped, so the argument is passed to the function as
            ' input only; SQL Server would return its new value to the caller.
            While a.Count > 0 AndAlso (Not a(a.Count - 1).Significant() OrElse a(a.Count - 1).IsWord("OUTPUT") OrElse a(a.Count - 1).IsWord("OUT"))
                a.RemoveAt(a.Count - 1)
            End While
            If a.Count = 0 Then Continue For
            If a(0).Kind = TokKind.Param Then
                Dim eq = NextSig(a, 1)
                If eq > 0 AndAlso a(eq).IsSym("=") AndAlso Not (eq + 1 < a.Count AndAlso a(eq + 1).IsSym(">")) Then
                    Dim pname = a(0).Text.TrimStart("@"c).ToLowerInvariant()
                    a.RemoveRange(0, eq + 1)
                    a.Insert(0, New Tok(TokKind.Raw, """" & pname & """ => "))
                End If
            End If
            If Not first Then result.Add(New Tok(TokKind.Sym, ",")) : result.Add(New Tok(TokKind.Space, " "))
            result.AddRange(a)
            first = False
        Next
        result.Add(New Tok(TokKind.Sym, ")"))
        Return result
    End Function

    ' SELECT [DISTINCT] TOP n ...  ->  SELECT [DISTINCT] ... LIMIT n, at the end of the enclosing query.
    Private Sub FixTop(toks As List(Of Tok))
        Dim i = 0
        While i < toks.Count
            If toks(i).IsWord("TOP") Then
                Dim p = i - 1
                While p >= 0 AndAlso Not toks(p).Significant() : p -= 1 : End While
                If p >= 0 AndAlso (toks(p).IsWord("SELECT") OrElse toks(p).IsWord("DISTINCT") OrElse toks(p).IsWord("ALL")) Then
                    Dim a = NextSig(toks, i + 1)
                    Dim countToks As New List(Of Tok)
                    Dim lastIdx = -1
                    ' Only TOP n, TOP @p and TOP (expr) are moved into LIMIT; a PERCENT or WITH
                    ' TIES after the count stays in the text, where SQL Server would treat the
                    ' count as a percentage or include ties.
                    If a >= 0 AndAlso (toks(a).Kind = TokKind.Num OrElse toks(a).Kind = TokKind.Param) Then
                        countToks.Add(toks(a)) : lastIdx = a
                    ElseIf a >= 0 AndAlso toks(a).IsSym("(") Then
                        Dim d = 0
                        For j = a To toks.Count - 1
                            If toks(j).IsSym("(") Then d += 1
                            If toks(j).IsSym(")") Then d -= 1
                            countToks.Add(toks(j))
                            If d = 0 Then lastIdx = j : Exit For
                        Next
                    End If
                    If lastIdx > 0 Then
                        toks.RemoveRange(i, lastIdx - i + 1)
                        Dim depth = 0, endIdx = toks.Count
                        For j = i To toks.Count - 1
                            If toks(j).IsSym("(") Then depth += 1
                            If toks(j).IsSym(")") Then
                                depth -= 1
                                If depth < 0 Then endIdx = j : Exit For
                            End If
                        Next
                        While endIdx > i AndAlso Not toks(endIdx - 1).Significant() : endIdx -= 1 : End While
                        Dim ins As New List(Of Tok) From {New Tok(TokKind.Raw, " LIMIT ")}
                        ins.AddRange(countToks)
                        toks.InsertRange(endIdx, ins)
                        Continue While
                    End If
                End If
            End If
            i += 1
        End While
    End Sub

    ' Turns a T-SQL batch into PostgreSQL statements. paramNames: the names (lower case, no @) the caller supplies.
    Public Function Rewrite(sql As String, paramNames As ICollection(Of String), database As String) As List(Of PgStatement)
        Dim all = Lex(sql)
        Dim parts As New List(Of List(Of Tok)) From {New List(Of Tok)}
        For Each t In all
            ' Every ';' outside literals and comments splits the batch, and each part becomes its
            ' own PgStatement, whereas SQL Server runs the whole batch as one unit.
            If t.IsSym(";") Then parts.Add(New List(Of Tok)) Else parts(parts.Count - 1).Add(t)
        Next
        Dim result As New List(Of PgStatement)
        Dim firstStatement = True
        For Each toks In parts
            FixNames(toks, database)
            FixConvert(toks)
            Dim f = NextSig(toks, 0)
            ' SET NOCOUNT ON|OFF goes, also when another statement follows it on the next line
            While f >= 0 AndAlso toks(f).IsWord("SET")
                Dim a = NextSig(toks, f + 1), b = If(a < 0, -1, NextSig(toks, a + 1))
                If a < 0 OrElse b < 0 OrElse Not toks(a).IsWord("NOCOUNT") Then Exit While
                toks.RemoveRange(0, b + 1)
                f = NextSig(toks, 0)
            End While
            If f < 0 Then Continue For
            Dim fixedToks = toks
            If toks(f).IsWord("EXEC") OrElse toks(f).IsWord("EXECUTE") Then
                Dim nm = NextSig(toks, f + 1)
                If nm > 0 AndAlso (toks(nm).Kind = TokKind.Word OrElse toks(nm).Kind = TokKind.Quoted) Then fixedToks = ExecToSelect(toks, nm)
            ElseIf firstStatement AndAlso toks(f).Kind = TokKind.Word AndAlso Not StatementWords.Contains(toks(f).Text) Then
                fixedToks = ExecToSelect(toks, f)
            End If
            firstStatement = False
            FixTop(fixedToks)
            Dim st As New PgStatement()
            For i = 0 To fixedToks.Count - 1
                Dim t = fixedToks(i)
                ' @@ names such as @@IDENTITY go to PostgreSQL unchanged, and so does any @name
                ' the caller did not supply (a DECLAREd variable, say), while SQL Server would
                ' resolve both itself.
                If t.Kind = TokKind.Param AndAlso Not t.Text.StartsWith("@@") Then
                    Dim nm = t.Text.Substring(1).ToLowerInvariant()
                    If paramNames IsNot Nothing AndAlso paramNames.Contains(nm) Then
                        Dim idx = st.ParamNames.IndexOf(nm)
                        If idx < 0 Then st.ParamNames.Add(nm) : idx = st.ParamNames.Count - 1
                        fixedToks(i) = New Tok(TokKind.Raw, "$" & (idx + 1).ToString())
                    End If
                End If
            Next
            st.Sql = Join(fixedToks).Trim()
            Dim w = fixedToks(NextSig(fixedToks, 0)).Text.ToUpperInvariant()
            st.CurCmd = If(w = "SELECT" OrElse w = "WITH", &HC1US, If(w = "INSERT", &HC3US, If(w = "DELETE", &HC4US, If(w = "UPDATE", &HC5US, 0US))))
            result.Add(st)
        Next
        Return result
    End Function

    ' A procedure name from an RPC request, as PostgreSQL should see it.
    Public Function ProcName(name As String, database As String) As String
        Dim toks = Lex(name)
        FixNames(toks, database)
        Return Join(toks).Trim()
    End Function
End Module
