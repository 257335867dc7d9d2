' Stand-in for Microsoft SQL Server, used because SQL Server can't be had on these machines.
' One session per client connection: its SQLite connection, current catalog, variables and batch execution.
Imports Microsoft.Data.Sqlite

''' <summary>
''' Runs T-SQL on top of SQLite, with each catalog kept as a SQLite file. ExecuteBatch splits a
''' batch into statements. It handles variables, USE, transactions and CREATE TABLE itself,
''' translates every other statement to SQLite, and collects one StmtResult per statement.
''' </summary>
Public Class ResultSet
    Public ReadOnly Names As New List(Of String)
    Public ReadOnly Decls As New List(Of String)
    Public ReadOnly Rows As New List(Of Object())
End Class

Public Class StmtResult
    Public Data As ResultSet
    Public Count As Long = -1   ' rows affected; -1 when the statement reports none
    Public CurCmd As Integer
    Public ErrorText As String
    Public NewDatabase As String
    Public OldDatabase As String
End Class

Public Class VarInfo
    Public TypeName As String
    Public Value As Object
End Class

Public Class Session
    Public LoginCatalog As String
    Public Catalog As String
    Public HostName As String = ""
    Public NoCount As Boolean
    Public Db As SqliteConnection
    Private ReadOnly AttachOthers As Boolean
    Private Vars As New Dictionary(Of String, VarInfo)
    Private TableVars As New Dictionary(Of String, String)

    Public Sub New(catalog As String, attachOthers As Boolean)
        LoginCatalog = catalog
        Me.Catalog = catalog
        Me.AttachOthers = attachOthers
        OpenDb()
    End Sub

    ''' <summary>main is the current catalog's file; every other catalog is attached under its name.</summary>
    Public Sub OpenDb()
        Db?.Dispose()
        Db = New SqliteConnection("Data Source=" & Catalogs.PathOf(Catalog) & ";Pooling=False")
        Db.Open()
        SqlFunctions.Register(Db, Function() HostName)
        Exec("PRAGMA busy_timeout = 30000; PRAGMA trusted_schema = ON;")
        If AttachOthers Then
            For Each c In Catalogs.Names
                If Not c.Equals(Catalog, StringComparison.OrdinalIgnoreCase) Then
                    Exec($"ATTACH DATABASE '{Catalogs.PathOf(c).Replace("'", "''")}' AS {Tok.Quote(c)}")
                End If
            Next
        End If
    End Sub

    Public Sub Close()
        Db?.Dispose()
    End Sub

    Public Sub Exec(sql As String)
        Using cmd = Db.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The connection pool's reset: back to the login's database, no transaction, no temp tables.</summary>
    Public Sub Reset(endTransaction As Boolean)
        NoCount = False
        If endTransaction AndAlso InTransaction Then Exec("ROLLBACK")
        If Not Catalog.Equals(LoginCatalog, StringComparison.OrdinalIgnoreCase) Then
            Catalog = LoginCatalog
            OpenDb()
        Else
            Using cmd = Db.CreateCommand()
                cmd.CommandText = "SELECT name FROM temp.sqlite_master WHERE type = 'table'"
                Dim names As New List(Of String)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        names.Add(r.GetString(0))
                    End While
                End Using
                For Each n In names
                    Exec("DROP TABLE IF EXISTS temp." & Tok.Quote(n))
                Next
            End Using
        End If
    End Sub

    Public ReadOnly Property InTransaction As Boolean
        Get
            Return SQLitePCL.raw.sqlite3_get_autocommit(Db.Handle) = 0
        End Get
    End Property

    Public Sub BeginTran()
        ' A second BEGIN TRAN does nothing here and one COMMIT ends the whole transaction, whereas
        ' SQL Server counts nesting in @@TRANCOUNT and only the outermost COMMIT commits.
        If Not InTransaction Then Exec("BEGIN IMMEDIATE")
    End Sub

    Public Sub EndTran(commit As Boolean)
        If InTransaction Then Exec(If(commit, "COMMIT", "ROLLBACK"))
    End Sub

    ''' <summary>Runs a T-SQL batch; params are the RPC's named parameters (values ready for SQLite).</summary>
    Public Function ExecuteBatch(sql As String, params As Dictionary(Of String, Object)) As List(Of StmtResult)
        Dim results As New List(Of StmtResult)
        Vars = New Dictionary(Of String, VarInfo)(StringComparer.OrdinalIgnoreCase)
        TableVars = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If params IsNot Nothing Then
            For Each kv In params
                Vars(kv.Key.ToLowerInvariant()) = New VarInfo With {.Value = kv.Value}
            Next
        End If
        Try
            For Each st In SplitStatements(Tokenize(sql))
                Dim r As New StmtResult
                results.Add(r)
                ExecuteStatement(st, r)
            Next
        Catch ex As Exception
            If results.Count = 0 Then results.Add(New StmtResult)
            results(results.Count - 1).ErrorText = ex.Message
        Finally
            For Each t In TableVars.Values
                Try
                    Exec("DROP TABLE IF EXISTS temp." & Tok.Quote(t))
                Catch
                End Try
            Next
        End Try
        Return results
    End Function

    Private Sub ExecuteStatement(st As List(Of Tok), r As StmtResult)
        Dim first = st(0)
        If first.Kw("DECLARE") Then
            DeclareVars(st)
        ElseIf first.Kw("SET") Then
            ' Only SET @var = ... and SET NOCOUNT take effect here; SQL Server applies all the
            ' other SET options, which this stub silently ignores.
            If st.Count > 2 AndAlso st(1).Kind = TK.Var AndAlso st(2).IsOp("=") Then
                Assign(New List(Of Tok) From {st(1)}, New List(Of List(Of Tok)) From {st.GetRange(3, st.Count - 3)}, New List(Of Tok))
            ElseIf st.Count > 2 AndAlso st(1).Kw("NOCOUNT") Then
                NoCount = st(2).Kw("ON")
            End If ' other SET options: nothing to do
        ElseIf first.Kw("SELECT") AndAlso st.Count > 2 AndAlso st(1).Kind = TK.Var AndAlso st(2).IsOp("=") Then
            SelectAssign(st)
        ElseIf first.Kw("USE") Then
            Dim cat = Catalogs.Resolve(st(1).Text)
            If cat Is Nothing Then Throw New InvalidOperationException($"Database '{st(1).Text}' does not exist. Make sure that the name is entered correctly.")
            r.OldDatabase = Catalog : r.NewDatabase = cat
            Catalog = cat
            ' Reopening the connection drops its temp tables and any open transaction, unlike SQL
            ' Server, where #temp tables and the transaction survive a change of database.
            OpenDb()
        ElseIf first.Kw("BEGIN") AndAlso st.Count > 1 AndAlso st(1).Kw("TRAN", "TRANSACTION") Then
            BeginTran()
        ElseIf first.Kw("COMMIT", "ROLLBACK") Then
            EndTran(first.Kw("COMMIT"))
        ElseIf first.Kw("PRINT") Then
            ' nothing
        ElseIf first.Kw("CREATE") AndAlso st.Count > 1 AndAlso st(1).Kw("TABLE") Then
            CreateTable(st)
        Else
            Run(st, r)
        End If
    End Sub

    Private Function NewTranslator() As Translator
        Return New Translator(Catalog, TableVars)
    End Function

    Private Function Command(tr As Translator, sql As String) As SqliteCommand
        Dim cmd = Db.CreateCommand()
        cmd.CommandText = sql
        For Each v In tr.UsedVars
            Dim info As VarInfo = Nothing
            If Not Vars.TryGetValue(v, info) Then Throw New InvalidOperationException($"Must declare the scalar variable ""{v}"".")
            cmd.Parameters.AddWithValue(v, If(IsNull(info.Value), DBNull.Value, info.Value))
        Next
        Return cmd
    End Function

    Private Sub Run(st As List(Of Tok), r As StmtResult)
        Dim tr = NewTranslator()
        Dim sql = tr.Translate(st)
        Using cmd = Command(tr, sql), rd = cmd.ExecuteReader()
            If rd.FieldCount > 0 Then
                r.Data = ReadAll(rd)
                r.Count = If(NoCount, -1, r.Data.Rows.Count)
                r.CurCmd = &HC1
            Else
                r.CurCmd = VerbCode(st)
                If r.CurCmd <> 0 AndAlso Not NoCount Then r.Count = Math.Max(0, rd.RecordsAffected)
            End If
        End Using
    End Sub

    Private Shared Function ReadAll(rd As SqliteDataReader) As ResultSet
        Dim rs As New ResultSet
        For i = 0 To rd.FieldCount - 1
            rs.Names.Add(rd.GetName(i))
            rs.Decls.Add(rd.GetDataTypeName(i))
        Next
        While rd.Read()
            Dim row(rd.FieldCount - 1) As Object
            rd.GetValues(row)
            rs.Rows.Add(row)
        End While
        Return rs
    End Function

    ''' <summary>The DONE token's CurCmd: the statement's verb at the outer level (after any WITH).</summary>
    Private Shared Function VerbCode(st As List(Of Tok)) As Integer
        Dim depth = 0
        For Each t In st
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If depth = 0 Then
                If t.Kw("SELECT") Then Return &HC1
                If t.Kw("INSERT") Then Return &HC3
                If t.Kw("DELETE") Then Return &HC4
                If t.Kw("UPDATE") Then Return &HC5
            End If
        Next
        Return 0
    End Function

    ' --- variables
    Private Sub DeclareVars(st As List(Of Tok))
        For Each d In SplitArgs(st.GetRange(1, st.Count - 1))
            Dim name = d(0).Text.ToLowerInvariant(), k = 1
            If d(k).Kw("AS") Then k += 1
            If d(k).Kw("TABLE") Then
                Dim open = k + 1, close = MatchParen(d, open)
                Dim table = "_tv_" & name.TrimStart("@"c)
                Exec("DROP TABLE IF EXISTS temp." & Tok.Quote(table))
                Dim dateCols As New List(Of String)
                Exec(NewTranslator().CreateTable("temp", table, d.GetRange(open + 1, close - open - 1), dateCols))
                For Each trg In Translator.DateTriggers("temp", table, dateCols)
                    Exec(trg)
                Next
                TableVars(name) = table
                Continue For
            End If
            Dim info As New VarInfo With {.TypeName = d(k).Text.ToLowerInvariant(), .Value = DBNull.Value}
            Vars(name) = info
            Dim eq = d.FindIndex(Function(x) x.IsOp("="))
            If eq > 0 Then
                Assign(New List(Of Tok) From {d(0)}, New List(Of List(Of Tok)) From {d.GetRange(eq + 1, d.Count - eq - 1)}, New List(Of Tok))
            End If
        Next
    End Sub

    ''' <summary>SELECT @a = x, @b = y [FROM ...]: the last row's values.</summary>
    Private Sub SelectAssign(st As List(Of Tok))
        Dim depth = 0, listEnd = st.Count
        For i = 1 To st.Count - 1
            If st(i).IsOp("(") Then depth += 1
            If st(i).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso st(i).Kw("FROM", "WHERE", "GROUP", "ORDER", "UNION") Then listEnd = i : Exit For
        Next
        Dim targets As New List(Of Tok), exprs As New List(Of List(Of Tok))
        For Each item In SplitArgs(st.GetRange(1, listEnd - 1))
            If item.Count < 3 OrElse item(0).Kind <> TK.Var OrElse Not item(1).IsOp("=") Then
                Throw New InvalidOperationException("A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.")
            End If
            targets.Add(item(0))
            exprs.Add(item.GetRange(2, item.Count - 2))
        Next
        Assign(targets, exprs, st.GetRange(listEnd, st.Count - listEnd))
    End Sub

    Private Sub Assign(targets As List(Of Tok), exprs As List(Of List(Of Tok)), tail As List(Of Tok))
        Dim q As New List(Of Tok) From {New Tok(TK.Word, "SELECT")}
        For i = 0 To exprs.Count - 1
            If i > 0 Then q.Add(New Tok(TK.Op, ","))
            q.AddRange(exprs(i))
        Next
        q.AddRange(tail)
        Dim tr = NewTranslator()
        Dim sql = tr.Translate(q)
        Using cmd = Command(tr, sql), rd = cmd.ExecuteReader()
            While rd.Read()
                For i = 0 To targets.Count - 1
                    Dim name = targets(i).Text.ToLowerInvariant()
                    Dim info As VarInfo = Nothing
                    If Not Vars.TryGetValue(name, info) Then Throw New InvalidOperationException($"Must declare the scalar variable ""{targets(i).Text}"".")
                    info.Value = Coerce(rd.GetValue(i), info.TypeName)
                Next
            End While
        End Using
    End Sub

    ''' <summary>A value converted to a declared variable's type (dates as text in one form).</summary>
    Private Shared Function Coerce(v As Object, typeName As String) As Object
        If IsNull(v) OrElse typeName Is Nothing Then Return v
        If IsDateType(typeName) Then
            Dim d As DateTime
            If Not ParseDate(v, d) Then Throw New InvalidOperationException("Conversion failed when converting date and/or time from character string.")
            Return FormatDate(If(typeName = "date", d.Date, d))
        End If
        If IsTextType(typeName) Then Return AsText(v)
        Select Case typeName
            ' Going through a double truncates, so the text '1.5' becomes 1 and bit keeps values
            ' such as 5, with no range check; SQL Server rejects '1.5' for int, turns any nonzero
            ' value into 1 for bit and raises an overflow error for out-of-range values.
            Case "int", "bigint", "smallint", "tinyint", "bit" : Return CLng(Math.Truncate(Convert.ToDouble(v, Inv)))
            ' Exact types are held as doubles, so decimal and money lose the exact precision and
            ' scale that SQL Server keeps.
            Case "decimal", "numeric", "money", "smallmoney", "float", "real" : Return Convert.ToDouble(v, Inv)
        End Select
        Return v
    End Function

    ' --- CREATE TABLE
    Private Sub CreateTable(st As List(Of Tok))
        Dim open = st.FindIndex(Function(x) x.IsOp("("))
        Dim close = MatchParen(st, open)
        Dim tr = NewTranslator()
        Dim nameTok = tr.ResolveNames(st.GetRange(2, open - 2)).Single()
        Dim schema = If(nameTok.Schema, If(nameTok.Text.StartsWith("#"), "temp", "main"))
        Dim table = If(nameTok.Obj, nameTok.Text)
        Dim dateCols As New List(Of String)
        Exec(tr.CreateTable(schema, table, st.GetRange(open + 1, close - open - 1), dateCols))
        For Each trg In Translator.DateTriggers(schema, table, dateCols)
            Exec(trg)
        Next
    End Sub
End Class
