Imports System.IO
Imports System.Net
Imports System.Reflection

''' <summary>
''' The start: the server clock check, the update check against the update server of the
''' settings (http://127.0.0.1:8089/printingupdate/update.xml), and the countdown.
''' </summary>
Public Class StartTests
    Inherits JobTest

    Private updateServer As HttpListener

    ''' <summary>
    ''' Closes the listener after the windows, so the next test can bind the same prefix again.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        If updateServer IsNot Nothing Then updateServer.Close()
    End Sub

    ''' <summary>Serves the update XML at the settings' URL, naming a setup script beside it.</summary>
    Private Sub ServeUpdate(version As String, setupScript As String)
        updateServer = New HttpListener()
        updateServer.Prefixes.Add("http://127.0.0.1:8089/printingupdate/")
        updateServer.Start()
        Dim server As HttpListener = updateServer
        ' Declared before it is assigned, so the lambda can hand itself to BeginGetContext and
        ' serve request after request.
        Dim serve As AsyncCallback = Nothing
        serve = Sub(result)
                    Try
                        Dim context As HttpListenerContext = server.EndGetContext(result)
                        ' Accepts the next request before answering this one. The catches swallow
                        ' what EndGetContext throws once Dispose has closed the listener.
                        server.BeginGetContext(serve, Nothing)
                        ' Paths ending in .xml get the update XML, and every other path gets the
                        ' setup script that the XML names.
                        Dim body As String = If(context.Request.Url.AbsolutePath.EndsWith(".xml"),
                            $"<?xml version=""1.0""?><item><version>{version}</version><url>http://127.0.0.1:8089/printingupdate/setup.sh</url></item>",
                            setupScript)
                        Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
                        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                        context.Response.Close()
                    Catch ex As ObjectDisposedException
                    Catch ex As HttpListenerException
                    End Try
                End Sub
        server.BeginGetContext(serve, Nothing)
    End Sub

    <Fact>
    Public Sub TheMainWindowOpensWithTheConfiguredIntervalCountingDown()
        PrintingSettingsRepository.SavePrintIntervalMinutes(7, "admin")

        Dim mainWindow As Form1 = OpenMainWindow()

        Assert.Empty(Dialogs)
        Assert.Equal("7 Minutes", mainWindow.TextBox3.Text)
        Assert.Equal("Auto interval: 7 minute(s)", mainWindow.LabelPrintMode.Text)
        Assert.True(mainWindow.Timer1.Enabled)
        Assert.True(mainWindow.Timer2.Enabled)
        ' OnTick is protected, so reflection raises one tick at once; a single tick takes the
        ' countdown from 7 to 6 minutes.
        GetType(Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mainWindow.Timer1, {EventArgs.Empty})
        Assert.Equal("6 Minutes", mainWindow.TextBox3.Text)
    End Sub

    <Fact>
    Public Sub TheServerClockIsReadFromTheConfiguredServerAndAnUnreachableOneIsReported()
        ' The configured server must report a clock within 5 seconds of this machine's.
        Dim serverTime As Date = Form1.GetRemoteTime(QUAMEZO.My.MySettings.Default.TimeServer)
        Assert.InRange((serverTime - Date.Now).TotalSeconds, -5, 5)

        ' A name that is not this machine cannot be connected, so GetRemoteTime returns Nothing
        ' after one message box. Cutting at the first colon drops that box's caption.
        Assert.Equal(Nothing, Form1.GetRemoteTime("another-server"))
        Assert.Single(Dialogs)
        Assert.StartsWith(": Error: ", Dialogs(0).Substring(Dialogs(0).IndexOf(":"c)))
    End Sub

    <Fact>
    Public Sub ANewerVersionIsInstalledAndTheProgramEndsBeforeWork()
        Dim marker As String = Path.Combine(Path.GetTempPath(), "quamezo-update-" & Guid.NewGuid().ToString("N"))
        ServeUpdate("1.0.0.49", "#!/bin/sh" & vbLf & "echo installed > " & marker & vbLf)

        ' Runs as its own mono process because it is expected to exit. If it still runs after 60
        ' seconds, it is killed and the test fails.
        Dim program As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(Form1).Assembly.Location & """") With {.UseShellExecute = False})
        Dim ended As Boolean = program.WaitForExit(60000)
        If Not ended Then program.Kill()

        Assert.True(ended)
        ' The script may still be writing after the program ends, so the marker is polled for up
        ' to 50 × 100 ms = 5 seconds.
        For attempt As Integer = 1 To 50
            If File.Exists(marker) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(File.Exists(marker))
        Assert.Empty(Query("SELECT * FROM PRINT_SETTINGS_PC").Rows)
        File.Delete(marker)
    End Sub

    <Fact>
    Public Sub AtTheSameVersionTheProgramGoesOn()
        ' The script served here only exits with 1, and the window still opens as usual, waiting
        ' for extraction.
        ServeUpdate("1.0.0.48", "#!/bin/sh" & vbLf & "exit 1" & vbLf)

        Dim mainWindow As Form1 = OpenMainWindow()

        Assert.Empty(Dialogs)
        Assert.True(mainWindow.Visible)
        Assert.True(mainWindow.Timer1.Enabled)
        Assert.Equal("Waiting for extraction...", mainWindow.Label4.Text)
    End Sub

End Class
