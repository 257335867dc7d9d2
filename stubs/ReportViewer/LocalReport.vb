' Stand-in for the LocalReport of the Microsoft ReportViewer WinForms control, which the package registry here does not
' serve: draws the RDLC's Copy parameter, then each data-set row's fields, as plain text on PNG pages.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Namespace Microsoft.Reporting.WinForms

    Public Delegate Function CreateStreamCallback(name As String, extension As String, encoding As Encoding, mimeType As String, willSeek As Boolean) As Stream

    Public Class ReportDataSource
        Public Property Name As String
        ' a BindingSource, DataTable, DataView or any IEnumerable of rows
        Public Property Value As Object
    End Class

    Public Class ReportParameter
        Public Sub New(name As String, ParamArray values As String())
            Me.Name = name
            Me.Values.AddRange(values)
        End Sub

        Public Property Name As String
        Public ReadOnly Property Values As New StringCollection()
    End Class

    Public Class ReportParameterInfo
        Public ReadOnly Property Name As String
        Public ReadOnly Property Values As IList(Of String)

        Friend Sub New(name As String, values As IList(Of String))
            Me.Name = name
            Me.Values = values
        End Sub
    End Class

    Public Class ReportParameterInfoCollection
        Inherits KeyedCollection(Of String, ReportParameterInfo)

        Protected Overrides Function GetKeyForItem(item As ReportParameterInfo) As String
            Return item.Name
        End Function
    End Class

    Public Class Warning
        Public ReadOnly Property Code As String
        Public ReadOnly Property Message As String

        Friend Sub New(code As String, message As String)
            Me.Code = code
            Me.Message = message
        End Sub
    End Class

    Public Class LocalProcessingException
        Inherits Exception

        Public Sub New(inner As Exception)
            MyBase.New("An error occurred during local report processing.", inner)
        End Sub
    End Class

    Friend Class PageSpec ' inches
        Public Width, Height, Left, Right, Top, Bottom As Single
    End Class

    Public Class LocalReport
        Private Const Dpi As Single = 96, MinMargin As Single = 0.25F ' printers cannot print at the paper's edge
        Private _resource As String
        Private _rdl As XElement
        Private ReadOnly _values As New Dictionary(Of String, IList(Of String))

        Public ReadOnly Property DataSources As New Collection(Of ReportDataSource)()

        ' the RDLC's manifest resource name in one of the loaded assemblies, e.g. "QUAMEZO.InvPrinting.rdlc"
        Public Property ReportEmbeddedResource As String
            Get
                Return _resource
            End Get
            Set(value As String)
                If value = _resource Then Return
                _resource = value
                _rdl = Nothing
                _values.Clear()
            End Set
        End Property

        Public Sub SetParameters(parameter As ReportParameter)
            SetParameters({parameter})
        End Sub

        Public Sub SetParameters(parameters As IEnumerable(Of ReportParameter))
            Dim declared = ParameterNames()
            For Each p In parameters
                If Not declared.Contains(p.Name) Then Throw New LocalProcessingException(New InvalidOperationException(
                    $"An attempt was made to set a report parameter '{p.Name}' that is not defined in this report."))
            Next
            For Each p In parameters
                _values(p.Name) = p.Values.Cast(Of String)().ToList()
            Next
        End Sub

        Public Function GetParameters() As ReportParameterInfoCollection
            Dim infos As New ReportParameterInfoCollection()
            For Each name In ParameterNames()
                infos.Add(New ReportParameterInfo(name, If(_values.ContainsKey(name), _values(name), New List(Of String))))
            Next
            Return infos
        End Function

        ' only Image as PNG, one stream per page; deviceInfo may give PageWidth, PageHeight and Margin*
        Public Sub Render(format As String, deviceInfo As String, createStream As CreateStreamCallback, ByRef warnings As Warning())
            Dim found As New List(Of Warning)
            Try
                Dim info = XElement.Parse(If(deviceInfo, "<DeviceInfo/>"))
                ' Without an OutputFormat this draws PNG, whereas ReportViewer's Image renderer
                ' then gives TIFF. Any other format or output throws here, while ReportViewer also
                ' renders PDF, Excel, Word and other image types.
                Dim output = If(info.Element("OutputFormat")?.Value, "PNG")
                If Not String.Equals(format, "Image", StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(output, "PNG", StringComparison.OrdinalIgnoreCase) Then
                    Throw New NotSupportedException($"Only the Image format as PNG is drawn here, not {format} {output}.")
                End If
                Dim page = ReportPage()
                page.Width = Inches(info.Element("PageWidth")?.Value, page.Width)
                page.Height = Inches(info.Element("PageHeight")?.Value, page.Height)
                page.Left = Inches(info.Element("MarginLeft")?.Value, page.Left)
                page.Right = Inches(info.Element("MarginRight")?.Value, page.Right)
                page.Top = Inches(info.Element("MarginTop")?.Value, page.Top)
                page.Bottom = Inches(info.Element("MarginBottom")?.Value, page.Bottom)
                Dim pages = DrawPages(page, found)
                For i = 0 To pages.Count - 1
                    Using pages(i)
                        pages(i).Save(createStream(_resource & "_" & (i + 1), "png", Nothing, "image/png", False), ImageFormat.Png)
                    End Using
                Next
            Catch ex As Exception When Not TypeOf ex Is LocalProcessingException
                Throw New LocalProcessingException(ex)
            Finally
                warnings = found.ToArray()
            End Try
        End Sub

        Private Function Rdl() As XElement
            If _rdl IsNot Nothing Then Return _rdl
            Dim holder = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) Not a.IsDynamic AndAlso a.GetManifestResourceNames().Contains(_resource))
            If holder Is Nothing Then Throw New LocalProcessingException(New FileNotFoundException(
                $"The report definition for report '{_resource}' has not been specified: no loaded assembly has an embedded resource of that name."))
            Try
                Using s = holder.GetManifestResourceStream(_resource)
                    _rdl = XDocument.Load(s).Root
                End Using
            Catch ex As Exception
                Throw New LocalProcessingException(ex)
            End Try
            Return _rdl
        End Function

        ' elements in the RDL namespace of the report, whatever its version
        Private Function Find(within As XElement, name As String) As IEnumerable(Of XElement)
            Return within.Descendants(Rdl().Name.Namespace + name)
        End Function

        Private Function ParameterNames() As List(Of String)
            Return Find(Rdl(), "ReportParameter").Select(Function(p) CStr(p.Attribute("Name"))).ToList()
        End Function

        ' RDL 2008 and later keep the page size in a Page element, 2005 on the report itself
        Friend Function ReportPage() As PageSpec
            Dim holder = If(Find(Rdl(), "Page").FirstOrDefault(), Rdl())
            Dim size = Function(name As String, fallback As Single) Inches(holder.Element(Rdl().Name.Namespace + name)?.Value, fallback)
            Return New PageSpec With {.Width = size("PageWidth", 8.5F), .Height = size("PageHeight", 11), .Left = size("LeftMargin", 0.5F),
                                      .Right = size("RightMargin", 0.5F), .Top = size("TopMargin", 0.5F), .Bottom = size("BottomMargin", 0.5F)}
        End Function

        Private Shared Function Inches(size As String, fallback As Single) As Single
            Dim m = Regex.Match(If(size, ""), "^\s*([0-9.]+)\s*(in|cm|mm|pt)?\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Return fallback
            Dim n = Single.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture)
            Select Case m.Groups(2).Value.ToLowerInvariant()
                Case "cm" : Return n / 2.54F
                Case "mm" : Return n / 25.4F
                Case "pt" : Return n / 72
                Case Else : Return n
            End Select
        End Function

        ' the Copy parameter's value, then per row "#n" and "Field: value" items
        Private Function Content(warnings As List(Of Warning)) As (Copy As String, Rows As List(Of List(Of String)))
            For Each name In ParameterNames()
                ' Every declared parameter must have been set through SetParameters, because a
                ' DefaultValue in the RDLC is not read here, unlike ReportViewer, which uses it.
                If Not _values.ContainsKey(name) OrElse _values(name).Count = 0 Then Throw New InvalidOperationException($"The '{name}' parameter is missing a value")
            Next
            Dim copy = If(_values.ContainsKey("Copy"), String.Join(", ", _values("Copy")), "")
            Dim rows As New List(Of List(Of String))
            Dim ns = Rdl().Name.Namespace
            For Each ds In Find(Rdl(), "DataSet")
                Dim dsName = CStr(ds.Attribute("Name"))
                Dim source = DataSources.FirstOrDefault(Function(d) d.Name = dsName)
                If source Is Nothing Then Throw New InvalidOperationException($"A data source instance has not been supplied for the data source '{dsName}'.")
                ' calculated fields (Value instead of DataField) are left out
                Dim fields = Find(ds, "Field").Where(Function(f) f.Element(ns + "DataField") IsNot Nothing).ToList()
                Dim missing As New HashSet(Of String)
                Dim list = If(TryCast(source.Value, IListSource)?.GetList(), source.Value)
                For Each item In If(TryCast(list, IEnumerable), New Object() {list})
                    Dim cells As New List(Of String) From {"#" & (rows.Count + 1)}
                    Dim props = TypeDescriptor.GetProperties(item) ' a DataRowView's properties are its columns
                    For Each f In fields
                        Dim name = CStr(f.Attribute("Name"))
                        Dim prop = props.Find(f.Element(ns + "DataField").Value.Trim(), True)
                        If prop Is Nothing AndAlso missing.Add(name) Then warnings.Add(New Warning("rsErrorReadingDataSetField",
                            $"The dataset '{dsName}' contains a definition for the Field '{name}'. The data extension returned an error during reading the field."))
                        cells.Add(name & ": " & If(prop Is Nothing, "#Error", FormatValue(prop.GetValue(item))))
                    Next
                    rows.Add(cells)
                Next
            Next
            Return (copy, rows)
        End Function

        Private Shared Function FormatValue(value As Object) As String
            If TypeOf value Is DateTime Then
                Dim d = CDate(value)
                ' Dates and other values ignore the RDLC's Format and Language properties, which
                ' ReportViewer applies.
                Return d.ToString(If(d.TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm"), CultureInfo.InvariantCulture)
            End If
            Return Convert.ToString(If(TypeOf value Is DBNull, "", value), CultureInfo.CurrentCulture).Trim()
        End Function

        ' items flow left to right in lines, wrapping at the margin; lines flow down the pages
        Friend Function DrawPages(page As PageSpec, warnings As List(Of Warning)) As List(Of Bitmap)
            ' The RDLC's body, tables, text boxes, expressions, page header and page footer are
            ' never drawn; only the Copy value as a heading and each row's fields as plain text
            ' are. ReportViewer lays the report out as designed.
            Dim c = Content(warnings)
            Dim w = CInt(page.Width * Dpi), h = CInt(page.Height * Dpi)
            ' Margins below a quarter inch are raised to a quarter inch here, whatever deviceInfo
            ' or the RDLC says, while ReportViewer keeps the given margins.
            Dim left = Math.Max(page.Left, MinMargin) * Dpi, top = Math.Max(page.Top, MinMargin) * Dpi
            Dim width = w - left - Math.Max(page.Right, MinMargin) * Dpi
            Dim footerTop = h - Math.Max(page.Bottom, MinMargin) * Dpi - 14
            Dim bitmaps As New List(Of Bitmap)
            Using heading As New Font(FontFamily.GenericSansSerif, 11, FontStyle.Bold), text As New Font(FontFamily.GenericSansSerif, 7.5F),
                  format As New StringFormat(StringFormat.GenericTypographic), scratch As New Bitmap(1, 1), measure = Graphics.FromImage(scratch)
                format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap Or StringFormatFlags.MeasureTrailingSpaces
                format.Trimming = StringTrimming.EllipsisCharacter ' an item wider than the page ends in "..."

                ' a line is a font and its items' (text, x); a line without items is a rule between rows
                Dim lines As New List(Of (Font As Font, Items As List(Of (Text As String, X As Single))))
                lines.Add((heading, New List(Of (String, Single)) From {(c.Copy, 0)}))
                For Each row In c.Rows
                    Dim x As Single = width
                    For Each cell In row
                        Dim cw = measure.MeasureString(cell, text, PointF.Empty, format).Width + 12
                        If x > 0 AndAlso x + cw > width Then
                            lines.Add((text, New List(Of (String, Single))))
                            x = 0
                        End If
                        lines.Last().Items.Add((cell, x))
                        x += cw
                    Next
                    lines.Add((text, Nothing))
                Next

                Dim y As Single = footerTop
                Dim g As Graphics = Nothing
                For Each line In lines
                    Dim lh = If(line.Items Is Nothing, 5, line.Font.GetHeight(measure) * 1.15F)
                    If y + lh > footerTop - 4 Then
                        If line.Items Is Nothing Then Continue For ' no page starts with a rule
                        g?.Dispose()
                        Dim bmp As New Bitmap(w, h)
                        bmp.SetResolution(Dpi, Dpi)
                        bitmaps.Add(bmp)
                        g = Graphics.FromImage(bmp)
                        g.Clear(Color.White)
                        y = top
                    End If
                    If line.Items Is Nothing Then
                        g.DrawLine(Pens.LightGray, left, y + 2, left + width, y + 2)
                    Else
                        For Each item In line.Items
                            g.DrawString(item.Text, line.Font, Brushes.Black, New RectangleF(left + item.X, y, width - item.X, lh), format)
                        Next
                    End If
                    y += lh
                Next
                g?.Dispose()

                For i = 0 To bitmaps.Count - 1
                    Using pg = Graphics.FromImage(bitmaps(i))
                        ' This page-count footer comes from the stub itself; ReportViewer draws
                        ' only what the report's own page footer holds.
                        Dim footer = $"Page {i + 1} of {bitmaps.Count}"
                        pg.DrawString(footer, text, Brushes.Gray, left + width - measure.MeasureString(footer, text, PointF.Empty, format).Width, footerTop, format)
                    End Using
                Next
            End Using
            Return bitmaps
        End Function
    End Class

End Namespace
