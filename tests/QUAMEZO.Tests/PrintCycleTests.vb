''' <summary>
''' The automatic cycle as "Print Current Batch" starts it: extraction from SYSPRO into a new
''' batch, invalid invoices set aside, resume of an unfinished batch, batch printing on each
''' branch's printer and the preview. The sample SYSPRO data holds invoices 100001 and 100002 of
''' branch MN, 100003 of SP, and 100004 of SP with a line that has no serial.
''' </summary>
Public Class PrintCycleTests
    Inherits JobTest

    ''' <summary>
    ''' Invoice numbers as GBDATA holds them: the sample numbers left-padded with zeros to fifteen
    ''' characters, so 100001 is 000000000100001.
    ''' </summary>
    Private Const MN1 As String = "000000000100001", MN2 As String = "000000000100002"
    Private Const SP3 As String = "000000000100003", SP4 As String = "000000000100004"

    ''' <summary>
    ''' Builds an active branch rule. A test saves it through PrintingSettingsRepository before
    ''' OpenMainWindow, so the rule already applies to the first cycle.
    ''' </summary>
    Private Shared Function Copies(branch As String, printerName As String, distribution As Boolean, warehouse As Boolean, customer As Boolean) As BranchPrintSettings
        Return New BranchPrintSettings With {.BranchCode = branch, .PrinterName = printerName, .PrintDistribution = distribution,
                                             .PrintWarehouse = warehouse, .PrintCustomer = customer, .IsActive = True}
    End Function

    <Fact>
    Public Sub PrintCurrentBatchMovesNewInvoicesIntoTheNextBatchAndSetsAsideIncompleteOnes()
        Dim mainWindow As Form1 = OpenMainWindow()

        mainWindow.Button1.PerformClick()

        ' DISTINCT folds each invoice's detail lines into one row. Exactly three rows here mean
        ' 100004 was kept out of INVOICE_PRINTED_DETAILS entirely, not just its line without a
        ' serial.
        Dim printed As DataTable = Query("SELECT DISTINCT Invoice, BatchNumber, Branch FROM INVOICE_PRINTED_DETAILS ORDER BY Invoice")
        Assert.Equal({MN1, MN2, SP3}, printed.Rows.Cast(Of DataRow)().Select(Function(row) row("Invoice").ToString()))
        Assert.All(printed.Rows.Cast(Of DataRow)(), Sub(row) Assert.Equal(1, CInt(row("BatchNumber"))))
        Assert.Equal({SP4}, Query("SELECT DISTINCT Invoice FROM INVOICE_INVALID_DETAILS").Rows.Cast(Of DataRow)().Select(Function(row) row(0).ToString()))
        ' ResetData set the counter to 0, so one cycle with new invoices leaves it at 1.
        Assert.Equal(1, CurrentBatch())
        Assert.Equal({MN1, MN2, SP3}, mainWindow.ListBox1.Items.Cast(Of Object)().Select(Function(item) item.ToString()))
        ' The expected 1 is the batch number, and the 3 matches the three listed invoices.
        Assert.Equal("1", mainWindow.TextBox1.Text)
        Assert.Equal("3", mainWindow.TextBox2.Text)
        ' The comment line of invoice 100001 comes along with its stock lines.
        Assert.Equal(1, Query("SELECT * FROM INVOICE_PRINTED_DETAILS WHERE Invoice = @p0 AND StockCode = 'COMMENT'", MN1).Rows.Count)
        Assert.Empty(Dialogs)
    End Sub

    <Fact>
    Public Sub ACycleWithNothingNewAddsNoBatchAndClearsTheQueue()
        Dim mainWindow As Form1 = OpenMainWindow()
        mainWindow.Button1.PerformClick()

        ' The second cycle finds nothing new: the batch stays 1, no invoice is extracted twice,
        ' and the countdown restarts at 5 minutes, the interval used when no PC settings are
        ' saved.
        mainWindow.Button1.PerformClick()

        Assert.Equal(1, CurrentBatch())
        Assert.Empty(mainWindow.ListBox1.Items)
        Assert.Equal(3, Query("SELECT DISTINCT Invoice FROM INVOICE_PRINTED_DETAILS").Rows.Count)
        Assert.Equal("5 Minutes", mainWindow.TextBox3.Text)
    End Sub

    <Fact>
    Public Sub AFailedInvoiceOfTheCurrentBatchIsPrintedAgainBeforeAnyNewBatch()
        Dim mainWindow As Form1 = OpenMainWindow()
        mainWindow.Button1.PerformClick()
        ' A Failed invoice leaves batch 1 unfinished. ClearPdfs then waits for the first cycle's
        ' prints and deletes their PDFs, so only the reprint is counted.
        Execute("UPDATE INVOICE_PRINTED_DETAILS SET PrintStatus = 'Failed' WHERE Invoice = @p0", SP3)
        ClearPdfs()

        mainWindow.Button1.PerformClick()

        ' Resuming the unfinished batch keeps its number and queues only the failed invoice, which
        ' is printed again.
        Assert.Equal(1, CurrentBatch())
        Assert.Equal({SP3}, mainWindow.ListBox1.Items.Cast(Of Object)().Select(Function(item) item.ToString()))
        Assert.Equal("Printed", PrintStatuses()(SP3))
        ' With no branch rule saved, one invoice gives three PDFs, the same three per invoice that
        ' the MN invoices give in the missing-printer test.
        Assert.Equal(3, PrintedPdfs().Count)
    End Sub

    <Fact>
    Public Sub EachInvoiceIsPrintedOnItsBranchPrinterOncePerCopyType()
        PrintingSettingsRepository.SaveBranchSettings(New List(Of BranchPrintSettings) From {
            Copies("MN", "PDF", True, False, True), Copies("SP", "PDF", False, True, False)}, "admin")
        Dim mainWindow As Form1 = OpenMainWindow()

        mainWindow.Button1.PerformClick()

        Assert.All(PrintStatuses().Values, Sub(status) Assert.Equal("Printed", status))
        ' Two copies for each of MN's two invoices, one for SP's.
        Assert.Equal(5, PrintedPdfs().Count)
    End Sub

    <Fact>
    Public Sub AnInvoiceWhoseBranchPrinterIsGoneFailsAndTheOthersPrint()
        ' Only SP has a rule, and it names a printer that does not exist. MN has no rule, so it
        ' gives 2 invoices × 3 PDFs = 6, while 100003 is marked Failed and adds none.
        PrintingSettingsRepository.SaveBranchSettings(New List(Of BranchPrintSettings) From {
            Copies("SP", "NO_SUCH_PRINTER", True, True, True)}, "admin")
        Dim mainWindow As Form1 = OpenMainWindow()

        mainWindow.Button1.PerformClick()

        Dim statuses As Dictionary(Of String, String) = PrintStatuses()
        Assert.Equal("Printed", statuses(MN1))
        Assert.Equal("Printed", statuses(MN2))
        Assert.Equal("Failed", statuses(SP3))
        Assert.Equal(6, PrintedPdfs().Count)
    End Sub

    <Fact>
    Public Sub SelectingAnInvoiceShowsItsLinesAsPreviewCopy()
        Dim mainWindow As Form1 = OpenMainWindow()
        mainWindow.Button1.PerformClick()
        ' Each line's discount total sums only the lines of its own invoice date.
        Execute("UPDATE INVOICE_PRINTED_DETAILS SET TOTAL_DISC1 = 1.5 WHERE Invoice = @p0", MN2)
        ' If both lines shared one date, each would show 1.5 + 1.5 = 3. Moving SVC-DELIV to
        ' another date leaves one line per date, so both show 1.5.
        Execute("UPDATE INVOICE_PRINTED_DETAILS SET InvoiceDate = @p1 WHERE Invoice = @p0 AND StockCode = 'SVC-DELIV'", MN2, New Date(2020, 1, 2))

        ' Selecting the invoice fills InvPrintData with only its lines, in the order asserted, and
        ' renders them in ReportViewer1 with the Copy parameter set to Preview Copy.
        mainWindow.ListBox1.SelectedItem = MN2

        Dim lines As DataTable = mainWindow.InvPrintData.INVOICE_PRINTED_DETAILS
        Assert.Equal({"CETI10", "SVC-DELIV"}, lines.Rows.Cast(Of DataRow)().Select(Function(row) row("StockCode").ToString()))
        Assert.All(lines.Rows.Cast(Of DataRow)(), Sub(row) Assert.Equal(MN2, row("Invoice").ToString()))
        Assert.All(lines.Rows.Cast(Of DataRow)(), Sub(row) Assert.Equal(1.5D, CDec(row("TOTAL_DISC1"))))
        Assert.Equal("Preview Copy", mainWindow.ReportViewer1.LocalReport.GetParameters()("Copy").Values(0))
    End Sub

End Class
