<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ReportDataSource1 As Microsoft.Reporting.WinForms.ReportDataSource = New Microsoft.Reporting.WinForms.ReportDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.INVOICE_PRINTED_DETAILSBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.InvPrintData = New QUAMEZO.InvPrintData()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.PanelHeader = New System.Windows.Forms.Panel()
        Me.LabelAppTitle = New System.Windows.Forms.Label()
        Me.LabelAreaInfo = New System.Windows.Forms.Label()
        Me.PanelStatusBar = New System.Windows.Forms.Panel()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PanelSidebar = New System.Windows.Forms.Panel()
        Me.GroupBoxActions = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ButtonSettings = New System.Windows.Forms.Button()
        Me.ButtonManualReprint = New System.Windows.Forms.Button()
        Me.GroupBoxInvoiceQueue = New System.Windows.Forms.GroupBox()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.GroupBoxBatchInfo = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.GroupBoxAutoStatus = New System.Windows.Forms.GroupBox()
        Me.PanelTimerDisplay = New System.Windows.Forms.Panel()
        Me.LabelTimerIcon = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.LabelPrintMode = New System.Windows.Forms.Label()
        Me.LabelAutoStatusIndicator = New System.Windows.Forms.Label()
        Me.PanelMainContent = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ReportViewer1 = New Microsoft.Reporting.WinForms.ReportViewer()
        Me.INVOICE_PRINTED_DETAILSTableAdapter = New QUAMEZO.InvPrintDataTableAdapters.INVOICE_PRINTED_DETAILSTableAdapter()
        CType(Me.INVOICE_PRINTED_DETAILSBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InvPrintData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelHeader.SuspendLayout()
        Me.PanelStatusBar.SuspendLayout()
        Me.PanelSidebar.SuspendLayout()
        Me.GroupBoxActions.SuspendLayout()
        Me.GroupBoxInvoiceQueue.SuspendLayout()
        Me.GroupBoxBatchInfo.SuspendLayout()
        Me.GroupBoxAutoStatus.SuspendLayout()
        Me.PanelTimerDisplay.SuspendLayout()
        Me.PanelMainContent.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'INVOICE_PRINTED_DETAILSBindingSource
        '
        Me.INVOICE_PRINTED_DETAILSBindingSource.DataMember = "INVOICE_PRINTED_DETAILS"
        Me.INVOICE_PRINTED_DETAILSBindingSource.DataSource = Me.InvPrintData
        '
        'InvPrintData
        '
        Me.InvPrintData.DataSetName = "InvPrintData"
        Me.InvPrintData.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'Timer1
        '
        Me.Timer1.Interval = 60000
        '
        'Timer2
        '
        Me.Timer2.Enabled = True
        Me.Timer2.Interval = 50000
        '
        'PanelHeader
        '
        Me.PanelHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.PanelHeader.Controls.Add(Me.LabelAppTitle)
        Me.PanelHeader.Controls.Add(Me.LabelAreaInfo)
        Me.PanelHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelHeader.Location = New System.Drawing.Point(0, 0)
        Me.PanelHeader.Name = "PanelHeader"
        Me.PanelHeader.Padding = New System.Windows.Forms.Padding(24, 12, 24, 12)
        Me.PanelHeader.Size = New System.Drawing.Size(1280, 72)
        Me.PanelHeader.TabIndex = 0
        '
        'LabelAppTitle
        '
        Me.LabelAppTitle.AutoSize = True
        Me.LabelAppTitle.Font = New System.Drawing.Font("Segoe UI Semibold", 18.0!, System.Drawing.FontStyle.Bold)
        Me.LabelAppTitle.ForeColor = System.Drawing.Color.White
        Me.LabelAppTitle.Location = New System.Drawing.Point(24, 19)
        Me.LabelAppTitle.Name = "LabelAppTitle"
        Me.LabelAppTitle.Size = New System.Drawing.Size(232, 32)
        Me.LabelAppTitle.TabIndex = 0
        Me.LabelAppTitle.Text = "DRAVOVIA Printing Console"
        '
        'LabelAreaInfo
        '
        Me.LabelAreaInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAreaInfo.Font = New System.Drawing.Font("Segoe UI Semibold", 10.5!, System.Drawing.FontStyle.Bold)
        Me.LabelAreaInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(184, Byte), Integer), CType(CType(206, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.LabelAreaInfo.Location = New System.Drawing.Point(952, 23)
        Me.LabelAreaInfo.Name = "LabelAreaInfo"
        Me.LabelAreaInfo.Size = New System.Drawing.Size(304, 24)
        Me.LabelAreaInfo.TabIndex = 1
        Me.LabelAreaInfo.Text = "MUNTINLUPA PRINT AREA"
        Me.LabelAreaInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PanelStatusBar
        '
        Me.PanelStatusBar.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.PanelStatusBar.Controls.Add(Me.ProgressBar1)
        Me.PanelStatusBar.Controls.Add(Me.Label4)
        Me.PanelStatusBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelStatusBar.Location = New System.Drawing.Point(0, 72)
        Me.PanelStatusBar.Name = "PanelStatusBar"
        Me.PanelStatusBar.Padding = New System.Windows.Forms.Padding(24, 10, 24, 10)
        Me.PanelStatusBar.Size = New System.Drawing.Size(1280, 58)
        Me.PanelStatusBar.TabIndex = 1
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(24, 34)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(1232, 12)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(84, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(24, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(198, 17)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Ready - Waiting for next cycle..."
        '
        'PanelSidebar
        '
        Me.PanelSidebar.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.PanelSidebar.Controls.Add(Me.GroupBoxActions)
        Me.PanelSidebar.Controls.Add(Me.GroupBoxInvoiceQueue)
        Me.PanelSidebar.Controls.Add(Me.GroupBoxBatchInfo)
        Me.PanelSidebar.Controls.Add(Me.GroupBoxAutoStatus)
        Me.PanelSidebar.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelSidebar.Location = New System.Drawing.Point(0, 130)
        Me.PanelSidebar.Name = "PanelSidebar"
        Me.PanelSidebar.Padding = New System.Windows.Forms.Padding(16)
        Me.PanelSidebar.Size = New System.Drawing.Size(320, 570)
        Me.PanelSidebar.TabIndex = 2
        '
        'GroupBoxActions
        '
        Me.GroupBoxActions.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GroupBoxActions.Controls.Add(Me.Button1)
        Me.GroupBoxActions.Controls.Add(Me.ButtonSettings)
        Me.GroupBoxActions.Controls.Add(Me.ButtonManualReprint)
        Me.GroupBoxActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBoxActions.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold)
        Me.GroupBoxActions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.GroupBoxActions.Location = New System.Drawing.Point(16, 429)
        Me.GroupBoxActions.Name = "GroupBoxActions"
        Me.GroupBoxActions.Padding = New System.Windows.Forms.Padding(14, 8, 14, 14)
        Me.GroupBoxActions.Size = New System.Drawing.Size(288, 125)
        Me.GroupBoxActions.TabIndex = 3
        Me.GroupBoxActions.TabStop = False
        Me.GroupBoxActions.Text = "Actions"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(22, Byte), Integer), CType(CType(163, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Segoe UI Semibold", 10.5!, System.Drawing.FontStyle.Bold)
        Me.Button1.ForeColor = System.Drawing.Color.White
        Me.Button1.Location = New System.Drawing.Point(14, 26)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(260, 40)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Print Current Batch"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'ButtonSettings
        '
        Me.ButtonSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.ButtonSettings.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonSettings.FlatAppearance.BorderSize = 0
        Me.ButtonSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonSettings.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ButtonSettings.ForeColor = System.Drawing.Color.White
        Me.ButtonSettings.Location = New System.Drawing.Point(14, 72)
        Me.ButtonSettings.Name = "ButtonSettings"
        Me.ButtonSettings.Size = New System.Drawing.Size(260, 39)
        Me.ButtonSettings.TabIndex = 1
        Me.ButtonSettings.Text = "Settings..."
        Me.ButtonSettings.UseVisualStyleBackColor = False
        '
        'ButtonManualReprint
        '
        Me.ButtonManualReprint.BackColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.ButtonManualReprint.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonManualReprint.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonManualReprint.FlatAppearance.BorderSize = 0
        Me.ButtonManualReprint.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonManualReprint.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ButtonManualReprint.ForeColor = System.Drawing.Color.White
        Me.ButtonManualReprint.Location = New System.Drawing.Point(14, 69)
        Me.ButtonManualReprint.Name = "ButtonManualReprint"
        Me.ButtonManualReprint.Size = New System.Drawing.Size(260, 42)
        Me.ButtonManualReprint.TabIndex = 2
        Me.ButtonManualReprint.Text = "Manual Reprint..."
        Me.ButtonManualReprint.UseVisualStyleBackColor = False
        Me.ButtonManualReprint.Visible = False
        '
        'GroupBoxInvoiceQueue
        '
        Me.GroupBoxInvoiceQueue.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxInvoiceQueue.BackColor = System.Drawing.Color.White
        Me.GroupBoxInvoiceQueue.Controls.Add(Me.ListBox1)
        Me.GroupBoxInvoiceQueue.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold)
        Me.GroupBoxInvoiceQueue.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.GroupBoxInvoiceQueue.Location = New System.Drawing.Point(16, 228)
        Me.GroupBoxInvoiceQueue.Name = "GroupBoxInvoiceQueue"
        Me.GroupBoxInvoiceQueue.Padding = New System.Windows.Forms.Padding(14, 8, 14, 14)
        Me.GroupBoxInvoiceQueue.Size = New System.Drawing.Size(288, 191)
        Me.GroupBoxInvoiceQueue.TabIndex = 2
        Me.GroupBoxInvoiceQueue.TabStop = False
        Me.GroupBoxInvoiceQueue.Text = "Invoice Queue"
        '
        'ListBox1
        '
        Me.ListBox1.BackColor = System.Drawing.Color.White
        Me.ListBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox1.Font = New System.Drawing.Font("Consolas", 10.5!)
        Me.ListBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(15, Byte), Integer), CType(CType(23, Byte), Integer), CType(CType(42, Byte), Integer))
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 17
        Me.ListBox1.Location = New System.Drawing.Point(14, 26)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(260, 151)
        Me.ListBox1.TabIndex = 0
        '
        'GroupBoxBatchInfo
        '
        Me.GroupBoxBatchInfo.BackColor = System.Drawing.Color.White
        Me.GroupBoxBatchInfo.Controls.Add(Me.Label1)
        Me.GroupBoxBatchInfo.Controls.Add(Me.TextBox1)
        Me.GroupBoxBatchInfo.Controls.Add(Me.Label2)
        Me.GroupBoxBatchInfo.Controls.Add(Me.TextBox2)
        Me.GroupBoxBatchInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBoxBatchInfo.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold)
        Me.GroupBoxBatchInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.GroupBoxBatchInfo.Location = New System.Drawing.Point(16, 136)
        Me.GroupBoxBatchInfo.Name = "GroupBoxBatchInfo"
        Me.GroupBoxBatchInfo.Padding = New System.Windows.Forms.Padding(14, 8, 14, 14)
        Me.GroupBoxBatchInfo.Size = New System.Drawing.Size(288, 86)
        Me.GroupBoxBatchInfo.TabIndex = 1
        Me.GroupBoxBatchInfo.TabStop = False
        Me.GroupBoxBatchInfo.Text = "Current Batch"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.25!)
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(17, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Batch #:"
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox1.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.TextBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.TextBox1.Location = New System.Drawing.Point(123, 25)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(148, 25)
        Me.TextBox1.TabIndex = 1
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.25!)
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(17, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 17)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Total Invoices:"
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox2.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.TextBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(113, Byte), Integer))
        Me.TextBox2.Location = New System.Drawing.Point(123, 53)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(148, 25)
        Me.TextBox2.TabIndex = 3
        Me.TextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupBoxAutoStatus
        '
        Me.GroupBoxAutoStatus.BackColor = System.Drawing.Color.White
        Me.GroupBoxAutoStatus.Controls.Add(Me.PanelTimerDisplay)
        Me.GroupBoxAutoStatus.Controls.Add(Me.LabelPrintMode)
        Me.GroupBoxAutoStatus.Controls.Add(Me.LabelAutoStatusIndicator)
        Me.GroupBoxAutoStatus.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBoxAutoStatus.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold)
        Me.GroupBoxAutoStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.GroupBoxAutoStatus.Location = New System.Drawing.Point(16, 16)
        Me.GroupBoxAutoStatus.Name = "GroupBoxAutoStatus"
        Me.GroupBoxAutoStatus.Padding = New System.Windows.Forms.Padding(14, 8, 14, 14)
        Me.GroupBoxAutoStatus.Size = New System.Drawing.Size(288, 120)
        Me.GroupBoxAutoStatus.TabIndex = 0
        Me.GroupBoxAutoStatus.TabStop = False
        Me.GroupBoxAutoStatus.Text = "Auto-Print Status"
        '
        'PanelTimerDisplay
        '
        Me.PanelTimerDisplay.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.PanelTimerDisplay.Controls.Add(Me.LabelTimerIcon)
        Me.PanelTimerDisplay.Controls.Add(Me.Label3)
        Me.PanelTimerDisplay.Controls.Add(Me.TextBox3)
        Me.PanelTimerDisplay.Location = New System.Drawing.Point(17, 66)
        Me.PanelTimerDisplay.Name = "PanelTimerDisplay"
        Me.PanelTimerDisplay.Size = New System.Drawing.Size(254, 40)
        Me.PanelTimerDisplay.TabIndex = 1
        '
        'LabelTimerIcon
        '
        Me.LabelTimerIcon.AutoSize = True
        Me.LabelTimerIcon.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LabelTimerIcon.ForeColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.LabelTimerIcon.Location = New System.Drawing.Point(12, 12)
        Me.LabelTimerIcon.Name = "LabelTimerIcon"
        Me.LabelTimerIcon.Size = New System.Drawing.Size(24, 19)
        Me.LabelTimerIcon.TabIndex = 0
        Me.LabelTimerIcon.Text = "IN"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label3.ForeColor = System.Drawing.Color.Gray
        Me.Label3.Location = New System.Drawing.Point(45, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 15)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Next print in:"
        '
        'TextBox3
        '
        Me.TextBox3.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox3.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TextBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.TextBox3.Location = New System.Drawing.Point(48, 20)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.Size = New System.Drawing.Size(150, 20)
        Me.TextBox3.TabIndex = 2
        Me.TextBox3.Text = "5 Minutes"
        '
        'LabelPrintMode
        '
        Me.LabelPrintMode.Font = New System.Drawing.Font("Segoe UI", 8.75!)
        Me.LabelPrintMode.ForeColor = System.Drawing.Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.LabelPrintMode.Location = New System.Drawing.Point(96, 25)
        Me.LabelPrintMode.Name = "LabelPrintMode"
        Me.LabelPrintMode.Size = New System.Drawing.Size(175, 34)
        Me.LabelPrintMode.TabIndex = 2
        Me.LabelPrintMode.Text = "Cluster mode: 5 invoices per print job"
        Me.LabelPrintMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelAutoStatusIndicator
        '
        Me.LabelAutoStatusIndicator.BackColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(113, Byte), Integer))
        Me.LabelAutoStatusIndicator.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.LabelAutoStatusIndicator.ForeColor = System.Drawing.Color.White
        Me.LabelAutoStatusIndicator.Location = New System.Drawing.Point(17, 27)
        Me.LabelAutoStatusIndicator.Name = "LabelAutoStatusIndicator"
        Me.LabelAutoStatusIndicator.Size = New System.Drawing.Size(70, 24)
        Me.LabelAutoStatusIndicator.TabIndex = 0
        Me.LabelAutoStatusIndicator.Text = "ACTIVE"
        Me.LabelAutoStatusIndicator.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelMainContent
        '
        Me.PanelMainContent.BackColor = System.Drawing.Color.White
        Me.PanelMainContent.Controls.Add(Me.GroupBox1)
        Me.PanelMainContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMainContent.Location = New System.Drawing.Point(320, 130)
        Me.PanelMainContent.Name = "PanelMainContent"
        Me.PanelMainContent.Padding = New System.Windows.Forms.Padding(16)
        Me.PanelMainContent.Size = New System.Drawing.Size(960, 570)
        Me.PanelMainContent.TabIndex = 3
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.White
        Me.GroupBox1.Controls.Add(Me.ReportViewer1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold)
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(10)
        Me.GroupBox1.Size = New System.Drawing.Size(928, 538)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Invoice Preview"
        '
        'ReportViewer1
        '
        Me.ReportViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        ReportDataSource1.Name = "InvPrintingData"
        ReportDataSource1.Value = Me.INVOICE_PRINTED_DETAILSBindingSource
        Me.ReportViewer1.LocalReport.DataSources.Add(ReportDataSource1)
        Me.ReportViewer1.LocalReport.ReportEmbeddedResource = "QUAMEZO.InvPrinting.rdlc"
        Me.ReportViewer1.Location = New System.Drawing.Point(10, 28)
        Me.ReportViewer1.Name = "ReportViewer1"
        Me.ReportViewer1.ServerReport.BearerToken = Nothing
        Me.ReportViewer1.ShowBackButton = False
        Me.ReportViewer1.ShowExportButton = False
        Me.ReportViewer1.ShowFindControls = False
        Me.ReportViewer1.ShowPrintButton = False
        Me.ReportViewer1.ShowRefreshButton = False
        Me.ReportViewer1.ShowStopButton = False
        Me.ReportViewer1.Size = New System.Drawing.Size(908, 500)
        Me.ReportViewer1.TabIndex = 0
        '
        'INVOICE_PRINTED_DETAILSTableAdapter
        '
        Me.INVOICE_PRINTED_DETAILSTableAdapter.ClearBeforeFill = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1280, 700)
        Me.Controls.Add(Me.PanelMainContent)
        Me.Controls.Add(Me.PanelSidebar)
        Me.Controls.Add(Me.PanelStatusBar)
        Me.Controls.Add(Me.PanelHeader)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(1100, 650)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DRAVOVIA Invoice Printing Service - MUNTINLUPA - v 1.0.0.48"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.INVOICE_PRINTED_DETAILSBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InvPrintData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelHeader.ResumeLayout(False)
        Me.PanelHeader.PerformLayout()
        Me.PanelStatusBar.ResumeLayout(False)
        Me.PanelStatusBar.PerformLayout()
        Me.PanelSidebar.ResumeLayout(False)
        Me.GroupBoxActions.ResumeLayout(False)
        Me.GroupBoxInvoiceQueue.ResumeLayout(False)
        Me.GroupBoxBatchInfo.ResumeLayout(False)
        Me.GroupBoxBatchInfo.PerformLayout()
        Me.GroupBoxAutoStatus.ResumeLayout(False)
        Me.PanelTimerDisplay.ResumeLayout(False)
        Me.PanelTimerDisplay.PerformLayout()
        Me.PanelMainContent.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents INVOICE_PRINTED_DETAILSBindingSource As BindingSource
    Friend WithEvents InvPrintData As InvPrintData
    Friend WithEvents INVOICE_PRINTED_DETAILSTableAdapter As InvPrintDataTableAdapters.INVOICE_PRINTED_DETAILSTableAdapter
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Timer2 As Timer
    Friend WithEvents PanelHeader As Panel
    Friend WithEvents LabelAppTitle As Label
    Friend WithEvents LabelAreaInfo As Label
    Friend WithEvents PanelStatusBar As Panel
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents Label4 As Label
    Friend WithEvents PanelSidebar As Panel
    Friend WithEvents GroupBoxAutoStatus As GroupBox
    Friend WithEvents PanelTimerDisplay As Panel
    Friend WithEvents LabelTimerIcon As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBox3 As TextBox
    Friend WithEvents LabelPrintMode As Label
    Friend WithEvents LabelAutoStatusIndicator As Label
    Friend WithEvents GroupBoxBatchInfo As GroupBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents GroupBoxInvoiceQueue As GroupBox
    Friend WithEvents ListBox1 As ListBox
    Friend WithEvents GroupBoxActions As GroupBox
    Friend WithEvents Button1 As Button
    Friend WithEvents ButtonSettings As Button
    Friend WithEvents ButtonManualReprint As Button
    Friend WithEvents PanelMainContent As Panel
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents ReportViewer1 As Microsoft.Reporting.WinForms.ReportViewer
End Class
