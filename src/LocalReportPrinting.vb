Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.Reporting.WinForms

''' <summary>
''' Prints the queued batch of the Form1 that shows this report: each invoice on its branch's
''' printer, one print per copy type, marking it Queued, then Printed, or Failed when printing
''' throws so that the next cycle prints it again.
''' </summary>
Public Module LocalReportPrinting

    <Extension()>
    Public Sub Print(report As LocalReport, pageSettings As PageSettings)
        ' Print is reached from the LocalReport alone, so the owning form is found by reference
        ' among the open forms. Its queue, status label, progress bar and marking methods are then
        ' used throughout the loop.
        Dim owner As Form1 = Application.OpenForms.OfType(Of Form1)().FirstOrDefault(Function(form) form.ReportViewer1.LocalReport Is report)
        If owner Is Nothing Then Throw New InvalidOperationException("The report is not shown by an open main window.")

        Dim printJobs As List(Of InvoicePrintJob) = owner.GetQueuedPrintJobs()
        ' Branch settings are read once per batch, so a change saved while the batch runs applies
        ' only from the next call.
        Dim savedSettings As Dictionary(Of String, BranchPrintSettings) = PrintingSettingsRepository.GetBranchSettings()
        owner.StartProgress(printJobs.Count)

        For index As Integer = 0 To printJobs.Count - 1
            Dim job As InvoicePrintJob = printJobs(index)
            owner.Label4.Text = $"Printing {job.InvoiceNumber} ({index + 1} of {printJobs.Count})..."
            ' DoEvents lets the new status text paint and lets pending window messages run before
            ' this invoice's blocking load, render and print.
            Application.DoEvents()

            Try
                ' Each copy rendered below draws from the data loaded here, so the load must come
                ' before the copy loop.
                owner.LoadInvoiceForPrinting(job.InvoiceNumber, refreshPreview:=False)
                ' A branch with no saved row for this PC gets BranchPrintSettings.CreateDefault,
                ' so it still prints.
                Dim settings As BranchPrintSettings = PrintingSettingsRepository.ResolveBranchSettings(job.Branch, savedSettings)
                ' Queued is set before any page prints. A throw from here on, or from the load
                ' above, lands in the catch, which marks the invoice Failed instead of Printed.
                owner.MarkInvoiceAsQueued(job.InvoiceNumber, job.InvoiceDate, job.Branch)

                ' Each copy type gets a full render and a separate print job, named after the
                ' invoice and the copy. With no copy types nothing prints, yet the invoice is
                ' still marked Printed.
                For Each copyType As String In settings.GetCopyTypes()
                    ' The report must declare a Copy parameter; otherwise SetParameters throws and
                    ' the invoice is marked Failed.
                    report.SetParameters(New ReportParameter("Copy", copyType))
                    PrintPages(RenderPages(report, pageSettings), settings.PrinterName, pageSettings, job.InvoiceNumber & " " & copyType)
                Next

                owner.MarkInvoiceAsPrinted(job.InvoiceNumber, job.InvoiceDate, job.Branch)
            Catch ex As Exception
                ' Catching per invoice keeps one missing printer or render error from stopping the
                ' batch. Copies that printed before the throw stay printed.
                owner.MarkInvoiceAsFailed(job.InvoiceNumber, job.InvoiceDate, job.Branch)
                owner.Label4.Text = $"Printing failed for {job.InvoiceNumber}: {ex.Message}"
                Console.WriteLine($"Printing failed for {job.InvoiceNumber}: {ex.Message}")
            End Try

            ' Progress advances for failed invoices too, so the bar always ends at
            ' printJobs.Count.
            owner.AdvanceProgress()
        Next
    End Sub

    ''' <summary>Renders the report as one PNG image per page, sized to the page settings.</summary>
    Private Function RenderPages(report As LocalReport, pageSettings As PageSettings) As List(Of Stream)
        Dim pages As New List(Of Stream)()
        Dim paper As PaperSize = pageSettings.PaperSize
        ' PaperSize and Margins are in hundredths of an inch, and landscape swaps the paper's
        ' sides. For example, Letter (850 by 1100) in landscape gives PageWidth 11in and
        ' PageHeight 8.5in.
        Dim width As Integer = If(pageSettings.Landscape, paper.Height, paper.Width)
        Dim height As Integer = If(pageSettings.Landscape, paper.Width, paper.Height)
        Dim margins As Margins = pageSettings.Margins
        ' InvariantCulture keeps the decimal point in values such as 8.5in, whatever the machine's
        ' culture.
        Dim deviceInfo As String = String.Format(CultureInfo.InvariantCulture,
            "<DeviceInfo><OutputFormat>PNG</OutputFormat><PageWidth>{0}in</PageWidth><PageHeight>{1}in</PageHeight>" &
            "<MarginTop>{2}in</MarginTop><MarginLeft>{3}in</MarginLeft><MarginRight>{4}in</MarginRight><MarginBottom>{5}in</MarginBottom></DeviceInfo>",
            width / 100.0, height / 100.0, margins.Top / 100.0, margins.Left / 100.0, margins.Right / 100.0, margins.Bottom / 100.0)
        Dim warnings As Warning() = Nothing

        ' The callback runs once per rendered page, so pages fills in page order with one stream
        ' per page.
        report.Render("Image", deviceInfo,
                      Function(name, extension, encoding, mimeType, willSeek)
                          Dim page As New MemoryStream()
                          pages.Add(page)
                          Return page
                      End Function, warnings)

        For Each page As Stream In pages
            ' Rendering leaves each stream at its end; rewinding lets Image.FromStream read the
            ' page from the start.
            page.Position = 0
        Next
        Return pages
    End Function

    ''' <summary>Prints the rendered pages on the named printer ("" is the default printer).</summary>
    Private Sub PrintPages(pages As List(Of Stream), printerName As String, pageSettings As PageSettings, documentName As String)
        Dim images As List(Of Image) = pages.Select(Function(page) Image.FromStream(page)).ToList()
        ' This index is shared with the PrintPage handler, which raises it once per page printed.
        Dim pageIndex As Integer = 0

        Try
            Using document As New PrintDocument()
                document.DocumentName = documentName
                ' An empty or whitespace name keeps the PrintDocument's default printer.
                If Not String.IsNullOrWhiteSpace(printerName) Then
                    ' Mono fails with a NullReferenceException for a printer it does not know.
                    If Not PrinterSettings.InstalledPrinters.Cast(Of String)().Contains(printerName) Then Throw New InvalidOperationException($"The printer '{printerName}' is not installed.")
                    document.PrinterSettings.PrinterName = printerName
                End If
                ' IsValid catches a default printer that is missing or unusable. A named printer
                ' has already been checked against InstalledPrinters.
                If Not document.PrinterSettings.IsValid Then Throw New InvalidPrinterException(document.PrinterSettings)

                document.DefaultPageSettings.Landscape = pageSettings.Landscape
                document.DefaultPageSettings.Margins = pageSettings.Margins
                AddHandler document.PrintPage,
                    Sub(sender, e)
                        ' The image fills PageBounds, the whole sheet, because RenderPages already
                        ' drew the margins into it.
                        e.Graphics.DrawImage(images(pageIndex), e.PageBounds)
                        pageIndex += 1
                        ' HasMorePages stays True until the last image, so one job holds every
                        ' page of this copy.
                        e.HasMorePages = pageIndex < images.Count
                    End Sub
                ' StandardPrintController prints without the progress dialog that PrintDocument
                ' shows by default.
                document.PrintController = New StandardPrintController()
                document.Print()
            End Using
        Finally
            ' The images are disposed even when Print throws; the exception still reaches the
            ' catch in Print.
            For Each pageImage As Image In images
                pageImage.Dispose()
            Next
        End Try
    End Sub

End Module
