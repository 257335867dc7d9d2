' Checks typed invoice numbers against the printed-details table and collects the matches in
' ListBox1. On confirmation, each listed invoice's rows are copied into the history table with a
' deletion timestamp and then deleted from the printed-details table. Both buttons share one
' connection plus the command and reader fields, opening the connection only when it is closed.
' Closing the form hands control back to Form1 by resetting its countdown and restarting its
' timer.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class Reprint

    ''' <summary>
    ''' One connection serves both database handlers; each handler opens it if closed and closes it
    ''' after its commands.
    ''' </summary>
    Public objcon As New SqlClient.SqlConnection(My.Settings.ReprintConnection)
    Public dr As SqlDataReader
    Public com As SqlCommand

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If String.IsNullOrWhiteSpace(TextBox1.Text) Then
            MsgBox("Please enter an invoice number.", MsgBoxStyle.Information)
            Exit Sub
        End If

        If objcon.State = ConnectionState.Closed Then objcon.Open()

        com = New SqlCommand("SELECT Invoice
    FROM [BRADERIX].[dbo].[INVOICE_PRINTED_DETAILS]
    where Invoice = @Invoice", objcon)
        ' The lookup compares against zero-padded numbers, so "123" becomes "000000000000123" (12
        ' zeros plus 3 digits). Input already 15 characters or longer passes unchanged.
        com.Parameters.AddWithValue("@Invoice", TextBox1.Text.PadLeft(15, "0"c))
        dr = com.ExecuteReader
        ' Read moves to the first matching row so dr.Item(0) can be read below, while HasRows
        ' reports whether any row matched at all.
        dr.Read()

        Dim invoiceFound As Boolean = False

        If dr.HasRows Then
            ' Each entry is selected in turn to compare it, so the last entry stays selected
            ' afterwards. The exact string match works because stored entries come from the
            ' database, not raw input.
            For i As Integer = 0 To ListBox1.Items.Count - 1
                ListBox1.SelectedIndex = i
                If ListBox1.SelectedItem.ToString = dr.Item(0).ToString Then
                    invoiceFound = True
                End If
            Next

            If Not invoiceFound Then
                ' The database's padded value is added rather than the typed text, so "123" and
                ' "0123" are caught as the same invoice.
                ListBox1.Items.Add(dr.Item(0).ToString)
                UpdateInvoiceCount()
                TextBox1.Clear()
                TextBox1.Focus()
                MsgBox("Invoice added successfully.", MsgBoxStyle.Information, "Success")
            Else
                MsgBox("Invoice already in the list.", MsgBoxStyle.Information)
            End If
        Else
            MsgBox("Invoice # not found in the system.", MsgBoxStyle.Critical, "Invoice Not Found")
        End If

        objcon.Close()
        dr.Close()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        ' Selecting each entry makes SelectedItem the invoice that both commands below act on.
        For i As Integer = 0 To ListBox1.Items.Count - 1
            ListBox1.SelectedIndex = i

            If objcon.State = ConnectionState.Closed Then objcon.Open()

            ' Copies every matching row column for column, appending the parameter value as
            ' DateTimeDeleted.
            com = New SqlCommand("INSERT INTO [BRADERIX].[dbo].[INVOICE_PRINTED_DETAILS_HISTORY] 
([SalesOrderLine]
      ,[Invoice]
      ,[EntInvoice]
      ,[StockCode]
      ,[StockDescription]
      ,[TaxCode]
      ,[Warehouse]
      ,[StockQtyToShip]
      ,[Price]
      ,[OrderUom]
      ,[InvoiceDate]
      ,[CustomerPoNumber]
      ,[ProductClass]
      ,[TaxStatus]
      ,[CompanyTaxNumber]
      ,[Expr1]
      ,[Comment]
      ,[PromotionCode]
      ,[Customer]
      ,[Name]
      ,[Salesperson]
      ,[SalesPersonName]
      ,[OrderDate]
      ,[ReqShipDate]
      ,[Branch]
      ,[ShipAddr1]
      ,[ShipAddr2]
      ,[ShipAddr3]
      ,[ShipAddr4]
      ,[SoldToAddr1]
      ,[SoldToAddr2]
      ,[SoldToAddr3]
      ,[SoldToAddr4]
      ,[Description]
      ,[Serial]
      ,[ExpiryDate]
      ,[DISC_VAL]
      ,[DiscValue]
      ,[DISC_DESC]
      ,[TOTAL_QTY]
      ,[TOTAL_SSTV]
      ,[TOTAL_VES]
      ,[TOTAL_ZRS]
      ,[TOTAL_TSWV]
      ,[TOTAL_12PVAT]
      ,[TOTAL_GROSS]
      ,[TOTAL_DISC1]
      ,[TOTAL_DISCA]
      ,[TOTAL_DISCB]
      ,[TOTAL_NET]
      ,[Text]
      ,[Register]
      ,[TrnYear]
      ,[TrnMonth]
      ,[BatchNumber]
      ,[SalesOrder]
      ,[OrderQty]
      ,[ShipQty]
      ,[Email]
      ,[CustomerName]
      ,[DateTimeDeleted])

	  Select [SalesOrderLine]
      ,[Invoice]
      ,[EntInvoice]
      ,[StockCode]
      ,[StockDescription]
      ,[TaxCode]
      ,[Warehouse]
      ,[StockQtyToShip]
      ,[Price]
      ,[OrderUom]
      ,[InvoiceDate]
      ,[CustomerPoNumber]
      ,[ProductClass]
      ,[TaxStatus]
      ,[CompanyTaxNumber]
      ,[Expr1]
      ,[Comment]
      ,[PromotionCode]
      ,[Customer]
      ,[Name]
      ,[Salesperson]
      ,[SalesPersonName]
      ,[OrderDate]
      ,[ReqShipDate]
      ,[Branch]
      ,[ShipAddr1]
      ,[ShipAddr2]
      ,[ShipAddr3]
      ,[ShipAddr4]
      ,[SoldToAddr1]
      ,[SoldToAddr2]
      ,[SoldToAddr3]
      ,[SoldToAddr4]
      ,[Description]
      ,[Serial]
      ,[ExpiryDate]
      ,[DISC_VAL]
      ,[DiscValue]
      ,[DISC_DESC]
      ,[TOTAL_QTY]
      ,[TOTAL_SSTV]
      ,[TOTAL_VES]
      ,[TOTAL_ZRS]
      ,[TOTAL_TSWV]
      ,[TOTAL_12PVAT]
      ,[TOTAL_GROSS]
      ,[TOTAL_DISC1]
      ,[TOTAL_DISCA]
      ,[TOTAL_DISCB]
      ,[TOTAL_NET]
      ,[Text]
      ,[Register]
      ,[TrnYear]
      ,[TrnMonth]
      ,[BatchNumber]
      ,[SalesOrder]
      ,[OrderQty]
      ,[ShipQty]
      ,[Email]
      ,[CustomerName]
	  ,@DateTimeDeleted
  From [BRADERIX].[dbo].[INVOICE_PRINTED_DETAILS]
  where Invoice = @Invoice", objcon)
            ' CStr formats the current time as text using the current culture, and the database
            ' receives that string.
            com.Parameters.AddWithValue("@DateTimeDeleted", CStr(Date.Now))
            com.Parameters.AddWithValue("@Invoice", CStr(ListBox1.SelectedItem))

            dr = com.ExecuteReader
            dr.Close()
            objcon.Close()

            ' The delete runs only after the copy has executed, so the rows reach the history
            ' table before they are removed. Swapping the order would leave nothing to copy.
            If objcon.State = ConnectionState.Closed Then objcon.Open()

            com = New SqlCommand("DELETE FROM [BRADERIX].[dbo].[INVOICE_PRINTED_DETAILS] WHERE Invoice = @Invoice", objcon)
            com.Parameters.AddWithValue("@Invoice", CStr(ListBox1.SelectedItem))
            dr = com.ExecuteReader
            dr.Close()
            objcon.Close()
        Next

        ' The list is cleared only after every entry has been processed, and the count label is
        ' reset to match.
        ListBox1.Items.Clear()
        UpdateInvoiceCount()
        TextBox1.Clear()
        MsgBox("Invoice(s) added to the next batch of printing.", MsgBoxStyle.Information)

    End Sub

    ''' <summary>
    ''' Control returns to Form1's cycle: its countdown is reset, its list is cleared, its status
    ''' text is set and Timer1 is restarted. This happens however the form is closed, including
    ''' through ButtonCancel.
    ''' </summary>
    Private Sub Reprint_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Form1.ResetPrintCountdown()
        Form1.ListBox1.Items.Clear()
        Form1.Label4.Text = "Ready - Waiting for next cycle..."
        Form1.Timer1.Enabled = True
        Form1.Timer1.Start()
    End Sub

    Private Sub Reprint_Closed(sender As Object, e As EventArgs) Handles Me.Closed

    End Sub

    ' ListBox and Button control handlers
    Private Sub ButtonRemove_Click(sender As Object, e As EventArgs) Handles ButtonRemove.Click
        ' SelectedIndex is -1 when nothing is selected, so the user gets a prompt instead of an
        ' out-of-range removal.
        If ListBox1.SelectedIndex >= 0 Then
            ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
            UpdateInvoiceCount()
        Else
            MsgBox("Please select an invoice to remove.", MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub ButtonClear_Click(sender As Object, e As EventArgs) Handles ButtonClear.Click
        If ListBox1.Items.Count > 0 Then
            ' An empty list skips the confirmation entirely. Answering No leaves the list
            ' untouched.
            If MsgBox("Are you sure you want to clear all invoices from the list?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirm Clear") = MsgBoxResult.Yes Then
                ListBox1.Items.Clear()
                UpdateInvoiceCount()
            End If
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub UpdateInvoiceCount()
        ' With three entries the label reads "3 invoice(s)". Every change to the list calls this
        ' to keep the label current.
        LabelCount.Text = ListBox1.Items.Count & " invoice(s)"
    End Sub

    Private Sub Reprint_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Sets the label from whatever the list holds when the form first loads.
        UpdateInvoiceCount()
    End Sub

End Class
