' Stand-in for Microsoft SQL Server, used because SQL Server can't be had on these machines.
' Usage: SqlServer --port 14330 --data DIR --catalog NAME=script.sql [--catalog ...] [--alias OTHER=NAME]
' Each catalog is the SQLite file DIR/NAME.db, made from its T-SQL script when missing.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' Starts the server: parses options, builds each missing catalog's SQLite file by running its
''' script split at GO lines (deleting the file on any error), then serves each loopback TCP client
''' on its own background thread.
''' </summary>
Public Module Catalogs
    Public DataDir As String
    Public ReadOnly Names As New List(Of String)
    Public ReadOnly Aliases As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>A catalog's own name (aliases followed), or Nothing when there is no such catalog.</summary>
    Public Function Resolve(name As String) As String
        If name Is Nothing Then Return Nothing
        Dim target As String = Nothing
        If Aliases.TryGetValue(name, target) Then name = target
        Return Names.FirstOrDefault(Function(n) n.Equals(name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function PathOf(catalog As String) As String
        Return Path.Combine(DataDir, catalog & ".db")
    End Function
End Module

Module Program
    Function Main(args As String()) As Integer
        Dim port = 14330
        Dim scripts As New Dictionary(Of String, String)
        Catalogs.DataDir = "data"
        For i = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--data" : Catalogs.DataDir = Path.GetFullPath(args(i + 1))
                Case "--catalog", "--alias"
                    Dim kv = args(i + 1).Split("="c, 2)
                    If args(i) = "--alias" Then
                        Catalogs.Aliases(kv(0)) = kv(1)
                    Else
                        Catalogs.Names.Add(kv(0))
                        scripts(kv(0)) = If(kv.Length > 1, kv(1), Nothing)
                    End If
                Case Else
                    Console.Error.WriteLine("unknown option " & args(i)) : Return 2
            End Select
        Next
        If Catalogs.Names.Count = 0 Then Console.Error.WriteLine("no --catalog given") : Return 2
        Directory.CreateDirectory(Catalogs.DataDir)

        For Each name In Catalogs.Names
            If File.Exists(Catalogs.PathOf(name)) Then Continue For
            If Not CreateCatalog(name, scripts(name)) Then Return 1
        Next

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"listening on 127.0.0.1:{port}")
        Console.Out.Flush()
        While True
            Dim client = listener.AcceptTcpClient()
            Dim conn As New TdsConnection(client)
            Dim t As New Thread(AddressOf conn.Run) With {.IsBackground = True}
            t.Start()
        End While
        Return 0
    End Function

    ''' <summary>Runs the catalog's T-SQL script (batches split at GO lines) into a new SQLite file.</summary>
    Private Function CreateCatalog(name As String, script As String) As Boolean
        Dim file = Catalogs.PathOf(name)
        Dim session As New Session(name, False)
        Try
            session.Exec("PRAGMA journal_mode = WAL")
            If script IsNot Nothing Then
                For Each batch In Regex.Split(IO.File.ReadAllText(script), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    For Each r In session.ExecuteBatch(batch, Nothing)
                        If r.ErrorText IsNot Nothing Then Throw New InvalidOperationException(r.ErrorText)
                    Next
                Next
            End If
            session.Close()
            Console.Error.WriteLine($"created {file} from {If(script, "nothing")}")
            Return True
        Catch ex As Exception
            session.Close()
            Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools()
            IO.File.Delete(file)
            Console.Error.WriteLine($"{script}: {ex.Message}")
            Return False
        End Try
    End Function
End Module
