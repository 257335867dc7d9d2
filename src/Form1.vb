Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Management
Imports AutoUpdaterDotNET
Public Class Form1
    ''' <summary>
    ''' Shared ADO.NET connection used by every SqlCommand in this form. Each method opens it only
    ''' when it is Closed and closes it again when done, so the methods must run one after another
    ''' on the UI thread and never hold it open across each other's calls.
    ''' </summary>
    Public objcon As New SqlClient.SqlConnection(My.Settings.SysproConnection)
    ''' <summary>
    ''' Last reader and command created by whichever method ran most recently; each method
    ''' overwrites them, so they carry no meaning between calls.
    ''' </summary>
    Public dr As SqlDataReader
    Public com As SqlCommand

    ''' <summary>
    ''' Holds the invoices of the current batch for the queue list; lastRun opens it through
    ''' invoicelistdata, which LogCon reconnects on each call.
    ''' </summary>
    Public invoicelistrecord As New ADODB.Recordset
    Public invoicelistdata As New ADODB.Connection
    ''' <summary>
    ''' Candidate invoice lists for the invalid-detail and print extractions, both read through
    ''' invoiceSysA after logSysA has reopened it.
    ''' </summary>
    Public invalidinvoicelist As New ADODB.Recordset
    Public detailedinvoicelist As New ADODB.Recordset
    Public invoiceSysA As New ADODB.Connection
    ''' <summary>
    ''' Set only by TryResumePendingBatch; executeDetailInvoice reads it to decide whether the batch
    ''' counter is advanced.
    ''' </summary>
    Private isPrintingResume As Boolean = False
    ''' <summary>
    ''' Minutes between automatic print cycles; a zero or negative value is replaced with the
    ''' repository default whenever GetConfiguredIntervalMinutes is called.
    ''' </summary>
    Private printIntervalMinutes As Integer = PrintingSettingsRepository.DefaultPrintIntervalMinutes
    ''' <summary>
    ''' True while the admin login or settings dialogs are open; the timer, countdown and button
    ''' handlers return early while it is set.
    ''' </summary>
    Private isConfigurationOpen As Boolean = False
    ''' <summary>
    ''' Re-entry guard for the print cycle; change it only through SetPrintCycleBusy so the controls
    ''' and status indicator stay in step with it.
    ''' </summary>
    Private printCycleBusy As Boolean = False
    ''' <summary>
    ''' Maps each queued invoice number to the date and branch read with it in lastRun;
    ''' GetQueuedPrintJobs needs these because ListBox1 holds only plain invoice numbers.
    ''' </summary>
    Public invoiceInfoDict As New Dictionary(Of String, (InvoiceDate As DateTime, Branch As String))

    ''' <summary>
    ''' Lets other forms check whether a cycle is running before they start their own printing work.
    ''' </summary>
    Public ReadOnly Property IsPrintCycleBusy As Boolean
        Get
            Return printCycleBusy
        End Get
    End Property

    ''' <summary>
    ''' Busy mode stops Timer1 and disables every input, so neither a tick nor a click can start a
    ''' second cycle. Leaving busy mode re-enables the controls but does not restart Timer1; the
    ''' caller must do that, as the Finally block in TextBox3_TextChanged does.
    ''' </summary>
    Public Sub SetPrintCycleBusy(isBusy As Boolean, Optional statusText As String = "")
        printCycleBusy = isBusy

        If isBusy Then
            Timer1.Stop()
            Timer1.Enabled = False
            Button1.Enabled = False
            ButtonSettings.Enabled = False
            ButtonManualReprint.Enabled = False
            ListBox1.Enabled = False
            TextBox3.Enabled = False
            ReportViewer1.Enabled = False
            UseWaitCursor = True
            Cursor = Cursors.WaitCursor
            LabelAutoStatusIndicator.Text = "BUSY"
            LabelAutoStatusIndicator.BackColor = Color.FromArgb(220, 38, 38)

            ' An empty statusText leaves Label4 showing whatever it showed before.
            If statusText <> "" Then
                Label4.Text = statusText
            End If

            ' Return here so the busy path does not fall through into the re-enable code below.
            Return
        End If

        ' Timer1 is deliberately left stopped here; restarting it is the caller's job.
        UseWaitCursor = False
        Cursor = Cursors.Default
        Button1.Enabled = True
        ButtonSettings.Enabled = True
        ButtonManualReprint.Enabled = True
        ListBox1.Enabled = True
        TextBox3.Enabled = True
        ReportViewer1.Enabled = True
        LabelAutoStatusIndicator.Text = "ACTIVE"
        LabelAutoStatusIndicator.BackColor = Color.FromArgb(46, 204, 113)
    End Sub

    ''' <summary>
    ''' Repairs an invalid stored interval as it reads it. For example, a stored 0 becomes the
    ''' repository default, and that value is written back so later reads agree.
    ''' </summary>
    Public Function GetConfiguredIntervalMinutes() As Integer
        If printIntervalMinutes <= 0 Then
            printIntervalMinutes = PrintingSettingsRepository.DefaultPrintIntervalMinutes
        End If

        Return printIntervalMinutes
    End Function

    ''' <summary>
    ''' For an interval of 15 this yields "15 Minutes". Timer1_Tick parses this exact " Minutes"
    ''' suffix, and TextBox3_TextChanged compares against "0 Minutes", so the format must stay in
    ''' step with both.
    ''' </summary>
    Public Function GetConfiguredIntervalText() As String
        Return GetConfiguredIntervalMinutes() & " Minutes"
    End Function

    Public Sub ApplyPrintSettings()
        printIntervalMinutes = PrintingSettingsRepository.GetPrintIntervalMinutes()
        TextBox3.Text = GetConfiguredIntervalText()
        LabelPrintMode.Text = "Auto interval: " & printIntervalMinutes & " minute(s)"
    End Sub

    ''' <summary>
    ''' Restarts the countdown at the full interval. Writing TextBox3 raises TextChanged, but the
    ''' new value is never "0 Minutes" for a positive interval, so no cycle starts from it.
    ''' </summary>
    Public Sub ResetPrintCountdown()
        TextBox3.Text = GetConfiguredIntervalText()
    End Sub

    ''' <summary>
    ''' Converts the queue into print jobs. Items that are already InvoicePrintJob objects are taken
    ''' as they are, and plain invoice numbers are completed from invoiceInfoDict. An item found in
    ''' neither form is silently left out, so the result can be shorter than ListBox1.
    ''' </summary>
    Public Function GetQueuedPrintJobs() As List(Of InvoicePrintJob)
        Dim printJobs As New List(Of InvoicePrintJob)()

        For Each rawItem As Object In ListBox1.Items
            ' Taken before the type test because, for plain string items, this text is the
            ' dictionary key.
            Dim invoiceNumber As String = rawItem.ToString()
            If TypeOf rawItem Is InvoicePrintJob Then
                printJobs.Add(DirectCast(rawItem, InvoicePrintJob))
            ElseIf invoiceInfoDict.ContainsKey(invoiceNumber) Then
                Dim info = invoiceInfoDict(invoiceNumber)
                printJobs.Add(New InvoicePrintJob(invoiceNumber, info.InvoiceDate, info.Branch))
            End If
        Next

        Return printJobs
    End Function

    ''' <summary>
    ''' Reads the named machine's clock over WMI from Win32_OperatingSystem.LocalDateTime and
    ''' returns the first row. On any failure it shows the error and returns Nothing, which for a
    ''' DateTime is DateTime.MinValue. Nothing is also returned when the query yields no rows.
    ''' </summary>
    Public Shared Function GetRemoteTime(computerName As String) As DateTime
        Try
            Dim connectionOptions As New ConnectionOptions()
            connectionOptions.Username = "SERVERHOST\Administrator"
            connectionOptions.Password = "<password>"

            ' WMI path format is \\machine\root\cimv2; the connection is made eagerly so failures
            ' surface inside the Try block.
            Dim managementScope As New ManagementScope("\\" & computerName & "\root\cimv2", connectionOptions)
            managementScope.Connect()

            Dim selectQuery As New ObjectQuery("SELECT LocalDateTime FROM Win32_OperatingSystem")
            Using searcher As New ManagementObjectSearcher(managementScope, selectQuery)
                For Each queryObj As ManagementObject In searcher.Get()
                    Dim localTime As String = queryObj("LocalDateTime").ToString()
                    ' LocalDateTime arrives as a DMTF string such as yyyymmddHHMMSS.mmmmmm+UUU;
                    ' ManagementDateTimeConverter turns it into a local DateTime.
                    Return ManagementDateTimeConverter.ToDateTime(localTime)
                Next
            End Using
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try

        Return Nothing ' Return default if there's an error
    End Function
    ''' <summary>
    ''' Reconnects invoiceSysA from settings. It closes first because ADODB raises an error when
    ''' Open is called on an already open connection.
    ''' </summary>
    Sub logSysA()
        If invoiceSysA.State = ADODB.ObjectStateEnum.adStateOpen Then
            invoiceSysA.Close()
        End If
        invoiceSysA.Open(My.Settings.SysproOleDbConnection)
    End Sub
    ''' <summary>
    ''' Flags invoices that cannot be printed. It lists invoices from the fixed start date onward
    ''' with no line yet recorded as printed or invalid, where a line lacks serial data (no ship
    ''' quantity row or no serial head) and the stock code is not flagged UserField5 = '1'. It must
    ''' run before invoiceDetailCheck, whose candidate query skips any invoice with a row in the
    ''' invalid table.
    ''' </summary>
    Sub invalidDetailCheck()
        logSysA()

        If invalidinvoicelist.State = ADODB.ObjectStateEnum.adStateOpen Then
            invalidinvoicelist.Close()
        End If

        ' A client-side cursor makes RecordCount return the real row count, which
        ' executeInvalidInvoice tests before looping.
        invalidinvoicelist.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        invalidinvoicelist.Open("Declare @datetosearch date
Select @datetosearch = '01/01/2025';

Select
    distinct ATD.Invoice
From dbo.ArTrnDetail AS ATD WITH (NOLOCK)
Left OUTER JOIN dbo.ArTrnSummary AS ATS ON ATS.Invoice = ATD.Invoice And ATS.InvoiceDate = ATD.InvoiceDate 
Left OUTER JOIN dbo.SorDetailRep AS SDR ON ATD.SalesOrder = SDR.SalesOrder And ATD.SalesOrderLine = SDR.SalesOrderLine AND SDR.Invoice = ATD.Invoice
Left OUTER JOIN dbo.SorMasterRep AS SMR ON ATD.Invoice = SMR.InvoiceNumber And ATD.SalesOrder = SMR.SalesOrder 
Left OUTER JOIN dbo.ArCustomer AS AC ON ATD.Customer = AC.Customer 
Left OUTER JOIN dbo.SalSalesperson AS SSP ON SMR.Salesperson = SSP.Salesperson And ATS.Branch = SSP.Branch 
Left OUTER JOIN dbo.TblArTerms AS TAT ON TAT.TermsCode = ATS.TermsCode 
Left OUTER JOIN dbo.SorDetailSerRep AS SDSR ON SDR.Invoice = SDSR.Invoice And SDR.SalesOrder = SDSR.SalesOrder And SDR.SalesOrderLine = SDSR.SalesOrderLine 
Left OUTER JOIN dbo.InvSerialHead AS ISH ON SDSR.Serial = ISH.Serial And SDR.Warehouse = ISH.Warehouse 
Left OUTER JOIN dbo.SorMaster AS SM ON SMR.SalesOrder = SM.SalesOrder And SMR.EntrySystemDate = SM.EntrySystemDate
Left Join GBDATA.dbo.INVOICE_INVALID_DETAILS IIPC ON IIPC.SalesOrderLine = SDR.SalesOrderLine And IIPC.Invoice = ATD.Invoice
Left Join GBDATA.dbo.INVOICE_PRINTED_DETAILS IPC ON IPC.SalesOrderLine = SDR.SalesOrderLine And IPC.Invoice = ATD.Invoice
Left Join dbo.TpmTransaction AS TPT ON ATD.Invoice = TPT.Invoice And ATD.SalesOrderLine = TPT.LineNumber
Left Join dbo.TpmPromotion AS TPP ON TPT.PromotionCode = TPP.PromotionCode
LEFT JOIN dbo.InvMaster as IM ON IM.StockCode = ATD.StockCode and UserField5 = '1'
WHERE ATD.StockCode <> '' 
And ATS.DocumentType = 'I' 
And SM.OrderStatus <> '\' 
And ATD.InvoiceDate >= @datetosearch
And (IPC.Invoice Is NULL And IIPC.Invoice Is NULL)
And (SDSR.StockQtyToShip Is NULL Or ISH.Serial Is NULL)
AND IM.StockCode IS NULL 
ORDER BY ATD.Invoice", invoiceSysA, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Rows are copied only after the candidate list is fully open; the copy reads
        ' invalidinvoicelist row by row.
        executeInvalidInvoice()

    End Sub
    ''' <summary>
    ''' For each flagged invoice, runs one INSERT ... SELECT that copies the invoice's unrecorded
    ''' lines into the invalid-details table. The SQL first reads each target column's maximum
    ''' length from INFORMATION_SCHEMA and cuts values with LEFT, so overlong text cannot fail the
    ''' insert. A length of -1 (MAX) or NULL becomes 4000; a column missing from the schema falls
    ''' back to the literal shown. For example, a 25-character invoice into a 20-character column
    ''' keeps its first 20 characters.
    ''' </summary>
    Sub executeInvalidInvoice()
        ' An empty list does nothing; EOF-driven looping would also work, but the count check
        ' skips the loop setup.
        If invalidinvoicelist.RecordCount <> 0 Then
            Do While invalidinvoicelist.EOF <> True
                Try
                    If objcon.State = ConnectionState.Closed Then
                        objcon.Open()
                    End If

                    ' The line-level IPC/IIPC NULL test inside the INSERT keeps a rerun from
                    ' inserting the same invoice line twice. This copies every unrecorded line of
                    ' the invoice, not only the lines that lacked serial data.
                    com = New SqlCommand("DECLARE @InvalidColumnMax TABLE (ColumnName sysname PRIMARY KEY, MaxLen int);

INSERT INTO @InvalidColumnMax (ColumnName, MaxLen)
SELECT COLUMN_NAME,
       CASE
           WHEN CHARACTER_MAXIMUM_LENGTH IS NULL OR CHARACTER_MAXIMUM_LENGTH < 0 THEN 4000
           ELSE CHARACTER_MAXIMUM_LENGTH
       END
  FROM [GBDATA].INFORMATION_SCHEMA.COLUMNS
 WHERE TABLE_SCHEMA = 'dbo'
   AND TABLE_NAME = 'INVOICE_INVALID_DETAILS';

INSERT INTO [GBDATA].[dbo].[INVOICE_INVALID_DETAILS] 
([SalesOrderLine], [Invoice], [EntInvoice], [StockCode], [StockDescription], [TaxCode], [Warehouse], [StockQtyToShip]
, [Price], [OrderUom], [InvoiceDate], [CustomerPoNumber], [ProductClass], [TaxStatus], [CompanyTaxNumber], [Expr1], [Comment], [PromotionCode],
[Customer], [Name], [Salesperson], [SalesPersonName], [OrderDate], [ReqShipDate], [Branch], [ShipAddr1], [ShipAddr2], [ShipAddr3], [ShipAddr4]
, [SoldToAddr1], [SoldToAddr2], [SoldToAddr3], [SoldToAddr4], [Description], [Serial], [ExpiryDate], [DISC_VAL], [DiscValue], [DISC_DESC], [TOTAL_QTY], [TOTAL_SSTV], [TOTAL_VES], [TOTAL_ZRS], [TOTAL_TSWV], [TOTAL_12PVAT], [TOTAL_GROSS], [TOTAL_DISC1]
, [TOTAL_DISCA], [TOTAL_DISCB], [TOTAL_NET], [Text], [Register], [TrnYear], [TrnMonth], [SalesOrder]
      ,[OrderQty]
      ,[ShipQty]
      ,[Email])

Select
    SDR.SalesOrderLine,
    LEFT(ATD.Invoice, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'Invoice'), 20)),
    LEFT(SMR.EntInvoice, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'EntInvoice'), 20)),
    LEFT(ATD.StockCode, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'StockCode'), 30)),
    LEFT(SDR.StockDescription, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'StockDescription'), 50)),
    LEFT(SDR.TaxCode, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'TaxCode'), 3)),
    LEFT(SDR.Warehouse, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'Warehouse'), 10)),
    SDSR.StockQtyToShip,
    SDR.Price,
    LEFT(SDR.OrderUom, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'OrderUom'), 10)),
    ATD.InvoiceDate,
    LEFT(ATD.CustomerPoNumber, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'CustomerPoNumber'), 30)),
    LEFT(ATD.ProductClass, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'ProductClass'), 20)),
    LEFT(AC.TaxStatus, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'TaxStatus'), 1)),
    LEFT(AC.CompanyTaxNumber, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'CompanyTaxNumber'), 20)),
    SDSR.StockQtyToShip As Expr1, 
    LEFT(SDR.Comment, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'Comment'), 100)),
    LEFT(SDR.PromotionCode, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'PromotionCode'), 10)),
    LEFT(ATD.Customer, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'Customer'), 15)),
    LEFT(AC.Name, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'Name'), 50)),
    LEFT(SMR.Salesperson, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'Salesperson'), 20)),
    LEFT(SSP.Name, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'SalesPersonName'), 50)) As SalesPersonName, 
    SMR.OrderDate,
    SMR.ReqShipDate,
    LEFT(ATD.Branch, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'Branch'), 10)),
    LEFT(SMR.ShipAddr1, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'ShipAddr1'), 40)),
    LEFT(SMR.ShipAddr2, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'ShipAddr2'), 40)),
    LEFT(SMR.ShipAddr3, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'ShipAddr3'), 40)),
    LEFT(SMR.ShipAddr4, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'ShipAddr4'), 40)),
    LEFT(AC.SoldToAddr1, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'SoldToAddr1'), 40)),
    LEFT(AC.SoldToAddr2, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'SoldToAddr2'), 40)),
    LEFT(AC.SoldToAddr3, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'SoldToAddr3'), 40)),
    LEFT(AC.SoldToAddr4, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'SoldToAddr4'), 40)),
    LEFT(TAT.Description, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'Description'), 50)),
    LEFT(ISH.Serial, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'Serial'), 50)),
    ISH.ExpiryDate,
    CASE 
        WHEN TPT.Amount Is NULL THEN '0' 
        Else TPT.Amount 
    End As DISC_VAL, 
    ATD.DiscValue,
    LEFT(CASE 
        WHEN TPP.Description Is NULL THEN '0' 
        Else TPP.Description 
    End, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'DISC_DESC'), 50)) As DISC_DESC, 
    (SELECT SUM(QtyInvoiced) FROM dbo.ArTrnDetail with (nolock) WHERE Invoice = ATS.Invoice) AS TOTAL_QTY, 
    (SELECT SUM(NetSalesValue) FROM dbo.ArTrnDetail with (nolock) WHERE Invoice = ATD.Invoice And TaxCode = 'B') AS TOTAL_SSTV, 
    (SELECT SUM(NetSalesValue) FROM dbo.ArTrnDetail with (nolock) WHERE Invoice = ATD.Invoice And TaxCode = 'A') AS TOTAL_VES, 
    (SELECT SUM(NetSalesValue) FROM dbo.ArTrnDetail with (nolock) WHERE Invoice = ATS.Invoice) AS TOTAL_ZRS, 
    (SELECT SUM(NetSalesValue) FROM dbo.ArTrnDetail with (nolock) WHERE Invoice = ATS.Invoice) AS TOTAL_TSWV, 
    (SELECT SUM(TaxValue) FROM dbo.ArTrnDetail with (nolock) WHERE Invoice = ATS.Invoice) AS TOTAL_12PVAT, 
    (SELECT SUM(ShipQty * Price) FROM dbo.SorDetailRep with (nolock) WHERE Invoice = ATS.Invoice) AS TOTAL_GROSS, 
    (SELECT SUM(TPT.Amount) FROM dbo.TpmTransaction AS TPT with (nolock) WHERE ATD.Invoice = TPT.Invoice And ATD.SalesOrderLine = TPT.LineNumber) AS TOTAL_DISC1, 
    (SELECT SUM(DiscValue) FROM dbo.ArTrnDetail with (nolock) WHERE Invoice = ATD.Invoice And TaxCode = 'A') AS TOTAL_DISCA, 
    (SELECT SUM(DiscValue * 1.12) FROM dbo.ArTrnDetail with (nolock) WHERE Invoice = ATD.Invoice And TaxCode = 'B') AS TOTAL_DISCB, 
    (SELECT SUM(NetSalesValue + TaxValue) FROM dbo.ArTrnDetail with (nolock) WHERE Invoice = ATS.Invoice) AS TOTAL_NET, 
    (SELECT TOP 1 Comment FROM dbo.SorDetailRep with (nolock) WHERE SalesOrder = SDR.SalesOrder And LineType = '6' AND Comment LIKE 'SI:%' ORDER BY SalesOrderLine) AS Text, 
    ATD.Register,
    ATD.TrnYear,
    ATD.TrnMonth,
    LEFT(SDR.SalesOrder, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'SalesOrder'), 20)),
    SDR.OrderQty,
    SDR.ShipQty,
    LEFT(AC.Email, ISNULL((SELECT MaxLen FROM @InvalidColumnMax WHERE ColumnName = 'Email'), 50))
From dbo.ArTrnDetail AS ATD WITH (NOLOCK)
Left OUTER JOIN dbo.ArTrnSummary AS ATS ON ATS.Invoice = ATD.Invoice And ATS.InvoiceDate = ATD.InvoiceDate 
Left OUTER JOIN dbo.SorDetailRep AS SDR ON ATD.SalesOrder = SDR.SalesOrder And ATD.SalesOrderLine = SDR.SalesOrderLine AND SDR.Invoice = ATD.Invoice
Left OUTER JOIN dbo.SorMasterRep AS SMR ON ATD.Invoice = SMR.InvoiceNumber And ATD.SalesOrder = SMR.SalesOrder 
Left OUTER JOIN dbo.ArCustomer AS AC ON ATD.Customer = AC.Customer 
Left OUTER JOIN dbo.SalSalesperson AS SSP ON SMR.Salesperson = SSP.Salesperson And ATS.Branch = SSP.Branch 
Left OUTER JOIN dbo.TblArTerms AS TAT ON TAT.TermsCode = ATS.TermsCode 
Left OUTER JOIN dbo.SorDetailSerRep AS SDSR ON SDR.Invoice = SDSR.Invoice And SDR.SalesOrder = SDSR.SalesOrder And SDR.SalesOrderLine = SDSR.SalesOrderLine 
Left OUTER JOIN dbo.InvSerialHead AS ISH ON SDSR.Serial = ISH.Serial And SDR.Warehouse = ISH.Warehouse 
Left OUTER JOIN dbo.SorMaster AS SM ON SMR.SalesOrder = SM.SalesOrder And SMR.EntrySystemDate = SM.EntrySystemDate
Left Join GBDATA.dbo.INVOICE_INVALID_DETAILS IIPC ON IIPC.SalesOrderLine = SDR.SalesOrderLine And IIPC.Invoice = ATD.Invoice
Left Join GBDATA.dbo.INVOICE_PRINTED_DETAILS IPC ON IPC.SalesOrderLine = SDR.SalesOrderLine And IPC.Invoice = ATD.Invoice
Left Join dbo.TpmTransaction AS TPT ON ATD.Invoice = TPT.Invoice And ATD.SalesOrderLine = TPT.LineNumber
Left Join dbo.TpmPromotion AS TPP ON TPT.PromotionCode = TPP.PromotionCode
WHERE ATD.StockCode <> '' 
And ATS.DocumentType = 'I' 
And SM.OrderStatus <> '\' 
And ATD.Invoice = @Invoice
And (IPC.Invoice Is NULL And IIPC.Invoice Is NULL)
ORDER BY ATD.Invoice
", objcon)
                    com.Parameters.AddWithValue("@Invoice", invalidinvoicelist.Fields("Invoice").Value)
                    ' Timeout is in seconds (25 minutes), because the per-invoice SELECT has many
                    ' correlated subqueries.
                    com.CommandTimeout = 1500
                    com.ExecuteNonQuery()

                Catch ex As Exception
                    ' A failed insert is logged and the invoice skipped; the loop continues with
                    ' the next invoice.
                    Dim invoiceNo As String = invalidinvoicelist.Fields("Invoice").Value.ToString()
                    Console.WriteLine($"Error inserting invalid invoice {invoiceNo}: {ex.Message}")
                    Label4.Text = $"Invalid invoice skipped: {invoiceNo}"

                Finally
                    ' The connection is closed after every invoice, so the next iteration reopens
                    ' it.
                    If objcon.State <> ConnectionState.Closed Then
                        objcon.Close()
                    End If
                End Try
                ' Kept outside the Try so a failing invoice still advances the cursor instead of
                ' being retried forever.
                invalidinvoicelist.MoveNext()
            Loop

        End If
    End Sub
    Sub invoiceDetailCheck()

        logSysA()
        If detailedinvoicelist.State = ADODB.ObjectStateEnum.adStateOpen Then
            detailedinvoicelist.Close()
        End If

        detailedinvoicelist.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        detailedinvoicelist.Open("Declare @datetosearch date
Select @datetosearch = '01/01/2025';

Select
    distinct ATD.Invoice
From dbo.ArTrnDetail AS ATD WITH (NOLOCK)
Left OUTER JOIN dbo.ArTrnSummary AS ATS ON ATS.Invoice = ATD.Invoice And ATS.InvoiceDate = ATD.InvoiceDate 
Left OUTER JOIN dbo.SorDetailRep AS SDR ON ATD.SalesOrder = SDR.SalesOrder And ATD.SalesOrderLine = SDR.SalesOrderLine AND SDR.Invoice = ATD.Invoice
Left OUTER JOIN dbo.SorMasterRep AS SMR ON ATD.Invoice = SMR.InvoiceNumber And ATD.SalesOrder = SMR.SalesOrder 
Left OUTER JOIN dbo.ArCustomer AS AC ON ATD.Customer = AC.Customer 
Left OUTER JOIN dbo.SalSalesperson AS SSP ON SMR.Salesperson = SSP.Salesperson And ATS.Branch = SSP.Branch 
Left OUTER JOIN dbo.TblArTerms AS TAT ON TAT.TermsCode = ATS.TermsCode 
Left OUTER JOIN dbo.SorDetailSerRep AS SDSR ON SDR.Invoice = SDSR.Invoice And SDR.SalesOrder = SDSR.SalesOrder And SDR.SalesOrderLine = SDSR.SalesOrderLine 
Left OUTER JOIN dbo.InvSerialHead AS ISH ON SDSR.Serial = ISH.Serial And SDR.Warehouse = ISH.Warehouse 
Left OUTER JOIN dbo.SorMaster AS SM ON SMR.SalesOrder = SM.SalesOrder And SMR.EntrySystemDate = SM.EntrySystemDate
Left Join GBDATA.dbo.INVOICE_INVALID_DETAILS IIPC ON IIPC.Invoice = ATD.Invoice
Left Join GBDATA.dbo.INVOICE_PRINTED_DETAILS IPC ON IPC.Invoice = ATD.Invoice
Left Join dbo.TpmTransaction AS TPT ON ATD.Invoice = TPT.Invoice And ATD.SalesOrderLine = TPT.LineNumber
Left Join dbo.TpmPromotion AS TPP ON TPT.PromotionCode = TPP.PromotionCode
WHERE ATD.StockCode <> '' 
And ATS.DocumentType = 'I'
And ATD.DocumentType = 'I'
And SM.OrderStatus <> '\' 
And ATD.InvoiceDate >= @datetosearch
AND (IPC.Invoice IS NULL AND IIPC.Invoice IS NULL)
ORDER BY ATD.Invoice", invoiceSysA, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


        ' Extraction, batch numbering and printing all happen inside executeDetailInvoice.
        executeDetailInvoice()


    End Sub

    ''' <summary>
    ''' Decides whether the cycle resumes instead of extracting. It counts Pending or Failed rows in
    ''' the current batch (the number held in the control table) for this print area, narrowed by
    ''' the configured branch filter. A count above zero sets isPrintingResume and returns True. On
    ''' any error it shows a message and returns False without touching isPrintingResume, so the
    ''' caller goes on to fresh extraction.
    ''' </summary>
    Function TryResumePendingBatch() As Boolean
        Try
            If objcon.State = ConnectionState.Closed Then objcon.Open()

            ' Check if there are any unprinted invoices in a partial batch
            Dim branchFilterSql As String = PrintingSettingsRepository.BuildBranchFilterSql("IPD")
            ' The branch filter text is appended after the closing parenthesis, so
            ' BuildBranchFilterSql("IPD") must return either nothing or a clause that begins with
            ' AND and uses the IPD alias.
            com = New SqlCommand("SELECT COUNT(*) FROM [GBDATA].[dbo].[INVOICE_PRINTED_DETAILS] IPD
      WHERE IPD.PrintArea = 'MUNTINLUPA' 
  AND IPD.PrintStatus IN ('Pending', 'Failed') 
        AND IPD.BatchNumber = (SELECT BatchNumber FROM GBDATA.dbo.INVOICE_PRINTED_CTRL WHERE Area = 'MUNTINLUPA')" & branchFilterSql, objcon)
            ' COUNT(*) always returns one row, so CInt never sees a null here.
            Dim pendingCount As Integer = CInt(com.ExecuteScalar())
            objcon.Close()

            If pendingCount > 0 Then
                Label4.Text = $"Resuming {pendingCount} unprinted invoices from last batch..."
                isPrintingResume = True
                Return True
            Else
                isPrintingResume = False
                Return False
            End If
        Catch ex As Exception
            objcon.Close()
            MessageBox.Show("Error checking pending batch: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Marks every line of one invoice in the current batch as Printed and stamps the server time.
    ''' Date and branch are part of the match because the same invoice number can appear under
    ''' several branches. Errors are logged and rethrown after the connection is closed, so the
    ''' caller decides whether the job failed.
    ''' </summary>
    Sub MarkInvoiceAsPrinted(invoiceNumber As String, invoiceDate As Date, branch As String)
        Try
            If objcon.State = ConnectionState.Closed Then objcon.Open()

            com = New SqlCommand("UPDATE [GBDATA].[dbo].[INVOICE_PRINTED_DETAILS] 
       SET PrintStatus = 'Printed', PrintDate = GETDATE() 
      WHERE Invoice = @Invoice 
   AND InvoiceDate = @InvoiceDate
      AND Branch = @Branch
      AND PrintArea = 'MUNTINLUPA'
      AND BatchNumber = (SELECT BatchNumber FROM GBDATA.dbo.INVOICE_PRINTED_CTRL WHERE Area = 'MUNTINLUPA')", objcon)

            com.Parameters.AddWithValue("@Invoice", invoiceNumber)
            com.Parameters.AddWithValue("@InvoiceDate", invoiceDate)
            com.Parameters.AddWithValue("@Branch", branch)
            com.ExecuteNonQuery()
            objcon.Close()
        Catch ex As Exception
            objcon.Close()
            Console.WriteLine("Error marking invoice as printed: " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Failed rows stay in the Pending/Failed set that TryResumePendingBatch and lastRun select, so
    ''' they are picked up again on the next resume or queue load.
    ''' </summary>
    Sub MarkInvoiceAsFailed(invoiceNumber As String, invoiceDate As Date, branch As String)
        Try
            If objcon.State = ConnectionState.Closed Then objcon.Open()

            com = New SqlCommand("UPDATE [GBDATA].[dbo].[INVOICE_PRINTED_DETAILS] 
    SET PrintStatus = 'Failed' 
    WHERE Invoice = @Invoice 
    AND InvoiceDate = @InvoiceDate
    AND Branch = @Branch
    AND PrintArea = 'MUNTINLUPA'
    AND BatchNumber = (SELECT BatchNumber FROM GBDATA.dbo.INVOICE_PRINTED_CTRL WHERE Area = 'MUNTINLUPA')", objcon)

            com.Parameters.AddWithValue("@Invoice", invoiceNumber)
            com.Parameters.AddWithValue("@InvoiceDate", invoiceDate)
            com.Parameters.AddWithValue("@Branch", branch)
            com.ExecuteNonQuery()
            objcon.Close()
        Catch ex As Exception
            objcon.Close()
            Console.WriteLine("Error marking invoice as failed: " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Queued is outside the Pending/Failed set, so queued rows drop out of both the resume count
    ''' and the list lastRun builds.
    ''' </summary>
    Sub MarkInvoiceAsQueued(invoiceNumber As String, invoiceDate As Date, branch As String)
        Try
            If objcon.State = ConnectionState.Closed Then objcon.Open()

            com = New SqlCommand("UPDATE [GBDATA].[dbo].[INVOICE_PRINTED_DETAILS] 
    SET PrintStatus = 'Queued' 
    WHERE Invoice = @Invoice 
    AND InvoiceDate = @InvoiceDate
    AND Branch = @Branch
    AND PrintArea = 'MUNTINLUPA'
    AND BatchNumber = (SELECT BatchNumber FROM GBDATA.dbo.INVOICE_PRINTED_CTRL WHERE Area = 'MUNTINLUPA')", objcon)

            com.Parameters.AddWithValue("@Invoice", invoiceNumber)
            com.Parameters.AddWithValue("@InvoiceDate", invoiceDate)
            com.Parameters.AddWithValue("@Branch", branch)
            com.ExecuteNonQuery()
            objcon.Close()
        Catch ex As Exception
            objcon.Close()
            Console.WriteLine("Error marking invoice as queued: " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Maximum is 1 rather than 0, so the range is never empty.
    ''' </summary>
    Public Sub ResetProgress()
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = 1
        ProgressBar1.Value = 0
    End Sub

    ''' <summary>
    ''' Math.Max keeps the range non-empty; for example, a maximum of 0 becomes 1 and the bar shows
    ''' empty instead of full.
    ''' </summary>
    Public Sub StartProgress(maximum As Integer)
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = Math.Max(1, maximum)
        ProgressBar1.Value = 0
    End Sub

    ''' <summary>
    ''' Clamps to the range, because assigning ProgressBar.Value outside Minimum..Maximum throws
    ''' ArgumentOutOfRangeException. For example, with Maximum 5, a value of 7 shows as 5.
    ''' </summary>
    Public Sub SetProgress(value As Integer)
        If value < ProgressBar1.Minimum Then
            ProgressBar1.Value = ProgressBar1.Minimum
        ElseIf value > ProgressBar1.Maximum Then
            ProgressBar1.Value = ProgressBar1.Maximum
        Else
            ProgressBar1.Value = value
        End If
    End Sub

    ''' <summary>
    ''' Repeated calls at the maximum simply stay there, thanks to the clamp.
    ''' </summary>
    Public Sub AdvanceProgress()
        SetProgress(ProgressBar1.Value + 1)
    End Sub

    ''' <summary>
    ''' Reassigns the embedded report each time and marks the copy as a preview through the report's
    ''' Copy parameter.
    ''' </summary>
    Private Sub SetPreviewCopyParameter()
        ReportViewer1.LocalReport.ReportEmbeddedResource = "QUAMEZO.InvPrinting.rdlc"
        ReportViewer1.LocalReport.SetParameters(New Microsoft.Reporting.WinForms.ReportParameter("Copy", "Preview Copy"))
    End Sub

    ''' <summary>
    ''' Loads one invoice's lines into the report dataset and returns the row count, where 0 means
    ''' nothing was found. With refreshPreview it also selects the invoice in ListBox1, which
    ''' triggers ListBox1_SelectedIndexChanged, and then refreshes the viewer. Errors are rethrown
    ''' with the invoice number in the message and the original kept as the inner exception.
    ''' </summary>
    Public Function LoadInvoiceForPrinting(invoiceNumber As String, Optional refreshPreview As Boolean = True) As Integer
        Try
            ' Contains compares with Equals, so this matches only when the list holds the same
            ' string.
            If refreshPreview AndAlso ListBox1.Items.Contains(invoiceNumber) Then
                ListBox1.SelectedItem = invoiceNumber
            End If

            INVOICE_PRINTED_DETAILSTableAdapter.Fill(Me.InvPrintData.INVOICE_PRINTED_DETAILS, invoiceNumber)

            If refreshPreview Then
                SetPreviewCopyParameter()
                ReportViewer1.RefreshReport()
            End If

            Return Me.InvPrintData.INVOICE_PRINTED_DETAILS.Rows.Count
        Catch ex As Exception
            Throw New Exception($"Unable to load invoice {invoiceNumber} for printing: {ex.Message}", ex)
        End Try
    End Function
    ''' <summary>
    ''' For each candidate invoice, runs one INSERT that stamps the invoice's lines with status
    ''' Pending, this print area and the control batch number plus one. It then advances the control
    ''' number once and lets lastRun load that batch. The order matters: with a control value of 41,
    ''' rows get 42, the UPDATE moves the control to 42, and lastRun then lists batch 42.
    ''' </summary>
    Sub executeDetailInvoice()

        ' Starts at 1 so the status reads "1 of N" for the first invoice.
        Dim count As Integer = 1

        If detailedinvoicelist.RecordCount <> 0 Then
            StartProgress(detailedinvoicelist.RecordCount)

            Do While detailedinvoicelist.EOF <> True
                Label4.Text = "Extracting data.. " & count & " of " & detailedinvoicelist.RecordCount
                count = count + 1

                If objcon.State = ConnectionState.Closed Then
                    objcon.Open()
                End If

                ' The TotalValues CTE sums per-invoice totals once instead of per line. Quantity
                ' falls back to QtyInvoiced, and serial and expiry get placeholders, when the
                ' stock code is in the exemption table or flagged UserField5 = '1'. The UNION ALL
                ' half adds each non-empty type '6' comment line of the sales order as a
                ' pseudo-line filled with 'COMMENT' and 'CM' values, so comments print among the
                ' stock lines ordered by SalesOrderLine.
                com = New SqlCommand("WITH TotalValues AS (
    SELECT
		Invoice,
		SUM(QtyInvoiced) AS TOTAL_QTY,
   SUM(CASE WHEN TaxCode = 'B' THEN NetSalesValue  END) AS TOTAL_SSTV,
        SUM(CASE WHEN TaxCode = 'A' THEN NetSalesValue  END) AS TOTAL_VES,
        SUM(NetSalesValue) AS TOTAL_NET_SALES,
        SUM(TaxValue) AS TOTAL_12PVAT,
SUM(CASE WHEN TaxCode = 'A' THEN DiscValue * 1.12 END) AS TOTAL_DISCA,
        SUM(CASE WHEN TaxCode = 'B' THEN DiscValue * 1.12  END) AS TOTAL_DISCB,
      SUM(NetSalesValue + TaxValue) AS TOTAL_NET
    FROM [SysproCompanyA].dbo.ArTrnDetail with (nolock)
    Where DocumentType = 'I'
	group by Invoice
)
INSERT INTO [GBDATA].[dbo].[INVOICE_PRINTED_DETAILS] 
([SalesOrderLine], [Invoice], [EntInvoice], [StockCode], [StockDescription], [TaxCode], [Warehouse], [StockQtyToShip]
, [Price], [OrderUom], [InvoiceDate], [CustomerPoNumber], [ProductClass], [TaxStatus], [CompanyTaxNumber], [Expr1], [Comment], [PromotionCode],
[Customer], [Name], [Salesperson],[SalesPersonName] , [OrderDate],[ReqShipDate] , [Branch], [ShipAddr1], [ShipAddr2], [ShipAddr3], [ShipAddr4]
, [SoldToAddr1], [SoldToAddr2], [SoldToAddr3], [SoldToAddr4], [Description], [Serial], [ExpiryDate], [DISC_VAL], [DiscValue], [DISC_DESC], [TOTAL_QTY], [TOTAL_SSTV], [TOTAL_VES], [TOTAL_ZRS], [TOTAL_TSWV], [TOTAL_12PVAT], [TOTAL_GROSS], [TOTAL_DISC1]
, [TOTAL_DISCA], [TOTAL_DISCB], [TOTAL_NET], [Text], [Register], [TrnYear], [TrnMonth], [BatchNumber] ,[SalesOrder]
    ,[OrderQty]
      ,[ShipQty]
      ,[Email]
      ,[CustomerName]
      ,[ShippingInstruction]
      ,[AccDisc]
	  ,[PrintArea]
	  ,[PrintDate]
,[PrintStatus])

SELECT 
SDR.SalesOrderLine,
    ATD.Invoice,                
    SMR.EntInvoice, 
    ATD.StockCode, 
    SDR.StockDescription, 
    SDR.TaxCode, 
    SDR.Warehouse,
	CASE WHEN IPES.STOCKCODE IS NOT NULL THEN ATD.QtyInvoiced ELSE (CASE WHEN IES.StockCode IS NOT NULL THEN ATD.QtyInvoiced ELSE SDSR.StockQtyToShip END) END,
    SDR.Price, 
    SDR.OrderUom, 
    ATD.InvoiceDate, 
    ATD.CustomerPoNumber, 
    ATD.ProductClass, 
 AC.TaxStatus, 
    AC.CompanyTaxNumber, 
CASE WHEN IPES.STOCKCODE IS NOT NULL THEN ATD.QtyInvoiced ELSE (CASE WHEN IES.StockCode IS NOT NULL THEN ATD.QtyInvoiced ELSE SDSR.StockQtyToShip END) END,
    SDR.Comment, 
    SDR.PromotionCode, 
    ATD.Customer, 
    AC.Name, 
    SMR.Salesperson, 
  SSP.Name AS SalesPersonName, 
    SMR.OrderDate, 
    SMR.ReqShipDate, 
    ATD.Branch, 
    SMR.ShipAddr1, 
    SMR.ShipAddr2, 
    SMR.ShipAddr3, 
    SMR.ShipAddr4, 
    AC.SoldToAddr1, 
    AC.SoldToAddr2, 
    AC.SoldToAddr3, 
AC.SoldToAddr4, 
    TAT.Description,
	CASE WHEN IPES.STOCKCODE IS NOT NULL THEN SDR.StockDescription ELSE (CASE WHEN IES.StockCode IS NOT NULL THEN ' ' ELSE ISH.Serial END) END,
	CASE WHEN IPES.STOCKCODE IS NOT NULL THEN '01/01/1900' ELSE (CASE WHEN IES.StockCode IS NOT NULL THEN '01/01/1900' ELSE ISH.ExpiryDate END) END, 
    '0' AS DISC_VAL, 
    ATD.DiscValue, 
    '0' AS DISC_DESC, 
	TV.TOTAL_QTY,
	TV.TOTAL_SSTV,
	TV.TOTAL_VES,
	TV.TOTAL_NET_SALES AS TOTAL_ZRS,
	TV.TOTAL_NET_SALES AS TOTAL_TSVW,
	TV.TOTAL_12PVAT,
    (SELECT SUM(ShipQty * Price) FROM [SysproCompanyA].dbo.SorDetailRep with (nolock) WHERE Invoice = ATS.Invoice) AS TOTAL_GROSS, 
    CASE WHEN (SELECT SUM(TPT.Amount) FROM [SysproCompanyA].dbo.TpmTransaction AS TPT with (nolock) WHERE ATD.Invoice = TPT.Invoice AND ATD.SalesOrderLine = TPT.LineNumber) IS NULL THEN '0' ELSE
	(SELECT SUM(TPT.Amount) FROM [SysproCompanyA].dbo.TpmTransaction AS TPT with (nolock) WHERE ATD.Invoice = TPT.Invoice AND ATD.SalesOrderLine = TPT.LineNumber) END AS TOTAL_DISC1, 
	TV.TOTAL_DISCA,
	TV.TOTAL_DISCB,
	TV.TOTAL_NET,
	SDR.Comment,
    ATD.Register, 
    ATD.TrnYear,
    ATD.TrnMonth,
	(SELECT BatchNumber + 1 FROM GBDATA.dbo.INVOICE_PRINTED_CTRL with (nolock) WHERE Area = 'MUNTINLUPA'),
    SDR.SalesOrder, 
    SDR.OrderQty, 
    SDR.ShipQty, 
    AC.Email,
	SMR.CustomerName,
	SM.ShippingInstrs,
    CASE WHEN AC.InvDiscCode = '' THEN NULL ELSE AC.InvDiscCode END,
	'MUNTINLUPA',
	GETDATE(),
    'Pending'
FROM dbo.ArTrnDetail AS ATD WITH (NOLOCK)
LEFT OUTER JOIN dbo.ArTrnSummary AS ATS ON ATS.Invoice = ATD.Invoice AND ATS.InvoiceDate = ATD.InvoiceDate 
Left OUTER JOIN dbo.SorDetailRep AS SDR ON ATD.SalesOrder = SDR.SalesOrder And ATD.SalesOrderLine = SDR.SalesOrderLine AND SDR.Invoice = ATD.Invoice
LEFT OUTER JOIN dbo.SorMasterRep AS SMR ON SMR.InvoiceNumber = ATD.Invoice AND ATD.SalesOrder = SMR.SalesOrder 
LEFT OUTER JOIN dbo.ArCustomer AS AC ON ATD.Customer = AC.Customer 
LEFT OUTER JOIN dbo.SalSalesperson AS SSP ON SMR.Salesperson = SSP.Salesperson AND ATS.Branch = SSP.Branch 
LEFT OUTER JOIN dbo.TblArTerms AS TAT ON TAT.TermsCode = ATS.TermsCode 
LEFT OUTER JOIN dbo.SorDetailSerRep AS SDSR ON SDSR.Invoice = ATD.Invoice AND SDR.SalesOrder = SDSR.SalesOrder AND SDR.SalesOrderLine = SDSR.SalesOrderLine 
LEFT OUTER JOIN dbo.InvSerialHead AS ISH ON SDSR.Serial = ISH.Serial AND SDR.Warehouse = ISH.Warehouse 
LEFT OUTER JOIN dbo.SorMaster AS SM ON SMR.SalesOrder = SM.SalesOrder AND SMR.EntrySystemDate = SM.EntrySystemDate
LEFT JOIN SorMasterText SMT ON SM.SalesOrder = SMT.SalesOrder
LEFT JOIN GBDATA.dbo.INVOICE_INVALID_DETAILS IIPC ON IIPC.SalesOrderLine = SDR.SalesOrderLine and IIPC.Invoice = ATD.Invoice
LEFT JOIN GBDATA.dbo.INVOICE_PRINTED_DETAILS IPC ON IPC.SalesOrderLine = SDR.SalesOrderLine and IPC.Invoice = ATD.Invoice
LEFT JOIN SysproCompanyA.dbo.InvMaster IES ON ATD.StockCode = IES.StockCode and ATD.ProductClass = IES.ProductClass and IES.UserField5 = '1'
LEFT JOIN TotalValues TV ON ATD.Invoice = TV.Invoice
LEFT JOIN GBDATA.dbo.INVOICE_PRINTED_EXCEMPTION_STOCKCODE as IPES ON IPES.STOCKCODE = ATD.StockCode
WHERE ATD.StockCode <> '' 
AND ATD.DocumentType = 'I' 
AND SM.OrderStatus <> '\'
And ATD.Invoice = @Invoice
AND (IPC.Invoice IS NULL AND IIPC.Invoice IS NULL)

UNION ALL

SELECT 
SalesOrderLine, 
SDR.Invoice,
SDR.Invoice as EntInvoice,
'COMMENT',
'COMMENT',
SDR.TaxCode,
'CM',
'0',
'0',
'CM',
ATD.InvoiceDate,
SM.CustomerPoNumber,
'CM',
AC.TaxStatus,
AC.CompanyTaxNumber,
'0',
Comment,
PromotionCode,
AC.Customer,
AC.Name,
AC.Salesperson, 
SSP.Name,
SM.OrderDate,
SM.ReqShipDate,
SM.Branch,
SM.ShipAddress1,
SM.ShipAddress2,
SM.ShipAddress3,
SM.ShipAddress4,
AC.SoldToAddr1,
AC.SoldToAddr2, 
AC.SoldToAddr3,
AC.SoldToAddr4,
TAT.Description,
'COMMENT',
'',
'0', 
ATD.DiscValue, 
'0', 
	TV.TOTAL_QTY,
	TV.TOTAL_SSTV,
	TV.TOTAL_VES,
	TV.TOTAL_NET_SALES AS TOTAL_ZRS,
	TV.TOTAL_NET_SALES AS TOTAL_TSVW,
	TV.TOTAL_12PVAT,
    (SELECT SUM(ShipQty * Price) FROM [SysproCompanyA].dbo.SorDetailRep with (nolock) WHERE Invoice = ATD.Invoice) AS TOTAL_GROSS, 
    '0',
	TV.TOTAL_DISCA,
	TV.TOTAL_DISCB,
	TV.TOTAL_NET,
Comment, 
ATD.Register,
ATD.TrnYear,
ATD.TrnMonth,
(SELECT BatchNumber + 1 FROM GBDATA.dbo.INVOICE_PRINTED_CTRL with (nolock) WHERE Area = 'MUNTINLUPA'),
SDR.SalesOrder,
SDR.OrderQty,
SDR.ShipQty,
AC.Email,
SM.CustomerName,
SM.ShippingInstrs,
CASE WHEN AC.InvDiscCode = '' THEN NULL ELSE AC.InvDiscCode END,
'MUNTINLUPA',
GETDATE(),
'Pending'
FROM [SysproCompanyA].[dbo].[SorDetailRep] SDR WITH (NOLOCK)
left join ArTrnSummary ATD on ATD.SalesOrder = SDR.SalesOrder AND ATD.Invoice = SDR.Invoice
left join ArCustomer AC ON AC.Customer = ATD.Customer
LEFT JOIN dbo.SalSalesperson AS SSP ON SSP.Salesperson = AC.Salesperson AND  SSP.Branch = ATD.Branch
left join SorMaster SM ON SM.SalesOrder = SDR.SalesOrder
LEFT  JOIN dbo.TblArTerms AS TAT ON TAT.TermsCode = ATD.TermsCode 
LEFT JOIN TotalValues TV ON ATD.Invoice = TV.Invoice
WHERE SDR.Invoice = @Invoice and LineType = '6' and Comment <> '' AND ATD.DocumentType = 'I'
order by SalesOrderLine", objcon)
                com.Parameters.AddWithValue("@Invoice", detailedinvoicelist.Fields("Invoice").Value)
                com.CommandTimeout = 1500
                ' The INSERT executes as ExecuteReader runs; the reader returns no rows and is
                ' only closed.
                dr = com.ExecuteReader()
                objcon.Close()
                dr.Close()
                AdvanceProgress()
                detailedinvoicelist.MoveNext()
                ' Keeps the countdown text at full interval during long extractions. The
                ' TextChanged it raises returns early because printCycleBusy is set.
                ResetPrintCountdown()
            Loop

            ' Only update batch control for fresh batches, not resumes
            If Not isPrintingResume Then
                If objcon.State = ConnectionState.Closed Then
                    objcon.Open()
                End If
                ' Moves the control number to the value already stamped on the inserted rows
                ' (control plus one). It runs once per cycle after every insert has finished.
                ' isPrintingResume here is whatever the latest TryResumePendingBatch call left.
                com = New SqlCommand("UPDATE GBDATA.dbo.INVOICE_PRINTED_CTRL SET BatchNumber = (SELECT BatchNumber + 1 FROM GBDATA.dbo.INVOICE_PRINTED_CTRL WHERE Area = 'MUNTINLUPA'), DateLastRun = CONVERT(DATE, GETDATE()) WHERE Area = 'MUNTINLUPA'", objcon)
                dr = com.ExecuteReader()
                objcon.Close()
                dr.Close()
            End If

            ' lastRun must come before Print: it refills the queue and, by selecting the first
            ' item, loads that invoice into the viewer that Print uses.
            lastRun()
            ' Prints with the page settings that ListBox1_SelectedIndexChanged last applied to the
            ' viewer.
            ReportViewer1.LocalReport.Print(ReportViewer1.GetPageSettings())
        Else
            ' No candidates: the queue and preview are cleared, and no batch number is consumed.
            ListBox1.Items.Clear()
            ReportViewer1.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Startup checks the clock first. If the time server and this PC differ by 3600 seconds or
    ''' more, the form closes; for example, a gap of 59 minutes passes. An unreadable remote time
    ''' skips the check. A forced update check follows, then the UI is reset and the countdown timer
    ''' starts.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim localTime As DateTime = DateTime.Now
        Dim remoteTime As DateTime = GetRemoteTime(My.Settings.TimeServer)

        ' Comparing with Nothing means comparing with DateTime.MinValue, which is what
        ' GetRemoteTime returns when it fails.
        If remoteTime <> Nothing Then
            Dim timeDifference As TimeSpan = remoteTime - localTime
            If Math.Abs(timeDifference.TotalSeconds) >= 3600 Then ' More than 1 hour apart
                MsgBox("CALL IT DEPARTMENT!. THERE IS TIME DIFFERENCE BETWEEN SERVER AND CLIENT.")
                Me.Close()
                Return
            End If
        End If

        ' Mandatory plus Forced mode makes any update available at UpdateUrl install without
        ' offering a skip or later option.
        AutoUpdater.RunUpdateAsAdmin = False
        AutoUpdater.ShowSkipButton = False
        AutoUpdater.Mandatory = True
        AutoUpdater.UpdateMode = Mode.Forced
        AutoUpdater.Start(My.Settings.UpdateUrl)

        Label4.Text = "Waiting for extraction..."

        ResetProgress()

        ListBox1.Items.Clear()
        ' Sets TextBox3 to the full interval, so the first cycle starts only after a full
        ' countdown.
        ApplyPrintSettings()

        Timer1.Enabled = True
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' Reconnects invoicelistdata, closing it first for the same reason as logSysA.
    ''' </summary>
    Sub LogCon()

        If invoicelistdata.State = ADODB.ObjectStateEnum.adStateOpen Then
            invoicelistdata.Close()
        End If
        invoicelistdata.Open(My.Settings.GBDataOleDbConnection)
    End Sub

    ''' <summary>
    ''' Manual trigger. Writing "0 Minutes" raises TextBox3_TextChanged, which runs a cycle at once.
    ''' Button1 is disabled first and re-enabled by SetPrintCycleBusy(False) when the cycle ends.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If isConfigurationOpen OrElse printCycleBusy Then
            Return
        End If

        Button1.Enabled = False
        TextBox3.Text = "0 Minutes"

    End Sub


    ''' <summary>
    ''' Each tick takes one off the minute count shown in TextBox3, never going below 0; for
    ''' example, "3 Minutes" becomes "2 Minutes". Reaching "0 Minutes" raises TextChanged, which
    ''' starts the cycle.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If isConfigurationOpen OrElse printCycleBusy Then
            Return
        End If

        Dim remainingMinutes As Integer

        ' Unparseable text, such as text edited by hand, restarts the count from the configured
        ' interval.
        If Not Integer.TryParse(TextBox3.Text.Replace(" Minutes", "").Trim(), remainingMinutes) Then
            remainingMinutes = GetConfiguredIntervalMinutes()
        End If

        TextBox3.Text = Math.Max(0, remainingMinutes - 1) & " Minutes"

    End Sub

    ''' <summary>
    ''' Loads the selected invoice into the preview and fixes the page settings to landscape, zero
    ''' margins and page 1 only. These settings are what the print paths read back through
    ''' GetPageSettings, so changing them changes the printed output too.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        If ListBox1.SelectedItem Is Nothing Then
            Return
        End If

        ' Items are the plain invoice strings added by lastRun, so CStr gives the table adapter's
        ' invoice key.
        INVOICE_PRINTED_DETAILSTableAdapter.Fill(Me.InvPrintData.INVOICE_PRINTED_DETAILS, CStr(ListBox1.SelectedItem))
        SetPreviewCopyParameter()

        Dim ps As New System.Drawing.Printing.PageSettings
        ps.Margins = New Drawing.Printing.Margins(0, 0, 0, 0)

        ps.PrinterSettings.PrintRange = Drawing.Printing.PrintRange.SomePages
        ps.PrinterSettings.FromPage = 1
        ps.PrinterSettings.ToPage = 1
        ps.Landscape = True

        ReportViewer1.SetPageSettings(ps)
        ReportViewer1.SetDisplayMode(Microsoft.Reporting.WinForms.DisplayMode.PrintLayout)
        ReportViewer1.RefreshReport()

    End Sub

    ''' <summary>
    ''' Starts the print cycle when the countdown text becomes exactly "0 Minutes". A pending batch
    ''' in the control table is reprinted; otherwise invalid invoices are set aside, then new ones
    ''' are extracted and printed. The Finally block restores the UI, restarts the countdown and
    ''' restarts the timer on both success and failure.
    ''' </summary>
    Private Sub TextBox3_TextChanged(sender As Object, e As EventArgs) Handles TextBox3.TextChanged
        If isConfigurationOpen OrElse printCycleBusy Then
            Return
        End If

        If TextBox3.Text = "0 Minutes" Then
            ' Busy is set before any work, so the TextChanged events raised by ResetPrintCountdown
            ' inside the extraction loop return early.
            SetPrintCycleBusy(True, "Preparing print cycle...")

            Try
                ResetProgress()
                Timer1.Stop()
                ListBox1.Items.Clear()

                ' A resume skips extraction and reuses the batch already in the table, so invoices
                ' extracted in an earlier cycle are not inserted twice.
                If TryResumePendingBatch() Then
                    lastRun()
                    Label4.Text = "Printing resumed batch..."
                    ReportViewer1.LocalReport.Print(ReportViewer1.GetPageSettings())
                Else
                    ' Invalid invoices are recorded first, so the extraction query that follows
                    ' excludes them.
                    invalidDetailCheck()
                    invoiceDetailCheck()
                End If
            Catch ex As Exception
                MessageBox.Show("Print cycle failed: " & ex.Message, "Print Cycle Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Label4.Text = "Print cycle failed."
            Finally
                ' SetPrintCycleBusy(False) runs before ResetPrintCountdown, so the TextChanged
                ' raised by the reset passes the guard. It still starts nothing because the text
                ' is the full interval. Label4 is overwritten on the last lines, so a failure
                ' message set in the Catch does not stay visible.
                SetPrintCycleBusy(False)
                Timer1.Enabled = True
                ResetPrintCountdown()
                Label4.Text = "Ready - Waiting for next cycle..."
                Timer1.Start()
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the queue from the database. It reads the first column of the area's control row as
    ''' the batch value, then lists distinct Pending or Failed invoices of that batch, narrowed by
    ''' the branch filter and ordered by branch then invoice. It fills ListBox1 and invoiceInfoDict,
    ''' selects the first item, and shows the batch and invoice count.
    ''' </summary>
    Sub lastRun()
        Dim lastbatchctrl As String = ""
        If objcon.State = ConnectionState.Closed Then
            objcon.Open()
        End If
        com = New SqlCommand("SELECT *
  FROM [GBDATA].[dbo].[INVOICE_PRINTED_CTRL] WHERE Area = 'MUNTINLUPA'
", objcon)
        dr = com.ExecuteReader()
        ' Read is called before HasRows; the first column is taken only when a control row exists.
        dr.Read()
        If dr.HasRows Then
            lastbatchctrl = dr.Item(0).ToString
        End If
        objcon.Close()
        dr.Close()
        ' Clear and repopulate dictionary with all invoices in current batch
        invoiceInfoDict.Clear()
        ' DISTINCT covers invoice, branch and date, so one invoice number can come back more than
        ' once. This set keeps the first row, which is the earliest branch by the ORDER BY.
        ' Matching ignores case.
        Dim addedInvoices As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        LogCon()
        If invoicelistrecord.State = ADODB.ObjectStateEnum.adStateOpen Then
            invoicelistrecord.Close()
        End If

        invoicelistrecord.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim branchFilterSql As String = PrintingSettingsRepository.BuildBranchFilterSql("IPD")
        Dim batchCommand As New ADODB.Command
        batchCommand.ActiveConnection = invoicelistdata
        batchCommand.CommandText = "SELECT DISTINCT IPD.Invoice, IPD.Branch, IPD.InvoiceDate
        FROM [GBDATA].[dbo].[INVOICE_PRINTED_DETAILS] IPD
        WHERE IPD.BatchNumber = ? 
        AND IPD.PrintArea = 'MUNTINLUPA' 
        AND IPD.PrintStatus IN ('Pending', 'Failed')" & branchFilterSql & "
        ORDER BY IPD.Branch, IPD.Invoice"
        ' The batch value is bound to the ? placeholder as a text parameter of up to 50 characters
        ' instead of being concatenated into the SQL.
        batchCommand.Parameters.Append(batchCommand.CreateParameter("BatchNumber", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 50, lastbatchctrl))
        invoicelistrecord.Open(batchCommand, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If invoicelistrecord.RecordCount <> 0 Then
            TextBox1.Text = lastbatchctrl
            Do While invoicelistrecord.EOF <> True
                ' Trimmed so padded values from the database match the keys that
                ' GetQueuedPrintJobs and LoadInvoiceForPrinting look up.
                Dim invoiceNumber As String = Trim(CStr(invoicelistrecord.Fields("Invoice").Value))
                Dim branch As String = Trim(CStr(invoicelistrecord.Fields("Branch").Value))
                Dim invoiceDate As Date = CDate(invoicelistrecord.Fields("InvoiceDate").Value)

                If Not addedInvoices.Contains(invoiceNumber) Then
                    ListBox1.Items.Add(invoiceNumber)
                    invoiceInfoDict(invoiceNumber) = (invoiceDate, branch)
                    addedInvoices.Add(invoiceNumber)
                End If

                invoicelistrecord.MoveNext()
            Loop
            ' Raises ListBox1_SelectedIndexChanged, which loads the first invoice into the viewer
            ' that the callers then print.
            ListBox1.SelectedIndex = 0
        Else
            TextBox2.Text = "0"
            TextBox1.Text = lastbatchctrl
        End If

        ' The count always comes from the list after deduplication, overriding the value set in
        ' either branch above.
        TextBox2.Text = CStr(ListBox1.Items.Count)
    End Sub
    ''' <summary>
    ''' Recovery check: when the countdown sits at "0 Minutes" and no cycle or dialog is active, it
    ''' re-enables Button1 and restarts the countdown from the full interval.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        If isConfigurationOpen OrElse printCycleBusy Then
            Return
        End If

        If TextBox3.Text = "0 Minutes" Then
            Button1.Enabled = True
            Timer1.Enabled = True
            ResetPrintCountdown()
            Label4.Text = "Ready - Waiting for next cycle..."
            Timer1.Start()

        End If
    End Sub

    ''' <summary>
    ''' Settings require a successful admin login, and the authenticated user name is handed on to
    ''' the settings form. The countdown is paused while the dialogs are open. Because the re-enable
    ''' sits in Finally, the timer restarts even when a dialog is cancelled and Return is taken.
    ''' </summary>
    Private Sub ButtonSettings_Click(sender As Object, e As EventArgs) Handles ButtonSettings.Click
        If printCycleBusy Then
            MessageBox.Show("Please wait until extraction and printing are finished.", "Print Cycle Running", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        isConfigurationOpen = True
        Timer1.Stop()
        Timer1.Enabled = False

        Try
            Using adminLoginForm As New AdminLogin()
                If adminLoginForm.ShowDialog(Me) <> DialogResult.OK Then
                    Return
                End If

                Using settingsForm As New PrintSettingsForm(adminLoginForm.AuthenticatedUserName)
                    If settingsForm.ShowDialog(Me) = DialogResult.OK Then
                        ' ApplyPrintSettings rewrites TextBox3, but isConfigurationOpen is still
                        ' True, so TextChanged ignores it and no cycle starts.
                        ApplyPrintSettings()
                        ' The queue is rebuilt from the database so a changed branch filter takes
                        ' effect immediately.
                        ListBox1.Items.Clear()
                        invoiceInfoDict.Clear()
                        lastRun()
                        Label4.Text = "Settings saved. Queue refreshed."
                    End If
                End Using
            End Using
        Finally
            isConfigurationOpen = False
            Timer1.Enabled = True
            Timer1.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the reprint dialog modally; it is blocked while a cycle or the settings dialogs are
    ''' active, and the countdown keeps running meanwhile.
    ''' </summary>
    Private Sub ButtonManualReprint_Click(sender As Object, e As EventArgs) Handles ButtonManualReprint.Click
        If isConfigurationOpen OrElse printCycleBusy Then
            Return
        End If

        Dim frmReprint As New Reprint
        frmReprint.ShowDialog()
    End Sub
End Class
