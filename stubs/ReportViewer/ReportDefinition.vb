' Stand-in for the RDLC reader of the Microsoft ReportViewer WinForms control (a report renderer the package registry here
' does not serve): keeps only the data sets, their fields, the parameters and the page size, whatever the RDL namespace.
Imports System.Globalization
Imports System.Xml.Linq

Namespace Microsoft.Reporting.WinForms

    Friend Class ReportDefinition
        Friend Class DataSetDef
            Public Name As String
            ''' <summary>(field name, column the data source must have); calculated fields (Value=...) are left out.</summary>
            Public ReadOnly Fields As New List(Of KeyValuePair(Of String, String))
        End Class

        Friend Class ParameterDef
            Public Name As String
            Public Prompt As String
            Public Nullable As Boolean
            Public AllowBlank As Boolean
            Public DefaultValues As List(Of String) ' Nothing when the report gives none
        End Class

        Public Name As String
        Public ReadOnly DataSets As New List(Of DataSetDef)
        Public ReadOnly Parameters As New List(Of ParameterDef)
        ' page size and margins in inches; 0 where the report does not say
        Public PageWidth As Single, PageHeight As Single
        Public MarginLeft As Single = -1, MarginRight As Single = -1, MarginTop As Single = -1, MarginBottom As Single = -1

        Public Function FindParameter(name As String) As ParameterDef
            Return Parameters.FirstOrDefault(Function(p) p.Name = name)
        End Function

        Public Shared Function Parse(name As String, xml As String) As ReportDefinition
            Dim doc = XDocument.Parse(xml)
            Dim root = doc.Root
            If root Is Nothing OrElse root.Name.LocalName <> "Report" Then Throw New FormatException("The root element is not <Report>.")
            Dim def As New ReportDefinition With {.Name = name}

            For Each ds In Child(root, "DataSets").Elements().Where(Function(e) e.Name.LocalName = "DataSet")
                Dim d As New DataSetDef With {.Name = CStr(ds.Attribute("Name"))}
                For Each f In Child(ds, "Fields").Elements().Where(Function(e) e.Name.LocalName = "Field")
                    Dim dataField = Child(f, "DataField")
                    If dataField.Name.LocalName = "DataField" Then d.Fields.Add(New KeyValuePair(Of String, String)(CStr(f.Attribute("Name")), dataField.Value.Trim()))
                Next
                def.DataSets.Add(d)
            Next

            For Each p In Child(root, "ReportParameters").Elements().Where(Function(e) e.Name.LocalName = "ReportParameter")
                Dim pd As New ParameterDef With {
                    .Name = CStr(p.Attribute("Name")),
                    .Prompt = Child(p, "Prompt").Value,
                    .Nullable = String.Equals(Child(p, "Nullable").Value.Trim(), "true", StringComparison.OrdinalIgnoreCase),
                    .AllowBlank = String.Equals(Child(p, "AllowBlank").Value.Trim(), "true", StringComparison.OrdinalIgnoreCase)}
                Dim defaults = Child(Child(p, "DefaultValue"), "Values")
                If defaults.Name.LocalName = "Values" Then
                    pd.DefaultValues = defaults.Elements().Where(Function(e) e.Name.LocalName = "Value").
                        Select(Function(e) If(e.Value.StartsWith("="), Literal(e.Value), e.Value)).ToList()
                End If
                def.Parameters.Add(pd)
            Next

            ' RDL 2010 and later keep the page under ReportSections/ReportSection/Page, 2005/2008 on the report itself
            Dim page = root.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = "Page")
            Dim holder = If(page, root)
            def.PageWidth = Inches(Child(holder, "PageWidth").Value, 0)
            def.PageHeight = Inches(Child(holder, "PageHeight").Value, 0)
            def.MarginLeft = Inches(Child(holder, "LeftMargin").Value, -1)
            def.MarginRight = Inches(Child(holder, "RightMargin").Value, -1)
            def.MarginTop = Inches(Child(holder, "TopMargin").Value, -1)
            def.MarginBottom = Inches(Child(holder, "BottomMargin").Value, -1)
            Return def
        End Function

        ''' <summary>The first child with that local name, or an empty placeholder element.</summary>
        Private Shared Function Child(parent As XElement, localName As String) As XElement
            Dim e = parent.Elements().FirstOrDefault(Function(x) x.Name.LocalName = localName)
            Return If(e, New XElement("none"))
        End Function

        ''' <summary>="text" or =123 gives its literal; other expressions are shown as written.</summary>
        Private Shared Function Literal(expression As String) As String
            Dim body = expression.Substring(1).Trim()
            If body.Length >= 2 AndAlso body.StartsWith("""") AndAlso body.EndsWith("""") Then Return body.Substring(1, body.Length - 2).Replace("""""", """")
            Return If(body.Length > 0 AndAlso Char.IsDigit(body(0)), body, expression)
        End Function

        ''' <summary>An RDL size (8.5in, 21cm, 210mm, 612pt, 51pc) in inches.</summary>
        Friend Shared Function Inches(size As String, fallback As Single) As Single
            If String.IsNullOrWhiteSpace(size) Then Return fallback
            Dim s = size.Trim().ToLowerInvariant()
            Dim units As New Dictionary(Of String, Single) From {{"in", 1.0F}, {"cm", 1 / 2.54F}, {"mm", 1 / 25.4F}, {"pt", 1 / 72.0F}, {"pc", 1 / 6.0F}}
            For Each u In units
                If s.EndsWith(u.Key) Then
                    Dim n As Single
                    If Single.TryParse(s.Substring(0, s.Length - u.Key.Length).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, n) Then Return n * u.Value
                    Return fallback
                End If
            Next
            Dim plain As Single
            If Single.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, plain) Then Return plain
            Return fallback
        End Function
    End Class

End Namespace
