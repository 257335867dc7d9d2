' Stand-in for the small types of the Microsoft ReportViewer WinForms control (a report renderer the package registry here
' does not serve): data sources, parameters, warnings, exceptions and the stream callback.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.IO
Imports System.Text

Namespace Microsoft.Reporting.WinForms

    Public Enum DisplayMode
        Normal
        PrintLayout
    End Enum

    Public Enum Severity
        Warning
        [Error]
    End Enum

    ''' <summary>Called once per rendered stream (one per page for the Image format); the renderer writes into the stream it returns.</summary>
    Public Delegate Function CreateStreamCallback(name As String, extension As String, encoding As Encoding, mimeType As String, willSeek As Boolean) As Stream

    Public Class ReportDataSource
        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Sub New(name As String, value As Object)
            Me.Name = name
            Me.Value = value
        End Sub

        Public Property Name As String
        ''' <summary>A BindingSource, DataTable, DataView, IListSource or any IEnumerable of rows.</summary>
        Public Property Value As Object
    End Class

    Public Class ReportDataSourceCollection
        Inherits Collection(Of ReportDataSource)

        Default Public Overloads ReadOnly Property Item(name As String) As ReportDataSource
            Get
                For Each ds In Me
                    If String.Equals(ds.Name, name, StringComparison.Ordinal) Then Return ds
                Next
                Return Nothing
            End Get
        End Property
    End Class

    Public Class ReportParameter
        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Sub New(name As String, value As String)
            Me.Name = name
            Values.Add(value)
        End Sub

        Public Sub New(name As String, values As String())
            Me.Name = name
            If values IsNot Nothing Then Me.Values.AddRange(values)
        End Sub

        Public Sub New(name As String, value As String, visible As Boolean)
            Me.New(name, value)
            Me.Visible = visible
        End Sub

        Public Property Name As String
        Public ReadOnly Property Values As New StringCollection()
        Public Property Visible As Boolean = True
    End Class

    Public Class ReportParameterInfo
        Friend Sub New(name As String, prompt As String, nullable As Boolean, values As IList(Of String))
            Me.Name = name
            Me.Prompt = prompt
            Me.Nullable = nullable
            Me.Values = values
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Prompt As String
        Public ReadOnly Property Nullable As Boolean
        ''' <summary>The value set with SetParameters, else the report's default value(s).</summary>
        Public ReadOnly Property Values As IList(Of String)
    End Class

    Public Class ReportParameterInfoCollection
        Inherits ReadOnlyCollection(Of ReportParameterInfo)

        Friend Sub New(list As IList(Of ReportParameterInfo))
            MyBase.New(list)
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As ReportParameterInfo
            Get
                For Each p In Me
                    If p.Name = name Then Return p
                Next
                Return Nothing
            End Get
        End Property
    End Class

    Public Class ServerReport
        Public Property BearerToken As String
    End Class

    Public Class Warning
        Friend Sub New(code As String, message As String, objectName As String, objectType As String, severity As Severity)
            Me.Code = code
            Me.Message = message
            Me.ObjectName = objectName
            Me.ObjectType = objectType
            Me.Severity = severity
        End Sub

        Public ReadOnly Property Code As String
        Public ReadOnly Property Message As String
        Public ReadOnly Property ObjectName As String
        Public ReadOnly Property ObjectType As String
        Public ReadOnly Property Severity As Severity

        Public Overrides Function ToString() As String
            Return Code & ": " & Message
        End Function
    End Class

    Public Class ReportViewerException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    ''' <summary>Any failure while processing a local report; InnerException says what went wrong.</summary>
    Public Class LocalProcessingException
        Inherits ReportViewerException

        Public Sub New(inner As Exception)
            MyBase.New("An error occurred during local report processing.", inner)
        End Sub

        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class ReportErrorEventArgs
        Inherits EventArgs

        Public Sub New(exception As Exception)
            Me.Exception = exception
        End Sub

        Public ReadOnly Property Exception As Exception
        Public Property Handled As Boolean
    End Class

    Public Delegate Sub ReportErrorEventHandler(sender As Object, e As ReportErrorEventArgs)

End Namespace
