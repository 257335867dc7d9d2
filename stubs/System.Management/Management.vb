' Stand-in for WMI (System.Management), which Mono leaves unimplemented: answers Win32_OperatingSystem.LocalDateTime
' for this machine; any other computer is unreachable.
Imports System.Globalization
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace System.Management

    Public Class ConnectionOptions
        Public Property Username As String
        Public Property Password As String
    End Class

    Public Class ManagementScope
        Private ReadOnly _path As String

        ''' <summary>
        ''' Options are ignored in this stub, unlike System.Management, which uses the
        ''' ConnectionOptions user name and password when it connects to a remote machine.
        ''' </summary>
        Public Sub New(path As String, options As ConnectionOptions)
            _path = path
        End Sub

        ' \\NAME\root\cimv2 connects only when NAME is this machine
        Public Sub Connect()
            Dim m = Regex.Match(_path, "^[\\/]{2}([^\\/]+)")
            Dim name = If(m.Success, m.Groups(1).Value.Trim("["c, "]"c), ".")
            Dim host = Dns.GetHostName()
            If {".", "localhost", Environment.MachineName, host, host.Split("."c)(0)}.Contains(name, StringComparer.OrdinalIgnoreCase) Then Return
            Dim ip As IPAddress = Nothing
            If IPAddress.TryParse(name, ip) AndAlso (IPAddress.IsLoopback(ip) OrElse NetworkInterface.GetAllNetworkInterfaces().
                SelectMany(Function(n) n.GetIPProperties().UnicastAddresses).Any(Function(a) a.Address.Equals(ip))) Then Return
            Throw New COMException("The RPC server is unavailable. (Exception from HRESULT: 0x800706BA)", &H800706BA)
        End Sub
    End Class

    Public Class ObjectQuery
        Friend ReadOnly Text As String

        Public Sub New(query As String)
            Text = query
        End Sub
    End Class

    Public Class ManagementObject
        Friend ReadOnly Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                ' A property name that was never set throws KeyNotFoundException in this stub,
                ' unlike System.Management, which throws a ManagementException (not found).
                Return Properties(propertyName)
            End Get
        End Property
    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly _scope As ManagementScope, _query As ObjectQuery

        Public Sub New(scope As ManagementScope, query As ObjectQuery)
            _scope = scope
            _query = query
        End Sub

        ' Win32_OperatingSystem only: one object whose LocalDateTime is this machine's clock in DMTF form
        Public Function [Get]() As ManagementObject()
            _scope.Connect()
            If _query.Text.IndexOf("Win32_OperatingSystem", StringComparison.OrdinalIgnoreCase) < 0 Then Throw New NotSupportedException(_query.Text)
            Dim now = DateTimeOffset.Now
            Dim offset = CInt(now.Offset.TotalMinutes)
            Dim os As New ManagementObject()
            os.Properties("LocalDateTime") = now.ToString("yyyyMMddHHmmss.ffffff", CultureInfo.InvariantCulture) & If(offset < 0, "-", "+") & Math.Abs(offset).ToString("000")
            Return {os}
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class ManagementDateTimeConverter
        ' DMTF yyyyMMddHHmmss.ffffff+UUU (UUU: minutes from UTC) as this machine's local time
        Public Shared Function ToDateTime(dmtfDate As String) As DateTime
            Dim clock = DateTime.ParseExact(dmtfDate.Substring(0, 21), "yyyyMMddHHmmss.ffffff", CultureInfo.InvariantCulture)
            Return New DateTimeOffset(clock, TimeSpan.FromMinutes(Integer.Parse(dmtfDate.Substring(21), CultureInfo.InvariantCulture))).LocalDateTime
        End Function
    End Class

End Namespace
