' Stand-in for Microsoft SQL Server, used because SQL Server can't be had on these machines.
' TDS 7.4 (MS-TDS), as much as SqlClient needs: PRELOGIN, LOGIN7, SQL batches, sp_executesql RPCs,
' transaction requests, attention and the connection pool's reset.
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>Builds a token stream.</summary>
Public Class TdsWriter
    Private ReadOnly ms As New MemoryStream

    Public Sub B(v As Integer)
        ms.WriteByte(CByte(v And &HFF))
    End Sub
    Public Sub Bytes(v As Byte())
        ms.Write(v, 0, v.Length)
    End Sub
    Public Sub US(v As Integer)
        Bytes(BitConverter.GetBytes(CUShort(v And &HFFFF)))
    End Sub
    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub BVarChar(s As String)
        B(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub USVarChar(s As String)
        US(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function

    ''' <summary>A token whose body starts with a USHORT length.</summary>
    Public Sub Sized(token As Integer, body As TdsWriter)
        Dim b = body.ToArray()
        Me.B(token) : US(b.Length) : Bytes(b)
    End Sub

    Public Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        B(token) : US(status) : US(curCmd) : I64(count)
    End Sub

    Public Sub EnvChange(type As Integer, newValue As Byte(), oldValue As Byte())
        Dim body As New TdsWriter
        body.B(type) : body.Bytes(newValue) : body.Bytes(oldValue)
        Sized(&HE3, body)
    End Sub

    Public Shared Function BStr(s As String) As Byte()
        Dim w As New TdsWriter
        w.BVarChar(s)
        Return w.ToArray()
    End Function

    Public Shared Function BBytes(v As Byte()) As Byte()
        Dim w As New TdsWriter
        w.B(v.Length) : w.Bytes(v)
        Return w.ToArray()
    End Function

    Public Sub ErrorToken(message As String, number As Integer, severity As Integer)
        Dim body As New TdsWriter
        body.I32(number) : body.B(1) : body.B(severity)
        body.USVarChar(message) : body.BVarChar("QUAMEZO-SQL") : body.BVarChar("") : body.I32(1)
        Sized(&HAA, body)
    End Sub
End Class

Public Class TdsConnection
    ' SQL_Latin1_General_CP1_CI_AS
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly DateRegex As New Regex("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$")
    Private Shared ReadOnly Cp1252 As Encoding = GetCp1252()
    Private Shared spidCounter As Integer = 50
    Private Shared tranCounter As Long = 0

    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly spid As Integer
    Private packetSize As Integer = 4096
    Private negotiatedSize As Integer = 4096
    Private session As Session
    Private ReadOnly inbox As New Concurrent.BlockingCollection(Of (Type As Integer, Status As Integer, Data As Byte()))
    Private ReadOnly gate As New Object
    Private executing, attention As Boolean
    Private tranId As Byte() = New Byte(7) {}

    Private Enum Kind
        Int4
        Int8
        Bit
        Float
        Dec
        DateTime
        NVarChar
        NVarMax
    End Enum

    Private Shared Function GetCp1252() As Encoding
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Return Encoding.GetEncoding(1252)
    End Function

    Public Sub New(client As TcpClient)
        Me.client = client
        client.NoDelay = True
        stream = client.GetStream()
        spid = Threading.Interlocked.Increment(spidCounter)
    End Sub

    Public Sub Run()
        Dim reader As New Thread(AddressOf ReadLoop) With {.IsBackground = True}
        reader.Start()
        Try
            For Each m In inbox.GetConsumingEnumerable()
                If m.Data Is Nothing Then Exit For
                Dim w As New TdsWriter
                If (m.Status And &H18) <> 0 AndAlso session IsNot Nothing AndAlso m.Type <> &H6 Then
                    session.Reset((m.Status And &H8) <> 0)
                    w.EnvChange(18, {0}, {0})
                End If
                SyncLock gate
                    executing = True
                End SyncLock
                Select Case m.Type
                    Case &H12 : PreLogin(w)
                    Case &H10
                        Dim ok = Login(m.Data, w)
                        Send(w)
                        If Not ok Then Exit For
                        packetSize = negotiatedSize
                        w = Nothing
                    Case &H1 : SqlBatch(m.Data, w)
                    Case &H3 : Rpc(m.Data, w)
                    Case &HE : TransactionRequest(m.Data, w)
                    Case &H6 : w.Done(&HFD, &H20, 0, 0)
                    Case Else
                        ' Bulk load (type 7) and every other message type not listed get error
                        ' 50000 here, where SQL Server would run a bulk load.
                        w.ErrorToken($"Unsupported TDS message type {m.Type}.", 50000, 16)
                        w.Done(&HFD, 2, 0, 0)
                End Select
                Dim cancelled As Boolean
                SyncLock gate
                    executing = False
                    cancelled = attention
                    attention = False
                End SyncLock
                If cancelled Then ' the client gave up on this request: acknowledge its ATTENTION only
                    w = New TdsWriter
                    w.Done(&HFD, &H20, 0, 0)
                End If
                If w IsNot Nothing Then Send(w)
            Next
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine("connection " & spid & ": " & ex.ToString())
        Finally
            session?.Close()
            client.Close()
        End Try
    End Sub

    ''' <summary>Reads requests while one runs, so that an ATTENTION can interrupt SQLite.</summary>
    Private Sub ReadLoop()
        Try
            Do
                Dim type, status As Integer
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                Dim handled = False
                If type = &H6 Then
                    SyncLock gate
                        If executing Then
                            attention = True
                            handled = True
                            If session IsNot Nothing Then SQLitePCL.raw.sqlite3_interrupt(session.Db.Handle)
                        End If
                    End SyncLock
                End If
                If Not handled Then inbox.Add((type, status, msg))
            Loop
        Catch
        Finally
            inbox.Add((0, 0, Nothing))
        End Try
    End Sub

    ' --- packets
    Private Function ReadExact(n As Integer) As Byte()
        Dim buf(n - 1) As Byte, got = 0
        While got < n
            Dim k = stream.Read(buf, got, n - got)
            If k <= 0 Then Return Nothing
            got += k
        End While
        Return buf
    End Function

    ''' <summary>One message: packets reassembled until the one marked end of message.</summary>
    Private Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream, first = True
        Do
            Dim hdr = ReadExact(8)
            If hdr Is Nothing Then Return Nothing
            Dim len = (CInt(hdr(2)) << 8) Or hdr(3)
            Dim body = If(len > 8, ReadExact(len - 8), New Byte() {})
            If body Is Nothing Then Return Nothing
            If first Then type = hdr(0) : status = hdr(1) : first = False
            ms.Write(body, 0, body.Length)
            If (hdr(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    ''' <summary>A tabular result, split into packets of the negotiated size.</summary>
    Private Sub Send(w As TdsWriter)
        Dim payload = w.ToArray()
        Dim maxData = packetSize - 8, offset = 0, id = 1
        Do
            Dim n = Math.Min(maxData, payload.Length - offset)
            Dim last = offset + n >= payload.Length
            Dim hdr As Byte() = {&H4, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), CByte(spid >> 8), CByte(spid And &HFF), CByte(id And &HFF), 0}
            stream.Write(hdr, 0, 8)
            stream.Write(payload, offset, n)
            offset += n : id += 1
            If last Then Exit Do
        Loop
        stream.Flush()
    End Sub

    ' --- PRELOGIN and LOGIN7
    Private Sub PreLogin(w As TdsWriter)
        Dim options As New List(Of (Token As Integer, Data As Byte()))From {
            (0, New Byte() {15, 0, 7, 208, 0, 0}),      ' VERSION 15.0.2000
            (1, New Byte() {2}),                        ' ENCRYPTION: ENCRYPT_NOT_SUP
            (2, New Byte() {0}),                        ' INSTOPT: the instance matches
            (3, BitConverter.GetBytes(spid)),           ' THREADID
            (4, New Byte() {0})}                        ' MARS off
        Dim offset = options.Count * 5 + 1
        For Each o In options
            w.B(o.Token) : w.B(offset >> 8) : w.B(offset And &HFF) : w.B(o.Data.Length >> 8) : w.B(o.Data.Length And &HFF)
            offset += o.Data.Length
        Next
        w.B(&HFF)
        For Each o In options
            w.Bytes(o.Data)
        Next
    End Sub

    Private Shared Function LoginString(p As Byte(), at As Integer) As String
        Dim ib = BitConverter.ToUInt16(p, at), cch = BitConverter.ToUInt16(p, at + 2)
        Return Encoding.Unicode.GetString(p, ib, cch * 2)
    End Function

    Private Function Login(p As Byte(), w As TdsWriter) As Boolean
        ' The user name and password in LOGIN7 are never read, so any login succeeds once the
        ' database resolves, whereas SQL Server rejects bad credentials with error 18456.
        Dim requested = BitConverter.ToInt32(p, 8)
        Dim host = LoginString(p, 36), database = LoginString(p, 68)
        Dim catalog = If(database = "", Catalogs.Names(0), Catalogs.Resolve(database))
        If catalog Is Nothing Then
            w.ErrorToken($"Cannot open database ""{database}"" requested by the login. The login failed.", 4060, 11)
            w.Done(&HFD, 2, 0, 0)
            Return False
        End If
        session = New Session(catalog, True) With {.HostName = host}
        w.EnvChange(1, TdsWriter.BStr(catalog), TdsWriter.BStr("master"))
        w.EnvChange(7, TdsWriter.BBytes(Collation), New Byte() {0})
        Dim size = If(requested >= 512 AndAlso requested <= 32767, requested, 4096)
        w.EnvChange(4, TdsWriter.BStr(size.ToString()), TdsWriter.BStr("4096"))
        Dim ack As New TdsWriter
        ack.B(1) : ack.Bytes(New Byte() {&H74, 0, 0, 4}) : ack.BVarChar("Microsoft SQL Server") : ack.Bytes(New Byte() {15, 0, 7, 208})
        w.Sized(&HAD, ack)
        w.Done(&HFD, 0, 0, 0)
        negotiatedSize = size
        Return True
    End Function

    ' --- requests
    Private Shared Function SkipAllHeaders(p As Byte()) As Integer
        If p.Length < 4 Then Return 0
        Dim total = BitConverter.ToInt32(p, 0)
        Return If(total >= 4 AndAlso total <= p.Length, total, 0)
    End Function

    Private Sub SqlBatch(p As Byte(), w As TdsWriter)
        Dim at = SkipAllHeaders(p)
        Dim sql = Encoding.Unicode.GetString(p, at, p.Length - at)
        WriteResults(w, session.ExecuteBatch(sql, Nothing), False)
    End Sub

    Private Sub Rpc(p As Byte(), w As TdsWriter)
        Dim pos = SkipAllHeaders(p)
        Dim nameLen = BitConverter.ToUInt16(p, pos) : pos += 2
        Dim procName As String
        If nameLen = &HFFFF Then
            Dim id = BitConverter.ToUInt16(p, pos) : pos += 2
            procName = If(id = 10, "sp_executesql", "proc #" & id)
        Else
            procName = Encoding.Unicode.GetString(p, pos, nameLen * 2) : pos += nameLen * 2
        End If
        pos += 2 ' option flags
        Dim params As New List(Of KeyValuePair(Of String, Object))
        Try
            While pos < p.Length AndAlso p(pos) <> &H80 AndAlso p(pos) <> &HFF AndAlso p(pos) <> &HFE
                Dim n = p(pos) : pos += 1
                Dim name = Encoding.Unicode.GetString(p, pos, n * 2) : pos += n * 2
                pos += 1 ' status flags
                params.Add(New KeyValuePair(Of String, Object)(name, ReadValue(p, pos)))
            End While
        Catch ex As Exception
            RpcError(w, ex.Message) : Return
        End Try
        ' Only sp_executesql, by name or procedure id 10, runs; every other procedure, including
        ' ones SQL Server itself provides such as sp_prepare, fails as not found.
        Dim bare = procName.Split("."c).Last().Trim("["c, "]"c)
        If Not bare.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse params.Count = 0 Then
            RpcError(w, $"Could not find stored procedure '{procName}'.") : Return
        End If
        Dim named As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' The first two parameters are the statement and its parameter declarations; the declared
        ' types are not checked, and no RETURNVALUE token is written, so output parameters get no
        ' value back, unlike on SQL Server.
        For Each kv In params.Skip(2)
            named(kv.Key) = kv.Value
        Next
        WriteResults(w, session.ExecuteBatch(AsText(params(0).Value), named), True)
    End Sub

    Private Sub RpcError(w As TdsWriter, message As String)
        WriteResults(w, New List(Of StmtResult) From {New StmtResult With {.ErrorText = message}}, True)
    End Sub

    Private Sub TransactionRequest(p As Byte(), w As TdsWriter)
        Dim pos = SkipAllHeaders(p)
        Dim request = BitConverter.ToUInt16(p, pos)
        Try
            Select Case request
                Case 5 ' TM_BEGIN_XACT
                    session.BeginTran()
                    tranId = BitConverter.GetBytes(Threading.Interlocked.Increment(tranCounter))
                    w.EnvChange(8, TdsWriter.BBytes(tranId), New Byte() {0})
                Case 7, 8 ' TM_COMMIT_XACT, TM_ROLLBACK_XACT
                    session.EndTran(request = 7)
                    w.EnvChange(If(request = 7, 9, 10), New Byte() {0}, TdsWriter.BBytes(tranId))
                    pos += 2
                    Dim nameLen = p(pos) : pos += 1 + nameLen * 2
                    If pos < p.Length AndAlso (p(pos) And 1) <> 0 Then ' and begin a new one
                        session.BeginTran()
                        tranId = BitConverter.GetBytes(Threading.Interlocked.Increment(tranCounter))
                        w.EnvChange(8, TdsWriter.BBytes(tranId), New Byte() {0})
                    End If
                ' No save point is made here, and the name read in a later rollback request is
                ' skipped over unused, where SQL Server would roll back only to that save point.
                Case 9 ' TM_SAVE_XACT: nothing to do
                Case Else
                    Throw New InvalidOperationException("Distributed transactions are not supported.")
            End Select
            w.Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            w.ErrorToken(ex.Message, 50000, 16)
            w.Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    ' --- parameter values as SqlClient sends them (TYPE_INFO followed by the value)
    Private Shared Function ReadValue(p As Byte(), ByRef pos As Integer) As Object
        Dim type = p(pos) : pos += 1
        Dim data As Byte()
        Select Case type
            Case &H1F : Return DBNull.Value                                          ' NULLTYPE
            Case &H30 : data = Take(p, pos, 1) : Return Decode(&H26, data, 0)        ' INT1
            Case &H32 : data = Take(p, pos, 1) : Return Decode(&H68, data, 0)        ' BIT
            Case &H34 : data = Take(p, pos, 2) : Return Decode(&H26, data, 0)        ' INT2
            Case &H38 : data = Take(p, pos, 4) : Return Decode(&H26, data, 0)        ' INT4
            Case &H7F : data = Take(p, pos, 8) : Return Decode(&H26, data, 0)        ' INT8
            Case &H3B : data = Take(p, pos, 4) : Return Decode(&H6D, data, 0)        ' FLT4
            Case &H3E : data = Take(p, pos, 8) : Return Decode(&H6D, data, 0)        ' FLT8
            Case &H3A : data = Take(p, pos, 4) : Return Decode(&H6F, data, 0)        ' DATETIM4
            Case &H3D : data = Take(p, pos, 8) : Return Decode(&H6F, data, 0)        ' DATETIME
            Case &H7A : data = Take(p, pos, 4) : Return Decode(&H6E, data, 0)        ' MONEY4
            Case &H3C : data = Take(p, pos, 8) : Return Decode(&H6E, data, 0)        ' MONEY
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24                                  ' INTN BITN FLTN MONEYN DATETIMN GUID
                pos += 1 ' the maximum length
                Return Decode(type, Take(p, pos, 0, True), 0)
            Case &H6A, &H6C                                                          ' DECIMALN NUMERICN
                Dim scale = p(pos + 2) : pos += 3
                Return Decode(type, Take(p, pos, 0, True), scale)
            Case &H28 : Return Decode(type, Take(p, pos, 0, True), 0)                ' DATEN
            Case &H29, &H2A, &H2B                                                    ' TIMEN DATETIME2N DATETIMEOFFSETN
                Dim scale = p(pos) : pos += 1
                Return Decode(type, Take(p, pos, 0, True), scale)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD                                  ' (N)VARCHAR (N)CHAR VARBINARY BINARY
                Dim maxLen = BitConverter.ToUInt16(p, pos) : pos += 2
                If type <> &HA5 AndAlso type <> &HAD Then pos += 5 ' collation
                If maxLen = &HFFFF Then
                    data = ReadPlp(p, pos)
                Else
                    Dim len = BitConverter.ToUInt16(p, pos) : pos += 2
                    If len = &HFFFF Then Return DBNull.Value
                    data = Take(p, pos, len)
                End If
                If data Is Nothing Then Return DBNull.Value
                Select Case type
                    Case &HA7, &HAF : Return Cp1252.GetString(data)
                    Case &HE7, &HEF : Return Encoding.Unicode.GetString(data)
                    Case Else : Return data
                End Select
            Case &H23, &H63, &H22                                                    ' TEXT NTEXT IMAGE (long statement text)
                pos += 4 ' the maximum length
                If type <> &H22 Then pos += 5 ' collation
                Dim len = BitConverter.ToInt32(p, pos) : pos += 4
                If len = -1 Then Return DBNull.Value
                data = Take(p, pos, len)
                Select Case type
                    Case &H23 : Return Cp1252.GetString(data)
                    Case &H63 : Return Encoding.Unicode.GetString(data)
                    Case Else : Return data
                End Select
        End Select
        Throw New NotSupportedException($"Parameter type 0x{type:X2} is not supported.")
    End Function

    ''' <summary>n bytes from pos; with lengthPrefixed, n is read from the BYTELEN at pos (0 is NULL).</summary>
    Private Shared Function Take(p As Byte(), ByRef pos As Integer, n As Integer, Optional lengthPrefixed As Boolean = False) As Byte()
        If lengthPrefixed Then n = p(pos) : pos += 1
        If lengthPrefixed AndAlso n = 0 Then Return Nothing
        Dim r(n - 1) As Byte
        Array.Copy(p, pos, r, 0, n)
        pos += n
        Return r
    End Function

    Private Shared Function ReadPlp(p As Byte(), ByRef pos As Integer) As Byte()
        Dim total = BitConverter.ToUInt64(p, pos) : pos += 8
        If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim chunk = BitConverter.ToInt32(p, pos) : pos += 4
            If chunk = 0 Then Exit Do
            ms.Write(p, pos, chunk) : pos += chunk
        Loop
        Return ms.ToArray()
    End Function

    ''' <summary>A fixed or BYTELEN value as SQLite will bind it: integers as Long, reals as Double, dates as text.</summary>
    Private Shared Function Decode(type As Integer, d As Byte(), scale As Integer) As Object
        If d Is Nothing Then Return DBNull.Value
        Select Case type
            Case &H26, &H68
                Select Case d.Length
                    Case 1 : Return CLng(d(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(d, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(d, 0))
                    Case Else : Return BitConverter.ToInt64(d, 0)
                End Select
            Case &H6D : Return If(d.Length = 4, CDbl(BitConverter.ToSingle(d, 0)), BitConverter.ToDouble(d, 0))
            Case &H6E
                If d.Length = 4 Then Return BitConverter.ToInt32(d, 0) / 10000.0
                Return ((CLng(BitConverter.ToInt32(d, 0)) << 32) Or BitConverter.ToUInt32(d, 4)) / 10000.0
            Case &H6F
                If d.Length = 4 Then Return FormatDate(New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(d, 0)).AddMinutes(BitConverter.ToUInt16(d, 2)))
                Dim ms = Math.Round(BitConverter.ToUInt32(d, 4) / 0.3)
                Return FormatDate(New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d, 0)).AddMilliseconds(ms))
            Case &H24 : Return New Guid(d).ToString().ToUpperInvariant()
            Case &H6A, &H6C
                Dim mag = New BigInteger(d.Skip(1).Concat(New Byte() {0}).ToArray())
                ' Decimal and numeric values become Double, so digits past about 15 significant
                ' ones are lost, while SQL Server keeps them exact.
                Dim v = CDbl(mag) / Math.Pow(10, scale)
                Return If(d(0) = 0, -v, v)
            Case &H28 : Return FormatDate(DaysFrom0001(d, 0))
            Case &H29, &H2A, &H2B
                Dim timeLen = If(scale <= 2, 3, If(scale <= 4, 4, 5))
                Dim units As Long = 0
                For k = timeLen - 1 To 0 Step -1
                    units = (units << 8) Or d(k)
                Next
                Dim time = TimeSpan.FromTicks(units * CLng(Math.Pow(10, 7 - scale)))
                If type = &H29 Then Return time.ToString("hh\:mm\:ss\.fffffff")
                Dim dt = DaysFrom0001(d, timeLen).Add(time)
                If type = &H2B Then dt = dt.AddMinutes(BitConverter.ToInt16(d, timeLen + 3))
                Return FormatDate(dt)
        End Select
        Return DBNull.Value
    End Function

    Private Shared Function DaysFrom0001(d As Byte(), at As Integer) As DateTime
        Return New DateTime(1, 1, 1).AddDays(d(at) Or (CInt(d(at + 1)) << 8) Or (CInt(d(at + 2)) << 16))
    End Function

    ' --- results
    Private Sub WriteResults(w As TdsWriter, results As List(Of StmtResult), isRpc As Boolean)
        Dim failed = False
        For i = 0 To results.Count - 1
            Dim r = results(i)
            If r.NewDatabase IsNot Nothing Then w.EnvChange(1, TdsWriter.BStr(r.NewDatabase), TdsWriter.BStr(r.OldDatabase))
            If r.Data IsNot Nothing Then WriteRows(w, r.Data)
            Dim status = 0
            If r.ErrorText IsNot Nothing Then
                w.ErrorToken(r.ErrorText, 50000, 16)
                status = status Or 2 : failed = True
            End If
            If r.Count >= 0 Then status = status Or &H10
            If isRpc OrElse i < results.Count - 1 Then status = status Or 1
            w.Done(If(isRpc, &HFF, &HFD), status, r.CurCmd, Math.Max(0, r.Count))
        Next
        If isRpc Then
            w.B(&H79) : w.I32(0)                        ' RETURNSTATUS
            w.Done(&HFE, If(failed, 2, 0), 0, 0)        ' DONEPROC
        ElseIf results.Count = 0 Then
            w.Done(&HFD, 0, 0, 0)
        End If
    End Sub

    ''' <summary>Each column's wire type from its declared type and the values of all its rows.</summary>
    Private Shared Function ChooseKind(decl As String, values As List(Of Object)) As Kind
        ' SQL Server sends each column's declared type; here the type comes from the values too:
        ' text columns go out as nvarchar, decimal and money as decimal(38,4), smallint and
        ' tinyint as int, and an expression column with no declared type can change type with its
        ' rows.
        Dim bt = BaseType(decl)
        Dim declared = Not {"", "integer", "real", "text", "blob"}.Contains(bt)
        Dim allLong = values.All(Function(v) TypeOf v Is Long)
        Dim allNumber = values.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double)
        If declared Then
            Dim d As DateTime
            If IsDateType(bt) AndAlso values.All(Function(v) TypeOf v Is String AndAlso ParseDate(v, d)) Then Return Kind.DateTime
            If bt = "bit" AndAlso values.All(Function(v) TypeOf v Is Long AndAlso (CLng(v) = 0 OrElse CLng(v) = 1)) Then Return Kind.Bit
            If {"int", "smallint", "tinyint"}.Contains(bt) AndAlso values.All(Function(v) TypeOf v Is Long AndAlso CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue) Then Return Kind.Int4
            If bt = "bigint" AndAlso allLong Then Return Kind.Int8
            If {"decimal", "numeric", "money", "smallmoney"}.Contains(bt) AndAlso allNumber AndAlso values.All(Function(v) Math.Abs(Convert.ToDouble(v)) < 1.0E+20) Then Return Kind.Dec
            If {"float", "double"}.Contains(bt) AndAlso allNumber Then Return Kind.Float
        End If
        If values.Count > 0 AndAlso Not (declared AndAlso IsTextType(bt)) Then
            If allLong Then Return Kind.Int8
            If allNumber Then Return Kind.Float
            If Not declared AndAlso values.All(Function(v) TypeOf v Is String AndAlso DateRegex.IsMatch(CStr(v))) Then Return Kind.DateTime
        End If
        Return If(values.Any(Function(v) AsText(v).Length > 4000), Kind.NVarMax, Kind.NVarChar)
    End Function

    Private Shared Sub WriteRows(w As TdsWriter, rs As ResultSet)
        Dim n = rs.Names.Count
        Dim kinds(n - 1) As Kind
        For c = 0 To n - 1
            Dim col = c
            kinds(c) = ChooseKind(rs.Decls(c), rs.Rows.Select(Function(r) r(col)).Where(Function(v) Not IsNull(v)).ToList())
        Next
        w.B(&H81) : w.US(n)                                           ' COLMETADATA
        For c = 0 To n - 1
            w.I32(0) : w.US(1)                                        ' UserType, Flags: nullable
            Select Case kinds(c)
                Case Kind.Int4 : w.B(&H26) : w.B(4)
                Case Kind.Int8 : w.B(&H26) : w.B(8)
                Case Kind.Bit : w.B(&H68) : w.B(1)
                Case Kind.Float : w.B(&H6D) : w.B(8)
                Case Kind.Dec : w.B(&H6A) : w.B(17) : w.B(38) : w.B(4)
                Case Kind.DateTime : w.B(&H6F) : w.B(8)
                Case Kind.NVarChar : w.B(&HE7) : w.US(8000) : w.Bytes(Collation)
                Case Kind.NVarMax : w.B(&HE7) : w.US(&HFFFF) : w.Bytes(Collation)
            End Select
            w.BVarChar(rs.Names(c))
        Next
        For Each row In rs.Rows
            w.B(&HD1)                                                 ' ROW
            For c = 0 To n - 1
                WriteValue(w, kinds(c), row(c))
            Next
        Next
    End Sub

    Private Shared Sub WriteValue(w As TdsWriter, k As Kind, v As Object)
        If IsNull(v) Then
            Select Case k
                Case Kind.NVarChar : w.US(&HFFFF)
                Case Kind.NVarMax : w.I64(-1)
                Case Else : w.B(0)
            End Select
            Return
        End If
        Select Case k
            Case Kind.Int4 : w.B(4) : w.I32(CInt(v))
            Case Kind.Int8 : w.B(8) : w.I64(CLng(v))
            Case Kind.Bit : w.B(1) : w.B(CInt(v))
            Case Kind.Float : w.B(8) : w.Bytes(BitConverter.GetBytes(Convert.ToDouble(v)))
            Case Kind.Dec
                Dim d = Math.Round(Convert.ToDecimal(v), 4)
                Dim mag = New BigInteger(Decimal.Truncate(Math.Abs(d) * 10000D)).ToByteArray()
                Dim buf(15) As Byte
                Array.Copy(mag, buf, Math.Min(16, mag.Length))
                w.B(17) : w.B(If(d < 0, 0, 1)) : w.Bytes(buf)
            Case Kind.DateTime
                Dim d As DateTime
                ParseDate(v, d)
                Dim days = (d.Date - New DateTime(1900, 1, 1)).Days
                Dim ticks = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                If ticks >= 25920000 Then days += 1 : ticks = 0
                w.B(8) : w.I32(days) : w.I32(CInt(ticks))
            Case Kind.NVarChar
                Dim b = Encoding.Unicode.GetBytes(AsText(v))
                w.US(b.Length) : w.Bytes(b)
            Case Kind.NVarMax
                Dim b = Encoding.Unicode.GetBytes(AsText(v))
                w.I64(b.Length)
                If b.Length > 0 Then w.I32(b.Length) : w.Bytes(b)
                w.I32(0)
        End Select
    End Sub
End Class
