' Stand-in for AutoUpdater.NET (namespace AutoUpdaterDotNET), which the package registry here does not serve: in Forced
' mode, when the update XML names a newer version, downloads the update, starts it and ends the program.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq

Namespace AutoUpdaterDotNET

    Public Enum Mode
        Normal
        Forced
        ForcedDownload
    End Enum

    Public NotInheritable Class AutoUpdater
        Public Shared RunUpdateAsAdmin As Boolean = True
        Public Shared ShowSkipButton As Boolean = True
        Public Shared Mandatory As Boolean
        Public Shared UpdateMode As Mode = Mode.Normal

        ' returns unless the mode is Forced and item/version is newer than the entry assembly's version
        Public Shared Sub Start(appCast As String)
            Dim installer As String
            Try
                Dim item As XElement
                Using reader As New StreamReader(Open(New Uri(appCast)))
                    item = XDocument.Parse(reader.ReadToEnd()).Descendants("item").First()
                End Using
                Dim available = Version.Parse(item.Element("version").Value.Trim())
                ' In Normal and ForcedDownload modes this returns without any prompt or download,
                ' and Mandatory, ShowSkipButton and RunUpdateAsAdmin are never read.
                ' AutoUpdater.NET, by contrast, shows its update dialog or downloads the update.
                If UpdateMode <> Mode.Forced OrElse available <= Assembly.GetEntryAssembly().GetName().Version Then Return
                Dim url As New Uri(New Uri(appCast), item.Element("url").Value.Trim())
                Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "AutoUpdater." & Guid.NewGuid().ToString("N"))).FullName
                installer = Path.Combine(folder, Path.GetFileName(url.LocalPath))
                If installer = folder Then installer = Path.Combine(folder, "update")
                Using s = Open(url), f = File.Create(installer)
                    s.CopyTo(f)
                End Using
            Catch ex As Exception
                Trace.WriteLine("AutoUpdater: " & appCast & ": " & ex.Message)
                Return
            End Try

            Dim run As New ProcessStartInfo(installer) With {.UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(installer)}
            If installer.EndsWith(".sh", StringComparison.OrdinalIgnoreCase) Then
                run.FileName = "/bin/sh"
                run.Arguments = """" & installer & """"
            Else
                Process.Start(New ProcessStartInfo("/bin/chmod", "+x """ & installer & """") With {.UseShellExecute = False}).WaitForExit()
            End If
            Process.Start(run)
            Application.Exit()
            Environment.Exit(0)
        End Sub

        Private Shared Function Open(url As Uri) As Stream
            Dim request = WebRequest.Create(url)
            request.Timeout = 5000
            If TypeOf request Is HttpWebRequest Then DirectCast(request, HttpWebRequest).ReadWriteTimeout = 5000
            Return request.GetResponse().GetResponseStream()
        End Function
    End Class

End Namespace
