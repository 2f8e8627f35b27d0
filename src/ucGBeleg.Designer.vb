<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucGBeleg
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        m_ParentSplitter.Panel1Collapsed = False
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucGBeleg))
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgBeleg = New TORTERIO.TORTERIO_DataGridView()
        Me.colMit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRKVID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colVermietet = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cmnuMietflaechen = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuZuwMietfl = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLoeMietfl = New System.Windows.Forms.ToolStripMenuItem()
        Me.colFill = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmnuBelegList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.splMain = New System.Windows.Forms.SplitContainer()
        Me.txtNewVersionName = New System.Windows.Forms.TextBox()
        Me.cmbObjRKVId = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmdNewVersion = New System.Windows.Forms.Button()
        Me.cmdDeleteVersion = New System.Windows.Forms.Button()
        Me.cmdCopyVersion = New System.Windows.Forms.Button()
        Me.cmbVersion = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.splZuw = New System.Windows.Forms.SplitContainer()
        Me.dgSelected = New TORTERIO.TORTERIO_DataGridView()
        Me.colSelected_RKV_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSelected_Abteilung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.cmdClearSelectedSingle = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmdClearSelectedMultiple = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmdZuw = New System.Windows.Forms.Button()
        Me.cmdChangeAbt = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbAbteilung = New System.Windows.Forms.ComboBox()
        Me.chkAllZuw = New System.Windows.Forms.CheckBox()
        CType(Me.dgBeleg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmnuMietflaechen.SuspendLayout()
        Me.cmnuBelegList.SuspendLayout()
        Me.splMain.Panel1.SuspendLayout()
        Me.splMain.Panel2.SuspendLayout()
        Me.splMain.SuspendLayout()
        Me.splZuw.Panel1.SuspendLayout()
        Me.splZuw.Panel2.SuspendLayout()
        Me.splZuw.SuspendLayout()
        CType(Me.dgSelected, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgBeleg
        '
        Me.dgBeleg.AllowDrop = True
        Me.dgBeleg.AllowUserToAddRows = False
        Me.dgBeleg.AllowUserToDeleteRows = False
        Me.dgBeleg.AllowUserToOrderColumns = True
        Me.dgBeleg.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.dgBeleg.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgBeleg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgBeleg.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(151, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgBeleg.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgBeleg.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgBeleg.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colMit, Me.colName, Me.colRKVID, Me.colVermietet, Me.colFill})
        Me.dgBeleg.ContextMenuStrip = Me.cmnuBelegList
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.Khaki
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgBeleg.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgBeleg.EnableHeadersVisualStyles = False
        Me.dgBeleg.Location = New System.Drawing.Point(0, 28)
        Me.dgBeleg.Name = "dgBeleg"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgBeleg.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgBeleg.RowHeadersVisible = False
        Me.dgBeleg.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgBeleg.Size = New System.Drawing.Size(748, 186)
        Me.dgBeleg.TabIndex = 90
        '
        'colMit
        '
        Me.colMit.DataPropertyName = "RKV_KEY"
        Me.colMit.HeaderText = "RKV Id"
        Me.colMit.Name = "colMit"
        Me.colMit.ReadOnly = True
        Me.colMit.Width = 170
        '
        'colName
        '
        Me.colName.DataPropertyName = "Name"
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        Me.colName.Width = 210
        '
        'colRKVID
        '
        Me.colRKVID.DataPropertyName = "NAME_KURZ"
        Me.colRKVID.HeaderText = "Abteilung"
        Me.colRKVID.Name = "colRKVID"
        Me.colRKVID.ReadOnly = True
        '
        'colVermietet
        '
        Me.colVermietet.ContextMenuStrip = Me.cmnuMietflaechen
        Me.colVermietet.DataPropertyName = "vermietet"
        Me.colVermietet.HeaderText = "Mietfl."
        Me.colVermietet.Name = "colVermietet"
        Me.colVermietet.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colVermietet.Visible = False
        Me.colVermietet.Width = 60
        '
        'cmnuMietflaechen
        '
        Me.cmnuMietflaechen.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuZuwMietfl, Me.mnuLoeMietfl})
        Me.cmnuMietflaechen.Name = "cmnuMietflaechen"
        Me.cmnuMietflaechen.Size = New System.Drawing.Size(162, 48)
        '
        'mnuZuwMietfl
        '
        Me.mnuZuwMietfl.Name = "mnuZuwMietfl"
        Me.mnuZuwMietfl.Size = New System.Drawing.Size(161, 22)
        Me.mnuZuwMietfl.Text = "Mietfl. Zuweisen"
        '
        'mnuLoeMietfl
        '
        Me.mnuLoeMietfl.Name = "mnuLoeMietfl"
        Me.mnuLoeMietfl.Size = New System.Drawing.Size(161, 22)
        Me.mnuLoeMietfl.Text = "Mietfl. löschen"
        '
        'colFill
        '
        Me.colFill.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colFill.HeaderText = ""
        Me.colFill.Name = "colFill"
        '
        'cmnuBelegList
        '
        Me.cmnuBelegList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDelete, Me.mnuDeleteAll})
        Me.cmnuBelegList.Name = "cmnuBelegList"
        Me.cmnuBelegList.Size = New System.Drawing.Size(213, 48)
        '
        'mnuDelete
        '
        Me.mnuDelete.Image = CType(resources.GetObject("mnuDelete.Image"), System.Drawing.Image)
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Size = New System.Drawing.Size(212, 22)
        Me.mnuDelete.Text = "Löschen"
        '
        'mnuDeleteAll
        '
        Me.mnuDeleteAll.Name = "mnuDeleteAll"
        Me.mnuDeleteAll.Size = New System.Drawing.Size(212, 22)
        Me.mnuDeleteAll.Text = "Alle Zuweisungen löschen"
        '
        'splMain
        '
        Me.splMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splMain.IsSplitterFixed = True
        Me.splMain.Location = New System.Drawing.Point(0, 0)
        Me.splMain.Name = "splMain"
        '
        'splMain.Panel1
        '
        Me.splMain.Panel1.Controls.Add(Me.txtNewVersionName)
        Me.splMain.Panel1.Controls.Add(Me.cmbObjRKVId)
        Me.splMain.Panel1.Controls.Add(Me.Label5)
        Me.splMain.Panel1.Controls.Add(Me.cmdNewVersion)
        Me.splMain.Panel1.Controls.Add(Me.cmdDeleteVersion)
        Me.splMain.Panel1.Controls.Add(Me.cmdCopyVersion)
        Me.splMain.Panel1.Controls.Add(Me.cmbVersion)
        Me.splMain.Panel1.Controls.Add(Me.Label4)
        Me.splMain.Panel1.Controls.Add(Me.Label1)
        Me.splMain.Panel1Collapsed = True
        Me.splMain.Panel1MinSize = 199
        '
        'splMain.Panel2
        '
        Me.splMain.Panel2.Controls.Add(Me.splZuw)
        Me.splMain.Panel2.Controls.Add(Me.Button1)
        Me.splMain.Panel2.Controls.Add(Me.Panel1)
        Me.splMain.Panel2.Controls.Add(Me.cmdZuw)
        Me.splMain.Panel2.Controls.Add(Me.cmdChangeAbt)
        Me.splMain.Panel2.Controls.Add(Me.Label2)
        Me.splMain.Panel2.Controls.Add(Me.cmbAbteilung)
        Me.splMain.Panel2.Controls.Add(Me.chkAllZuw)
        Me.splMain.Size = New System.Drawing.Size(760, 462)
        Me.splMain.SplitterDistance = 199
        Me.splMain.TabIndex = 91
        '
        'txtNewVersionName
        '
        Me.txtNewVersionName.Location = New System.Drawing.Point(6, 126)
        Me.txtNewVersionName.Name = "txtNewVersionName"
        Me.txtNewVersionName.Size = New System.Drawing.Size(175, 20)
        Me.txtNewVersionName.TabIndex = 100
        '
        'cmbObjRKVId
        '
        Me.cmbObjRKVId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbObjRKVId.FormattingEnabled = True
        Me.cmbObjRKVId.Location = New System.Drawing.Point(6, 31)
        Me.cmbObjRKVId.Name = "cmbObjRKVId"
        Me.cmbObjRKVId.Size = New System.Drawing.Size(115, 21)
        Me.cmbObjRKVId.TabIndex = 99
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(3, 13)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(44, 15)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Objekt"
        '
        'cmdNewVersion
        '
        Me.cmdNewVersion.Location = New System.Drawing.Point(6, 152)
        Me.cmdNewVersion.Name = "cmdNewVersion"
        Me.cmdNewVersion.Size = New System.Drawing.Size(127, 24)
        Me.cmdNewVersion.TabIndex = 3
        Me.cmdNewVersion.Text = "Neue Version"
        Me.cmdNewVersion.UseVisualStyleBackColor = True
        '
        'cmdDeleteVersion
        '
        Me.cmdDeleteVersion.Location = New System.Drawing.Point(6, 212)
        Me.cmdDeleteVersion.Name = "cmdDeleteVersion"
        Me.cmdDeleteVersion.Size = New System.Drawing.Size(127, 24)
        Me.cmdDeleteVersion.TabIndex = 2
        Me.cmdDeleteVersion.Text = "Version löschen"
        Me.cmdDeleteVersion.UseVisualStyleBackColor = True
        '
        'cmdCopyVersion
        '
        Me.cmdCopyVersion.Location = New System.Drawing.Point(6, 182)
        Me.cmdCopyVersion.Name = "cmdCopyVersion"
        Me.cmdCopyVersion.Size = New System.Drawing.Size(127, 24)
        Me.cmdCopyVersion.TabIndex = 1
        Me.cmdCopyVersion.Text = "Version kopieren"
        Me.cmdCopyVersion.UseVisualStyleBackColor = True
        '
        'cmbVersion
        '
        Me.cmbVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVersion.FormattingEnabled = True
        Me.cmbVersion.Location = New System.Drawing.Point(6, 80)
        Me.cmbVersion.Name = "cmbVersion"
        Me.cmbVersion.Size = New System.Drawing.Size(175, 21)
        Me.cmbVersion.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 108)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 15)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Versionsname"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 15)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Version"
        '
        'splZuw
        '
        Me.splZuw.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.splZuw.Location = New System.Drawing.Point(6, 67)
        Me.splZuw.Name = "splZuw"
        Me.splZuw.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splZuw.Panel1
        '
        Me.splZuw.Panel1.Controls.Add(Me.dgSelected)
        Me.splZuw.Panel1.Controls.Add(Me.Label3)
        Me.splZuw.Panel1.Controls.Add(Me.Panel2)
        Me.splZuw.Panel1.Controls.Add(Me.cmdClearSelectedSingle)
        '
        'splZuw.Panel2
        '
        Me.splZuw.Panel2.Controls.Add(Me.dgBeleg)
        Me.splZuw.Panel2.Controls.Add(Me.Label6)
        Me.splZuw.Panel2.Controls.Add(Me.cmdClearSelectedMultiple)
        Me.splZuw.Size = New System.Drawing.Size(748, 392)
        Me.splZuw.SplitterDistance = 174
        Me.splZuw.TabIndex = 99
        '
        'dgSelected
        '
        Me.dgSelected.AllowDrop = True
        Me.dgSelected.AllowUserToAddRows = False
        Me.dgSelected.AllowUserToDeleteRows = False
        Me.dgSelected.AllowUserToOrderColumns = True
        Me.dgSelected.AllowUserToResizeRows = False
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.dgSelected.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle5
        Me.dgSelected.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgSelected.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(151, Byte), Integer))
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgSelected.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.dgSelected.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgSelected.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSelected_RKV_ID, Me.colSelected_Abteilung, Me.DataGridViewTextBoxColumn4})
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.Color.Khaki
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgSelected.DefaultCellStyle = DataGridViewCellStyle7
        Me.dgSelected.EnableHeadersVisualStyles = False
        Me.dgSelected.Location = New System.Drawing.Point(6, 18)
        Me.dgSelected.Name = "dgSelected"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgSelected.RowHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.dgSelected.RowHeadersVisible = False
        Me.dgSelected.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgSelected.Size = New System.Drawing.Size(735, 117)
        Me.dgSelected.TabIndex = 90
        '
        'colSelected_RKV_ID
        '
        Me.colSelected_RKV_ID.DataPropertyName = "RKV_ID"
        Me.colSelected_RKV_ID.HeaderText = "RKV Id"
        Me.colSelected_RKV_ID.Name = "colSelected_RKV_ID"
        Me.colSelected_RKV_ID.ReadOnly = True
        Me.colSelected_RKV_ID.Width = 170
        '
        'colSelected_Abteilung
        '
        Me.colSelected_Abteilung.DataPropertyName = "NAME_KURZ"
        Me.colSelected_Abteilung.HeaderText = "Abteilung"
        Me.colSelected_Abteilung.Name = "colSelected_Abteilung"
        Me.colSelected_Abteilung.ReadOnly = True
        Me.colSelected_Abteilung.Width = 200
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn4.HeaderText = ""
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(249, 15)
        Me.Label3.TabIndex = 94
        Me.Label3.Text = "Ausgewählter Raum - Ausgewählte Räume"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.AccentColor
        Me.Panel2.Location = New System.Drawing.Point(6, 168)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(739, 3)
        Me.Panel2.TabIndex = 93
        '
        'cmdClearSelectedSingle
        '
        Me.cmdClearSelectedSingle.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdClearSelectedSingle.Enabled = False
        Me.cmdClearSelectedSingle.Location = New System.Drawing.Point(6, 141)
        Me.cmdClearSelectedSingle.Name = "cmdClearSelectedSingle"
        Me.cmdClearSelectedSingle.Size = New System.Drawing.Size(246, 24)
        Me.cmdClearSelectedSingle.TabIndex = 4
        Me.cmdClearSelectedSingle.Text = "Vorhandene Zuweisung löschen (Auswahl)"
        Me.cmdClearSelectedSingle.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 5)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(332, 15)
        Me.Label6.TabIndex = 94
        Me.Label6.Text = "Zugewiesene Räume des aktuellen Objekts und Abteilung"
        '
        'cmdClearSelectedMultiple
        '
        Me.cmdClearSelectedMultiple.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClearSelectedMultiple.Enabled = False
        Me.cmdClearSelectedMultiple.Location = New System.Drawing.Point(526, 1)
        Me.cmdClearSelectedMultiple.Name = "cmdClearSelectedMultiple"
        Me.cmdClearSelectedMultiple.Size = New System.Drawing.Size(219, 23)
        Me.cmdClearSelectedMultiple.TabIndex = 4
        Me.cmdClearSelectedMultiple.Text = "Alle vorhandene Zuweisungen löschen"
        Me.cmdClearSelectedMultiple.UseVisualStyleBackColor = True
        Me.cmdClearSelectedMultiple.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(659, 6)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(88, 22)
        Me.Button1.TabIndex = 98
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.AccentColor
        Me.Panel1.Location = New System.Drawing.Point(3, 58)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(751, 3)
        Me.Panel1.TabIndex = 93
        '
        'cmdZuw
        '
        Me.cmdZuw.Enabled = False
        Me.cmdZuw.Location = New System.Drawing.Point(393, 30)
        Me.cmdZuw.Name = "cmdZuw"
        Me.cmdZuw.Size = New System.Drawing.Size(84, 23)
        Me.cmdZuw.TabIndex = 4
        Me.cmdZuw.Text = "Zuweisen"
        Me.cmdZuw.UseVisualStyleBackColor = True
        '
        'cmdChangeAbt
        '
        Me.cmdChangeAbt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdChangeAbt.Enabled = False
        Me.cmdChangeAbt.Location = New System.Drawing.Point(640, 30)
        Me.cmdChangeAbt.Name = "cmdChangeAbt"
        Me.cmdChangeAbt.Size = New System.Drawing.Size(107, 23)
        Me.cmdChangeAbt.TabIndex = 4
        Me.cmdChangeAbt.Text = "Abteilung ändern"
        Me.cmdChangeAbt.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(3, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 15)
        Me.Label2.TabIndex = 92
        Me.Label2.Text = "Abteilungen"
        '
        'cmbAbteilung
        '
        Me.cmbAbteilung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAbteilung.FormattingEnabled = True
        Me.cmbAbteilung.Location = New System.Drawing.Point(3, 31)
        Me.cmbAbteilung.Name = "cmbAbteilung"
        Me.cmbAbteilung.Size = New System.Drawing.Size(384, 21)
        Me.cmbAbteilung.TabIndex = 91
        '
        'chkAllZuw
        '
        Me.chkAllZuw.AutoSize = True
        Me.chkAllZuw.Location = New System.Drawing.Point(169, 13)
        Me.chkAllZuw.Name = "chkAllZuw"
        Me.chkAllZuw.Size = New System.Drawing.Size(218, 17)
        Me.chkAllZuw.TabIndex = 97
        Me.chkAllZuw.Text = "Zuweisungen aller Stockwerke anzeigen"
        Me.chkAllZuw.UseVisualStyleBackColor = True
        '
        'ucGBeleg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.splMain)
        Me.Name = "ucGBeleg"
        Me.Size = New System.Drawing.Size(760, 462)
        CType(Me.dgBeleg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmnuMietflaechen.ResumeLayout(False)
        Me.cmnuBelegList.ResumeLayout(False)
        Me.splMain.Panel1.ResumeLayout(False)
        Me.splMain.Panel1.PerformLayout()
        Me.splMain.Panel2.ResumeLayout(False)
        Me.splMain.Panel2.PerformLayout()
        Me.splMain.ResumeLayout(False)
        Me.splZuw.Panel1.ResumeLayout(False)
        Me.splZuw.Panel1.PerformLayout()
        Me.splZuw.Panel2.ResumeLayout(False)
        Me.splZuw.Panel2.PerformLayout()
        Me.splZuw.ResumeLayout(False)
        CType(Me.dgSelected, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents dgBeleg As TORTERIO.TORTERIO_DataGridView
    Friend WithEvents splMain As System.Windows.Forms.SplitContainer
    Friend WithEvents cmdZuw As System.Windows.Forms.Button
    Friend WithEvents cmdNewVersion As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteVersion As System.Windows.Forms.Button
    Friend WithEvents cmdCopyVersion As System.Windows.Forms.Button
    Friend WithEvents cmbVersion As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAbteilung As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmnuBelegList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdClearSelectedMultiple As System.Windows.Forms.Button
    Friend WithEvents cmdClearSelectedSingle As System.Windows.Forms.Button
    Friend WithEvents mnuDeleteAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbObjRKVId As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkAllZuw As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents dgSelected As TORTERIO.TORTERIO_DataGridView
    Friend WithEvents splZuw As System.Windows.Forms.SplitContainer
    Friend WithEvents txtNewVersionName As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents cmnuMietflaechen As ContextMenuStrip
    Friend WithEvents mnuZuwMietfl As ToolStripMenuItem
    Friend WithEvents mnuLoeMietfl As ToolStripMenuItem
    Friend WithEvents colMit As DataGridViewTextBoxColumn
    Friend WithEvents colName As DataGridViewTextBoxColumn
    Friend WithEvents colRKVID As DataGridViewTextBoxColumn
    Friend WithEvents colVermietet As DataGridViewCheckBoxColumn
    Friend WithEvents colFill As DataGridViewTextBoxColumn
    Friend WithEvents colSelected_RKV_ID As DataGridViewTextBoxColumn
    Friend WithEvents colSelected_Abteilung As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As DataGridViewTextBoxColumn
    Friend WithEvents cmdChangeAbt As Button
    Friend WithEvents Label6 As Label
End Class
