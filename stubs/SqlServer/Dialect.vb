' Stand-in for Microsoft SQL Server, used because SQL Server can't be had on these machines.
' T-SQL to SQLite: a tokenizer, a statement splitter and a token-level rewriter.
Imports System.Text

Public Enum TK
    Word    ' identifier or keyword
    QId     ' [quoted] or "quoted" identifier; Text is the bare name
    Str     ' string literal; Text is the value
    Num
    Var     ' @name or @@name
    Op
    Raw     ' finished SQLite text
End Enum

Public Class Tok
    Public Kind As TK
    Public Text As String
    Public Schema As String ' for a resolved table name: main, temp or "catalog"
    Public Obj As String    ' for a resolved table name: the table

    Public Sub New(kind As TK, text As String)
        Me.Kind = kind
        Me.Text = text
    End Sub

    Public Function Kw(ParamArray words() As String) As Boolean
        If Kind <> TK.Word Then Return False
        For Each w In words
            If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsOp(s As String) As Boolean
        Return Kind = TK.Op AndAlso Text = s
    End Function

    Public ReadOnly Property IsName As Boolean
        Get
            Return Kind = TK.Word OrElse Kind = TK.QId
        End Get
    End Property

    Public Function Render() As String
        Select Case Kind
            Case TK.QId : Return Quote(Text)
            Case TK.Str : Return "'" & Text.Replace("'", "''") & "'"
            Case TK.Var : Return Text.ToLowerInvariant()
            Case TK.Word : Return If(Text.StartsWith("#"), "temp." & Quote(Text), Text)
            Case Else : Return Text
        End Select
    End Function

    Public Shared Function Quote(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    Public Shared Function Raw(text As String) As Tok
        Return New Tok(TK.Raw, text)
    End Function
End Class

Public Module Dialect
    Private ReadOnly TwoCharOps As String() = {"<>", ">=", "<=", "!=", "!<", "!>", "||", "+=", "-="}

    Public Function Tokenize(sql As String) As List(Of Tok)
        Dim toks As New List(Of Tok)
        Dim i = 0, n = sql.Length
        While i < n
            Dim c = sql(i)
            Dim nx As Char = If(i + 1 < n, sql(i + 1), ChrW(0))
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso nx = "-"c Then
                While i < n AndAlso sql(i) <> vbLf
                    i += 1
                End While
            ElseIf c = "/"c AndAlso nx = "*"c Then
                Dim depth = 1
                i += 2
                While i < n AndAlso depth > 0
                    If sql(i) = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                        depth += 1 : i += 2
                    ElseIf sql(i) = "*"c AndAlso i + 1 < n AndAlso sql(i + 1) = "/"c Then
                        depth -= 1 : i += 2
                    Else
                        i += 1
                    End If
                End While
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c) Then
                If c <> "'"c Then i += 1
                toks.Add(New Tok(TK.Str, ReadQuoted(sql, i, "'"c)))
            ElseIf c = "["c Then
                toks.Add(New Tok(TK.QId, ReadQuoted(sql, i, "]"c)))
            ElseIf c = """"c Then
                toks.Add(New Tok(TK.QId, ReadQuoted(sql, i, """"c)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(nx)) Then
                Dim j = i + 1
                If c = "0"c AndAlso (nx = "x"c OrElse nx = "X"c) Then
                    j += 1
                    While j < n AndAlso Uri.IsHexDigit(sql(j))
                        j += 1
                    End While
                Else
                    While j < n AndAlso (Char.IsDigit(sql(j)) OrElse sql(j) = "."c)
                        j += 1
                    End While
                    If j + 1 < n AndAlso (sql(j) = "e"c OrElse sql(j) = "E"c) AndAlso (Char.IsDigit(sql(j + 1)) OrElse "+-".Contains(sql(j + 1))) Then
                        j += 2
                        While j < n AndAlso Char.IsDigit(sql(j))
                            j += 1
                        End While
                    End If
                End If
                toks.Add(New Tok(TK.Num, sql.Substring(i, j - i)))
                i = j
            ElseIf c = "@"c OrElse Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim j = i + 1
                While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".Contains(sql(j)))
                    j += 1
                End While
                toks.Add(New Tok(If(c = "@"c, TK.Var, TK.Word), sql.Substring(i, j - i)))
                i = j
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If TwoCharOps.Contains(two) Then
                    toks.Add(New Tok(TK.Op, two)) : i += 2
                Else
                    toks.Add(New Tok(TK.Op, c.ToString())) : i += 1
                End If
            End If
        End While
        Return toks
    End Function

    ''' <summary>Reads 'text', [name] or "name" from sql(i), where a doubled closing character stands for itself.</summary>
    Private Function ReadQuoted(sql As String, ByRef i As Integer, close As Char) As String
        Dim sb As New StringBuilder
        i += 1
        While i < sql.Length
            If sql(i) = close Then
                If i + 1 < sql.Length AndAlso sql(i + 1) = close Then
                    sb.Append(close) : i += 2 : Continue While
                End If
                i += 1
                Return sb.ToString()
            End If
            sb.Append(sql(i)) : i += 1
        End While
        Throw New InvalidOperationException("Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
    End Function

    ''' <summary>Index of the ")" that closes the "(" at open.</summary>
    Public Function MatchParen(toks As List(Of Tok), open As Integer) As Integer
        Dim depth = 0
        For i = open To toks.Count - 1
            If toks(i).IsOp("(") Then depth += 1
            If toks(i).IsOp(")") Then
                depth -= 1
                If depth = 0 Then Return i
            End If
        Next
        Throw New InvalidOperationException("Incorrect syntax: missing ')'.")
    End Function

    ''' <summary>Splits at commas outside parentheses.</summary>
    Public Function SplitArgs(toks As List(Of Tok)) As List(Of List(Of Tok))
        Dim result As New List(Of List(Of Tok)), cur As New List(Of Tok), depth = 0
        For Each t In toks
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If depth = 0 AndAlso t.IsOp(",") Then
                result.Add(cur) : cur = New List(Of Tok)
            Else
                cur.Add(t)
            End If
        Next
        If cur.Count > 0 OrElse result.Count > 0 Then result.Add(cur)
        Return result
    End Function

    ''' <summary>Splits a batch into statements: at ";" outside parentheses, after each DECLARE,
    ''' and before a statement keyword that cannot continue the statement before it.</summary>
    Public Function SplitStatements(toks As List(Of Tok)) As List(Of List(Of Tok))
        Dim result As New List(Of List(Of Tok)), cur As New List(Of Tok), depth = 0
        Dim i = 0
        While i < toks.Count
            Dim t = toks(i)
            If depth = 0 AndAlso t.IsOp(";") Then
                If cur.Count > 0 Then result.Add(cur)
                cur = New List(Of Tok) : i += 1 : Continue While
            End If
            If depth = 0 AndAlso cur.Count > 0 AndAlso StartsNewStatement(cur, t) Then
                result.Add(cur) : cur = New List(Of Tok)
            End If
            If depth = 0 AndAlso cur.Count = 0 AndAlso t.Kw("DECLARE") Then
                Dim j = EndOfDeclare(toks, i)
                result.Add(toks.GetRange(i, j - i))
                i = j : Continue While
            End If
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            cur.Add(t) : i += 1
        End While
        If cur.Count > 0 Then result.Add(cur)
        Return result
    End Function

    Private Function StartsNewStatement(cur As List(Of Tok), t As Tok) As Boolean
        Dim first = cur(0)
        If t.Kw("DECLARE", "USE", "TRUNCATE", "PRINT") Then Return True
        If t.Kw("INSERT", "DELETE") Then Return Not first.Kw("WITH") OrElse cur.Exists(Function(x) x.Kw("INSERT", "UPDATE", "DELETE"))
        If t.Kw("UPDATE") Then Return Not first.Kw("WITH") OrElse cur.Exists(Function(x) x.Kw("INSERT", "UPDATE", "DELETE"))
        If t.Kw("SET") Then Return Not first.Kw("UPDATE") AndAlso Not cur.Exists(Function(x) x.Kw("UPDATE"))
        If t.Kw("SELECT") Then
            Dim prev = cur(cur.Count - 1)
            If prev.Kw("UNION", "ALL", "EXCEPT", "INTERSECT") OrElse prev.IsOp("(") Then Return False
            If first.Kw("UPDATE", "DELETE", "SET", "USE") Then Return True
            Dim depth = 0
            For Each x In cur
                If x.IsOp("(") Then depth += 1
                If x.IsOp(")") Then depth -= 1
                If depth = 0 AndAlso x.Kw("SELECT", "VALUES") Then Return True
            Next
        End If
        Return False
    End Function

    ''' <summary>DECLARE @a type [= expr] [, @b type ...] or DECLARE @t TABLE (...): the index after it.</summary>
    Private Function EndOfDeclare(toks As List(Of Tok), i As Integer) As Integer
        Dim j = i + 1
        Do
            If j >= toks.Count OrElse toks(j).Kind <> TK.Var Then Return j
            j += 1
            If j < toks.Count AndAlso toks(j).Kw("AS") Then j += 1
            If j < toks.Count AndAlso toks(j).Kw("TABLE") Then
                j += 1
                If j < toks.Count AndAlso toks(j).IsOp("(") Then j = MatchParen(toks, j) + 1
            Else
                j += 1 ' the type
                If j < toks.Count AndAlso toks(j).IsOp("(") Then j = MatchParen(toks, j) + 1
                If j < toks.Count AndAlso toks(j).IsOp("=") Then
                    j += 1
                    Dim depth = 0
                    While j < toks.Count
                        Dim t = toks(j)
                        If depth = 0 AndAlso (t.IsOp(",") OrElse t.IsOp(";") OrElse t.Kw("SELECT", "INSERT", "UPDATE", "DELETE", "SET", "DECLARE", "WITH", "IF", "EXEC", "EXECUTE", "PRINT")) Then Exit While
                        If t.IsOp("(") Then depth += 1
                        If t.IsOp(")") Then depth -= 1
                        j += 1
                    End While
                End If
            End If
            If j < toks.Count AndAlso toks(j).IsOp(",") Then j += 1 Else Return j
        Loop
    End Function

    Public Function Render(toks As IEnumerable(Of Tok)) As String
        Dim sb As New StringBuilder, prev As Tok = Nothing
        For Each t In toks
            If prev IsNot Nothing AndAlso Not (t.IsOp(".") OrElse t.IsOp(",") OrElse t.IsOp(")") OrElse prev.IsOp(".") OrElse prev.IsOp("(")) Then sb.Append(" "c)
            sb.Append(t.Render())
            prev = t
        Next
        Return sb.ToString()
    End Function

    Public Function IsTextType(baseType As String) As Boolean
        Return {"char", "nchar", "varchar", "nvarchar", "text", "ntext", "sysname"}.Contains(baseType)
    End Function

    Public Function IsDateType(baseType As String) As Boolean
        Return {"date", "datetime", "datetime2", "smalldatetime", "datetimeoffset"}.Contains(baseType)
    End Function
End Module

''' <summary>Rewrites one statement's tokens for SQLite, given the connection's current catalog.</summary>
Public Class Translator
    Public Current As String
    Public TableVars As Dictionary(Of String, String)
    Public ReadOnly UsedVars As New HashSet(Of String)

    Private Shared ReadOnly Hints As String() = {"NOLOCK", "READUNCOMMITTED", "READCOMMITTED", "REPEATABLEREAD", "SERIALIZABLE", "ROWLOCK",
        "PAGLOCK", "TABLOCK", "TABLOCKX", "UPDLOCK", "XLOCK", "HOLDLOCK", "NOWAIT", "READPAST", "INDEX", "FORCESEEK"}
    Private Shared ReadOnly AfterTable As String() = {"WHERE", "JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER", "ON", "ORDER", "GROUP",
        "HAVING", "UNION", "EXCEPT", "INTERSECT", "WITH", "SET", "VALUES", "SELECT", "INSERT", "UPDATE", "DELETE", "AND", "OR", "NATURAL"}
    Private Shared ReadOnly CollatedFuncs As String() = {"UPPER", "LOWER", "LTRIM", "RTRIM", "TRIM", "SUBSTRING", "REPLACE"}

    Public Sub New(current As String, tableVars As Dictionary(Of String, String))
        Me.Current = current
        Me.TableVars = tableVars
    End Sub

    Public Function Translate(toks As List(Of Tok)) As String
        Return Render(Prepare(toks))
    End Function

    ''' <summary>All passes but the last rendering.</summary>
    Public Function Prepare(toks As List(Of Tok)) As List(Of Tok)
        Return ApplyTop(Funcs(ResolveNames(DropHints(toks))))
    End Function

    ' --- WITH (NOLOCK) and the like: SQLite has no table hints
    Public Function DropHints(toks As List(Of Tok)) As List(Of Tok)
        Dim out As New List(Of Tok), i = 0
        While i < toks.Count
            Dim t = toks(i)
            If t.Kw("WITH") AndAlso i + 2 < toks.Count AndAlso toks(i + 1).IsOp("(") AndAlso toks(i + 2).Kw(Hints) Then
                i = MatchParen(toks, i + 1) + 1 : Continue While
            End If
            If t.IsOp("(") AndAlso i > 0 AndAlso toks(i - 1).IsName AndAlso i + 2 < toks.Count AndAlso toks(i + 1).Kw("NOLOCK") AndAlso toks(i + 2).IsOp(")") Then
                i += 3 : Continue While
            End If
            out.Add(t) : i += 1
        End While
        Return out
    End Function

    ' --- names: [Cat].[dbo].[T], Cat..T, dbo.T, four-part column names, table variables, INFORMATION_SCHEMA
    Public Function SchemaOf(catalog As String) As String
        Return If(String.Equals(catalog, Current, StringComparison.OrdinalIgnoreCase), "main", Tok.Quote(catalog))
    End Function

    Private Shared Function IsSchema(p As String) As Boolean
        Return p = "" OrElse p.Equals("dbo", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function Named(schema As String, table As Tok, rest As IEnumerable(Of Tok)) As Tok
        Dim text = schema & "." & Tok.Quote(table.Text)
        For Each r In rest
            text &= "." & r.Render()
        Next
        Return New Tok(TK.Raw, text) With {.Schema = schema, .Obj = table.Text}
    End Function

    Public Function ResolveNames(toks As List(Of Tok)) As List(Of Tok)
        Dim out As New List(Of Tok), i = 0
        While i < toks.Count
            Dim t = toks(i)
            If t.Kind = TK.Var AndAlso TableVars.ContainsKey(t.Text.ToLowerInvariant()) Then
                out.Add(Named("temp", New Tok(TK.QId, TableVars(t.Text.ToLowerInvariant())), {})) : i += 1 : Continue While
            End If
            If Not t.IsName Then
                out.Add(t) : i += 1 : Continue While
            End If
            Dim parts As New List(Of Tok) From {t}
            Dim j = i + 1
            While j < toks.Count AndAlso toks(j).IsOp(".")
                If j + 1 < toks.Count AndAlso (toks(j + 1).IsName OrElse toks(j + 1).IsOp("*")) Then
                    parts.Add(toks(j + 1)) : j += 2
                ElseIf j + 1 < toks.Count AndAlso toks(j + 1).IsOp(".") Then
                    parts.Add(New Tok(TK.QId, "")) : j += 1
                Else
                    Exit While
                End If
            End While
            Dim nextTok = If(j < toks.Count, toks(j), Nothing)
            out.AddRange(ResolveName(parts, nextTok))
            i = j
        End While
        Return out
    End Function

    Private Function ResolveName(parts As List(Of Tok), nextTok As Tok) As List(Of Tok)
        Dim n = parts.Count
        If n = 1 Then Return parts
        Dim p = parts.Select(Function(x) x.Text).ToList()
        If n <= 3 AndAlso p(n - 2).Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) Then
            Dim cat = If(n = 3, Catalogs.Resolve(p(0)), Current)
            If cat Is Nothing Then Throw New InvalidOperationException($"Database '{p(0)}' does not exist.")
            Dim view = p(n - 1).ToUpperInvariant()
            Dim result As New List(Of Tok) From {Tok.Raw(InfoSchema(view, cat))}
            Dim hasAlias = nextTok IsNot Nothing AndAlso (nextTok.Kw("AS") OrElse nextTok.Kind = TK.QId OrElse (nextTok.Kind = TK.Word AndAlso Not nextTok.Kw(AfterTable)))
            If Not hasAlias Then result.Add(Tok.Raw("AS " & view))
            Return result
        End If
        Dim cat0 = Catalogs.Resolve(p(0))
        If n >= 3 AndAlso cat0 IsNot Nothing AndAlso IsSchema(p(1)) Then Return New List(Of Tok) From {Named(SchemaOf(cat0), parts(2), parts.Skip(3))}
        If n >= 2 AndAlso p(0) <> "" AndAlso IsSchema(p(0)) Then Return New List(Of Tok) From {Named("main", parts(1), parts.Skip(2))}
        Return New List(Of Tok) From {Tok.Raw(String.Join(".", parts.Select(Function(x) x.Render())))}
    End Function

    Private Function InfoSchema(view As String, catalog As String) As String
        Dim schema = SchemaOf(catalog)
        Dim cat = "'" & catalog.Replace("'", "''") & "'"
        Dim tables = $"{schema}.sqlite_master m WHERE m.type IN ('table','view') AND m.name NOT LIKE 'sqlite%'"
        Select Case view
            Case "COLUMNS"
                ' TABLE_SCHEMA is always 'dbo' here, whatever schema SQL Server would report for
                ' the table.
                Return $"(SELECT {cat} COLLATE SSCI AS TABLE_CATALOG, 'dbo' COLLATE SSCI AS TABLE_SCHEMA, m.name COLLATE SSCI AS TABLE_NAME, " &
                    "p.name COLLATE SSCI AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, p.dflt_value AS COLUMN_DEFAULT, " &
                    "CASE WHEN p.""notnull"" THEN 'NO' ELSE 'YES' END AS IS_NULLABLE, t_datatype(p.type) COLLATE SSCI AS DATA_TYPE, " &
                    $"t_charmax(p.type) AS CHARACTER_MAXIMUM_LENGTH FROM {schema}.sqlite_master m JOIN pragma_table_info(m.name, '{schema.Trim(""""c)}') p " &
                    "WHERE m.type IN ('table','view') AND m.name NOT LIKE 'sqlite%')"
            Case "TABLES"
                Return $"(SELECT {cat} COLLATE SSCI AS TABLE_CATALOG, 'dbo' COLLATE SSCI AS TABLE_SCHEMA, m.name COLLATE SSCI AS TABLE_NAME, " &
                    $"CASE m.type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM {tables})"
        End Select
        ' Only COLUMNS and TABLES are built. Any other INFORMATION_SCHEMA view, such as VIEWS or
        ' ROUTINES, fails here, though SQL Server provides it.
        Throw New InvalidOperationException($"Invalid object name 'INFORMATION_SCHEMA.{view}'.")
    End Function

    ' --- functions: ISNULL, LEFT, CONVERT, CAST, DATEADD, GETDATE, HOST_NAME, ...
    Public Function Funcs(toks As List(Of Tok)) As List(Of Tok)
        Dim out As New List(Of Tok), i = 0
        While i < toks.Count
            Dim t = toks(i)
            If t.Kind = TK.Var Then
                Select Case t.Text.ToUpperInvariant()
                    ' SQLite's changes() counts only the rows written by the last INSERT, UPDATE
                    ' or DELETE. After a SELECT it therefore does not give the number of rows
                    ' returned, as SQL Server's @@ROWCOUNT does.
                    Case "@@ROWCOUNT" : out.Add(Tok.Raw("changes()"))
                    ' @@IDENTITY and SCOPE_IDENTITY both become last_insert_rowid(), so the
                    ' difference SQL Server makes between them does not exist here.
                    Case "@@IDENTITY" : out.Add(Tok.Raw("last_insert_rowid()"))
                    ' This is a fixed text, where SQL Server reports its own version and build.
                    Case "@@VERSION" : out.Add(Tok.Raw("'Microsoft SQL Server (stand-in on SQLite)'"))
                    Case Else
                        UsedVars.Add(t.Text.ToLowerInvariant()) : out.Add(t)
                End Select
            ElseIf t.Kw("CURRENT_TIMESTAMP") Then
                out.Add(Tok.Raw("t_getdate()"))
            ElseIf t.IsOp("+") AndAlso ((i > 0 AndAlso toks(i - 1).Kind = TK.Str) OrElse (i + 1 < toks.Count AndAlso toks(i + 1).Kind = TK.Str)) Then
                ' Only a + touching a string literal becomes ||. Two text columns or variables
                ' joined by + keep the +, which SQLite treats as numeric addition rather than the
                ' concatenation SQL Server performs.
                out.Add(New Tok(TK.Op, "||")) ' + next to a string literal joins text
            ElseIf t.Kind = TK.Word AndAlso i + 1 < toks.Count AndAlso toks(i + 1).IsOp("(") Then
                Dim close = MatchParen(toks, i + 1)
                Dim rewritten = RewriteCall(t.Text.ToUpperInvariant(), toks.GetRange(i + 2, close - i - 2))
                If rewritten IsNot Nothing Then
                    out.AddRange(rewritten)
                    i = close + 1 : Continue While
                End If
                out.Add(t)
            Else
                out.Add(t)
            End If
            i += 1
        End While
        Return out
    End Function

    Private Function CallOf(fn As String, args As IEnumerable(Of List(Of Tok))) As List(Of Tok)
        Dim out As New List(Of Tok) From {Tok.Raw(fn), New Tok(TK.Op, "(")}
        Dim first = True
        For Each a In args
            If Not first Then out.Add(New Tok(TK.Op, ","))
            out.AddRange(Funcs(a))
            first = False
        Next
        out.Add(New Tok(TK.Op, ")"))
        Return out
    End Function

    Private Shared Function Collated(toks As List(Of Tok)) As List(Of Tok)
        toks.Add(Tok.Raw("COLLATE SSCI"))
        Return toks
    End Function

    Private Function RewriteCall(name As String, inner As List(Of Tok)) As List(Of Tok)
        Dim args = SplitArgs(inner)
        Select Case name
            Case "ISNULL" : Return CallOf("ifnull", args)
            Case "LEFT", "RIGHT" : Return Collated(CallOf("t_" & name.ToLowerInvariant(), args))
            Case "LEN", "CHARINDEX", "YEAR", "MONTH", "DAY" : Return CallOf("t_" & name.ToLowerInvariant(), args)
            Case "GETDATE", "SYSDATETIME" : Return New List(Of Tok) From {Tok.Raw("t_getdate()")}
            Case "GETUTCDATE", "SYSUTCDATETIME" : Return New List(Of Tok) From {Tok.Raw("t_getutcdate()")}
            Case "HOST_NAME" : Return New List(Of Tok) From {Tok.Raw("t_host_name()")}
            ' Any argument is ignored: DB_NAME(id) gives the current catalog here, where SQL
            ' Server gives the name of the database with that id.
            Case "DB_NAME" : Return New List(Of Tok) From {New Tok(TK.Str, Current)}
            Case "NEWID" : Return New List(Of Tok) From {Tok.Raw("t_newid()")}
            Case "SCOPE_IDENTITY" : Return New List(Of Tok) From {Tok.Raw("last_insert_rowid()")}
            Case "DATEADD", "DATEDIFF", "DATEPART"
                args(0) = New List(Of Tok) From {New Tok(TK.Str, args(0)(0).Text)}
                Return CallOf("t_" & name.ToLowerInvariant(), args)
            Case "CONVERT"
                Return ConvertTo(args(0), args(1), If(args.Count > 2, args(2), Nothing))
            Case "CAST"
                Dim depth = 0, asAt = -1
                For k = 0 To inner.Count - 1
                    If inner(k).IsOp("(") Then depth += 1
                    If inner(k).IsOp(")") Then depth -= 1
                    If depth = 0 AndAlso inner(k).Kw("AS") Then asAt = k
                Next
                If asAt < 0 Then Return Nothing
                Return ConvertTo(inner.GetRange(asAt + 1, inner.Count - asAt - 1), inner.GetRange(0, asAt))
        End Select
        If CollatedFuncs.Contains(name) Then Return Collated(CallOf(name.ToLowerInvariant(), args))
        Return Nothing
    End Function

    ''' <summary>CONVERT(type, x) and CAST(x AS type).</summary>
    Private Function ConvertTo(typeToks As List(Of Tok), expr As List(Of Tok), Optional style As List(Of Tok) = Nothing) As List(Of Tok)
        Dim baseType = typeToks(0).Text.ToLowerInvariant()
        Dim size As String = Nothing, scale As String = Nothing
        If typeToks.Count >= 4 AndAlso typeToks(1).IsOp("(") Then
            size = If(typeToks(2).Kw("MAX"), "-1", typeToks(2).Text)
            If typeToks.Count >= 6 AndAlso typeToks(3).IsOp(",") Then scale = typeToks(4).Text
        End If
        Dim e = New List(Of List(Of Tok)) From {expr}
        If baseType = "date" Then Return CallOf("t_date", e)
        If IsDateType(baseType) Then Return CallOf("t_datetime", e)
        If IsTextType(baseType) Then
            e.Add(New List(Of Tok) From {New Tok(TK.Num, If(size, "30"))})
            e.Add(If(style, New List(Of Tok) From {Tok.Raw("NULL")}))
            Return Collated(CallOf("t_str", e))
        End If
        Dim out As New List(Of Tok) From {Tok.Raw("CAST"), New Tok(TK.Op, "(")}
        out.AddRange(Funcs(expr))
        Select Case baseType
            ' bit becomes a plain INTEGER cast, so CAST(5 AS bit) stays 5 here where SQL Server
            ' gives 1. On the next line, decimal, numeric and money become floating REAL instead
            ' of SQL Server's exact decimals.
            Case "int", "bigint", "smallint", "tinyint", "bit" : out.Add(Tok.Raw("AS INTEGER"))
            Case "decimal", "numeric", "money", "smallmoney", "float", "real" : out.Add(Tok.Raw("AS REAL"))
            Case Else : out.Add(Tok.Raw("AS " & Render(typeToks)))
        End Select
        out.Add(New Tok(TK.Op, ")"))
        If scale IsNot Nothing Then
            ' Only the scale is applied, by rounding: CAST(x AS decimal(10,2)) becomes round
            ' around CAST(x AS REAL) with 2 places. The precision 10 is never checked, where SQL
            ' Server would raise an overflow for a larger value.
            out.Insert(0, Tok.Raw("round(")) : out.Add(Tok.Raw(", " & scale & ")"))
        End If
        Return out
    End Function

    ' --- SELECT TOP n ... becomes ... LIMIT n at the end of that SELECT's scope
    Public Function ApplyTop(toks As List(Of Tok)) As List(Of Tok)
        Dim out As New List(Of Tok), pending As New Dictionary(Of Integer, String), depth = 0, i = 0
        While i < toks.Count
            Dim t = toks(i)
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then
                If pending.ContainsKey(depth) Then out.Add(Tok.Raw("LIMIT " & pending(depth))) : pending.Remove(depth)
                depth -= 1
            End If
            out.Add(t) : i += 1
            If t.Kw("SELECT") Then
                If i < toks.Count AndAlso toks(i).Kw("DISTINCT", "ALL") Then out.Add(toks(i)) : i += 1
                If i < toks.Count AndAlso toks(i).Kw("TOP") Then
                    If toks(i + 1).IsOp("(") Then
                        Dim close = MatchParen(toks, i + 1)
                        pending(depth) = Render(Funcs(toks.GetRange(i + 1, close - i)))
                        i = close + 1
                    Else
                        pending(depth) = toks(i + 1).Render() : i += 2
                    End If
                    ' PERCENT is skipped, so TOP 10 PERCENT returns 10 rows here rather than ten
                    ' percent of the rows as in SQL Server.
                    If i < toks.Count AndAlso toks(i).Kw("PERCENT") Then i += 1
                    ' WITH TIES is skipped too. Only n rows come back, without the further rows
                    ' that tie with the last one on the ORDER BY, which SQL Server would add.
                    If i + 1 < toks.Count AndAlso toks(i).Kw("WITH") AndAlso toks(i + 1).Kw("TIES") Then i += 2
                End If
            End If
        End While
        If pending.ContainsKey(0) Then out.Add(Tok.Raw("LIMIT " & pending(0)))
        Return out
    End Function

    ' --- CREATE TABLE and DECLARE @t TABLE: SQL Server types kept, collations added, dates normalised by triggers
    Public Function CreateTable(schema As String, table As String, body As List(Of Tok), dateCols As List(Of String)) As String
        Dim defs As New List(Of String)
        For Each el In SplitArgs(body)
            If el.Count = 0 Then Continue For
            Dim rest = el.Where(Function(x) Not x.Kw("CLUSTERED", "NONCLUSTERED", "ROWGUIDCOL")).ToList()
            If el(0).Kw("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX") Then
                defs.Add(Render(Funcs(ResolveNames(rest)))) : Continue For
            End If
            If el.Count < 2 Then Throw New InvalidOperationException($"Column '{el(0).Text}' has no data type.")
            Dim baseType = el(1).Text.ToLowerInvariant()
            Dim typeText = If(baseType = "sysname", "NVARCHAR(128)", el(1).Text.ToUpperInvariant())
            Dim k = 2
            If k < el.Count AndAlso el(k).IsOp("(") Then
                Dim close = MatchParen(el, k)
                typeText &= "(" & String.Join(",", el.GetRange(k + 1, close - k - 1).Where(Function(x) Not x.IsOp(",")).Select(Function(x) If(x.Kw("MAX"), "-1", x.Text))) & ")"
                k = close + 1
            End If
            Dim collate = ""
            If IsTextType(baseType) Then collate = " COLLATE SSCI"
            If IsDateType(baseType) Then collate = " COLLATE SSDATE" : dateCols.Add(el(0).Text)
            Dim tail As New List(Of Tok)
            While k < el.Count
                Dim t = el(k)
                If t.Kw("CLUSTERED", "NONCLUSTERED", "ROWGUIDCOL") Then
                    k += 1
                ElseIf t.Kw("IDENTITY") Then
                    ' IDENTITY and its seed and increment are dropped from the column definition,
                    ' whereas SQL Server generates the column's values from them.
                    k += 1
                    If k < el.Count AndAlso el(k).IsOp("(") Then k = MatchParen(el, k) + 1
                ElseIf t.Kw("DEFAULT") AndAlso k + 2 < el.Count AndAlso el(k + 1).Kind = TK.Word AndAlso el(k + 2).IsOp("(") Then
                    Dim close = MatchParen(el, k + 2)
                    tail.Add(t) : tail.Add(New Tok(TK.Op, "("))
                    tail.AddRange(el.GetRange(k + 1, close - k)) : tail.Add(New Tok(TK.Op, ")"))
                    k = close + 1
                Else
                    tail.Add(t) : k += 1
                End If
            End While
            defs.Add(Tok.Quote(el(0).Text) & " " & typeText & collate & If(tail.Count > 0, " " & Render(Funcs(tail)), ""))
        Next
        Return $"CREATE TABLE {schema}.{Tok.Quote(table)} ({String.Join(", ", defs)})"
    End Function

    Public Shared Function DateTriggers(schema As String, table As String, dateCols As List(Of String)) As List(Of String)
        Dim result As New List(Of String)
        If dateCols.Count = 0 Then Return result
        Dim sets = String.Join(", ", dateCols.Select(Function(c) $"{Tok.Quote(c)} = t_normdate({Tok.Quote(c)})"))
        Dim cols = String.Join(", ", dateCols.Select(Function(c) Tok.Quote(c)))
        Dim body = $"BEGIN UPDATE {Tok.Quote(table)} SET {sets} WHERE rowid = NEW.rowid; END"
        result.Add($"CREATE TRIGGER {schema}.{Tok.Quote(table & "__dates_ins")} AFTER INSERT ON {Tok.Quote(table)} {body}")
        result.Add($"CREATE TRIGGER {schema}.{Tok.Quote(table & "__dates_upd")} AFTER UPDATE OF {cols} ON {Tok.Quote(table)} {body}")
        Return result
    End Function
End Class
