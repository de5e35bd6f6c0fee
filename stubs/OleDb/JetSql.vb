' Stand-in for System.Data.OleDb (not implemented under Mono) running the code's Jet SQL on SQLite
' through Mono.Data.Sqlite: turns the Jet forms the code writes into SQLite ones, leaving string
' literals as they are:
'   SELECT TOP n ...        -> SELECT ... LIMIT n (also in sub-queries; a UNION member is wrapped)
'   a & b                   -> a || b
'   a + 'x', 'x' + b        -> a || 'x', 'x' || b   (a + next to a string literal)
'   UPDATE T SET T.col = .. -> UPDATE T SET col = ..
'   @name placeholders      -> ?   (Jet binds parameters by position)
Namespace OleDb

    Friend Module JetSql

        Friend Function ToSqlite(ByVal sql As String) As String
            Dim t As List(Of String) = Tokenize(sql)
            For i As Integer = 0 To t.Count - 1
                If t(i) = "&" Then
                    t(i) = "||"
                ElseIf t(i) = "+" AndAlso (IsString(t, PrevToken(t, i)) OrElse IsString(t, NextToken(t, i))) Then
                    t(i) = "||"
                ElseIf t(i).Length > 1 AndAlso t(i).StartsWith("@") Then
                    t(i) = "?"
                End If
            Next
            For i As Integer = 0 To t.Count - 1
                If IsWord(t, i, "UPDATE") Then UnqualifySet(t, i)
            Next
            For i As Integer = 0 To t.Count - 1
                If IsWord(t, i, "SELECT") Then TopToLimit(t, i)
            Next
            Return String.Concat(t)
        End Function

        ' Splits into string literals, [names], blanks, words, @names and single characters.
        Private Function Tokenize(ByVal sql As String) As List(Of String)
            Dim t As New List(Of String)
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                Dim j As Integer = i + 1
                If c = "'"c OrElse c = """"c Then
                    ' a quote doubled inside the literal stands for itself
                    While j < sql.Length
                        If sql(j) = c Then
                            If j + 1 < sql.Length AndAlso sql(j + 1) = c Then
                                j += 1
                            Else
                                Exit While
                            End If
                        End If
                        j += 1
                    End While
                    j = Math.Min(j + 1, sql.Length)
                ElseIf c = "["c Then
                    j = sql.IndexOf("]"c, i)
                    j = If(j < 0, sql.Length, j + 1)
                ElseIf Char.IsWhiteSpace(c) Then
                    While j < sql.Length AndAlso Char.IsWhiteSpace(sql(j))
                        j += 1
                    End While
                ElseIf IsWordChar(c) OrElse (c = "@"c AndAlso j < sql.Length AndAlso IsWordChar(sql(j))) Then
                    While j < sql.Length AndAlso IsWordChar(sql(j))
                        j += 1
                    End While
                End If
                t.Add(sql.Substring(i, j - i))
                i = j
            End While
            Return t
        End Function

        Private Function IsWordChar(ByVal c As Char) As Boolean
            Return Char.IsLetterOrDigit(c) OrElse c = "_"c
        End Function

        ' Blanks and tokens emptied by a translation count as nothing.
        Private Function IsBlank(ByVal tok As String) As Boolean
            Return tok.Trim().Length = 0
        End Function

        Private Function NextToken(ByVal t As List(Of String), ByVal i As Integer) As Integer
            Do
                i += 1
            Loop While i < t.Count AndAlso IsBlank(t(i))
            Return i
        End Function

        Private Function PrevToken(ByVal t As List(Of String), ByVal i As Integer) As Integer
            Do
                i -= 1
            Loop While i >= 0 AndAlso IsBlank(t(i))
            Return i
        End Function

        Private Function IsString(ByVal t As List(Of String), ByVal i As Integer) As Boolean
            Return i >= 0 AndAlso i < t.Count AndAlso (t(i).StartsWith("'") OrElse t(i).StartsWith(""""))
        End Function

        Private Function IsWord(ByVal t As List(Of String), ByVal i As Integer, ByVal word As String) As Boolean
            Return i >= 0 AndAlso i < t.Count AndAlso String.Equals(t(i), word, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function Unbracket(ByVal name As String) As String
            Return name.TrimStart("["c).TrimEnd("]"c)
        End Function

        ' UPDATE T SET T.a = 1, T.b = 2 WHERE ...: drops "T." before each column set.
        Private Sub UnqualifySet(ByVal t As List(Of String), ByVal update As Integer)
            Dim table As Integer = NextToken(t, update)
            Dim i As Integer = NextToken(t, table)
            If Not IsWord(t, i, "SET") OrElse table >= t.Count Then Return
            Dim depth As Integer = 0
            Dim atColumn As Boolean = True
            While i < t.Count
                i = NextToken(t, i)
                If i >= t.Count OrElse (depth = 0 AndAlso (IsWord(t, i, "WHERE") OrElse t(i) = ";")) Then Return
                If atColumn AndAlso String.Equals(Unbracket(t(i)), Unbracket(t(table)), StringComparison.OrdinalIgnoreCase) _
                        AndAlso NextToken(t, i) < t.Count AndAlso t(NextToken(t, i)) = "." Then
                    t(NextToken(t, i)) = ""
                    t(i) = ""
                End If
                atColumn = False
                If t(i) = "(" Then depth += 1
                If t(i) = ")" Then depth -= 1
                If depth = 0 AndAlso t(i) = "," Then atColumn = True
            End While
        End Sub

        ' SELECT [DISTINCT] TOP n ... : moves n to a LIMIT at the end of that SELECT, which ends at the
        ' ")" closing its sub-query, a UNION at its level, a ";" or the end of the text.
        Private Sub TopToLimit(ByVal t As List(Of String), ByVal sel As Integer)
            Dim top As Integer = NextToken(t, sel)
            If IsWord(t, top, "DISTINCT") OrElse IsWord(t, top, "ALL") Then top = NextToken(t, top)
            Dim n As Integer = NextToken(t, top)
            If Not IsWord(t, top, "TOP") OrElse n >= t.Count OrElse Not IsNumeric(t(n)) Then Return
            Dim limit As String = t(n)
            t(top) = ""
            t(n) = ""
            Dim depth As Integer = 0
            Dim i As Integer = n
            Dim last As Integer = n
            Do
                i = NextToken(t, i)
                If i >= t.Count Then Exit Do
                If t(i) = "(" Then depth += 1
                If t(i) = ")" Then depth -= 1
                If depth < 0 OrElse (depth = 0 AndAlso (t(i) = ";" OrElse IsWord(t, i, "UNION") _
                        OrElse IsWord(t, i, "INTERSECT") OrElse IsWord(t, i, "EXCEPT"))) Then Exit Do
                last = i
            Loop
            t(last) &= " LIMIT " & limit
            ' SQLite takes no LIMIT inside one member of a compound SELECT: make it a sub-query
            If IsWord(t, i, "UNION") OrElse IsWord(t, i, "INTERSECT") OrElse IsWord(t, i, "EXCEPT") _
                    OrElse IsWord(t, PrevToken(t, sel), "UNION") OrElse IsWord(t, PrevToken(t, sel), "ALL") _
                    OrElse IsWord(t, PrevToken(t, sel), "INTERSECT") OrElse IsWord(t, PrevToken(t, sel), "EXCEPT") Then
                t(sel) = "SELECT * FROM (" & t(sel)
                t(last) &= ")"
            End If
        End Sub

        ' SQLite gives every integer as Int64; Jet gives its Long Integer columns, ids and counts as Int32,
        ' which the code's late-bound calls to Integer overloads (GetUserName) rely on.
        Friend Function JetValue(ByVal value As Object) As Object
            If TypeOf value Is Long AndAlso CLng(value) >= Integer.MinValue AndAlso CLng(value) <= Integer.MaxValue Then Return CInt(value)
            Return value
        End Function
    End Module

End Namespace
