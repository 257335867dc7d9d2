' Stand-in for the Microsoft ReportViewer WinForms control, which the package registry here does not serve: shows the
' first page of its local report, drawn by LocalReport, in a scrollable picture.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

Namespace Microsoft.Reporting.WinForms

    Public Enum DisplayMode
        Normal
        PrintLayout
    End Enum

    Public Class ServerReport
        Public Property BearerToken As String
    End Class

    Public Class ReportViewer
        Inherits UserControl

        Private ReadOnly _picture As New PictureBox With {.SizeMode = PictureBoxSizeMode.AutoSize, .Location = New Point(8, 8)}
        Private ReadOnly _status As New Label With {.Dock = DockStyle.Top, .AutoSize = True, .Padding = New Padding(4)}
        Private _pageSettings As PageSettings

        Public Sub New()
            Dim scroller As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = SystemColors.AppWorkspace}
            scroller.Controls.Add(_picture)
            Controls.Add(scroller)
            Controls.Add(_status)
        End Sub

        Public ReadOnly Property LocalReport As New LocalReport()
        Public ReadOnly Property ServerReport As New ServerReport()
        ''' <summary>
        ''' These six flags are only stored. This control has no toolbar, so unlike the real
        ''' ReportViewer they show or hide nothing.
        ''' </summary>
        Public Property ShowBackButton As Boolean = True
        Public Property ShowExportButton As Boolean = True
        Public Property ShowFindControls As Boolean = True
        Public Property ShowPrintButton As Boolean = True
        Public Property ShowRefreshButton As Boolean = True
        Public Property ShowStopButton As Boolean = True

        Public Sub SetDisplayMode(mode As DisplayMode)
            ' Print layout here only draws a border round the page picture, where the real control
            ' switches to a print preview of the report's pages.
            _picture.BorderStyle = If(mode = DisplayMode.PrintLayout, BorderStyle.FixedSingle, BorderStyle.None)
        End Sub

        Public Sub SetPageSettings(pageSettings As PageSettings)
            _pageSettings = pageSettings
        End Sub

        ' the page settings given to SetPageSettings, else the report's own
        Public Function GetPageSettings() As PageSettings
            If _pageSettings IsNot Nothing Then Return _pageSettings
            Dim page = LocalReport.ReportPage()
            Dim hundredths = Function(inches As Single) CInt(Math.Round(inches * 100))
            Return New PageSettings With {
                .PaperSize = New PaperSize("Report", hundredths(Math.Min(page.Width, page.Height)), hundredths(Math.Max(page.Width, page.Height))),
                .Landscape = page.Width > page.Height,
                .Margins = New Margins(hundredths(page.Left), hundredths(page.Right), hundredths(page.Top), hundredths(page.Bottom))}
        End Function

        ' the first page on the page settings' paper; a failure is shown in the control
        Public Sub RefreshReport()
            Try
                Dim page = LocalReport.ReportPage()
                If _pageSettings IsNot Nothing Then
                    Try ' asking for the paper size fails when there is no printer: then the report's page is kept
                        page.Width = _pageSettings.PaperSize.Width / 100.0F
                        page.Height = _pageSettings.PaperSize.Height / 100.0F
                    Catch ex As Exception
                    End Try
                    If _pageSettings.Landscape = (page.Width < page.Height) Then
                        Dim w = page.Width : page.Width = page.Height : page.Height = w
                    End If
                    With _pageSettings.Margins
                        page.Left = .Left / 100.0F : page.Right = .Right / 100.0F : page.Top = .Top / 100.0F : page.Bottom = .Bottom / 100.0F
                    End With
                End If
                Dim pages = LocalReport.DrawPages(page, New List(Of Warning))
                ShowImage(pages(0))
                ' Pages after the first are thrown away, so unlike the real control there is no
                ' way to page through a longer report.
                For Each extra In pages.Skip(1)
                    extra.Dispose()
                Next
                _status.Text = "Page 1 of " & pages.Count
            Catch ex As Exception
                ShowImage(Nothing)
                _status.Text = "An error occurred during local report processing. " & If(TryCast(ex, LocalProcessingException)?.InnerException, ex).Message
            End Try
        End Sub

        Public Sub Clear()
            ShowImage(Nothing)
            _status.Text = ""
        End Sub

        Private Sub ShowImage(image As Image)
            Dim old = _picture.Image
            _picture.Image = image
            old?.Dispose()
        End Sub
    End Class

End Namespace
