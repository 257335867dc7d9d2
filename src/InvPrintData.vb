''' <summary>
''' The typed DataSet that Form1's report binds to: one table, INVOICE_PRINTED_DETAILS, with the
''' columns of INVOICE_PRINTED_DETAILSTableAdapter's mapping.
''' </summary>
<Global.System.ComponentModel.DesignerCategory("code")>
Partial Public Class InvPrintData
    Inherits DataSet

    ''' <summary>
    ''' Created once in the constructor and never replaced, so the property and the Tables
    ''' collection always refer to the same table.
    ''' </summary>
    Private ReadOnly tableINVOICE_PRINTED_DETAILS As INVOICE_PRINTED_DETAILSDataTable

    Public Sub New()
        MyBase.New("InvPrintData")
        tableINVOICE_PRINTED_DETAILS = New INVOICE_PRINTED_DETAILSDataTable()
        ' Adding the table to Tables is what makes it reachable by name through the DataSet, not
        ' only through the property below.
        Tables.Add(tableINVOICE_PRINTED_DETAILS)
    End Sub

    Public ReadOnly Property INVOICE_PRINTED_DETAILS As INVOICE_PRINTED_DETAILSDataTable
        Get
            Return tableINVOICE_PRINTED_DETAILS
        End Get
    End Property

    Partial Public Class INVOICE_PRINTED_DETAILSDataTable
        Inherits DataTable

        ''' <summary>
        ''' Columns named here are typed Decimal, including the year, month and batch number, so any
        ''' value placed in them must convert to Decimal.
        ''' </summary>
        Private Shared ReadOnly DecimalColumns As String() = {
            "SalesOrderLine", "StockQtyToShip", "Price", "Expr1", "DISC_VAL", "DiscValue", "TOTAL_QTY", "TOTAL_SSTV",
            "TOTAL_VES", "TOTAL_ZRS", "TOTAL_TSWV", "TOTAL_12PVAT", "TOTAL_GROSS", "TOTAL_DISC1", "TOTAL_DISCA",
            "TOTAL_DISCB", "TOTAL_NET", "TrnYear", "TrnMonth", "BatchNumber", "OrderQty", "ShipQty", "TOTAL_DISCOUNT"}

        ''' <summary>
        ''' Names that are in neither this list nor DecimalColumns become String columns.
        ''' </summary>
        Private Shared ReadOnly DateColumns As String() = {"InvoiceDate", "OrderDate", "ReqShipDate", "ExpiryDate", "DueDate"}

        ''' <summary>
        ''' The table's column order follows this array, so column ordinals depend on it. Each name
        ''' must appear once, because Columns.Add throws DuplicateNameException on a repeat.
        ''' </summary>
        Private Shared ReadOnly ColumnNames As String() = {
            "SalesOrderLine", "Invoice", "EntInvoice", "StockCode", "StockDescription", "TaxCode", "Warehouse",
            "StockQtyToShip", "Price", "OrderUom", "InvoiceDate", "CustomerPoNumber", "ProductClass", "TaxStatus",
            "CompanyTaxNumber", "Expr1", "Comment", "PromotionCode", "Customer", "Name", "Salesperson",
            "SalesPersonName", "OrderDate", "ReqShipDate", "Branch", "ShipAddr1", "ShipAddr2", "ShipAddr3", "ShipAddr4",
            "SoldToAddr1", "SoldToAddr2", "SoldToAddr3", "SoldToAddr4", "Description", "Serial", "ExpiryDate",
            "DISC_VAL", "DiscValue", "DISC_DESC", "TOTAL_QTY", "TOTAL_SSTV", "TOTAL_VES", "TOTAL_ZRS", "TOTAL_TSWV",
            "TOTAL_12PVAT", "TOTAL_GROSS", "TOTAL_DISC1", "TOTAL_DISCA", "TOTAL_DISCB", "TOTAL_NET", "Text",
            "Register", "TrnYear", "TrnMonth", "BatchNumber", "SalesOrder", "OrderQty", "ShipQty", "Email",
            "CustomerName", "ShippingInstruction", "AccDisc", "PrintArea", "Whtflag", "TOTAL_DISCOUNT", "DueDate",
            "SpecialInstrs"}

        Public Sub New()
            MyBase.New("INVOICE_PRINTED_DETAILS")
            For Each columnName As String In ColumnNames
                Dim columnType As Type = GetType(String)
                ' Membership is tested by exact, case-sensitive match, so a name spelled
                ' differently here stays a String column. Date is tested last, so it would win for
                ' a name found in both lists.
                If DecimalColumns.Contains(columnName) Then columnType = GetType(Decimal)
                If DateColumns.Contains(columnName) Then columnType = GetType(Date)
                Columns.Add(columnName, columnType)
            Next
        End Sub
    End Class

End Class
