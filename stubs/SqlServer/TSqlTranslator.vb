' Part of the SQL Server stand-in (see Program.vb).

''' <summary>
''' Turns the T-SQL that LINQ to SQL, Helper and the schema file send into MariaDB statements:
''' [bracketed] names, the dbo schema, TOP (n), SCOPE_IDENTITY(), CONVERT and GETDATE(), and in
''' CREATE statements the SQL Server column types and IDENTITY.
''' </summary>
Public Module TSqlTranslator

    ''' <summary>
    ''' The batch's statements, each translated. A statement ends at a semicolon, a blank line or a
    ''' GO line that stands outside quotes, brackets and parentheses.
    ''' </summary>
    Public Function Translate(Batch As String) As List(Of String)
        Dim Result As New List(Of String)
        For Each Statement In SplitStatements(Batch)
            Dim Ddl = Text.RegularExpressions.Regex.IsMatch(Statement, "^\s*(--[^\n]*\n\s*)*CREATE\b", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim Translated = Convert(Statement, Ddl).Trim()
            If Translated <> "" Then Result.Add(Translated)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Where the quote, bracket or comment that starts at Start ends; Start itself where none does.
    ''' </summary>
    Private Function SkipQuoted(Sql As String, Start As Integer) As Integer
        Dim Closing As String = Nothing
        Select Case Sql(Start)
            Case "'"c : Closing = "'"
            Case "["c : Closing = "]"
            Case "-"c : If Start + 1 < Sql.Length AndAlso Sql(Start + 1) = "-"c Then Closing = vbLf
        End Select
        If Closing Is Nothing Then Return Start
        Dim i = Start + 1
        Do While i < Sql.Length
            If Sql(i) = Closing(0) Then
                ' A comment ends before its line break; a doubled quote or bracket stands for one
                ' character inside the string or name.
                If Closing = vbLf Then Return i - 1
                If i + 1 < Sql.Length AndAlso Sql(i + 1) = Closing(0) Then
                    i += 1
                Else
                    Return i
                End If
            End If
            i += 1
        Loop
        Return Sql.Length - 1
    End Function

    Private Function SplitStatements(Batch As String) As List(Of String)
        Dim Result As New List(Of String)
        Dim Depth = 0, Start = 0, i = 0
        Do While i < Batch.Length
            Dim c = Batch(i)
            Dim Ends = -1
            If c = "("c Then
                Depth += 1
            ElseIf c = ")"c Then
                Depth -= 1
            ElseIf Depth = 0 AndAlso c = ";"c Then
                Ends = i + 1
            ElseIf Depth = 0 AndAlso c = vbLf Then
                Dim NextLine = Batch.IndexOf(vbLf, i + 1)
                If NextLine < 0 Then NextLine = Batch.Length
                Dim Line = Batch.Substring(i + 1, NextLine - i - 1).Trim()
                If Line = "" OrElse Line.Equals("GO", StringComparison.OrdinalIgnoreCase) Then Ends = NextLine
            Else
                i = SkipQuoted(Batch, i)
            End If
            If Ends >= 0 Then
                Result.Add(Batch.Substring(Start, i - Start))
                Start = Ends
                i = Ends
            Else
                i += 1
            End If
        Loop
        Result.Add(Batch.Substring(Math.Min(Start, Batch.Length)))
        Return Result
    End Function

    ''' <summary>
    ''' Where the parenthesis that opens at Start is closed.
    ''' </summary>
    Private Function ClosingParenthesis(Sql As String, Start As Integer) As Integer
        Dim Depth = 0
        Dim i = Start
        Do While i < Sql.Length
            If Sql(i) = "("c Then
                Depth += 1
            ElseIf Sql(i) = ")"c Then
                Depth -= 1
                If Depth = 0 Then Return i
            Else
                i = SkipQuoted(Sql, i)
            End If
            i += 1
        Loop
        Throw New FormatException("Unclosed parenthesis in: " & Sql)
    End Function

    ''' <summary>
    ''' The arguments between the parenthesis at Start and its closing one, split at top-level commas.
    ''' </summary>
    Private Function Arguments(Sql As String, Start As Integer, Closing As Integer) As List(Of String)
        Dim Result As New List(Of String)
        Dim Depth = 0, From = Start + 1, i = Start + 1
        Do While i < Closing
            If Sql(i) = "("c Then
                Depth += 1
            ElseIf Sql(i) = ")"c Then
                Depth -= 1
            ElseIf Sql(i) = ","c AndAlso Depth = 0 Then
                Result.Add(Sql.Substring(From, i - From))
                From = i + 1
            Else
                i = SkipQuoted(Sql, i)
            End If
            i += 1
        Loop
        Result.Add(Sql.Substring(From, Closing - From))
        Return Result
    End Function

    ''' <summary>
    ''' The MariaDB type that CAST takes for a T-SQL type that CONVERT names.
    ''' </summary>
    Private Function CastType(SqlType As String) As String
        Dim Name = SqlType.Trim().Trim("["c, "]"c)
        Dim Size = ""
        If Name.Contains("("c) Then
            Size = Name.Substring(Name.IndexOf("("c))
            Name = Name.Substring(0, Name.IndexOf("("c)).Trim()
        End If
        Select Case Name.ToUpperInvariant()
            Case "BIGINT", "INT", "SMALLINT", "TINYINT" : Return "SIGNED"
            Case "BIT" : Return "UNSIGNED"
            Case "NVARCHAR", "VARCHAR", "NCHAR", "CHAR", "NTEXT", "TEXT" : Return "CHAR"
            Case "DATETIME", "SMALLDATETIME", "DATETIME2" : Return "DATETIME(3)"
            Case "DECIMAL", "NUMERIC" : Return "DECIMAL" & Size
            Case "FLOAT", "REAL" : Return "DOUBLE"
            Case Else : Return Name
        End Select
    End Function

    ''' <summary>
    ''' A column type of a CREATE statement in MariaDB's terms, given the size that follows it.
    ''' </summary>
    Private Function ColumnType(Upper As String, Size As String) As String
        Dim IsMax = Size.Replace(" ", "").Equals("(MAX)", StringComparison.OrdinalIgnoreCase)
        Select Case Upper
            Case "NVARCHAR", "VARCHAR" : Return If(IsMax, "LONGTEXT", "VARCHAR" & Size)
            Case "VARBINARY" : Return If(IsMax, "LONGBLOB", "VARBINARY" & Size)
            Case "NCHAR" : Return "CHAR" & Size
            Case "NTEXT" : Return "LONGTEXT" & Size
            Case "IMAGE" : Return "LONGBLOB" & Size
            Case "BIT" : Return "BOOLEAN" & Size
            Case "SMALLDATETIME", "DATETIME" : Return "DATETIME(3)"
            Case "TINYINT" : Return "TINYINT UNSIGNED" & Size
            Case "IDENTITY" : Return "AUTO_INCREMENT"
            Case Else : Return Nothing
        End Select
    End Function

    Private Function Convert(Sql As String, Ddl As Boolean) As String
        Dim Out As New StringBuilder()
        ' TOP (n) becomes LIMIT n where its SELECT ends: at the close of its parenthesis or the statement.
        Dim Limits As New Dictionary(Of Integer, String)
        Dim Depth = 0
        Dim i = 0
        Do While i < Sql.Length
            Dim c = Sql(i)
            If c = "("c Then
                Depth += 1
                Out.Append(c)
                i += 1
            ElseIf c = ")"c Then
                If Limits.ContainsKey(Depth) Then Out.Append(" LIMIT " & Limits(Depth)) : Limits.Remove(Depth)
                Depth -= 1
                Out.Append(c)
                i += 1
            ElseIf c = "["c Then
                Dim Closing = SkipQuoted(Sql, i)
                Dim Name = Sql.Substring(i + 1, Closing - i - 1).Replace("]]", "]")
                i = Closing + 1
                If Name.Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso i < Sql.Length AndAlso Sql(i) = "."c Then
                    i += 1
                Else
                    Out.Append("`"c).Append(Name.Replace("`", "``")).Append("`"c)
                End If
            ElseIf c = "'"c Then
                Dim Closing = SkipQuoted(Sql, i)
                Out.Append(Sql, i, Closing - i + 1)
                i = Closing + 1
            ElseIf c = "-"c AndAlso SkipQuoted(Sql, i) > i Then
                i = SkipQuoted(Sql, i) + 1
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim WordEnd = i
                Do While WordEnd < Sql.Length AndAlso (Char.IsLetterOrDigit(Sql(WordEnd)) OrElse "_@#$".Contains(Sql(WordEnd)))
                    WordEnd += 1
                Loop
                Dim Word = Sql.Substring(i, WordEnd - i)
                Dim Upper = Word.ToUpperInvariant()
                Dim Rest = Sql.Substring(WordEnd)
                Dim Following = Rest.TrimStart()
                Dim FollowingAt = WordEnd + Rest.Length - Following.Length
                i = WordEnd
                If Upper = "DBO" AndAlso Rest.StartsWith(".") Then
                    i += 1
                ElseIf Upper = "TOP" Then
                    If Following.StartsWith("(") Then
                        Dim Closing = ClosingParenthesis(Sql, FollowingAt)
                        Limits(Depth) = Sql.Substring(FollowingAt + 1, Closing - FollowingAt - 1).Trim()
                        i = Closing + 1
                    Else
                        Dim Count = New String(Following.TakeWhile(Function(d) Char.IsDigit(d)).ToArray())
                        Limits(Depth) = Count
                        i = FollowingAt + Count.Length
                    End If
                ElseIf Upper = "SCOPE_IDENTITY" Then
                    Out.Append("LAST_INSERT_ID")
                ElseIf Upper = "GETDATE" AndAlso Following.StartsWith("(") Then
                    Out.Append("NOW(3)")
                    i = ClosingParenthesis(Sql, FollowingAt) + 1
                ElseIf Upper = "CONVERT" AndAlso Following.StartsWith("(") Then
                    Dim Closing = ClosingParenthesis(Sql, FollowingAt)
                    Dim Args = Arguments(Sql, FollowingAt, Closing)
                    Out.Append("CAST(").Append(Convert(Args(1), Ddl)).Append(" AS ").Append(CastType(Args(0))).Append(")")
                    i = Closing + 1
                ElseIf Ddl AndAlso Upper = "TABLE" Then
                    Out.Append("TABLE IF NOT EXISTS")
                ElseIf Ddl AndAlso ColumnType(Upper, "") IsNot Nothing Then
                    ' The size in parentheses that follows a type, or IDENTITY's seed and step, goes with it.
                    Dim Size = ""
                    If Following.StartsWith("(") Then
                        Dim Closing = ClosingParenthesis(Sql, FollowingAt)
                        Size = Sql.Substring(FollowingAt, Closing - FollowingAt + 1)
                        i = Closing + 1
                    End If
                    Out.Append(ColumnType(Upper, Size))
                Else
                    Out.Append(Word)
                End If
            Else
                Out.Append(c)
                i += 1
            End If
        Loop
        If Limits.ContainsKey(0) Then Out.Append(" LIMIT " & Limits(0))
        Return Out.ToString()
    End Function

End Module
