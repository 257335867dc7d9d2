' Stand-in for the Microsoft ReportViewer WinForms control (a report renderer the package registry here does not serve):
' shows the first page of the local report, drawn as plain text, in a scrollable picture.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

Namespace Microsoft.Reporting.WinForms

    Public Class ReportViewer
        Inherits UserControl

        Private ReadOnly _scroller As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = SystemColors.AppWorkspace}
        Private ReadOnly _picture As New PictureBox With {.SizeMode = PictureBoxSizeMode.AutoSize, .Location = New Point(0, 0)}
        Private ReadOnly _status As New Label With {.Dock = DockStyle.Top, .Height = 22, .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(4, 0, 0, 0)}
        Private _pageSettings As PageSettings
        Private _displayMode As DisplayMode = DisplayMode.Normal

        Public Event ReportError As ReportErrorEventHandler

        Public Sub New()
            _scroller.Controls.Add(_picture)
            Controls.Add(_scroller)
            Controls.Add(_status)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property LocalReport As New LocalReport()

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property ServerReport As New ServerReport()

        Public Property ShowBackButton As Boolean = True
        Public Property ShowExportButton As Boolean = True
        Public Property ShowFindControls As Boolean = True
        Public Property ShowPrintButton As Boolean = True
        Public Property ShowRefreshButton As Boolean = True
        Public Property ShowStopButton As Boolean = True

        Public ReadOnly Property DisplayMode As DisplayMode
            Get
                Return _displayMode
            End Get
        End Property

        Public Sub SetDisplayMode(mode As DisplayMode)
            _displayMode = mode
        End Sub

        Public Sub SetPageSettings(pageSettings As PageSettings)
            _pageSettings = pageSettings
        End Sub

        ''' <summary>The page settings given to SetPageSettings, else ones made from the report's page size and margins.</summary>
        Public Function GetPageSettings() As PageSettings
            If _pageSettings IsNot Nothing Then Return _pageSettings
            Dim spec As New PageSpec()
            Try
                spec = LocalReport.DefaultPage()
            Catch ex As LocalProcessingException
            End Try
            Dim ps As New PageSettings()
            Dim landscape = spec.Width > spec.Height
            ps.PaperSize = New PaperSize("Report", CInt(Math.Round(Math.Min(spec.Width, spec.Height) * 100)), CInt(Math.Round(Math.Max(spec.Width, spec.Height) * 100)))
            ps.Landscape = landscape
            ps.Margins = New Margins(CInt(spec.MarginLeft * 100), CInt(spec.MarginRight * 100), CInt(spec.MarginTop * 100), CInt(spec.MarginBottom * 100))
            Return ps
        End Function

        ''' <summary>Processes the local report and shows its first page; a failure is shown in the control (and raised as ReportError), as the real viewer does.</summary>
        Public Sub RefreshReport()
            Try
                Dim spec = ViewerPage()
                Dim count As Integer
                Dim page = LocalReport.RenderForViewer(spec, count)
                ShowImage(Decorate(page))
                page.Dispose()
                _status.Text = "Page 1 of " & count
            Catch ex As LocalProcessingException
                Dim args As New ReportErrorEventArgs(ex)
                RaiseEvent ReportError(Me, args)
                Dim message = ex.Message
                Dim inner = ex.InnerException
                While inner IsNot Nothing
                    message &= Environment.NewLine & "  " & inner.Message
                    inner = inner.InnerException
                End While
                ShowImage(ErrorImage(message))
                _status.Text = ""
            End Try
        End Sub

        ''' <summary>Empties the control.</summary>
        Public Sub Clear()
            ShowImage(Nothing)
            _status.Text = ""
        End Sub

        Private Sub ShowImage(image As Image)
            Dim old = _picture.Image
            _picture.Image = image
            If old IsNot Nothing Then old.Dispose()
        End Sub

        ''' <summary>The page to preview: the page settings when set, else the report's own, at screen resolution.</summary>
        Private Function ViewerPage() As PageSpec
            Dim spec = LocalReport.DefaultPage()
            If _pageSettings IsNot Nothing Then
                Try
                    Dim paper = _pageSettings.PaperSize
                    If paper IsNot Nothing AndAlso paper.Width > 0 AndAlso paper.Height > 0 Then
                        spec.Width = paper.Width / 100.0F
                        spec.Height = paper.Height / 100.0F
                    End If
                Catch ex As Exception
                    ' no printer to ask for a paper size: keep the report's
                End Try
                Dim landscape = False
                Try
                    landscape = _pageSettings.Landscape
                Catch ex As Exception
                End Try
                If landscape = (spec.Width < spec.Height) Then
                    Dim w = spec.Width : spec.Width = spec.Height : spec.Height = w
                End If
                Dim m = _pageSettings.Margins
                If m IsNot Nothing Then
                    spec.MarginLeft = m.Left / 100.0F : spec.MarginRight = m.Right / 100.0F
                    spec.MarginTop = m.Top / 100.0F : spec.MarginBottom = m.Bottom / 100.0F
                End If
            End If
            Using g = CreateGraphics()
                spec.DpiX = g.DpiX
                spec.DpiY = g.DpiY
            End Using
            Return spec
        End Function

        ''' <summary>Print layout shows the page on a grey desk with a border and shadow; normal shows the bare page.</summary>
        Private Function Decorate(page As Bitmap) As Bitmap
            Dim pad = If(_displayMode = DisplayMode.PrintLayout, 12, 0)
            Dim result As New Bitmap(page.Width + 2 * pad, page.Height + 2 * pad)
            Using g = Graphics.FromImage(result)
                g.Clear(If(pad > 0, SystemColors.AppWorkspace, Color.White))
                If pad > 0 Then
                    Using shadow As New SolidBrush(Color.FromArgb(90, 0, 0, 0))
                        g.FillRectangle(shadow, pad + 4, pad + 4, page.Width, page.Height)
                    End Using
                End If
                g.DrawImageUnscaled(page, pad, pad)
                If pad > 0 Then g.DrawRectangle(Pens.Black, pad - 1, pad - 1, page.Width + 1, page.Height + 1)
            End Using
            Return result
        End Function

        Private Function ErrorImage(message As String) As Bitmap
            Dim size As New Size(Math.Max(ClientSize.Width - 20, 300), 120)
            Dim bmp As New Bitmap(size.Width, size.Height)
            Using g = Graphics.FromImage(bmp), f As New Font(FontFamily.GenericSansSerif, 9)
                g.Clear(Color.White)
                g.DrawString(message, f, Brushes.Black, New RectangleF(6, 6, size.Width - 12, size.Height - 12))
            End Using
            Return bmp
        End Function
    End Class

End Namespace
