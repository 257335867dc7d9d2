' Stand-in for the page renderer of the Microsoft ReportViewer WinForms control (a report renderer the package registry
' here does not serve): lays the report out as plain text lines and draws pages with System.Drawing.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Namespace Microsoft.Reporting.WinForms

    ''' <summary>Page size and margins in inches, resolution in dots per inch.</summary>
    Friend Class PageSpec
        Public Width As Single = 8.5F, Height As Single = 11.0F
        Public MarginLeft As Single = 0.5F, MarginRight As Single = 0.5F, MarginTop As Single = 0.5F, MarginBottom As Single = 0.5F
        Public DpiX As Single = 96, DpiY As Single = 96
    End Class

    ''' <summary>What a report shows: its title, its parameters and, per data set, the listed fields of each row.</summary>
    Friend Class ReportContent
        Friend Class DataSetContent
            Public Name As String
            Public FieldNames As New List(Of String)
            Public Rows As New List(Of String())
        End Class

        Public Title As String
        Public Parameters As New List(Of KeyValuePair(Of String, String))
        Public DataSets As New List(Of DataSetContent)
    End Class

    Friend NotInheritable Class ReportLayout
        Implements IDisposable

        Private Class Run
            Public Text As String, Font As Font, Color As Color, X As Single, Width As Single
        End Class

        Private Class Line
            Public ReadOnly Runs As New List(Of Run)
            Public Height As Single
            Public IsRule As Boolean
        End Class

        Private Const MinMargin As Single = 0.25F
        Private ReadOnly _spec As PageSpec
        Private ReadOnly _title As String
        Private ReadOnly _fonts As New List(Of Font)
        Private ReadOnly _pages As New List(Of List(Of Line))
        Private ReadOnly _format As StringFormat
        Private ReadOnly _left, _top, _contentWidth, _contentBottom, _footerTop As Single
        Private ReadOnly _footerFont As Font
        Private _lines As New List(Of Line)

        Public Sub New(content As ReportContent, spec As PageSpec)
            _spec = spec
            _title = content.Title
            _format = New StringFormat(StringFormat.GenericTypographic)
            _format.FormatFlags = _format.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
            _format.Trimming = StringTrimming.EllipsisCharacter

            Dim family As FontFamily = FontFamily.GenericSansSerif
            Dim titleFont = NewFont(family, 14, FontStyle.Bold)
            Dim copyFont = NewFont(family, 11, FontStyle.Bold)
            Dim paramName = NewFont(family, 9, FontStyle.Bold)
            Dim paramValue = NewFont(family, 9, FontStyle.Regular)
            Dim headFont = NewFont(family, 10, FontStyle.Bold)
            Dim nameFont = NewFont(family, 7.5F, FontStyle.Bold)
            Dim valueFont = NewFont(family, 7.5F, FontStyle.Regular)
            Dim noteFont = NewFont(family, 7.5F, FontStyle.Italic)
            _footerFont = NewFont(family, 7, FontStyle.Regular)

            _left = Math.Max(spec.MarginLeft, MinMargin) * spec.DpiX
            Dim right = Math.Max(spec.MarginRight, MinMargin) * spec.DpiX
            _top = Math.Max(spec.MarginTop, MinMargin) * spec.DpiY
            Dim bottom = Math.Max(spec.MarginBottom, MinMargin) * spec.DpiY
            _contentWidth = Math.Max(spec.Width * spec.DpiX - _left - right, spec.DpiX)
            _footerTop = spec.Height * spec.DpiY - bottom - _footerFont.SizeInPoints / 72.0F * spec.DpiY * 1.3F
            _contentBottom = Math.Max(_footerTop - 0.1F * spec.DpiY, _top + spec.DpiY)

            Using scratch As New Bitmap(1, 1)
                scratch.SetResolution(spec.DpiX, spec.DpiY)
                Using g = Graphics.FromImage(scratch)
                    g.TextRenderingHint = TextRenderingHint.AntiAlias

                    Flow(g, {item(content.Title, titleFont, Color.Black)}, 0)
                    ' the Copy parameter first, on a line of its own; then the others
                    Dim others As New List(Of List(Of Run))
                    For Each p In content.Parameters
                        If String.Equals(p.Key, "Copy", StringComparison.OrdinalIgnoreCase) Then
                            Flow(g, {item(p.Value, copyFont, Color.Black)}, 0)
                        Else
                            others.Add(item(p.Key & ": ", paramName, Color.DimGray, p.Value, paramValue, Color.Black))
                        End If
                    Next
                    If others.Count > 0 Then Flow(g, others, 0.25F * spec.DpiX)
                    _lines.Add(New Line With {.Height = 0.08F * spec.DpiY})

                    For Each ds In content.DataSets
                        Flow(g, {item(ds.Name & " — " & ds.Rows.Count & If(ds.Rows.Count = 1, " row", " rows"), headFont, Color.Black)}, 0)
                        Rule()
                        If ds.Rows.Count = 0 Then Flow(g, {item("(no rows)", noteFont, Color.DimGray)}, 0)
                        For r = 0 To ds.Rows.Count - 1
                            Dim cells As New List(Of List(Of Run)) From {item("#" & (r + 1), nameFont, Color.SteelBlue)}
                            For c = 0 To ds.FieldNames.Count - 1
                                cells.Add(item(ds.FieldNames(c) & ": ", nameFont, Color.DimGray, ds.Rows(r)(c), valueFont, Color.Black))
                            Next
                            Flow(g, cells, 0.18F * spec.DpiX)
                            Rule()
                        Next
                        _lines.Add(New Line With {.Height = 0.15F * spec.DpiY})
                    Next
                End Using
            End Using

            ' pages: lines flow down the content area; a blank or rule line never starts a page
            Dim page As New List(Of Line)
            Dim y As Single = _top
            For Each ln In _lines
                If page.Count > 0 AndAlso y + ln.Height > _contentBottom Then
                    _pages.Add(page)
                    page = New List(Of Line)
                    y = _top
                End If
                If page.Count = 0 AndAlso (ln.IsRule OrElse ln.Runs.Count = 0) Then Continue For
                page.Add(ln)
                y += ln.Height
            Next
            If page.Count > 0 OrElse _pages.Count = 0 Then _pages.Add(page)
            _lines = Nothing
        End Sub

        ''' <summary>Runs kept together on one line: (text, font, color) triples.</summary>
        Private Shared Function Item(ParamArray parts As Object()) As List(Of Run)
            Dim runs As New List(Of Run)
            For i = 0 To parts.Length - 1 Step 3
                runs.Add(New Run With {.Text = CStr(parts(i)), .Font = CType(parts(i + 1), Font), .Color = CType(parts(i + 2), Color)})
            Next
            Return runs
        End Function

        Private Function NewFont(family As FontFamily, points As Single, style As FontStyle) As Font
            Dim f As New Font(family, points, style, GraphicsUnit.Point)
            _fonts.Add(f)
            Return f
        End Function

        Private Sub Rule()
            _lines.Add(New Line With {.IsRule = True, .Height = 0.06F * _spec.DpiY})
        End Sub

        ''' <summary>Places items (each a few runs kept together) left to right, wrapping onto new lines at the content width.</summary>
        Private Sub Flow(g As Graphics, items As IEnumerable(Of List(Of Run)), gap As Single)
            Dim line As New Line
            Dim x As Single = 0
            For Each runs In items
                Dim widths = runs.Select(Function(r) g.MeasureString(If(r.Text, ""), r.Font, PointF.Empty, _format).Width).ToList()
                Dim total = widths.Sum()
                If x > 0 AndAlso x + total > _contentWidth Then
                    _lines.Add(line)
                    line = New Line
                    x = 0
                End If
                For i = 0 To runs.Count - 1
                    Dim r = runs(i)
                    r.X = x
                    r.Width = Math.Min(widths(i) + 1, _contentWidth - x) ' an item wider than the page ends in an ellipsis
                    x += widths(i)
                    If r.Width > 0 Then line.Runs.Add(r)
                    line.Height = Math.Max(line.Height, r.Font.GetHeight(g) * 1.15F)
                Next
                x += gap
            Next
            If line.Runs.Count > 0 Then _lines.Add(line)
        End Sub

        Public ReadOnly Property PageCount As Integer
            Get
                Return _pages.Count
            End Get
        End Property

        Public Function DrawPage(index As Integer) As Bitmap
            Dim bmp As New Bitmap(Math.Max(1, CInt(Math.Round(_spec.Width * _spec.DpiX))), Math.Max(1, CInt(Math.Round(_spec.Height * _spec.DpiY))))
            bmp.SetResolution(_spec.DpiX, _spec.DpiY)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.TextRenderingHint = TextRenderingHint.AntiAlias
                g.SmoothingMode = SmoothingMode.None
                Dim y As Single = _top
                Using rulePen As New Pen(Color.LightGray, Math.Max(1.0F, _spec.DpiY / 96.0F))
                    For Each ln In _pages(index)
                        If ln.IsRule Then
                            Dim ry = y + ln.Height / 2
                            g.DrawLine(rulePen, _left, ry, _left + _contentWidth, ry)
                        End If
                        For Each r In ln.Runs
                            Using b As New SolidBrush(r.Color)
                                g.DrawString(r.Text, r.Font, b, New RectangleF(_left + r.X, y, r.Width, ln.Height), _format)
                            End Using
                        Next
                        y += ln.Height
                    Next
                End Using
                Using b As New SolidBrush(Color.Gray)
                    Dim footer = "Page " & (index + 1) & " of " & _pages.Count
                    Dim w = g.MeasureString(footer, _footerFont, PointF.Empty, _format).Width + 1
                    g.DrawString(_title, _footerFont, b, New RectangleF(_left, _footerTop, _contentWidth - w - 10, _footerFont.GetHeight(g) * 1.2F), _format)
                    g.DrawString(footer, _footerFont, b, New RectangleF(_left + _contentWidth - w, _footerTop, w, _footerFont.GetHeight(g) * 1.2F), _format)
                End Using
            End Using
            Return bmp
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each f In _fonts
                f.Dispose()
            Next
            _format.Dispose()
        End Sub
    End Class

End Namespace
