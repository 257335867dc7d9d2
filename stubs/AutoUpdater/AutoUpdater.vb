' Stand-in for the AutoUpdater.NET package (namespace AutoUpdaterDotNET), which the package registry here does not serve:
' reads the update XML, and when it names a newer version downloads the installer, starts it and ends the program.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq

Namespace AutoUpdaterDotNET

    Public Enum Mode
        ''' <summary>Asks the user before updating.</summary>
        Normal
        ''' <summary>Updates without asking.</summary>
        Forced
        ''' <summary>Downloads and starts the update without asking.</summary>
        ForcedDownload
    End Enum

    Public NotInheritable Class AutoUpdater
        Private Sub New()
        End Sub

        Public Shared RunUpdateAsAdmin As Boolean = True
        Public Shared ShowSkipButton As Boolean = True
        Public Shared Mandatory As Boolean
        Public Shared UpdateMode As Mode = Mode.Normal
        ''' <summary>How long reading the update XML or downloading may take, in milliseconds.</summary>
        Private Const TimeoutMilliseconds As Integer = 5000

        ''' <summary>Checks appCast for a newer version than the running program's (or myAssembly's) and, if there is one, installs it and ends the program.
        ''' Returns when there is nothing newer or the update XML cannot be read.</summary>
        Public Shared Sub Start(appCast As String, Optional myAssembly As Assembly = Nothing)
            Dim asm As Assembly = If(myAssembly, Assembly.GetEntryAssembly())
            Dim installed As Version = Normalize(If(asm IsNot Nothing, asm.GetName().Version, New Version(0, 0, 0, 0)))

            Dim item As XElement
            Dim available As Version
            Dim downloadUrl As Uri
            Dim args As String
            Try
                Dim xml As XDocument
                Using s = OpenUrl(New Uri(appCast)), reader As New StreamReader(s)
                    xml = XDocument.Parse(reader.ReadToEnd())
                End Using
                item = If(xml.Root.Name.LocalName = "item", xml.Root, xml.Root.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = "item"))
                If item Is Nothing Then Return
                available = Normalize(Version.Parse(ChildText(item, "version").Trim()))
                downloadUrl = New Uri(New Uri(appCast), ChildText(item, "url").Trim())
                args = ChildText(item, "args")
            Catch ex As Exception
                Trace.WriteLine("AutoUpdater: cannot read " & appCast & ": " & ex.Message)
                Return
            End Try

            If available <= installed Then Return

            If UpdateMode = Mode.Normal Then
                Dim question = $"There is a new version {available} available. You are using version {installed}." & Environment.NewLine & "Do you want to update now?"
                If Mandatory Then
                    MessageBox.Show(question.Replace("Do you want to update now?", "The update will be installed now."), "Update Available", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf MessageBox.Show(question, "Update Available", MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> DialogResult.Yes Then
                    Return
                End If
            End If

            Dim installer As String
            Try
                installer = Download(downloadUrl)
            Catch ex As Exception
                Trace.WriteLine("AutoUpdater: cannot download " & downloadUrl.ToString() & ": " & ex.Message)
                If UpdateMode = Mode.Normal Then MessageBox.Show("The update could not be downloaded: " & ex.Message, "Update Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try

            Run(installer, If(args, "").Trim())
            Application.Exit()
            Environment.Exit(0)
        End Sub

        ''' <summary>1.2 and 1.2.0.0 compare equal.</summary>
        Private Shared Function Normalize(v As Version) As Version
            Return New Version(v.Major, v.Minor, Math.Max(v.Build, 0), Math.Max(v.Revision, 0))
        End Function

        Private Shared Function ChildText(item As XElement, name As String) As String
            Dim e = item.Elements().FirstOrDefault(Function(x) x.Name.LocalName = name)
            Return If(e Is Nothing, Nothing, e.Value)
        End Function

        Private Shared Function OpenUrl(url As Uri) As Stream
            Dim request = WebRequest.Create(url)
            request.Timeout = TimeoutMilliseconds
            Dim http = TryCast(request, HttpWebRequest)
            If http IsNot Nothing Then
                http.ReadWriteTimeout = TimeoutMilliseconds
                http.CachePolicy = New Net.Cache.RequestCachePolicy(Net.Cache.RequestCacheLevel.NoCacheNoStore)
            End If
            Return request.GetResponse().GetResponseStream()
        End Function

        ''' <summary>Saves the file the update names into a new temporary folder; returns its path.</summary>
        Private Shared Function Download(url As Uri) As String
            Dim folder = Path.Combine(Path.GetTempPath(), "AutoUpdater." & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Dim name = Path.GetFileName(Uri.UnescapeDataString(url.AbsolutePath))
            If String.IsNullOrEmpty(name) Then name = "update"
            Dim target = Path.Combine(folder, name)
            Using s = OpenUrl(url), f = File.Create(target)
                s.CopyTo(f)
            End Using
            Return target
        End Function

        Private Shared ReadOnly Property OnUnix As Boolean
            Get
                Return Path.DirectorySeparatorChar = "/"c
            End Get
        End Property

        Private Shared Sub Run(installer As String, args As String)
            Dim info As ProcessStartInfo
            If OnUnix Then
                If installer.EndsWith(".sh", StringComparison.OrdinalIgnoreCase) Then
                    info = New ProcessStartInfo("/bin/sh", Quote(installer) & If(args = "", "", " " & args))
                Else
                    Using chmod = Process.Start(New ProcessStartInfo("/bin/chmod", "+x " & Quote(installer)) With {.UseShellExecute = False})
                        chmod.WaitForExit()
                    End Using
                    info = New ProcessStartInfo(installer, args)
                End If
                info.UseShellExecute = False
            Else
                info = New ProcessStartInfo(installer, args) With {.UseShellExecute = True}
                If RunUpdateAsAdmin Then info.Verb = "runas"
            End If
            info.WorkingDirectory = Path.GetDirectoryName(installer)
            Process.Start(info)
        End Sub

        Private Shared Function Quote(s As String) As String
            Return """" & s.Replace("\", "\\").Replace("""", "\""") & """"
        End Function
    End Class

End Namespace
