''' <summary>The Manual Reprint form: printed invoices go to history and come back in the next batch.</summary>
Public Class ReprintTests
    Inherits JobTest

    <Fact>
    Public Sub ASentInvoiceMovesToHistoryAndIsPrintedAgainInTheNextBatch()
        Dim mainWindow As Form1 = OpenMainWindow()
        ' The first cycle puts 100002 into batch 1, so there is a printed invoice to send back.
        mainWindow.Button1.PerformClick()
        Dim reprint As New Reprint()
        reprint.Show()

        ' A bare number is enough: the search lists the invoice under its zero-padded
        ' fifteen-character form.
        reprint.TextBox1.Text = "100002"
        reprint.Button1.PerformClick()
        Assert.Equal({"000000000100002"}, reprint.ListBox1.Items.Cast(Of Object)().Select(Function(item) item.ToString()))
        reprint.Button2.PerformClick()

        Assert.Empty(reprint.ListBox1.Items)
        Assert.Empty(Query("SELECT * FROM INVOICE_PRINTED_DETAILS WHERE Invoice = '000000000100002'").Rows)
        Dim history As DataTable = Query("SELECT BatchNumber, DateTimeDeleted FROM INVOICE_PRINTED_DETAILS_HISTORY WHERE Invoice = '000000000100002'")
        ' Two history rows match 100002's two detail lines, CETI10 and SVC-DELIV, and each carries
        ' a deletion time.
        Assert.Equal(2, history.Rows.Count)
        Assert.All(history.Rows.Cast(Of DataRow)(), Sub(row) Assert.False(IsDBNull(row("DateTimeDeleted"))))

        reprint.Close()
        ' Closing the form leaves the countdown running from 5 minutes. The next cycle then
        ' extracts 100002 anew, alone, into batch 2.
        Assert.True(mainWindow.Timer1.Enabled)
        Assert.Equal("5 Minutes", mainWindow.TextBox3.Text)
        mainWindow.Button1.PerformClick()

        Assert.Equal(2, CurrentBatch())
        Assert.Equal({"000000000100002"}, mainWindow.ListBox1.Items.Cast(Of Object)().Select(Function(item) item.ToString()))
        Assert.Equal("Printed", PrintStatuses()("000000000100002"))
    End Sub

    <Fact>
    Public Sub AnEmptyOrUnknownNumberIsNotListed()
        Dim reprint As New Reprint()
        reprint.Show()

        ' This click has an empty box. Only the text of its message is checked, because its
        ' caption is not pinned down.
        reprint.Button1.PerformClick()
        reprint.TextBox1.Text = "424242"
        reprint.Button1.PerformClick()

        Assert.Empty(reprint.ListBox1.Items)
        Assert.Equal(2, Dialogs.Count)
        Assert.EndsWith(": Please enter an invoice number.", Dialogs(0))
        Assert.Equal("Invoice Not Found: Invoice # not found in the system.", Dialogs(1))
    End Sub

End Class
