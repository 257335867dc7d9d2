''' <summary>
''' Holds one invoice's number, date and branch for printing, and renders it as text from the
''' number, plus the branch when one is set.
''' </summary>
Public Class InvoicePrintJob
    Public Property InvoiceNumber As String
    Public Property InvoiceDate As Date
    Public Property Branch As String

    Public Sub New(invoiceNumber As String, invoiceDate As Date, branch As String)
        Me.InvoiceNumber = invoiceNumber
        Me.InvoiceDate = invoiceDate
        Me.Branch = branch
    End Sub

    Public Overrides Function ToString() As String
        ' A null, empty or whitespace-only Branch yields just the number; number "A1" with branch
        ' "North" yields "A1 - North".
        Return If(String.IsNullOrWhiteSpace(Branch), InvoiceNumber, $"{InvoiceNumber} - {Branch}")
    End Function
End Class
