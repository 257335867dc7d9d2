''' <summary>
''' Lets a user edit the print settings for this computer: a print interval, and for each branch
''' whether printing is on, which printer to use and which of three copies to print. On load it
''' fills the printer column with a default placeholder plus the installed printers, then adds one
''' grid row per known branch from the repository's resolved settings. Add, delete and bulk check or
''' uncheck change only the grid and a set of deleted branch codes, and nothing is written until
''' Save. Save first turns the grid into a validated settings list, then writes the interval, the
''' deletions, the rows and the branch-filter flag under the user name, and closes with OK only if
''' every call succeeds.
''' </summary>
Public Class PrintSettingsForm

    ''' <summary>
    ''' User name passed with every save; it starts as the Windows account name and is replaced by a
    ''' non-blank name given to the second constructor.
    ''' </summary>
    Private authenticatedUserName As String
    ''' <summary>
    ''' Branch codes removed from the grid since the form opened, compared case-insensitively; Save
    ''' passes them to the repository for deletion.
    ''' </summary>
    Private ReadOnly deletedBranches As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        authenticatedUserName = Environment.UserName
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor so the designer controls exist and the Windows name
    ''' is the fallback; a null or whitespace-only name keeps that fallback.
    ''' </summary>
    Public Sub New(ByVal userName As String)
        Me.New()
        If Not String.IsNullOrWhiteSpace(userName) Then
            authenticatedUserName = userName
        End If
    End Sub

    Private Sub PrintSettingsForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        LabelSubtitle.Text = "Settings for this PC: " & PrintingSettingsRepository.CurrentComputerName()
        ' Gives the bulk-column combo a starting selection, so Select All and Unselect All have a
        ' column to act on.
        If ComboBoxBulkColumn.SelectedIndex < 0 Then ComboBoxBulkColumn.SelectedIndex = 0
        ' Printers must be loaded before settings, because AddBranchRow checks this item list and
        ' appends any saved printer that is missing from it.
        LoadInstalledPrinters()
        LoadSettings()
    End Sub

    Private Sub LoadInstalledPrinters()
        ColumnPrinter.Items.Clear()
        ColumnPrinter.Items.Add("(Windows Default)")

        For Each printerName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            ColumnPrinter.Items.Add(printerName)
        Next
    End Sub

    Private Sub LoadSettings()
        Try
            ' If any repository call here throws, the message is shown and the grid keeps whatever
            ' rows were added before the failure.
            NumericInterval.Value = PrintingSettingsRepository.GetPrintIntervalMinutes()

            Dim savedSettings As Dictionary(Of String, BranchPrintSettings) = PrintingSettingsRepository.GetBranchSettings()
            Dim branches As List(Of String) = PrintingSettingsRepository.GetKnownBranches()
            DataGridViewBranches.Rows.Clear()

            For Each branchCode As String In branches
                Dim setting As BranchPrintSettings = PrintingSettingsRepository.ResolveBranchSettings(branchCode, savedSettings)
                AddBranchRow(setting)
            Next

            LabelStatus.Text = DataGridViewBranches.Rows.Count & " branch setting(s)"
        Catch ex As Exception
            MessageBox.Show("Unable to load settings: " & ex.Message, "Settings Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub AddBranchRow(ByVal setting As BranchPrintSettings)
        ' A blank printer name means the Windows default and is shown as the placeholder item;
        ' BuildSettingsFromGrid turns the placeholder back into blank.
        Dim printerName As String = If(String.IsNullOrWhiteSpace(setting.PrinterName), "(Windows Default)", setting.PrinterName)

        ' A combo box cell only accepts values in its column's item list, so a saved printer that
        ' is not installed on this PC is added to keep the row valid.
        If Not ColumnPrinter.Items.Contains(printerName) Then
            ColumnPrinter.Items.Add(printerName)
        End If

        Dim rowIndex As Integer = DataGridViewBranches.Rows.Add()
        Dim row As DataGridViewRow = DataGridViewBranches.Rows(rowIndex)
        row.Cells("ColumnActive").Value = setting.IsActive
        row.Cells("ColumnBranch").Value = setting.BranchCode
        row.Cells("ColumnPrinter").Value = printerName
        row.Cells("ColumnDistribution").Value = setting.PrintDistribution
        row.Cells("ColumnWarehouse").Value = setting.PrintWarehouse
        row.Cells("ColumnCustomer").Value = setting.PrintCustomer
    End Sub

    Private Sub ButtonAddBranch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAddBranch.Click
        ' Codes are trimmed and uppercased, so " ab1 " becomes "AB1" before the duplicate check.
        Dim branchCode As String = TextBoxBranch.Text.Trim().ToUpperInvariant()
        If branchCode = "" Then
            MessageBox.Show("Please enter a branch code.", "Branch Required", MessageBoxButtons.OK, MessageBoxIcon.Information)
            TextBoxBranch.Focus()
            Return
        End If

        For Each row As DataGridViewRow In DataGridViewBranches.Rows
            ' An existing row with the same code, in any case, is selected and focused instead of
            ' a second row being added.
            If String.Equals(Convert.ToString(row.Cells("ColumnBranch").Value), branchCode, StringComparison.OrdinalIgnoreCase) Then
                row.Selected = True
                DataGridViewBranches.CurrentCell = row.Cells("ColumnBranch")
                MessageBox.Show("This branch is already in the list.", "Duplicate Branch", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
        Next

        AddBranchRow(BranchPrintSettings.CreateDefault(branchCode))
        ' A branch deleted and then re-added in the same session is taken out of the deletion set,
        ' so Save won't send a delete for a branch that is back in the grid.
        deletedBranches.Remove(branchCode)
        TextBoxBranch.Clear()
        TextBoxBranch.Focus()
        UpdateStatus()
    End Sub

    Private Sub ButtonSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSelectAll.Click
        SetSelectedCheckboxColumn(True)
    End Sub

    Private Sub ButtonUnselectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonUnselectAll.Click
        SetSelectedCheckboxColumn(False)
    End Sub

    Private Sub SetSelectedCheckboxColumn(ByVal isChecked As Boolean)
        ' Commits any checkbox edit in progress first, so finishing that edit later can't
        ' overwrite the bulk value.
        DataGridViewBranches.EndEdit()
        Dim columnName As String = GetSelectedCheckboxColumnName()
        If columnName = "" Then
            MessageBox.Show("Please select a checkbox column first.", "Column Required", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        For Each row As DataGridViewRow In DataGridViewBranches.Rows
            ' Skips the blank new-row placeholder the grid shows for user entry.
            If row.IsNewRow Then Continue For
            row.Cells(columnName).Value = isChecked
        Next

        UpdateStatus()
    End Sub

    Private Function GetSelectedCheckboxColumnName() As String
        ' Maps the combo's display text to a grid column name; a missing or unknown selection
        ' returns "", which the caller treats as no column chosen.
        Select Case Convert.ToString(ComboBoxBulkColumn.SelectedItem)
            Case "Print" : Return "ColumnActive"
            Case "Distribution Copy" : Return "ColumnDistribution"
            Case "Warehouse Copy" : Return "ColumnWarehouse"
            Case "Customer Copy" : Return "ColumnCustomer"
            Case Else : Return ""
        End Select
    End Function

    Private Sub ButtonDeleteBranch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDeleteBranch.Click
        DataGridViewBranches.EndEdit()

        If DataGridViewBranches.SelectedRows.Count = 0 Then
            MessageBox.Show("Please select a branch to delete.", "Branch Required", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim result As DialogResult = MessageBox.Show("Delete selected branch setting(s)?", "Confirm Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If result <> DialogResult.Yes Then Return

        ' Rows are collected first because removing rows while enumerating SelectedRows would
        ' change that collection during the loop.
        Dim rowsToRemove As New List(Of DataGridViewRow)()
        For Each selectedRow As DataGridViewRow In DataGridViewBranches.SelectedRows
            If selectedRow.IsNewRow Then Continue For
            rowsToRemove.Add(selectedRow)
        Next

        For Each rowToRemove As DataGridViewRow In rowsToRemove
            Dim branchCode As String = Convert.ToString(rowToRemove.Cells("ColumnBranch").Value).Trim()
            ' A row with a blank code is still removed, but nothing is recorded for deletion.
            If branchCode <> "" Then
                deletedBranches.Add(branchCode)
            End If
            DataGridViewBranches.Rows.Remove(rowToRemove)
        Next

        UpdateStatus()
    End Sub

    Private Sub ButtonSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSave.Click
        Try
            ' Commits the cell being edited so its value is included in the settings read below.
            DataGridViewBranches.EndEdit()
            ' Validation runs before any write, so a blank code, a duplicate or an active row with
            ' no copy throws here, nothing is saved and the form stays open showing the message.
            Dim settings As List(Of BranchPrintSettings) = BuildSettingsFromGrid()

            ' The writes are separate calls made in order; if one throws, the later ones are not
            ' made and the form does not close.
            PrintingSettingsRepository.SavePrintIntervalMinutes(CInt(NumericInterval.Value), authenticatedUserName)
            PrintingSettingsRepository.DeleteBranchSettings(deletedBranches.ToList())
            PrintingSettingsRepository.SaveBranchSettings(settings, authenticatedUserName)
            ' The branch filter is always switched on when saving, whatever the grid contains.
            PrintingSettingsRepository.SaveBranchFilterEnabled(True, authenticatedUserName)

            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Unable to Save Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Function BuildSettingsFromGrid() As List(Of BranchPrintSettings)
        Dim settings As New List(Of BranchPrintSettings)()
        ' Case-insensitive, so rows "ab1" and "AB1" count as a duplicate.
        Dim seenBranches As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each row As DataGridViewRow In DataGridViewBranches.Rows
            If row.IsNewRow Then Continue For

            Dim branchCode As String = Convert.ToString(row.Cells("ColumnBranch").Value).Trim()
            If branchCode = "" Then Throw New InvalidOperationException("Branch code cannot be blank.")
            If seenBranches.Contains(branchCode) Then Throw New InvalidOperationException("Duplicate branch found: " & branchCode)
            seenBranches.Add(branchCode)

            Dim isActive As Boolean = CellChecked(row, "ColumnActive")
            Dim printDistribution As Boolean = CellChecked(row, "ColumnDistribution")
            Dim printWarehouse As Boolean = CellChecked(row, "ColumnWarehouse")
            Dim printCustomer As Boolean = CellChecked(row, "ColumnCustomer")

            ' An active branch must print at least one copy; an inactive branch may have none
            ' ticked.
            If isActive AndAlso Not printDistribution AndAlso Not printWarehouse AndAlso Not printCustomer Then
                Throw New InvalidOperationException("Select at least one copy for branch " & branchCode & ", or disable printing for that branch.")
            End If

            Dim printerName As String = Convert.ToString(row.Cells("ColumnPrinter").Value).Trim()
            ' The placeholder is stored as a blank printer name, matching how AddBranchRow reads
            ' it.
            If printerName = "(Windows Default)" Then printerName = ""

            ' Every saved row is marked IsDefault = False, whatever setting it was loaded from.
            settings.Add(New BranchPrintSettings() With {
                .BranchCode = branchCode,
                .PrinterName = printerName,
                .PrintDistribution = printDistribution,
                .PrintWarehouse = printWarehouse,
                .PrintCustomer = printCustomer,
                .IsActive = isActive,
                .IsDefault = False
            })
        Next

        Return settings
    End Function

    ''' <summary>
    ''' Unset cells, Nothing or DBNull, count as unchecked; any other value goes through
    ''' Convert.ToBoolean.
    ''' </summary>
    Private Function CellChecked(ByVal row As DataGridViewRow, ByVal columnName As String) As Boolean
        Dim value As Object = row.Cells(columnName).Value
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        Return Convert.ToBoolean(value)
    End Function

    Private Sub UpdateStatus()
        ' Uses the same status text as LoadSettings and is called after each add, delete or bulk
        ' change.
        LabelStatus.Text = DataGridViewBranches.Rows.Count & " branch setting(s)"
    End Sub

End Class
