' Stands in for SQL Server: turns the T-SQL that the program sends into PostgreSQL SQL, and gives
' result columns back the spelling the SQL text (or the schema script) uses.
'  - "alias = expression" in a select list becomes "expression AS alias";
'  - nvarchar(n) -> varchar(n), nvarchar(max) -> text, nchar -> char, ntext -> text, datetime -> timestamp(3);
'  - [name] outside string literals -> name; string literals and comments are never changed;
'  - statements starting with SET (session options) are dropped.
' String +, LEN() and SCOPE_IDENTITY() come from sql/tsql.sql, created in every database.
Imports System.Text
Imports System.Text.RegularExpressions

Public Module TSql

    Public ReadOnly SchemaNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Private ReadOnly ListEnd As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From
        {"from", "where", "union", "except", "intersect", "order", "group", "having", "into", "limit", "offset", "for", "option"}

    Public Class Translation
        Public Text As String
        Public Names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    End Class

    ' Splits SQL into tokens: whitespace, comments, '...' literals, "..." and [...] names, words, numbers, symbols.
    Public Function Tokens(sql As String) As List(Of String)
        Dim list As New List(Of String)
        Dim i = 0
        While i < sql.Length
            Dim c = sql(i)
            Dim j = i + 1
            If Char.IsWhiteSpace(c) Then
                While j < sql.Length AndAlso Char.IsWhiteSpace(sql(j)) : j += 1 : End While
            ElseIf c = "'"c OrElse c = """"c Then
                Do
                    While j < sql.Length AndAlso sql(j) <> c : j += 1 : End While
                    j += 1
                    If j < sql.Length AndAlso sql(j) = c Then j += 1 Else Exit Do
                Loop
            ElseIf c = "["c Then
                While j < sql.Length AndAlso sql(j) <> "]"c : j += 1 : End While
                j += 1
            ElseIf c = "-"c AndAlso j < sql.Length AndAlso sql(j) = "-"c Then
                While j < sql.Length AndAlso sql(j) <> vbLf(0) : j += 1 : End While
            ElseIf c = "/"c AndAlso j < sql.Length AndAlso sql(j) = "*"c Then
                Dim e = sql.IndexOf("*/", j + 1, StringComparison.Ordinal)
                j = If(e < 0, sql.Length, e + 2)
            ElseIf Char.IsLetterOrDigit(c) OrElse "_@#".IndexOf(c) >= 0 Then
                While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".IndexOf(sql(j)) >= 0 OrElse
                                              (Char.IsDigit(c) AndAlso sql(j) = "."c)) : j += 1 : End While
            ElseIf j < sql.Length AndAlso {"<>", "<=", ">=", "!=", "||", "::"}.Contains(sql.Substring(i, 2)) Then
                j += 1
            End If
            j = Math.Min(j, sql.Length)
            list.Add(sql.Substring(i, j - i))
            i = j
        End While
        Return list
    End Function

    Private Function IsWord(t As String) As Boolean
        Return t <> "" AndAlso (Char.IsLetter(t(0)) OrElse t(0) = "_"c)
    End Function

    Private Function IsBlank(t As String) As Boolean
        Return t = "" OrElse Char.IsWhiteSpace(t(0)) OrElse t.StartsWith("--") OrElse t.StartsWith("/*")
    End Function

    ' First (or last) token in [a, b) that is not whitespace or a comment; -1 when none.
    Private Function Solid(tk As List(Of String), a As Integer, b As Integer, Optional last As Boolean = False) As Integer
        Dim found = -1
        For i = a To b - 1
            If Not IsBlank(tk(i)) Then
                found = i
                If Not last Then Exit For
            End If
        Next
        Return found
    End Function

    Public Sub AddNames(names As Dictionary(Of String, String), sql As String)
        For Each t In Tokens(sql)
            If t.StartsWith("[") Then t = t.Trim("["c, "]"c)
            If IsWord(t) AndAlso Not names.ContainsKey(t) Then names(t) = t
        Next
    End Sub

    Public Function ColumnName(pgName As String, names As Dictionary(Of String, String)) As String
        Dim s As String = Nothing
        If pgName = "?column?" Then Return ""
        If names.TryGetValue(pgName, s) OrElse SchemaNames.TryGetValue(pgName, s) Then Return s
        Return pgName
    End Function

    Public Function Translate(sql As String) As Translation
        Dim tr As New Translation
        AddNames(tr.Names, sql)
        Dim tk = Tokens(sql)
        For i = 0 To tk.Count - 1
            Dim t = tk(i)
            If t.StartsWith("[") Then
                Dim inner = t.Trim("["c, "]"c)
                ' Bracketed names that are plain identifiers lose their brackets, so PostgreSQL
                ' folds them to lower case; other bracketed names become double-quoted and
                ' therefore case-sensitive. SQL Server keeps names as written and compares them by
                ' collation.
                tk(i) = If(Regex.IsMatch(inner, "^[A-Za-z_][A-Za-z0-9_]*$"), inner, """" & inner & """")
                Continue For
            End If
            Select Case t.ToLowerInvariant()
                Case "nvarchar"
                    Dim a = Solid(tk, i + 1, tk.Count), b = If(a < 0, -1, Solid(tk, a + 1, tk.Count))
                    If a >= 0 AndAlso b >= 0 AndAlso tk(a) = "(" AndAlso tk(b).ToLowerInvariant() = "max" Then
                        tk(i) = "text" : tk(a) = "" : tk(b) = "" : tk(Solid(tk, b + 1, tk.Count)) = ""
                    Else
                        tk(i) = "varchar"
                    End If
                Case "nchar" : tk(i) = "char"
                Case "ntext" : tk(i) = "text"
                ' timestamp(3) keeps whole milliseconds, whereas SQL Server's datetime rounds to
                ' steps of 1/300 second.
                Case "datetime" : tk(i) = "timestamp(3)"
            End Select
        Next
        For i = 0 To tk.Count - 1
            If tk(i).Equals("select", StringComparison.OrdinalIgnoreCase) Then SelectList(tk, i + 1)
        Next
        ' Statements split at top-level ";"; T-SQL session options (SET ...) are dropped.
        Dim statements As New List(Of String)
        Dim cur As New StringBuilder
        Dim depth = 0
        For Each t In tk
            If t = "(" Then depth += 1
            If t = ")" Then depth -= 1
            If t = ";" AndAlso depth = 0 Then
                statements.Add(cur.ToString()) : cur.Clear()
            Else
                cur.Append(t)
            End If
        Next
        statements.Add(cur.ToString())
        tr.Text = String.Join(";" & vbLf, statements.Where(Function(s) s.Trim() <> "" AndAlso Not Regex.IsMatch(s, "^\s*set\s", RegexOptions.IgnoreCase)))
        Return tr
    End Function

    ' The select list starting at token s: each item "alias = expression" becomes "expression AS alias".
    Private Sub SelectList(tk As List(Of String), s As Integer)
        Dim depth = 0
        Dim itemStart = s
        For j = s To tk.Count
            Dim t = If(j < tk.Count, tk(j), ";")
            Dim atEnd = depth = 0 AndAlso (t = ";" OrElse t = ")" OrElse ListEnd.Contains(t))
            If t = "(" Then depth += 1
            If t = ")" AndAlso depth > 0 Then depth -= 1
            If atEnd OrElse (depth = 0 AndAlso t = ",") Then
                Dim a = Solid(tk, itemStart, j)
                While a >= 0 AndAlso {"distinct", "all"}.Contains(tk(a).ToLowerInvariant())
                    a = Solid(tk, a + 1, j)
                End While
                Dim eq = If(a < 0, -1, Solid(tk, a + 1, j))
                Dim last = If(eq < 0, -1, Solid(tk, eq + 1, j, True))
                If last >= 0 AndAlso IsWord(tk(a)) AndAlso tk(eq) = "=" Then
                    tk(last) &= " AS " & tk(a)
                    tk(a) = "" : tk(eq) = ""
                End If
                itemStart = j + 1
                If atEnd Then Exit For
            End If
        Next
    End Sub

End Module
