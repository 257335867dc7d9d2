' Stand-in for Microsoft SQL Server, used because SQL Server can't be had on these machines.
' SQL Server's built-in functions and comparison rules, registered as SQLite functions and collations.
Imports System.Globalization
Imports Microsoft.Data.Sqlite

Public Module SqlFunctions
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
    Private ReadOnly ExactFormats() As String = {DateFormat, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyyMMdd", "yyyyMMdd HH:mm:ss",
        "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss.FFFFFFF"}

    Public Function IsNull(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    ''' <summary>Reads a date the way SQL Server (us_english) does: ISO forms, or month first.</summary>
    Public Function ParseDate(v As Object, ByRef d As DateTime) As Boolean
        If IsNull(v) Then Return False
        If TypeOf v Is DateTime Then d = CDate(v) : Return True
        If TypeOf v Is Long OrElse TypeOf v Is Double Then
            d = New DateTime(1900, 1, 1).AddDays(CDbl(v)) : Return True
        End If
        Dim s = CStr(v).Trim()
        If s = "" Then d = New DateTime(1900, 1, 1) : Return True
        If DateTime.TryParseExact(s, ExactFormats, Inv, DateTimeStyles.None, d) Then Return True
        Return DateTime.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces, d)
    End Function

    Public Function FormatDate(d As DateTime) As String
        Return d.ToString(DateFormat, Inv)
    End Function

    Private Function StrictDate(v As Object) As DateTime
        Dim d As DateTime
        If Not ParseDate(v, d) Then Throw New InvalidOperationException("Conversion failed when converting date and/or time from character string.")
        Return d
    End Function

    ''' <summary>Any value as text, as CONVERT(NVARCHAR, x) gives it.</summary>
    Public Function AsText(v As Object) As String
        If IsNull(v) Then Return Nothing
        ' A float becomes its round-trip text here, up to 17 significant digits, while SQL
        ' Server's CONVERT(NVARCHAR, float) uses style 0, at most six digits, so 1.0/3 prints
        ' longer here than on SQL Server.
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", Inv)
        If TypeOf v Is Byte() Then Return "0x" & Convert.ToHexString(CType(v, Byte()))
        Return Convert.ToString(v, Inv)
    End Function

    Private Function Nul() As Object
        Return DBNull.Value
    End Function

    ''' <summary>SQL Server compares text ignoring case and trailing spaces.</summary>
    Public Function CompareText(a As String, b As String) As Integer
        Return String.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), Inv, CompareOptions.IgnoreCase)
    End Function

    ''' <summary>Dates compare as dates whatever their text form.</summary>
    Public Function CompareDates(a As String, b As String) As Integer
        If a.Length = DateFormat.Length AndAlso b.Length = DateFormat.Length Then Return String.CompareOrdinal(a, b)
        Dim da, db As DateTime
        If ParseDate(a, da) AndAlso ParseDate(b, db) Then Return DateTime.Compare(da, db)
        Return String.CompareOrdinal(a, b)
    End Function

    ''' <summary>
    ''' Only these dateparts are known: microsecond, nanosecond and iso_week, which SQL Server
    ''' accepts, raise the not-recognized error here.
    ''' </summary>
    Private Function DatePart(part As String) As String
        Select Case part.ToLowerInvariant()
            Case "year", "yy", "yyyy" : Return "year"
            Case "quarter", "qq", "q" : Return "quarter"
            Case "month", "mm", "m" : Return "month"
            Case "dayofyear", "dy", "y" : Return "dayofyear"
            Case "day", "dd", "d" : Return "day"
            Case "week", "wk", "ww" : Return "week"
            Case "weekday", "dw", "w" : Return "weekday"
            Case "hour", "hh" : Return "hour"
            Case "minute", "mi", "n" : Return "minute"
            Case "second", "ss", "s" : Return "second"
            Case "millisecond", "ms" : Return "millisecond"
        End Select
        Throw New InvalidOperationException($"'{part}' is not a recognized datepart option.")
    End Function

    Private Function DateAdd(part As String, n As Object, v As Object) As Object
        If IsNull(n) OrElse IsNull(v) Then Return Nul()
        Dim d = StrictDate(v), k = CInt(Math.Truncate(CDbl(n)))
        Select Case DatePart(part)
            Case "year" : d = d.AddYears(k)
            Case "quarter" : d = d.AddMonths(3 * k)
            Case "month" : d = d.AddMonths(k)
            Case "day", "dayofyear", "weekday" : d = d.AddDays(k)
            Case "week" : d = d.AddDays(7 * k)
            Case "hour" : d = d.AddHours(k)
            Case "minute" : d = d.AddMinutes(k)
            Case "second" : d = d.AddSeconds(k)
            Case "millisecond" : d = d.AddMilliseconds(k)
        End Select
        Return FormatDate(d)
    End Function

    ''' <summary>
    ''' Every result is a Long, so a span that overflows SQL Server's int DATEDIFF, such as
    ''' milliseconds over about 24 days, gives a number here where SQL Server raises an overflow
    ''' error.
    ''' </summary>
    Private Function DateDiff(part As String, a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return Nul()
        Dim x = StrictDate(a), y = StrictDate(b)
        Select Case DatePart(part)
            Case "year" : Return CLng(y.Year - x.Year)
            Case "quarter" : Return CLng((y.Year * 4 + (y.Month - 1) \ 3) - (x.Year * 4 + (x.Month - 1) \ 3))
            Case "month" : Return CLng((y.Year * 12 + y.Month) - (x.Year * 12 + x.Month))
            Case "week" : Return CLng((y.Date.AddDays(-CInt(y.DayOfWeek)) - x.Date.AddDays(-CInt(x.DayOfWeek))).Days \ 7)
            Case "hour" : Return CLng(Math.Floor((y - x.Date).TotalHours) - Math.Floor((x - x.Date).TotalHours))
            Case "minute" : Return CLng(Math.Floor((y - x.Date).TotalMinutes) - Math.Floor((x - x.Date).TotalMinutes))
            Case "second" : Return CLng(Math.Floor((y - x.Date).TotalSeconds) - Math.Floor((x - x.Date).TotalSeconds))
            Case "millisecond" : Return CLng((y - x).TotalMilliseconds)
            Case Else : Return CLng((y.Date - x.Date).Days)
        End Select
    End Function

    Private Function DatePartOf(part As String, v As Object) As Object
        If IsNull(v) Then Return Nul()
        Dim d = StrictDate(v)
        Select Case DatePart(part)
            Case "year" : Return CLng(d.Year)
            Case "quarter" : Return CLng((d.Month - 1) \ 3 + 1)
            Case "month" : Return CLng(d.Month)
            Case "dayofyear" : Return CLng(d.DayOfYear)
            Case "week" : Return CLng(Inv.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday))
            ' Sunday is always 1 here whatever DATEFIRST says; SQL Server gives this only under
            ' DATEFIRST 7, the us_english default.
            Case "weekday" : Return CLng(d.DayOfWeek) + 1
            Case "hour" : Return CLng(d.Hour)
            Case "minute" : Return CLng(d.Minute)
            Case "second" : Return CLng(d.Second)
            Case "millisecond" : Return CLng(d.Millisecond)
            Case Else : Return CLng(d.Day)
        End Select
    End Function

    ''' <summary>INFORMATION_SCHEMA.COLUMNS.DATA_TYPE from a declared type: "nvarchar(50)" gives "nvarchar".</summary>
    Public Function BaseType(decl As String) As String
        If decl Is Nothing Then Return ""
        Dim p = decl.IndexOf("("c)
        Return If(p < 0, decl, decl.Substring(0, p)).Trim().ToLowerInvariant()
    End Function

    ''' <summary>CHARACTER_MAXIMUM_LENGTH from a declared type: nvarchar(50) gives 50, max -1, non-text NULL.</summary>
    Private Function CharMax(decl As Object) As Object
        Dim s = AsText(decl)
        If s Is Nothing Then Return Nul()
        Select Case BaseType(s)
            Case "char", "nchar", "varchar", "nvarchar", "binary", "varbinary"
                Dim p = s.IndexOf("("c)
                If p < 0 Then Return 1L
                Dim inner = s.Substring(p + 1).TrimEnd(")"c, " "c)
                Return If(inner.Equals("max", StringComparison.OrdinalIgnoreCase), -1L, CLng(inner))
            Case "text", "image" : Return 2147483647L
            Case "ntext" : Return 1073741823L
            Case "sysname" : Return 128L
            Case Else : Return Nul()
        End Select
    End Function

    Private Function LeftOf(v As Object, n As Object, fromRight As Boolean) As Object
        Dim s = AsText(v)
        If s Is Nothing OrElse IsNull(n) Then Return Nul()
        Dim k = CInt(CDbl(n))
        If k < 0 Then Throw New InvalidOperationException($"Invalid length parameter passed to the {If(fromRight, "right", "left")} function.")
        If k >= s.Length Then Return s
        Return If(fromRight, s.Substring(s.Length - k), s.Substring(0, k))
    End Function

    ''' <summary>CONVERT(NVARCHAR(n), v [, style]); the style only changes how a date is written.</summary>
    Private Function ToText(v As Object, n As Object, style As Object) As Object
        Dim s = AsText(v)
        If s Is Nothing Then Return Nul()
        Dim d As DateTime
        ' The style is applied to any string that parses as a date, while SQL Server ignores date
        ' styles when the source is already character data.
        If Not IsNull(style) AndAlso TypeOf v Is String AndAlso ParseDate(v, d) Then
            Select Case CInt(style)
                Case 101 : s = d.ToString("MM/dd/yyyy", Inv)
                Case 103 : s = d.ToString("dd/MM/yyyy", Inv)
                Case 112 : s = d.ToString("yyyyMMdd", Inv)
                Case 23 : s = d.ToString("yyyy-MM-dd", Inv)
                Case 108 : s = d.ToString("HH:mm:ss", Inv)
                Case 120 : s = d.ToString("yyyy-MM-dd HH:mm:ss", Inv)
                Case 121 : s = FormatDate(d)
            End Select
        End If
        ' Without a length the text is never cut, while SQL Server's CONVERT(NVARCHAR, x) with no
        ' length stops at 30 characters.
        Dim k = If(IsNull(n), -1, CInt(CDbl(n)))
        Return If(k > 0 AndAlso s.Length > k, s.Substring(0, k), s)
    End Function

    Public Sub Register(db As SqliteConnection, hostName As Func(Of String))
        db.CreateCollation("SSCI", AddressOf CompareText)
        db.CreateCollation("SSDATE", AddressOf CompareDates)
        db.CreateFunction(Of Object)("t_getdate", Function() FormatDate(DateTime.Now), False)
        db.CreateFunction(Of Object)("t_getutcdate", Function() FormatDate(DateTime.UtcNow), False)
        db.CreateFunction(Of Object)("t_newid", Function() Guid.NewGuid().ToString().ToUpperInvariant(), False)
        db.CreateFunction(Of Object)("t_host_name", Function() CObj(hostName()), False)
        ' Lenient: what a date column holds after an INSERT or UPDATE (text that is no date stays as it is).
        db.CreateFunction(Of Object, Object)("t_normdate", Function(v)
                                                               Dim d As DateTime
                                                               Return If(ParseDate(v, d), CObj(FormatDate(d)), v)
                                                           End Function, True)
        db.CreateFunction(Of Object, Object)("t_datetime", Function(v) If(IsNull(v), Nul(), CObj(FormatDate(StrictDate(v)))), True)
        db.CreateFunction(Of Object, Object)("t_date", Function(v) If(IsNull(v), Nul(), CObj(FormatDate(StrictDate(v).Date))), True)
        db.CreateFunction(Of String, Object, Object, Object)("t_dateadd", AddressOf DateAdd, True)
        db.CreateFunction(Of String, Object, Object, Object)("t_datediff", AddressOf DateDiff, True)
        db.CreateFunction(Of String, Object, Object)("t_datepart", AddressOf DatePartOf, True)
        db.CreateFunction(Of Object, Object)("t_year", Function(v) DatePartOf("year", v), True)
        db.CreateFunction(Of Object, Object)("t_month", Function(v) DatePartOf("month", v), True)
        db.CreateFunction(Of Object, Object)("t_day", Function(v) DatePartOf("day", v), True)
        db.CreateFunction(Of Object, Object, Object)("t_left", Function(v, n) LeftOf(v, n, False), True)
        db.CreateFunction(Of Object, Object, Object)("t_right", Function(v, n) LeftOf(v, n, True), True)
        db.CreateFunction(Of Object, Object)("t_len", Function(v) If(IsNull(v), Nul(), CObj(CLng(AsText(v).TrimEnd(" "c).Length))), True)
        db.CreateFunction(Of Object, Object, Object)("t_charindex",
            Function(f, v) If(IsNull(f) OrElse IsNull(v), Nul(), CObj(CLng(AsText(v).IndexOf(AsText(f), StringComparison.OrdinalIgnoreCase) + 1))), True)
        db.CreateFunction(Of Object, Object, Object, Object)("t_str", AddressOf ToText, True)
        db.CreateFunction(Of Object, Object)("t_datatype", Function(v) If(IsNull(v), Nul(), CObj(BaseType(AsText(v)))), True)
        db.CreateFunction(Of Object, Object)("t_charmax", AddressOf CharMax, True)
    End Sub
End Module
