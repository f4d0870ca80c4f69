' Stand-in for SQL Server (and the monitoring server behind it) used by ZenlaRia's client.
' Turns the client's T-SQL into PostgreSQL: a small tokenizer, then targeted rewrites.
Imports System.Text

Public Class Tok
    ' Kind: "w" word, "q" quoted identifier, "s" string, "n" number, "p" @parameter, " " blank, "o" other
    Public Kind As String
    Public Text As String
    Public Sub New(kind As String, text As String)
        Me.Kind = kind
        Me.Text = text
    End Sub
    Public Function IsWord(ParamArray words As String()) As Boolean
        Return Kind = "w" AndAlso words.Any(Function(x) String.Equals(x, Text, StringComparison.OrdinalIgnoreCase))
    End Function
    Public Function IsOp(s As String) As Boolean
        Return Kind = "o" AndAlso Text = s
    End Function
End Class

Public Class PgStatement
    Public Sql As String
    Public Params As New List(Of String)   ' client parameter names, in $1, $2 ... order
End Class

Public Module TsqlRewriter
    Private ReadOnly StatementWords As String() = {"SELECT", "INSERT", "UPDATE", "DELETE", "EXEC", "EXECUTE", "WITH",
        "SET", "DECLARE", "IF", "BEGIN", "CREATE", "DROP", "ALTER", "TRUNCATE", "MERGE", "VALUES", "CALL", "PRINT", "RETURN"}
    Private ReadOnly ClauseWords As String() = {"WHERE", "ON", "JOIN", "CROSS", "OUTER", "LEFT", "RIGHT", "INNER", "FULL",
        "ORDER", "GROUP", "HAVING", "UNION", "EXCEPT", "INTERSECT"}

    Public Function Tokenize(sql As String) As List(Of Tok)
        Dim list As New List(Of Tok)
        Dim i = 0
        While i < sql.Length
            Dim c = sql(i), start = i
            If Char.IsWhiteSpace(c) Then
                While i < sql.Length AndAlso Char.IsWhiteSpace(sql(i)) : i += 1 : End While
                list.Add(New Tok(" ", sql.Substring(start, i - start)))
            ElseIf c = "-"c AndAlso At(sql, i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf(0) : i += 1 : End While
                list.Add(New Tok(" ", " "))
            ElseIf c = "/"c AndAlso At(sql, i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(e < 0, sql.Length, e + 2)
                list.Add(New Tok(" ", " "))
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso At(sql, i + 1) = "'"c) Then
                If c <> "'"c Then i += 1 : start = i
                i = Closing(sql, i, "'"c)
                list.Add(New Tok("s", sql.Substring(start, i - start)))
            ElseIf c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, """"c)
                i = Closing(sql, i, close)
                Dim name = sql.Substring(start + 1, i - start - 2).Replace(close & close, close)
                list.Add(New Tok("q", name))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "@"c Then
                i += 1
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_@#$".Contains(sql(i))) : i += 1 : End While
                list.Add(New Tok(If(c = "@"c, "p", "w"), sql.Substring(start, i - start)))
            ElseIf Char.IsDigit(c) Then
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                list.Add(New Tok("n", sql.Substring(start, i - start)))
            Else
                list.Add(New Tok("o", c.ToString()))
                i += 1
            End If
        End While
        Return list
    End Function

    Private Function At(s As String, i As Integer) As Char
        Return If(i < s.Length, s(i), ChrW(0))
    End Function

    ' Index just past the closing quote of a quoted run starting at i (a doubled quote stays inside).
    Private Function Closing(s As String, i As Integer, close As Char) As Integer
        i += 1
        While i < s.Length
            If s(i) = close Then
                If At(s, i + 1) <> close Then Return i + 1
                i += 1
            End If
            i += 1
        End While
        ' An unclosed quote or bracket takes the rest of the text as its token, where SQL Server
        ' rejects the batch.
        Return s.Length
    End Function

    ' Every spelling of a word or [name] in the text, lower case -> first spelling.
    Public Sub CollectSpellings(tokens As List(Of Tok), into As Dictionary(Of String, String))
        For Each t In tokens
            If (t.Kind = "w" OrElse t.Kind = "q") AndAlso Not into.ContainsKey(t.Text.ToLowerInvariant()) Then
                into(t.Text.ToLowerInvariant()) = t.Text
            End If
        Next
    End Sub

    Public Function Translate(sql As String) As List(Of PgStatement)
        Dim result As New List(Of PgStatement)
        For Each stmt In Split(Tokenize(sql))
            result.Add(Rewrite(stmt, result.Count = 0))
        Next
        Return result
    End Function

    ' Splits a batch at ";" and before a statement keyword that starts a new statement.
    Private Function Split(tokens As List(Of Tok)) As List(Of List(Of Tok))
        Dim all As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        Dim depth = 0
        Dim prev As Tok = Nothing, first As Tok = Nothing, hasValues = False
        For Each t In tokens
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            Dim boundary = t.IsOp(";") AndAlso depth = 0
            If Not boundary AndAlso depth = 0 AndAlso first IsNot Nothing AndAlso
               t.IsWord("SELECT", "INSERT", "UPDATE", "DELETE", "EXEC", "EXECUTE") AndAlso
               Not prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT", "AS") AndAlso Not prev.IsOp("(") AndAlso
               Not first.IsWord("WITH") AndAlso Not (first.IsWord("INSERT") AndAlso Not hasValues) Then
                all.Add(cur) : cur = New List(Of Tok) : first = Nothing : hasValues = False
            End If
            If boundary Then
                all.Add(cur) : cur = New List(Of Tok) : first = Nothing : hasValues = False : Continue For
            End If
            cur.Add(t)
            If t.Kind <> " " Then
                If first Is Nothing Then first = t
                If t.IsWord("VALUES") AndAlso depth = 0 Then hasValues = True
                prev = t
            End If
        Next
        all.Add(cur)
        Return all.Where(Function(s) s.Any(Function(t) t.Kind <> " ")).ToList()
    End Function

    Private Function NextSig(t As List(Of Tok), i As Integer) As Integer
        While i < t.Count AndAlso t(i).Kind = " " : i += 1 : End While
        Return i
    End Function

    ' Index just past the ")" matching the "(" at i.
    Private Function PastGroup(t As List(Of Tok), i As Integer) As Integer
        Dim depth = 0
        While i < t.Count
            If t(i).IsOp("(") Then depth += 1
            If t(i).IsOp(")") Then depth -= 1
            i += 1
            If depth = 0 Then Exit While
        End While
        Return i
    End Function

    Private Function Rewrite(t As List(Of Tok), firstInBatch As Boolean) As PgStatement
        ' [dbo]. and dbo. go away
        For i = t.Count - 1 To 0 Step -1
            If (t(i).Kind = "w" OrElse t(i).Kind = "q") AndAlso t(i).Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) Then
                Dim j = NextSig(t, i + 1)
                If j < t.Count AndAlso t(j).IsOp(".") Then t.RemoveRange(i, j - i + 1)
            End If
        Next
        Dim f = NextSig(t, 0)
        If t(f).IsWord("EXEC", "EXECUTE") Then
            t.RemoveAt(f)
            ProcedureCall(t, NextSig(t, f))
        ElseIf firstInBatch AndAlso (t(f).Kind = "q" OrElse (t(f).Kind = "w" AndAlso Not t(f).IsWord(StatementWords))) Then
            ProcedureCall(t, f)
        End If

        Dim i2 = 0
        While i2 < t.Count
            Dim tk = t(i2)
            Dim n = NextSig(t, i2 + 1)
            Dim nextIsParen = n < t.Count AndAlso t(n).IsOp("(")
            If tk.IsWord("ISNULL") AndAlso nextIsParen Then
                ' PostgreSQL's coalesce resolves its result type from all arguments, while SQL
                ' Server's ISNULL returns the type of its first argument, so results can differ in
                ' type or length.
                tk.Text = "coalesce"
            ElseIf tk.IsWord("DATEADD", "DATEDIFF", "DATEPART", "DATENAME") AndAlso nextIsParen Then
                Dim p = NextSig(t, n + 1)
                If p < t.Count AndAlso t(p).Kind = "w" Then t(p) = New Tok("s", "'" & t(p).Text.ToLowerInvariant() & "'")
            ElseIf tk.IsWord("TOP") Then
                ' Only the count moves into LIMIT. SQL Server also accepts TOP n PERCENT and TOP n
                ' WITH TIES, but here the words after the count stay in the statement text.
                TopToLimit(t, i2)
                Continue While
            ElseIf tk.IsWord("OUTER", "CROSS") AndAlso n < t.Count AndAlso t(n).IsWord("APPLY") Then
                Dim outer = tk.IsWord("OUTER")
                t.RemoveRange(i2, n - i2 + 1)
                t.Insert(i2, New Tok("w", If(outer, "LEFT JOIN LATERAL", "CROSS JOIN LATERAL")))
                If outer Then t.Insert(PastApplied(t, i2 + 1), New Tok("w", " ON TRUE"))
            End If
            i2 += 1
        End While

        Dim st As New PgStatement
        Dim sb As New StringBuilder
        For Each tk In t
            Select Case tk.Kind
                Case "q" : sb.Append(""""c).Append(tk.Text.ToLowerInvariant().Replace("""", """""")).Append(""""c)
                Case "p"
                    Dim k = st.Params.FindIndex(Function(x) x.Equals(tk.Text, StringComparison.OrdinalIgnoreCase))
                    If k < 0 Then st.Params.Add(tk.Text) : k = st.Params.Count - 1
                    sb.Append("$"c).Append(k + 1)
                Case Else : sb.Append(tk.Text)
            End Select
        Next
        st.Sql = sb.ToString()
        Return st
    End Function

    ' name args  ->  SELECT * FROM name(args), with @x = v as x => v
    Private Sub ProcedureCall(t As List(Of Tok), i As Integer)
        Dim e = i + 1
        While e + 1 < t.Count AndAlso t(e).IsOp(".") : e += 2 : End While
        For k = e To t.Count - 1
            If t(k).Kind = "p" Then
                Dim eq = NextSig(t, k + 1)
                Dim pv = PrevSig(t, k - 1)
                If eq < t.Count AndAlso t(eq).IsOp("=") AndAlso (pv < e OrElse t(pv).IsOp(",")) Then
                    t(k) = New Tok("w", t(k).Text.Substring(1).ToLowerInvariant())
                    t(eq) = New Tok("o", "=>")
                End If
            End If
        Next
        t.Add(New Tok("o", ")"))
        t.Insert(e, New Tok("o", "("))
        t.Insert(i, New Tok("w", "SELECT * FROM "))
    End Sub

    Private Function PrevSig(t As List(Of Tok), i As Integer) As Integer
        While i >= 0 AndAlso t(i).Kind = " " : i -= 1 : End While
        Return i
    End Function

    ' TOP n / TOP (n) is removed and LIMIT n put at the end of the same query level.
    Private Sub TopToLimit(t As List(Of Tok), i As Integer)
        Dim a = NextSig(t, i + 1)
        Dim limit As List(Of Tok)
        Dim past As Integer
        If t(a).IsOp("(") Then
            past = PastGroup(t, a)
            limit = t.GetRange(a + 1, past - a - 2)
        Else
            past = a + 1
            limit = t.GetRange(a, 1)
        End If
        t.RemoveRange(i, past - i)
        Dim depth = 0, e = i
        While e < t.Count
            If t(e).IsOp("(") Then depth += 1
            If t(e).IsOp(")") Then
                If depth = 0 Then Exit While
                depth -= 1
            End If
            e += 1
        End While
        limit.Insert(0, New Tok("w", " LIMIT "))
        limit.Add(New Tok(" ", " "))
        t.InsertRange(e, limit)
    End Sub

    ' Index just past the item that follows APPLY: (subquery) or name(args), then [AS] alias.
    Private Function PastApplied(t As List(Of Tok), i As Integer) As Integer
        i = NextSig(t, i)
        While i < t.Count AndAlso (t(i).Kind = "w" OrElse t(i).Kind = "q" OrElse t(i).IsOp(".")) AndAlso Not t(i).IsWord("AS")
            i += 1
        End While
        i = NextSig(t, i)
        If i < t.Count AndAlso t(i).IsOp("(") Then i = PastGroup(t, i)
        Dim a = NextSig(t, i)
        If a < t.Count AndAlso t(a).IsWord("AS") Then a = NextSig(t, a + 1)
        If a < t.Count AndAlso (t(a).Kind = "q" OrElse (t(a).Kind = "w" AndAlso Not t(a).IsWord(ClauseWords))) Then i = a + 1
        Return i
    End Function
End Module
