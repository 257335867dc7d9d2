' Stand-in for the LocalReport of the Microsoft ReportViewer WinForms control (a report renderer the package registry here
' does not serve): finds the RDLC among the loaded assemblies' resources, binds its data sets and parameters and renders
' plain text pages as images.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

Namespace Microsoft.Reporting.WinForms

    Public Class LocalReport
        Private _resource As String
        Private _definition As ReportDefinition
        Private ReadOnly _values As New Dictionary(Of String, ReportParameter)(StringComparer.Ordinal)

        Public ReadOnly Property DataSources As New ReportDataSourceCollection()

        ''' <summary>The manifest resource name of the RDLC, e.g. "QUAMEZO.InvPrinting.rdlc".</summary>
        Public Property ReportEmbeddedResource As String
            Get
                Return _resource
            End Get
            Set(value As String)
                If value <> _resource Then
                    _resource = value
                    _definition = Nothing
                    _values.Clear()
                End If
            End Set
        End Property

        Public Sub SetParameters(parameter As ReportParameter)
            SetParameters(New ReportParameter() {parameter})
        End Sub

        ''' <summary>Sets parameter values; a parameter the report does not declare is a LocalProcessingException.</summary>
        Public Sub SetParameters(parameters As IEnumerable(Of ReportParameter))
            Dim def = Definition()
            Dim list = If(parameters, Enumerable.Empty(Of ReportParameter)()).ToList()
            For Each p In list
                If p Is Nothing Then Throw New ArgumentNullException(NameOf(parameters))
                If def.FindParameter(p.Name) Is Nothing Then
                    Throw New LocalProcessingException(New InvalidOperationException(
                        $"An attempt was made to set a report parameter '{p.Name}' that is not defined in this report."))
                End If
            Next
            For Each p In list
                _values(p.Name) = p
            Next
        End Sub

        Public Function GetParameters() As ReportParameterInfoCollection
            Dim def = Definition()
            Dim infos As New List(Of ReportParameterInfo)
            For Each p In def.Parameters
                infos.Add(New ReportParameterInfo(p.Name, p.Prompt, p.Nullable, CurrentValues(p)))
            Next
            Return New ReportParameterInfoCollection(infos)
        End Function

        ''' <summary>Renders the report. Only the "Image" format: one image (PNG unless DeviceInfo's OutputFormat says BMP, JPEG, GIF
        ''' or TIFF) per page, each written to a stream that createStream hands out. DeviceInfo may give PageWidth, PageHeight,
        ''' Margin*, DpiX, DpiY, StartPage and EndPage.</summary>
        Public Sub Render(format As String, deviceInfo As String, createStream As CreateStreamCallback, ByRef warnings As Warning())
            If createStream Is Nothing Then Throw New ArgumentNullException(NameOf(createStream))
            Dim found As New List(Of Warning)
            Try
                If Not String.Equals(format, "Image", StringComparison.OrdinalIgnoreCase) Then
                    Throw New ArgumentOutOfRangeException(NameOf(format), format, "This report renderer only has the Image rendering extension.")
                End If
                Dim info = ParseDeviceInfo(deviceInfo)
                Dim def = Definition()
                Dim spec = DefaultPage(def)
                ApplySize(info, "PageWidth", spec.Width)
                ApplySize(info, "PageHeight", spec.Height)
                ApplySize(info, "MarginLeft", spec.MarginLeft)
                ApplySize(info, "MarginRight", spec.MarginRight)
                ApplySize(info, "MarginTop", spec.MarginTop)
                ApplySize(info, "MarginBottom", spec.MarginBottom)
                spec.DpiX = Number(info, "DpiX", 96)
                spec.DpiY = Number(info, "DpiY", spec.DpiX)

                Dim outFormat As ImageFormat = ImageFormat.Png
                Dim extension = "png", mime = "image/png"
                Select Case If(info.ContainsKey("OutputFormat"), info("OutputFormat").ToUpperInvariant(), "PNG")
                    Case "PNG"
                    Case "BMP" : outFormat = ImageFormat.Bmp : extension = "bmp" : mime = "image/bmp"
                    Case "JPEG", "JPG" : outFormat = ImageFormat.Jpeg : extension = "jpg" : mime = "image/jpeg"
                    Case "GIF" : outFormat = ImageFormat.Gif : extension = "gif" : mime = "image/gif"
                    Case "TIFF", "TIF" : outFormat = ImageFormat.Tiff : extension = "tif" : mime = "image/tiff"
                    Case Else
                        found.Add(New Warning("rsInvalidDeviceInfo", $"OutputFormat '{info("OutputFormat")}' cannot be drawn here; PNG is used instead.", "DeviceInfo", "Render", Severity.Warning))
                End Select

                Using layout As New ReportLayout(BuildContent(def, found), spec)
                    Dim first = CInt(Number(info, "StartPage", 1))
                    Dim last = CInt(Number(info, "EndPage", layout.PageCount))
                    If first <= 0 Then first = 1 : last = layout.PageCount
                    last = Math.Min(Math.Max(last, first), layout.PageCount)
                    For i = first - 1 To last - 1
                        Dim stream = createStream(If(i = 0, def.Name, def.Name & "_" & (i + 1)), extension, Nothing, mime, False)
                        If stream Is Nothing Then Throw New InvalidOperationException("CreateStreamCallback returned no stream.")
                        Using page = layout.DrawPage(i)
                            If outFormat.Equals(ImageFormat.Png) Then SavePng(page, stream) Else page.Save(stream, outFormat)
                        End Using
                        stream.Flush()
                    Next
                End Using
            Catch ex As LocalProcessingException
                Throw
            Catch ex As Exception
                Throw New LocalProcessingException(ex)
            Finally
                warnings = found.ToArray()
            End Try
        End Sub

        ''' <summary>Draws pages for the viewer control.</summary>
        Friend Function RenderForViewer(spec As PageSpec, ByRef pageCount As Integer) As Bitmap
            Try
                Using layout As New ReportLayout(BuildContent(Definition(), New List(Of Warning)), spec)
                    pageCount = layout.PageCount
                    Return layout.DrawPage(0)
                End Using
            Catch ex As LocalProcessingException
                Throw
            Catch ex As Exception
                Throw New LocalProcessingException(ex)
            End Try
        End Function

        ''' <summary>The page the report itself asks for (8.5 x 11 in where it does not say).</summary>
        Friend Function DefaultPage(Optional def As ReportDefinition = Nothing) As PageSpec
            If def Is Nothing Then def = Definition()
            Dim spec As New PageSpec()
            If def.PageWidth > 0 Then spec.Width = def.PageWidth
            If def.PageHeight > 0 Then spec.Height = def.PageHeight
            If def.MarginLeft >= 0 Then spec.MarginLeft = def.MarginLeft
            If def.MarginRight >= 0 Then spec.MarginRight = def.MarginRight
            If def.MarginTop >= 0 Then spec.MarginTop = def.MarginTop
            If def.MarginBottom >= 0 Then spec.MarginBottom = def.MarginBottom
            Return spec
        End Function

        ''' <summary>The parsed RDLC; fails as the real viewer does when it is not set or not found.</summary>
        Friend Function Definition() As ReportDefinition
            If _definition IsNot Nothing Then Return _definition
            If String.IsNullOrEmpty(_resource) Then
                Throw New LocalProcessingException(New InvalidOperationException(
                    "The report definition for report 'Report' has not been specified: LocalReport.ReportEmbeddedResource is not set."))
            End If
            Dim text As String = Nothing
            For Each asm In AppDomain.CurrentDomain.GetAssemblies()
                If asm.IsDynamic Then Continue For
                Try
                    If Not asm.GetManifestResourceNames().Contains(_resource) Then Continue For
                    Using s = asm.GetManifestResourceStream(_resource), reader As New StreamReader(s)
                        text = reader.ReadToEnd()
                    End Using
                    Exit For
                Catch ex As Exception When TypeOf ex Is NotSupportedException OrElse TypeOf ex Is FileNotFoundException
                End Try
            Next
            If text Is Nothing Then
                Throw New LocalProcessingException(New FileNotFoundException(
                    $"The report definition for report '{_resource}' has not been specified: no loaded assembly has an embedded resource of that name.", _resource))
            End If
            Dim name = _resource
            If name.EndsWith(".rdlc", StringComparison.OrdinalIgnoreCase) Then name = name.Substring(0, name.Length - 5)
            name = name.Substring(name.LastIndexOf("."c) + 1)
            Try
                _definition = ReportDefinition.Parse(name, text)
            Catch ex As Exception
                Throw New LocalProcessingException(New InvalidOperationException($"The definition of the report '{_resource}' is invalid. {ex.Message}", ex))
            End Try
            Return _definition
        End Function

        Private Function CurrentValues(p As ReportDefinition.ParameterDef) As IList(Of String)
            Dim setTo As ReportParameter = Nothing
            If _values.TryGetValue(p.Name, setTo) Then Return setTo.Values.Cast(Of String)().ToList()
            Return p.DefaultValues
        End Function

        Private Function BuildContent(def As ReportDefinition, warnings As List(Of Warning)) As ReportContent
            Dim content As New ReportContent With {.Title = def.Name}
            For Each p In def.Parameters
                Dim values = CurrentValues(p)
                If values Is Nothing OrElse (values.Count = 0 AndAlso Not p.Nullable) Then
                    If Not p.Nullable Then Throw New InvalidOperationException($"The '{p.Name}' parameter is missing a value")
                    values = New List(Of String)
                End If
                content.Parameters.Add(New KeyValuePair(Of String, String)(p.Name, String.Join(", ", values.Select(Function(v) If(v, "(null)")))))
            Next

            For Each ds In def.DataSets
                Dim source = DataSources.FirstOrDefault(Function(d) d.Name = ds.Name)
                If source Is Nothing Then
                    Throw New InvalidOperationException($"A data source instance has not been supplied for the data source '{ds.Name}'.")
                End If
                Dim section As New ReportContent.DataSetContent With {.Name = ds.Name}
                section.FieldNames.AddRange(ds.Fields.Select(Function(f) f.Key))
                Dim missing As New HashSet(Of String)
                For Each item In Rows(source.Value)
                    Dim cells(ds.Fields.Count - 1) As String
                    For i = 0 To ds.Fields.Count - 1
                        Dim value As Object = Nothing
                        If TryGetValue(item, ds.Fields(i).Value, value) Then
                            cells(i) = FormatValue(value)
                        Else
                            cells(i) = "#Error"
                            If missing.Add(ds.Fields(i).Key) Then
                                warnings.Add(New Warning("rsErrorReadingDataSetField", $"The dataset '{ds.Name}' contains a definition for the Field '{ds.Fields(i).Key}'. The data extension returned an error during reading the field.", ds.Fields(i).Key, "Field", Severity.Warning))
                            End If
                        End If
                    Next
                    section.Rows.Add(cells)
                Next
                content.DataSets.Add(section)
            Next
            Return content
        End Function

        Private Shared Iterator Function Rows(value As Object) As IEnumerable(Of Object)
            If value Is Nothing Then Return
            If TypeOf value Is IListSource Then value = DirectCast(value, IListSource).GetList()
            If TypeOf value Is IEnumerable AndAlso Not TypeOf value Is String Then
                For Each item In DirectCast(value, IEnumerable)
                    Yield item
                Next
            Else
                Yield value
            End If
        End Function

        Private Shared Function TryGetValue(item As Object, column As String, ByRef value As Object) As Boolean
            If item Is Nothing Then Return False
            Dim row As DataRow = If(TryCast(item, DataRowView)?.Row, TryCast(item, DataRow))
            If row IsNot Nothing Then
                If Not row.Table.Columns.Contains(column) Then Return False
                value = row(column)
                Return True
            End If
            Dim dict = TryCast(item, IDictionary)
            If dict IsNot Nothing Then
                If Not dict.Contains(column) Then Return False
                value = dict(column)
                Return True
            End If
            Dim prop = TypeDescriptor.GetProperties(item).Find(column, True)
            If prop Is Nothing Then Return False
            value = prop.GetValue(item)
            Return True
        End Function

        Private Shared Function FormatValue(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            If TypeOf value Is DateTime Then
                Dim d = DirectCast(value, DateTime)
                Return If(d.TimeOfDay = TimeSpan.Zero, d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), d.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture))
            End If
            Return Convert.ToString(value, CultureInfo.CurrentCulture).Trim()
        End Function

        Private Shared Function ParseDeviceInfo(deviceInfo As String) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If String.IsNullOrWhiteSpace(deviceInfo) Then Return result
            For Each e In XElement.Parse(deviceInfo).Elements()
                result(e.Name.LocalName) = e.Value.Trim()
            Next
            Return result
        End Function

        Private Shared Sub ApplySize(info As Dictionary(Of String, String), key As String, ByRef target As Single)
            If info.ContainsKey(key) Then target = ReportDefinition.Inches(info(key), target)
        End Sub

        Private Shared Function Number(info As Dictionary(Of String, String), key As String, fallback As Single) As Single
            Dim n As Single
            If info.ContainsKey(key) AndAlso Single.TryParse(info(key), NumberStyles.Float, CultureInfo.InvariantCulture, n) Then Return n
            Return fallback
        End Function
    End Class

End Namespace
