Option Strict Off
Option Explicit On

Imports System

Namespace InvPrintDataTableAdapters
    
    '''<summary>
    '''Represents the connection and commands used to retrieve and save data.
    '''</summary>
    <Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
     Global.System.ComponentModel.ToolboxItem(true),  _
     Global.System.ComponentModel.DataObjectAttribute(true),  _
     Global.System.ComponentModel.DesignerAttribute("Microsoft.VSDesigner.DataSource.Design.TableAdapterDesigner, Microsoft.VSDesigner"& _ 
        ", Version=10.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"),  _
     Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter")>  _
    Public Class INVOICE_PRINTED_DETAILSTableAdapter
        Inherits Global.System.ComponentModel.Component
        
        Private WithEvents _adapter As Global.System.Data.SqlClient.SqlDataAdapter
        
        Private _connection As Global.System.Data.SqlClient.SqlConnection
        
        Private _transaction As Global.System.Data.SqlClient.SqlTransaction
        
        Private _commandCollection() As Global.System.Data.SqlClient.SqlCommand
        
        Private _clearBeforeFill As Boolean
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "18.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.ClearBeforeFill = true
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "18.0.0.0")>  _
        Protected Friend ReadOnly Property Adapter() As Global.System.Data.SqlClient.SqlDataAdapter
            Get
                If (Me._adapter Is Nothing) Then
                    Me.InitAdapter
                End If
                Return Me._adapter
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "18.0.0.0")>  _
        Friend Property Connection() As Global.System.Data.SqlClient.SqlConnection
            Get
                If (Me._connection Is Nothing) Then
                    Me.InitConnection
                End If
                Return Me._connection
            End Get
            Set
                Me._connection = value
                If (Not (Me.Adapter.InsertCommand) Is Nothing) Then
                    Me.Adapter.InsertCommand.Connection = value
                End If
                If (Not (Me.Adapter.DeleteCommand) Is Nothing) Then
                    Me.Adapter.DeleteCommand.Connection = value
                End If
                If (Not (Me.Adapter.UpdateCommand) Is Nothing) Then
                    Me.Adapter.UpdateCommand.Connection = value
                End If
                Dim i As Integer = 0
                Do While (i < Me.CommandCollection.Length)
                    If (Not (Me.CommandCollection(i)) Is Nothing) Then
                        CType(Me.CommandCollection(i),Global.System.Data.SqlClient.SqlCommand).Connection = value
                    End If
                    i = (i + 1)
                Loop
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "18.0.0.0")>  _
        Friend Property Transaction() As Global.System.Data.SqlClient.SqlTransaction
            Get
                Return Me._transaction
            End Get
            Set
                Me._transaction = value
                Dim i As Integer = 0
                Do While (i < Me.CommandCollection.Length)
                    Me.CommandCollection(i).Transaction = Me._transaction
                    i = (i + 1)
                Loop
                If ((Not (Me.Adapter) Is Nothing)  _
                            AndAlso (Not (Me.Adapter.DeleteCommand) Is Nothing)) Then
                    Me.Adapter.DeleteCommand.Transaction = Me._transaction
                End If
                If ((Not (Me.Adapter) Is Nothing)  _
                            AndAlso (Not (Me.Adapter.InsertCommand) Is Nothing)) Then
                    Me.Adapter.InsertCommand.Transaction = Me._transaction
                End If
                If ((Not (Me.Adapter) Is Nothing)  _
                            AndAlso (Not (Me.Adapter.UpdateCommand) Is Nothing)) Then
                    Me.Adapter.UpdateCommand.Transaction = Me._transaction
                End If
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "18.0.0.0")>  _
        Protected ReadOnly Property CommandCollection() As Global.System.Data.SqlClient.SqlCommand()
            Get
                If (Me._commandCollection Is Nothing) Then
                    Me.InitCommandCollection
                End If
                Return Me._commandCollection
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "18.0.0.0")>  _
        Public Property ClearBeforeFill() As Boolean
            Get
                Return Me._clearBeforeFill
            End Get
            Set
                Me._clearBeforeFill = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "18.0.0.0")>  _
        Private Sub InitAdapter()
            Me._adapter = New Global.System.Data.SqlClient.SqlDataAdapter()
            Dim tableMapping As Global.System.Data.Common.DataTableMapping = New Global.System.Data.Common.DataTableMapping()
            tableMapping.SourceTable = "Table"
            tableMapping.DataSetTable = "INVOICE_PRINTED_DETAILS"
            tableMapping.ColumnMappings.Add("SalesOrderLine", "SalesOrderLine")
            tableMapping.ColumnMappings.Add("Invoice", "Invoice")
            tableMapping.ColumnMappings.Add("EntInvoice", "EntInvoice")
            tableMapping.ColumnMappings.Add("StockCode", "StockCode")
            tableMapping.ColumnMappings.Add("StockDescription", "StockDescription")
            tableMapping.ColumnMappings.Add("TaxCode", "TaxCode")
            tableMapping.ColumnMappings.Add("Warehouse", "Warehouse")
            tableMapping.ColumnMappings.Add("StockQtyToShip", "StockQtyToShip")
            tableMapping.ColumnMappings.Add("Price", "Price")
            tableMapping.ColumnMappings.Add("OrderUom", "OrderUom")
            tableMapping.ColumnMappings.Add("InvoiceDate", "InvoiceDate")
            tableMapping.ColumnMappings.Add("CustomerPoNumber", "CustomerPoNumber")
            tableMapping.ColumnMappings.Add("ProductClass", "ProductClass")
            tableMapping.ColumnMappings.Add("TaxStatus", "TaxStatus")
            tableMapping.ColumnMappings.Add("CompanyTaxNumber", "CompanyTaxNumber")
            tableMapping.ColumnMappings.Add("Expr1", "Expr1")
            tableMapping.ColumnMappings.Add("Comment", "Comment")
            tableMapping.ColumnMappings.Add("PromotionCode", "PromotionCode")
            tableMapping.ColumnMappings.Add("Customer", "Customer")
            tableMapping.ColumnMappings.Add("Name", "Name")
            tableMapping.ColumnMappings.Add("Salesperson", "Salesperson")
            tableMapping.ColumnMappings.Add("SalesPersonName", "SalesPersonName")
            tableMapping.ColumnMappings.Add("OrderDate", "OrderDate")
            tableMapping.ColumnMappings.Add("ReqShipDate", "ReqShipDate")
            tableMapping.ColumnMappings.Add("Branch", "Branch")
            tableMapping.ColumnMappings.Add("ShipAddr1", "ShipAddr1")
            tableMapping.ColumnMappings.Add("ShipAddr2", "ShipAddr2")
            tableMapping.ColumnMappings.Add("ShipAddr3", "ShipAddr3")
            tableMapping.ColumnMappings.Add("ShipAddr4", "ShipAddr4")
            tableMapping.ColumnMappings.Add("SoldToAddr1", "SoldToAddr1")
            tableMapping.ColumnMappings.Add("SoldToAddr2", "SoldToAddr2")
            tableMapping.ColumnMappings.Add("SoldToAddr3", "SoldToAddr3")
            tableMapping.ColumnMappings.Add("SoldToAddr4", "SoldToAddr4")
            tableMapping.ColumnMappings.Add("Description", "Description")
            tableMapping.ColumnMappings.Add("Serial", "Serial")
            tableMapping.ColumnMappings.Add("ExpiryDate", "ExpiryDate")
            tableMapping.ColumnMappings.Add("DISC_VAL", "DISC_VAL")
            tableMapping.ColumnMappings.Add("DiscValue", "DiscValue")
            tableMapping.ColumnMappings.Add("DISC_DESC", "DISC_DESC")
            tableMapping.ColumnMappings.Add("TOTAL_QTY", "TOTAL_QTY")
            tableMapping.ColumnMappings.Add("TOTAL_SSTV", "TOTAL_SSTV")
            tableMapping.ColumnMappings.Add("TOTAL_VES", "TOTAL_VES")
            tableMapping.ColumnMappings.Add("TOTAL_ZRS", "TOTAL_ZRS")
            tableMapping.ColumnMappings.Add("TOTAL_TSWV", "TOTAL_TSWV")
            tableMapping.ColumnMappings.Add("TOTAL_12PVAT", "TOTAL_12PVAT")
            tableMapping.ColumnMappings.Add("TOTAL_GROSS", "TOTAL_GROSS")
            tableMapping.ColumnMappings.Add("TOTAL_DISC1", "TOTAL_DISC1")
            tableMapping.ColumnMappings.Add("TOTAL_DISCA", "TOTAL_DISCA")
            tableMapping.ColumnMappings.Add("TOTAL_DISCB", "TOTAL_DISCB")
            tableMapping.ColumnMappings.Add("TOTAL_NET", "TOTAL_NET")
            tableMapping.ColumnMappings.Add("Text", "Text")
            tableMapping.ColumnMappings.Add("Register", "Register")
            tableMapping.ColumnMappings.Add("TrnYear", "TrnYear")
            tableMapping.ColumnMappings.Add("TrnMonth", "TrnMonth")
            tableMapping.ColumnMappings.Add("BatchNumber", "BatchNumber")
            tableMapping.ColumnMappings.Add("SalesOrder", "SalesOrder")
            tableMapping.ColumnMappings.Add("OrderQty", "OrderQty")
            tableMapping.ColumnMappings.Add("ShipQty", "ShipQty")
            tableMapping.ColumnMappings.Add("Email", "Email")
            tableMapping.ColumnMappings.Add("CustomerName", "CustomerName")
            tableMapping.ColumnMappings.Add("ShippingInstruction", "ShippingInstruction")
            tableMapping.ColumnMappings.Add("AccDisc", "AccDisc")
            tableMapping.ColumnMappings.Add("PrintArea", "PrintArea")
            tableMapping.ColumnMappings.Add("Whtflag", "Whtflag")
            tableMapping.ColumnMappings.Add("TOTAL_DISCOUNT", "TOTAL_DISCOUNT")
            tableMapping.ColumnMappings.Add("DueDate", "DueDate")
            tableMapping.ColumnMappings.Add("SpecialInstrs", "SpecialInstrs")
            Me._adapter.TableMappings.Add(tableMapping)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "18.0.0.0")>  _
        Private Sub InitConnection()
            Me._connection = New Global.System.Data.SqlClient.SqlConnection()
            Me._connection.ConnectionString = My.MySettings.Default.SSLDOT7
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "18.0.0.0")>  _
        Private Sub InitCommandCollection()
            Me._commandCollection = New Global.System.Data.SqlClient.SqlCommand(0) {}
            Me._commandCollection(0) = New Global.System.Data.SqlClient.SqlCommand()
            Me._commandCollection(0).Connection = Me.Connection
            Me._commandCollection(0).CommandText = "SELECT SalesOrderLine, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Invoic"& _ 
                "e, EntInvoice, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"StockCo"& _ 
                "de, StockDescription, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"TaxCode, Warehouse"& _ 
                ", StockQtyToShip, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Pri"& _ 
                "ce, OrderUom, InvoiceDate, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"CustomerPoNumber, ProductClass"& _ 
                ", "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"TaxStatus, Compa"& _ 
                "nyTaxNumber, Expr1, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Com"& _ 
                "ment, PromotionCode, GBDATA.dbo.INVOICE_PRINTED_DETAILS.Customer, Name,"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"S"& _ 
                "alesperson, SalesPersonName, OrderDate, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"ReqShipDate, Branch, S"& _ 
                "hipAddr1, ShipAddr2, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"ShipAddr3, ShipAddr4, SoldToAddr"& _ 
                "1, SoldToAddr2, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Sold"& _ 
                "ToAddr3, SoldToAddr4,  GBDATA.dbo.INVOICE_PRINTED_DETAILS.Description, Serial, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Exp"& _ 
                "iryDate, DISC_VAL, DiscValue, DISC_DESC, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"TOTAL_QTY, "& _ 
                "TOTAL_SSTV, TOTAL_VES, TOTAL_ZRS, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"TOTAL_TSWV, TOTAL_12PVAT, TOTA"& _ 
                "L_GROSS, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"(SELECT SUM"& _ 
                "(TOTAL_DISC1) FROM GBDATA.dbo.INVOICE_PRINTED_DETAILS IPD1 WITH (NOLOCK) WHERE "& _ 
                "IPD1.Invoice = @invoice AND IPD1.InvoiceDate = GBDATA.dbo.INVOICE_PRINTED_DETAILS.InvoiceDate) AS TOTAL_DISC1, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"TOTAL_DI"& _ 
                "SCA, TOTAL_DISCB, TOTAL_NET, Text, Register, TrnYear, TrnMonth, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"BatchNumber, SalesOrder, O"& _ 
                "rderQty, ShipQty, Email, CustomerName, "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Shipping"& _ 
                "Instruction, AccDisc, PrintArea, AC.[Whtflag], "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"--"& _ 
                " Corrected TOTAL_DISCOUNT calculation"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"CASE "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"    W"& _ 
                "HEN DISC_VAL > 0 THEN DISC_VAL "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"    WHEN DISC_VAL IS NULL OR "& _ 
                "DISC_VAL = 0 THEN "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"        CASE "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"            WHE"& _ 
                "N RTRIM(LTRIM(TaxCode)) = 'B' THEN "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"                CASE "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)& _ 
                "                    WHEN RTRIM(LTRIM(TaxStatus)) = 'N' THEN DiscValue * 1.12 "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)& _ 
                "                    ELSE DiscValue "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)& _ 
                "                END"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"            ELSE DiscValue "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"        EN"& _ 
                "D"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"    ELSE 0 "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"END AS TOTAL_DISCOUNT, DATEADD"&Global.Microsoft.VisualBasic.ChrW(40)&"DAY, AT.DueDays,"& _ 
                " InvoiceDate) AS DueDate, (SELECT TOP 1 SpecialInstrs FROM SysproCompanyA.dbo.S"& _ 
                "orMaster SM where SM.SalesOrder = GBDATA.dbo.INVOICE_PRINTED_DETAILS.SalesOrder) as SpecialInstrs"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"FROM"& _ 
                " GBDATA.dbo.INVOICE_PRINTED_DETAILS WITH (NOLOCK)"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"LEFT JOIN [SysproCompanyA].[dbo]."& _ 
                "[ArCustomer+] AC ON AC.Customer = GBDATA.dbo.INVOICE_PRINTED_DETAILS.Customer"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"LEFT JOIN"& _ 
                " [GBDATA].[dbo].ArTerms AT ON AT.Description =  GBDATA.dbo.INVOICE_PRINTED_DETA"& _ 
                "ILS.Description"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"WHERE Invoice = @invoice AND PrintArea = "& _ 
                "'MUNTINLUPA' "&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"ORDER BY S"& _ 
                "alesOrderLine ASC, DISC_VAL DESC"
            Me._commandCollection(0).CommandType = Global.System.Data.CommandType.Text
            Me._commandCollection(0).Parameters.Add(New Global.System.Data.SqlClient.SqlParameter("@invoice", Global.System.Data.SqlDbType.VarChar, 20, Global.System.Data.ParameterDirection.Input, 0, 0, "Invoice", Global.System.Data.DataRowVersion.Current, false, Nothing, "", "", ""))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "18.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Fill, true)>  _
        Public Overloads Overridable Function Fill(ByVal dataTable As InvPrintData.INVOICE_PRINTED_DETAILSDataTable, ByVal invoice As String) As Integer
            Me.Adapter.SelectCommand = Me.CommandCollection(0)
            If (invoice Is Nothing) Then
                Throw New Global.System.ArgumentNullException("invoice")
            Else
                Me.Adapter.SelectCommand.Parameters(0).Value = CType(invoice,String)
            End If
            If (Me.ClearBeforeFill = true) Then
                dataTable.Clear
            End If
            Dim returnValue As Integer = Me.Adapter.Fill(dataTable)
            Return returnValue
        End Function
        
    End Class
    
End Namespace
