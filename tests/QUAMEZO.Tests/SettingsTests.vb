''' <summary>
''' The Settings... button: AdminLogin against GBDATA.dbo.Users, then PrintSettingsForm, whose
''' interval and branch rules Form1 and its queue follow.
''' </summary>
Public Class SettingsTests
    Inherits JobTest

    ''' <summary>
    ''' Fills both boxes and presses Login. A refused attempt shows a message box, which the dialog
    ''' watcher records and closes.
    ''' </summary>
    Private Shared Sub SignIn(login As AdminLogin, userName As String, password As String)
        login.TextBoxUsername.Text = userName
        login.TextBoxPassword.Text = password
        login.ButtonLogin.PerformClick()
    End Sub

    ''' <summary>
    ''' Single makes the helper fail when the grid has no row for the branch, or more than one.
    ''' </summary>
    Private Shared Function BranchRow(settingsForm As PrintSettingsForm, branch As String) As DataGridViewRow
        Return settingsForm.DataGridViewBranches.Rows.Cast(Of DataGridViewRow)().Single(Function(row) CStr(row.Cells("ColumnBranch").Value) = branch)
    End Function

    <Fact>
    Public Sub OnlyAnAdministratorGetsThroughTheLogin()
        Dim login As New AdminLogin()
        login.Show()

        SignIn(login, "", "admin123")
        SignIn(login, "admin", "wrong")
        ' A wrong password and a user who is not an administrator get the same message, so the
        ' refusal does not tell which check failed.
        SignIn(login, "clerk", "clerk123")
        Assert.Equal({"Login Required: Please enter your username.",
                      "Access Denied: Invalid login or this user is not an administrator.",
                      "Access Denied: Invalid login or this user is not an administrator."}, Dialogs)

        SignIn(login, "admin", "admin123")
        Assert.Equal(DialogResult.OK, login.DialogResult)
        Assert.Equal("admin", login.AuthenticatedUserName)
    End Sub

    <Fact>
    Public Sub SavedSettingsReopenAsSavedAndTheQueueKeepsOnlyThisPcsPrintingBranches()
        Dim mainWindow As Form1 = OpenMainWindow()
        mainWindow.Button1.PerformClick()
        Assert.Equal(3, mainWindow.ListBox1.Items.Count)
        ' Every invoice goes back to Pending so that the queue rebuilt after saving could hold all
        ' three; the branch rules alone then decide which ones stay.
        Execute("UPDATE INVOICE_PRINTED_DETAILS SET PrintStatus = 'Pending'")
        ' ButtonSettings opens these forms modally, so the watcher acts in the user's place on its
        ' next tick. Each action is removed once it has run.
        WhenOpened(GetType(AdminLogin)) = Sub(login) SignIn(DirectCast(login, AdminLogin), "admin", "admin123")
        WhenOpened(GetType(PrintSettingsForm)) =
            Sub(form)
                Dim settingsForm = DirectCast(form, PrintSettingsForm)
                settingsForm.NumericInterval.Value = 3
                ' Surrounding spaces and case do not matter: the branch is stored as QC.
                settingsForm.TextBoxBranch.Text = " qc "
                settingsForm.ButtonAddBranch.PerformClick()
                BranchRow(settingsForm, "MN").Cells("ColumnPrinter").Value = "PDF"
                BranchRow(settingsForm, "MN").Cells("ColumnWarehouse").Value = False
                ' With SP inactive, 100003 drops out of the queue, while MN's changed printer and
                ' copies leave its two invoices in.
                BranchRow(settingsForm, "SP").Cells("ColumnActive").Value = False
                settingsForm.ButtonSave.PerformClick()
            End Sub

        mainWindow.ButtonSettings.PerformClick()

        Assert.Empty(Dialogs)
        Assert.Equal("3 Minutes", mainWindow.TextBox3.Text)
        Assert.Equal({"000000000100001", "000000000100002"}, mainWindow.ListBox1.Items.Cast(Of Object)().Select(Function(item) item.ToString()))

        Dim reopened As New PrintSettingsForm()
        reopened.Show()
        Assert.Equal(3D, reopened.NumericInterval.Value)
        Assert.Equal({"MN", "QC", "SP"}, reopened.DataGridViewBranches.Rows.Cast(Of DataGridViewRow)().Select(Function(row) CStr(row.Cells("ColumnBranch").Value)))
        Dim mn As DataGridViewRow = BranchRow(reopened, "MN")
        ' Only the warehouse copy was turned off, so distribution, customer and active keep True.
        Assert.Equal({"PDF", "True", "False", "True", "True"}, {"ColumnPrinter", "ColumnDistribution", "ColumnWarehouse", "ColumnCustomer", "ColumnActive"}.Select(Function(column) CStr(mn.Cells(column).Value)))
        Assert.False(CBool(BranchRow(reopened, "SP").Cells("ColumnActive").Value))
        ' The name that passed the login is recorded as UpdatedBy.
        Assert.Equal("admin", Query("SELECT UpdatedBy FROM PRINT_SETTINGS_PC").Rows(0)(0).ToString())
    End Sub

    <Fact>
    Public Sub SaveIsRefusedForAnActiveBranchWithNoCopyAndWritesNothing()
        ' Built with a user name, the form opens without going through AdminLogin.
        Dim settingsForm As New PrintSettingsForm("admin")
        settingsForm.Show()
        settingsForm.NumericInterval.Value = 9
        settingsForm.TextBoxBranch.Text = "MN"
        settingsForm.ButtonAddBranch.PerformClick()
        For Each column As String In {"ColumnDistribution", "ColumnWarehouse", "ColumnCustomer"}
            BranchRow(settingsForm, "MN").Cells(column).Value = False
        Next

        settingsForm.ButtonSave.PerformClick()

        Assert.Equal({"Unable to Save Settings: Select at least one copy for branch MN, or disable printing for that branch."}, Dialogs)
        ' Zero rows in both tables, and the default interval of 5 instead of 9, show that the
        ' refused save wrote nothing.
        Assert.Equal(0, Query("SELECT * FROM PRINT_SETTINGS_PC").Rows.Count + Query("SELECT * FROM PRINT_SETTINGS_BRANCH").Rows.Count)
        Assert.Equal(5, PrintingSettingsRepository.GetPrintIntervalMinutes())
    End Sub

End Class
