<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PanelHeader = New System.Windows.Forms.Panel()
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.LabelSubtitle = New System.Windows.Forms.Label()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.GroupBoxBranches = New System.Windows.Forms.GroupBox()
        Me.DataGridViewBranches = New System.Windows.Forms.DataGridView()
        Me.ColumnActive = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColumnBranch = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnPrinter = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColumnDistribution = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColumnWarehouse = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColumnCustomer = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.PanelBranchTools = New System.Windows.Forms.Panel()
        Me.LabelBranch = New System.Windows.Forms.Label()
        Me.TextBoxBranch = New System.Windows.Forms.TextBox()
        Me.ButtonAddBranch = New System.Windows.Forms.Button()
        Me.LabelBulkColumn = New System.Windows.Forms.Label()
        Me.ComboBoxBulkColumn = New System.Windows.Forms.ComboBox()
        Me.ButtonSelectAll = New System.Windows.Forms.Button()
        Me.ButtonUnselectAll = New System.Windows.Forms.Button()
        Me.ButtonDeleteBranch = New System.Windows.Forms.Button()
        Me.GroupBoxInterval = New System.Windows.Forms.GroupBox()
        Me.LabelInterval = New System.Windows.Forms.Label()
        Me.NumericInterval = New System.Windows.Forms.NumericUpDown()
        Me.LabelMinutes = New System.Windows.Forms.Label()
        Me.PanelFooter = New System.Windows.Forms.Panel()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.PanelHeader.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.GroupBoxBranches.SuspendLayout()
        CType(Me.DataGridViewBranches, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBranchTools.SuspendLayout()
        Me.GroupBoxInterval.SuspendLayout()
        CType(Me.NumericInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelHeader
        '
        Me.PanelHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.PanelHeader.Controls.Add(Me.LabelTitle)
        Me.PanelHeader.Controls.Add(Me.LabelSubtitle)
        Me.PanelHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelHeader.Location = New System.Drawing.Point(0, 0)
        Me.PanelHeader.Name = "PanelHeader"
        Me.PanelHeader.Padding = New System.Windows.Forms.Padding(20, 12, 20, 12)
        Me.PanelHeader.Size = New System.Drawing.Size(920, 74)
        Me.PanelHeader.TabIndex = 0
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.Font = New System.Drawing.Font("Segoe UI Semibold", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LabelTitle.ForeColor = System.Drawing.Color.White
        Me.LabelTitle.Location = New System.Drawing.Point(20, 12)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(155, 30)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = "Print Settings"
        '
        'LabelSubtitle
        '
        Me.LabelSubtitle.AutoSize = True
        Me.LabelSubtitle.Font = New System.Drawing.Font("Segoe UI", 9.25!)
        Me.LabelSubtitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(184, Byte), Integer), CType(CType(206, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.LabelSubtitle.Location = New System.Drawing.Point(23, 45)
        Me.LabelSubtitle.Name = "LabelSubtitle"
        Me.LabelSubtitle.Size = New System.Drawing.Size(367, 17)
        Me.LabelSubtitle.TabIndex = 1
        Me.LabelSubtitle.Text = "Branch, printer, copy selection, and automatic print interval."
        '
        'PanelMain
        '
        Me.PanelMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.PanelMain.Controls.Add(Me.GroupBoxBranches)
        Me.PanelMain.Controls.Add(Me.GroupBoxInterval)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.Location = New System.Drawing.Point(0, 74)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Padding = New System.Windows.Forms.Padding(16)
        Me.PanelMain.Size = New System.Drawing.Size(920, 486)
        Me.PanelMain.TabIndex = 1
        '
        'GroupBoxBranches
        '
        Me.GroupBoxBranches.BackColor = System.Drawing.Color.White
        Me.GroupBoxBranches.Controls.Add(Me.DataGridViewBranches)
        Me.GroupBoxBranches.Controls.Add(Me.PanelBranchTools)
        Me.GroupBoxBranches.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxBranches.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold)
        Me.GroupBoxBranches.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.GroupBoxBranches.Location = New System.Drawing.Point(16, 108)
        Me.GroupBoxBranches.Name = "GroupBoxBranches"
        Me.GroupBoxBranches.Padding = New System.Windows.Forms.Padding(12, 8, 12, 12)
        Me.GroupBoxBranches.Size = New System.Drawing.Size(888, 362)
        Me.GroupBoxBranches.TabIndex = 1
        Me.GroupBoxBranches.TabStop = False
        Me.GroupBoxBranches.Text = "Branch Print Rules"
        '
        'DataGridViewBranches
        '
        Me.DataGridViewBranches.AllowUserToAddRows = False
        Me.DataGridViewBranches.AllowUserToDeleteRows = False
        Me.DataGridViewBranches.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(252, Byte), Integer))
        Me.DataGridViewBranches.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewBranches.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewBranches.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.None
        Me.DataGridViewBranches.BackgroundColor = System.Drawing.Color.White
        Me.DataGridViewBranches.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DataGridViewBranches.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(240, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(240, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewBranches.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewBranches.ColumnHeadersHeight = 36
        Me.DataGridViewBranches.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridViewBranches.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnActive, Me.ColumnBranch, Me.ColumnPrinter, Me.ColumnDistribution, Me.ColumnWarehouse, Me.ColumnCustomer})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(15, Byte), Integer), CType(CType(23, Byte), Integer), CType(CType(42, Byte), Integer))
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(219, Byte), Integer), CType(CType(234, Byte), Integer), CType(CType(254, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(175, Byte), Integer))
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewBranches.DefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridViewBranches.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewBranches.EnableHeadersVisualStyles = False
        Me.DataGridViewBranches.GridColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.DataGridViewBranches.Location = New System.Drawing.Point(12, 104)
        Me.DataGridViewBranches.MultiSelect = True
        Me.DataGridViewBranches.Name = "DataGridViewBranches"
        Me.DataGridViewBranches.RowHeadersVisible = False
        Me.DataGridViewBranches.RowTemplate.Height = 30
        Me.DataGridViewBranches.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewBranches.Size = New System.Drawing.Size(864, 246)
        Me.DataGridViewBranches.TabIndex = 1
        '
        'ColumnActive
        '
        Me.ColumnActive.HeaderText = "Print"
        Me.ColumnActive.MinimumWidth = 54
        Me.ColumnActive.Name = "ColumnActive"
        Me.ColumnActive.Width = 65
        '
        'ColumnBranch
        '
        Me.ColumnBranch.HeaderText = "Branch"
        Me.ColumnBranch.MinimumWidth = 110
        Me.ColumnBranch.Name = "ColumnBranch"
        Me.ColumnBranch.ReadOnly = True
        Me.ColumnBranch.Width = 130
        '
        'ColumnPrinter
        '
        Me.ColumnPrinter.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.ColumnPrinter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ColumnPrinter.HeaderText = "Printer"
        Me.ColumnPrinter.MinimumWidth = 260
        Me.ColumnPrinter.Name = "ColumnPrinter"
        Me.ColumnPrinter.Width = 310
        '
        'ColumnDistribution
        '
        Me.ColumnDistribution.HeaderText = "Distribution Copy"
        Me.ColumnDistribution.MinimumWidth = 92
        Me.ColumnDistribution.Name = "ColumnDistribution"
        Me.ColumnDistribution.Width = 105
        '
        'ColumnWarehouse
        '
        Me.ColumnWarehouse.HeaderText = "Warehouse Copy"
        Me.ColumnWarehouse.MinimumWidth = 116
        Me.ColumnWarehouse.Name = "ColumnWarehouse"
        Me.ColumnWarehouse.Width = 130
        '
        'ColumnCustomer
        '
        Me.ColumnCustomer.HeaderText = "Customer Copy"
        Me.ColumnCustomer.MinimumWidth = 112
        Me.ColumnCustomer.Name = "ColumnCustomer"
        Me.ColumnCustomer.Width = 124
        '
        'PanelBranchTools
        '
        Me.PanelBranchTools.Controls.Add(Me.LabelBranch)
        Me.PanelBranchTools.Controls.Add(Me.TextBoxBranch)
        Me.PanelBranchTools.Controls.Add(Me.ButtonAddBranch)
        Me.PanelBranchTools.Controls.Add(Me.LabelBulkColumn)
        Me.PanelBranchTools.Controls.Add(Me.ComboBoxBulkColumn)
        Me.PanelBranchTools.Controls.Add(Me.ButtonSelectAll)
        Me.PanelBranchTools.Controls.Add(Me.ButtonUnselectAll)
        Me.PanelBranchTools.Controls.Add(Me.ButtonDeleteBranch)
        Me.PanelBranchTools.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelBranchTools.Location = New System.Drawing.Point(12, 26)
        Me.PanelBranchTools.Name = "PanelBranchTools"
        Me.PanelBranchTools.Size = New System.Drawing.Size(864, 78)
        Me.PanelBranchTools.TabIndex = 0
        '
        'LabelBranch
        '
        Me.LabelBranch.AutoSize = True
        Me.LabelBranch.Font = New System.Drawing.Font("Segoe UI", 9.25!)
        Me.LabelBranch.ForeColor = System.Drawing.Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.LabelBranch.Location = New System.Drawing.Point(5, 14)
        Me.LabelBranch.Name = "LabelBranch"
        Me.LabelBranch.Size = New System.Drawing.Size(75, 17)
        Me.LabelBranch.TabIndex = 0
        Me.LabelBranch.Text = "Add branch"
        '
        'TextBoxBranch
        '
        Me.TextBoxBranch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxBranch.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBoxBranch.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TextBoxBranch.Location = New System.Drawing.Point(91, 11)
        Me.TextBoxBranch.MaxLength = 50
        Me.TextBoxBranch.Name = "TextBoxBranch"
        Me.TextBoxBranch.Size = New System.Drawing.Size(170, 25)
        Me.TextBoxBranch.TabIndex = 1
        '
        'ButtonAddBranch
        '
        Me.ButtonAddBranch.BackColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.ButtonAddBranch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonAddBranch.FlatAppearance.BorderSize = 0
        Me.ButtonAddBranch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonAddBranch.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ButtonAddBranch.ForeColor = System.Drawing.Color.White
        Me.ButtonAddBranch.Location = New System.Drawing.Point(271, 10)
        Me.ButtonAddBranch.Name = "ButtonAddBranch"
        Me.ButtonAddBranch.Size = New System.Drawing.Size(92, 27)
        Me.ButtonAddBranch.TabIndex = 2
        Me.ButtonAddBranch.Text = "Add"
        Me.ButtonAddBranch.UseVisualStyleBackColor = False
        '
        'LabelBulkColumn
        '
        Me.LabelBulkColumn.AutoSize = True
        Me.LabelBulkColumn.Font = New System.Drawing.Font("Segoe UI", 9.25!)
        Me.LabelBulkColumn.ForeColor = System.Drawing.Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.LabelBulkColumn.Location = New System.Drawing.Point(5, 49)
        Me.LabelBulkColumn.Name = "LabelBulkColumn"
        Me.LabelBulkColumn.Size = New System.Drawing.Size(105, 17)
        Me.LabelBulkColumn.TabIndex = 3
        Me.LabelBulkColumn.Text = "Checkbox column"
        '
        'ComboBoxBulkColumn
        '
        Me.ComboBoxBulkColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxBulkColumn.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ComboBoxBulkColumn.FormattingEnabled = True
        Me.ComboBoxBulkColumn.Items.AddRange(New Object() {"Print", "Distribution Copy", "Warehouse Copy", "Customer Copy"})
        Me.ComboBoxBulkColumn.Location = New System.Drawing.Point(119, 45)
        Me.ComboBoxBulkColumn.Name = "ComboBoxBulkColumn"
        Me.ComboBoxBulkColumn.Size = New System.Drawing.Size(160, 25)
        Me.ComboBoxBulkColumn.TabIndex = 4
        '
        'ButtonSelectAll
        '
        Me.ButtonSelectAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(22, Byte), Integer), CType(CType(163, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.ButtonSelectAll.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonSelectAll.FlatAppearance.BorderSize = 0
        Me.ButtonSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonSelectAll.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ButtonSelectAll.ForeColor = System.Drawing.Color.White
        Me.ButtonSelectAll.Location = New System.Drawing.Point(289, 44)
        Me.ButtonSelectAll.Name = "ButtonSelectAll"
        Me.ButtonSelectAll.Size = New System.Drawing.Size(92, 27)
        Me.ButtonSelectAll.TabIndex = 5
        Me.ButtonSelectAll.Text = "Select All"
        Me.ButtonSelectAll.UseVisualStyleBackColor = False
        '
        'ButtonUnselectAll
        '
        Me.ButtonUnselectAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.ButtonUnselectAll.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonUnselectAll.FlatAppearance.BorderSize = 0
        Me.ButtonUnselectAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonUnselectAll.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ButtonUnselectAll.ForeColor = System.Drawing.Color.White
        Me.ButtonUnselectAll.Location = New System.Drawing.Point(391, 44)
        Me.ButtonUnselectAll.Name = "ButtonUnselectAll"
        Me.ButtonUnselectAll.Size = New System.Drawing.Size(105, 27)
        Me.ButtonUnselectAll.TabIndex = 6
        Me.ButtonUnselectAll.Text = "Unselect All"
        Me.ButtonUnselectAll.UseVisualStyleBackColor = False
        '
        'ButtonDeleteBranch
        '
        Me.ButtonDeleteBranch.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.ButtonDeleteBranch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonDeleteBranch.FlatAppearance.BorderSize = 0
        Me.ButtonDeleteBranch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonDeleteBranch.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ButtonDeleteBranch.ForeColor = System.Drawing.Color.White
        Me.ButtonDeleteBranch.Location = New System.Drawing.Point(373, 10)
        Me.ButtonDeleteBranch.Name = "ButtonDeleteBranch"
        Me.ButtonDeleteBranch.Size = New System.Drawing.Size(112, 27)
        Me.ButtonDeleteBranch.TabIndex = 7
        Me.ButtonDeleteBranch.Text = "Delete Branch"
        Me.ButtonDeleteBranch.UseVisualStyleBackColor = False
        '
        'GroupBoxInterval
        '
        Me.GroupBoxInterval.BackColor = System.Drawing.Color.White
        Me.GroupBoxInterval.Controls.Add(Me.LabelInterval)
        Me.GroupBoxInterval.Controls.Add(Me.NumericInterval)
        Me.GroupBoxInterval.Controls.Add(Me.LabelMinutes)
        Me.GroupBoxInterval.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBoxInterval.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold)
        Me.GroupBoxInterval.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.GroupBoxInterval.Location = New System.Drawing.Point(16, 16)
        Me.GroupBoxInterval.Name = "GroupBoxInterval"
        Me.GroupBoxInterval.Padding = New System.Windows.Forms.Padding(12, 8, 12, 12)
        Me.GroupBoxInterval.Size = New System.Drawing.Size(888, 92)
        Me.GroupBoxInterval.TabIndex = 0
        Me.GroupBoxInterval.TabStop = False
        Me.GroupBoxInterval.Text = "Automatic Printing"
        '
        'LabelInterval
        '
        Me.LabelInterval.AutoSize = True
        Me.LabelInterval.Font = New System.Drawing.Font("Segoe UI", 9.25!)
        Me.LabelInterval.ForeColor = System.Drawing.Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.LabelInterval.Location = New System.Drawing.Point(15, 39)
        Me.LabelInterval.Name = "LabelInterval"
        Me.LabelInterval.Size = New System.Drawing.Size(80, 17)
        Me.LabelInterval.TabIndex = 0
        Me.LabelInterval.Text = "Print interval"
        '
        'NumericInterval
        '
        Me.NumericInterval.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.NumericInterval.Location = New System.Drawing.Point(112, 36)
        Me.NumericInterval.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.NumericInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericInterval.Name = "NumericInterval"
        Me.NumericInterval.Size = New System.Drawing.Size(88, 25)
        Me.NumericInterval.TabIndex = 1
        Me.NumericInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NumericInterval.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'LabelMinutes
        '
        Me.LabelMinutes.AutoSize = True
        Me.LabelMinutes.Font = New System.Drawing.Font("Segoe UI", 9.25!)
        Me.LabelMinutes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.LabelMinutes.Location = New System.Drawing.Point(209, 39)
        Me.LabelMinutes.Name = "LabelMinutes"
        Me.LabelMinutes.Size = New System.Drawing.Size(50, 17)
        Me.LabelMinutes.TabIndex = 2
        Me.LabelMinutes.Text = "minutes"
        '
        'PanelFooter
        '
        Me.PanelFooter.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.PanelFooter.Controls.Add(Me.LabelStatus)
        Me.PanelFooter.Controls.Add(Me.ButtonSave)
        Me.PanelFooter.Controls.Add(Me.ButtonCancel)
        Me.PanelFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelFooter.Location = New System.Drawing.Point(0, 560)
        Me.PanelFooter.Name = "PanelFooter"
        Me.PanelFooter.Padding = New System.Windows.Forms.Padding(16, 12, 16, 12)
        Me.PanelFooter.Size = New System.Drawing.Size(920, 62)
        Me.PanelFooter.TabIndex = 2
        '
        'LabelStatus
        '
        Me.LabelStatus.AutoSize = True
        Me.LabelStatus.Font = New System.Drawing.Font("Segoe UI", 9.25!)
        Me.LabelStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.LabelStatus.Location = New System.Drawing.Point(19, 23)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(105, 17)
        Me.LabelStatus.TabIndex = 0
        Me.LabelStatus.Text = "0 branch settings"
        '
        'ButtonSave
        '
        Me.ButtonSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(22, Byte), Integer), CType(CType(163, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.ButtonSave.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonSave.FlatAppearance.BorderSize = 0
        Me.ButtonSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonSave.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ButtonSave.ForeColor = System.Drawing.Color.White
        Me.ButtonSave.Location = New System.Drawing.Point(813, 13)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(91, 36)
        Me.ButtonSave.TabIndex = 2
        Me.ButtonSave.Text = "Save"
        Me.ButtonSave.UseVisualStyleBackColor = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.BackColor = System.Drawing.Color.White
        Me.ButtonCancel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonCancel.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ButtonCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.ButtonCancel.Location = New System.Drawing.Point(714, 13)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(91, 36)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = False
        '
        'PrintSettingsForm
        '
        Me.AcceptButton = Me.ButtonSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(920, 622)
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.PanelFooter)
        Me.Controls.Add(Me.PanelHeader)
        Me.MinimumSize = New System.Drawing.Size(820, 560)
        Me.Name = "PrintSettingsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Print Settings"
        Me.PanelHeader.ResumeLayout(False)
        Me.PanelHeader.PerformLayout()
        Me.PanelMain.ResumeLayout(False)
        Me.GroupBoxBranches.ResumeLayout(False)
        CType(Me.DataGridViewBranches, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBranchTools.ResumeLayout(False)
        Me.PanelBranchTools.PerformLayout()
        Me.GroupBoxInterval.ResumeLayout(False)
        Me.GroupBoxInterval.PerformLayout()
        CType(Me.NumericInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelFooter.ResumeLayout(False)
        Me.PanelFooter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelHeader As Panel
    Friend WithEvents LabelTitle As Label
    Friend WithEvents LabelSubtitle As Label
    Friend WithEvents PanelMain As Panel
    Friend WithEvents GroupBoxBranches As GroupBox
    Friend WithEvents DataGridViewBranches As DataGridView
    Friend WithEvents ColumnActive As DataGridViewCheckBoxColumn
    Friend WithEvents ColumnBranch As DataGridViewTextBoxColumn
    Friend WithEvents ColumnPrinter As DataGridViewComboBoxColumn
    Friend WithEvents ColumnDistribution As DataGridViewCheckBoxColumn
    Friend WithEvents ColumnWarehouse As DataGridViewCheckBoxColumn
    Friend WithEvents ColumnCustomer As DataGridViewCheckBoxColumn
    Friend WithEvents PanelBranchTools As Panel
    Friend WithEvents LabelBranch As Label
    Friend WithEvents TextBoxBranch As TextBox
    Friend WithEvents ButtonAddBranch As Button
    Friend WithEvents LabelBulkColumn As Label
    Friend WithEvents ComboBoxBulkColumn As ComboBox
    Friend WithEvents ButtonSelectAll As Button
    Friend WithEvents ButtonUnselectAll As Button
    Friend WithEvents ButtonDeleteBranch As Button
    Friend WithEvents GroupBoxInterval As GroupBox
    Friend WithEvents LabelInterval As Label
    Friend WithEvents NumericInterval As NumericUpDown
    Friend WithEvents LabelMinutes As Label
    Friend WithEvents PanelFooter As Panel
    Friend WithEvents LabelStatus As Label
    Friend WithEvents ButtonSave As Button
    Friend WithEvents ButtonCancel As Button
End Class
