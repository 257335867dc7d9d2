' Stand-in for WMI (System.Management): Mono's System.Management throws NotImplementedException for every call, so this
' answers Win32_OperatingSystem queries for this machine itself and fails to connect to any other computer, as WMI does.
Imports System.Globalization
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace System.Management

    Public Class ManagementException
        Inherits SystemException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ConnectionOptions
        Public Property Username As String
        Public Property Password As String
        Public Property Authority As String
    End Class

    Public Class ManagementScope
        Private _connected As Boolean

        Public Sub New()
            Me.New("\\.\root\cimv2", New ConnectionOptions())
        End Sub

        Public Sub New(path As String)
            Me.New(path, New ConnectionOptions())
        End Sub

        Public Sub New(path As String, options As ConnectionOptions)
            Me.Path = path
            Me.Options = If(options, New ConnectionOptions())
        End Sub

        Public Property Path As String
        Public Property Options As ConnectionOptions

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return _connected
            End Get
        End Property

        ''' <summary>The computer part of \\NAME\namespace ("." when the path has none).</summary>
        Friend ReadOnly Property Server As String
            Get
                Dim p As String = If(Path, "").Replace("/"c, "\"c)
                If Not p.StartsWith("\\") Then Return "."
                Dim rest = p.Substring(2)
                Dim cut = rest.IndexOf("\"c)
                Return If(cut < 0, rest, rest.Substring(0, cut))
            End Get
        End Property

        Friend ReadOnly Property NamespacePath As String
            Get
                Dim p As String = If(Path, "").Replace("/"c, "\"c)
                If p.StartsWith("\\") Then
                    Dim rest = p.Substring(2)
                    Dim cut = rest.IndexOf("\"c)
                    p = If(cut < 0, "", rest.Substring(cut + 1))
                End If
                Return p.Trim("\"c)
            End Get
        End Property

        Public Sub Connect()
            If Not IsThisMachine(Server) Then
                ' what WMI reports when no WMI service answers at that computer
                Throw New COMException("The RPC server is unavailable. (Exception from HRESULT: 0x800706BA)", &H800706BA)
            End If
            If Not String.Equals(NamespacePath, "root\cimv2", StringComparison.OrdinalIgnoreCase) Then
                Throw New ManagementException("Invalid namespace ")
            End If
            _connected = True
        End Sub

        Friend Shared Function IsThisMachine(server As String) As Boolean
            Dim name As String = If(server, "").Trim().Trim("["c, "]"c)
            If name = "" OrElse name = "." Then Return True
            If String.Equals(name, "localhost", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(name, Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then Return True
            Dim host As String = ""
            Try
                host = Dns.GetHostName()
            Catch ex As Exception
            End Try
            If host <> "" Then
                If String.Equals(name, host, StringComparison.OrdinalIgnoreCase) Then Return True
                Dim shortHost = host.Split("."c)(0)
                If String.Equals(name, shortHost, StringComparison.OrdinalIgnoreCase) Then Return True
            End If
            Dim address As IPAddress = Nothing
            If IPAddress.TryParse(name, address) Then
                If IPAddress.IsLoopback(address) Then Return True
                For Each own In OwnAddresses()
                    If own.Equals(address) Then Return True
                Next
            End If
            Return False
        End Function

        Private Shared Function OwnAddresses() As List(Of IPAddress)
            Dim list As New List(Of IPAddress)
            Try
                For Each nic In NetworkInterface.GetAllNetworkInterfaces()
                    For Each ua In nic.GetIPProperties().UnicastAddresses
                        list.Add(ua.Address)
                    Next
                Next
            Catch ex As Exception
            End Try
            Try
                list.AddRange(Dns.GetHostAddresses(Dns.GetHostName()))
            Catch ex As Exception
            End Try
            Return list
        End Function
    End Class

    Public Class ObjectQuery
        Public Sub New()
        End Sub

        Public Sub New(query As String)
            QueryString = query
        End Sub

        Public Property QueryString As String
        Public Property QueryLanguage As String = "WQL"
    End Class

    Public Class ManagementBaseObject
        Friend ReadOnly Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>A property of the object, by name; unknown names fail with "Not found", as in WMI.</summary>
        Default Public Property Item(propertyName As String) As Object
            Get
                Dim value As Object = Nothing
                If Not Properties.TryGetValue(propertyName, value) Then Throw New ManagementException("Not found ")
                Return value
            End Get
            Set(value As Object)
                If Not Properties.ContainsKey(propertyName) Then Throw New ManagementException("Not found ")
                Properties(propertyName) = value
            End Set
        End Property

        Public Function GetPropertyValue(propertyName As String) As Object
            Return Me(propertyName)
        End Function
    End Class

    Public Class ManagementObject
        Inherits ManagementBaseObject
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable, IDisposable

        Private ReadOnly _items As List(Of ManagementObject)

        Friend Sub New(items As List(Of ManagementObject))
            _items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Public Sub New(scope As ManagementScope, query As ObjectQuery)
            Me.Scope = scope
            Me.Query = query
        End Sub

        Public Sub New(queryString As String)
            Me.New(New ManagementScope(), New ObjectQuery(queryString))
        End Sub

        Public Property Scope As ManagementScope
        Public Property Query As ObjectQuery

        Private Shared ReadOnly Wql As New Regex("^\s*SELECT\s+(?<props>.+?)\s+FROM\s+(?<cls>\w+)\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ''' <summary>Runs the query against this machine. Only Win32_OperatingSystem (LocalDateTime, CurrentTimeZone, CSName, Caption) is known.</summary>
        Public Function [Get]() As ManagementObjectCollection
            If Not Scope.IsConnected Then Scope.Connect()
            Dim m = Wql.Match(If(Query?.QueryString, ""))
            If Not m.Success Then Throw New ManagementException("Invalid query ")
            If Not String.Equals(m.Groups("cls").Value, "Win32_OperatingSystem", StringComparison.OrdinalIgnoreCase) Then
                Throw New ManagementException("Invalid class ")
            End If

            Dim now As DateTime = DateTime.Now
            Dim all As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"LocalDateTime", ManagementDateTimeConverter.ToDmtfDateTime(now)},
                {"CurrentTimeZone", CShort(Math.Round(TimeZoneInfo.Local.GetUtcOffset(now).TotalMinutes))},
                {"CSName", Environment.MachineName},
                {"Caption", Environment.OSVersion.VersionString}
            }
            Dim obj As New ManagementObject()
            For Each name In m.Groups("props").Value.Split(","c)
                name = name.Trim()
                If name = "*" Then
                    For Each kv In all
                        obj.Properties(kv.Key) = kv.Value
                    Next
                ElseIf all.ContainsKey(name) Then
                    obj.Properties(name) = all(name)
                Else
                    Throw New ManagementException("Invalid query ")
                End If
            Next
            Return New ManagementObjectCollection(New List(Of ManagementObject) From {obj})
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class ManagementDateTimeConverter
        Private Sub New()
        End Sub

        ''' <summary>DMTF yyyyMMddHHmmss.ffffff+UUU (UUU: offset from UTC in minutes) to this machine's local time.</summary>
        Public Shared Function ToDateTime(dmtfDate As String) As DateTime
            If dmtfDate Is Nothing Then Throw New ArgumentOutOfRangeException(NameOf(dmtfDate))
            Dim m = Regex.Match(dmtfDate, "^(\d{4})(\d{2})(\d{2})(\d{2})(\d{2})(\d{2})\.(\d{6})([+-])(\d{3})$")
            If Not m.Success Then Throw New ArgumentOutOfRangeException(NameOf(dmtfDate))
            Dim g = Function(i As Integer) Integer.Parse(m.Groups(i).Value, CultureInfo.InvariantCulture)
            Dim clock As New DateTime(g(1), g(2), g(3), g(4), g(5), g(6), DateTimeKind.Unspecified)
            clock = clock.AddTicks(g(7) * 10L)
            Dim offsetMinutes As Integer = g(9) * If(m.Groups(8).Value = "-", -1, 1)
            Dim utc As New DateTime(clock.AddMinutes(-offsetMinutes).Ticks, DateTimeKind.Utc)
            Return utc.ToLocalTime()
        End Function

        ''' <summary>A time in DMTF form, with this machine's UTC offset for it.</summary>
        Public Shared Function ToDmtfDateTime([date] As DateTime) As String
            Dim local As DateTime = If([date].Kind = DateTimeKind.Utc, [date].ToLocalTime(), [date])
            Dim offset As Integer = CInt(Math.Round(TimeZoneInfo.Local.GetUtcOffset(local).TotalMinutes))
            Dim micro As Long = (local.Ticks Mod TimeSpan.TicksPerSecond) \ 10
            Return local.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture) & "." & micro.ToString("000000", CultureInfo.InvariantCulture) &
                   If(offset < 0, "-", "+") & Math.Abs(offset).ToString("000", CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
