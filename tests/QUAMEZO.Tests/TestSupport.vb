Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection

''' <summary>
''' What the job tests share: GBDATA through the SQL Server stand-in that run.sh starts, the main
''' window as the program makes it (My.Forms.Form1), the message boxes that a test answers in a
''' user's place, and the PDFs that cups-pdf writes for each print.
''' </summary>
Public Module TestSupport

    Public ReadOnly PdfFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")

    ''' <summary>Each message box shown since the last ResetDialogs: its caption and its text.</summary>
    Public ReadOnly Dialogs As New List(Of String)

    ''' <summary>The button a test presses on the next message boxes.</summary>
    Public DialogAnswer As DialogResult = DialogResult.OK

    ''' <summary>What a test does in a user's place when a form of that type opens (AdminLogin, say).</summary>
    Public ReadOnly WhenOpened As New Dictionary(Of Type, Action(Of Form))

    Private dialogWatcher As Timer

    Public Function Query(sql As String, ParamArray values() As Object) As DataTable
        Using connection As New SqlConnection(QUAMEZO.My.MySettings.Default.SSLDOT7)
            Using adapter As New SqlDataAdapter(sql, connection)
                For index As Integer = 0 To values.Length - 1
                    adapter.SelectCommand.Parameters.AddWithValue("@p" & index, values(index))
                Next
                Dim table As New DataTable()
                adapter.Fill(table)
                Return table
            End Using
        End Using
    End Function

    Public Sub Execute(sql As String, ParamArray values() As Object)
        Using connection As New SqlConnection(QUAMEZO.My.MySettings.Default.SSLDOT7)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                For index As Integer = 0 To values.Length - 1
                    command.Parameters.AddWithValue("@p" & index, values(index))
                Next
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function CurrentBatch() As Integer
        Return CInt(Query("SELECT BatchNumber FROM INVOICE_PRINTED_CTRL WHERE Area = 'MUNTINLUPA'").Rows(0)(0))
    End Function

    ''' <summary>The statuses of the invoices that GBDATA holds, by invoice number.</summary>
    Public Function PrintStatuses() As Dictionary(Of String, String)
        Return Query("SELECT DISTINCT Invoice, PrintStatus FROM INVOICE_PRINTED_DETAILS").Rows.Cast(Of DataRow)().
            ToDictionary(Function(row) row("Invoice").ToString(), Function(row) row("PrintStatus").ToString())
    End Function

    ''' <summary>Empties what the program wrote to GBDATA, so the sample SYSPRO invoices are new again.</summary>
    Public Sub ResetData()
        Execute("DELETE FROM INVOICE_PRINTED_DETAILS; DELETE FROM INVOICE_INVALID_DETAILS; DELETE FROM INVOICE_PRINTED_DETAILS_HISTORY; " &
                "DELETE FROM PRINT_SETTINGS_BRANCH; DELETE FROM PRINT_SETTINGS_PC; UPDATE INVOICE_PRINTED_CTRL SET BatchNumber = 0")
        ClearPdfs()
        ResetDialogs()
    End Sub

    Public Sub ClearPdfs()
        WaitForPrintQueue()
        Directory.CreateDirectory(PdfFolder)
        For Each pdf As String In Directory.GetFiles(PdfFolder)
            File.Delete(pdf)
        Next
    End Sub

    Public Sub ResetDialogs()
        Dialogs.Clear()
        WhenOpened.Clear()
        DialogAnswer = DialogResult.OK
        If dialogWatcher Is Nothing Then
            dialogWatcher = New Timer With {.Interval = 100}
            AddHandler dialogWatcher.Tick, AddressOf AnswerDialogs
            dialogWatcher.Start()
        End If
    End Sub

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each openForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Dim userAction As Action(Of Form) = Nothing
            If WhenOpened.TryGetValue(openForm.GetType(), userAction) Then
                WhenOpened.Remove(openForm.GetType())
                userAction(openForm)
            End If
            If openForm.GetType().Name <> "MessageBoxForm" Then Continue For
            Dim text As Object = openForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(openForm)
            Dialogs.Add(openForm.Text & ": " & CStr(text))
            openForm.DialogResult = DialogAnswer
        Next
    End Sub

    ''' <summary>Opens the main window as the program does: My.Forms.Form1, shown and loaded.</summary>
    Public Function OpenMainWindow() As Form1
        Dim mainWindow As Form1 = QUAMEZO.My.MyProject.Forms.Form1
        mainWindow.Show()
        Application.DoEvents()
        Return mainWindow
    End Function

    Public Sub CloseWindows()
        For Each openForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            openForm.Close()
            openForm.Dispose()
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>Waits until CUPS has handed every print to cups-pdf.</summary>
    Private Sub WaitForPrintQueue()
        For attempt As Integer = 1 To 150
            Using lpstat As Process = Process.Start(New ProcessStartInfo("lpstat", "-o") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Dim jobs As String = lpstat.StandardOutput.ReadToEnd()
                lpstat.WaitForExit()
                If jobs.Trim() = "" Then Exit For
            End Using
            Threading.Thread.Sleep(200)
        Next
        Threading.Thread.Sleep(300)
    End Sub

    ''' <summary>The names of the PDFs that cups-pdf wrote for the prints of the test.</summary>
    Public Function PrintedPdfs() As List(Of String)
        WaitForPrintQueue()
        Return Directory.GetFiles(PdfFolder, "*.pdf").Select(Function(pdf) Path.GetFileName(pdf)).ToList()
    End Function

End Module

''' <summary>A job test: it starts from the sample data alone and closes the windows it opened.</summary>
Public MustInherit Class JobTest
    Implements IDisposable

    Protected Sub New()
        ResetData()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        CloseWindows()
    End Sub

End Class
