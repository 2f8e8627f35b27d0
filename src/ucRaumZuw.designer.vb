Imports System.Windows.Forms


Partial Class ucRaumZuw
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents dgRaum As TORTERIO.TORTERIO_DataGridView
    Friend WithEvents chkHideGroup As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteAP As System.Windows.Forms.Button
    Friend WithEvents chkRoomTip As System.Windows.Forms.CheckBox
    Friend WithEvents chkAdditionalCols As System.Windows.Forms.CheckBox
    Friend WithEvents wbInfo As CefSharpBrowserControls.CefSharpBrowserWinForms
    Friend WithEvents chkAskMove As System.Windows.Forms.CheckBox
    Friend WithEvents tsbOptions As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents toolRaum As TORTERIO.TORTERIOToolStrip
    Friend WithEvents mnuHideGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRoomTip As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAdditionalCols As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAskMove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tscUAbtFilter As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tsbEnableFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents tssRoom As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbEditRoomTemplate As System.Windows.Forms.ToolStripButton
    Friend WithEvents tscRoomTypes As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tsbCreateRoomFromTemplate As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmbAbteilungAbw As ComboBox
    Friend WithEvents colSelected As DataGridViewCheckBoxColumn
    Friend WithEvents colLFNR As DataGridViewTextBoxColumn
    Friend WithEvents colRaumNR As DataGridViewComboBoxColumn
    Friend WithEvents colTSNR As DataGridViewTextBoxColumn
    Friend WithEvents colArea As DataGridViewTextBoxColumn
    Friend WithEvents colAreaItem As DataGridViewTextBoxColumn
    Friend WithEvents colRKVID As DataGridViewTextBoxColumn
    Friend WithEvents colUAbt As DataGridViewTextBoxColumn
    Friend WithEvents colFMSDSTNRK As DataGridViewTextBoxColumn
    Friend WithEvents colAPlatz As DataGridViewTextBoxColumn
    Friend WithEvents colMit As DataGridViewTextBoxColumn
    Friend WithEvents colAbteilung As DataGridViewTextBoxColumn
    Friend WithEvents colInfo As DataGridViewTextBoxColumn
    Friend WithEvents colFill As DataGridViewTextBoxColumn
    Friend WithEvents hlp As TORTERIO.BLL.TORTERIOHelpProvider

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucRaumZuw))
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgRaum = New TORTERIO.TORTERIO_DataGridView()
        Me.chkHideGroup = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdDeleteAP = New System.Windows.Forms.Button()
        Me.chkRoomTip = New System.Windows.Forms.CheckBox()
        Me.chkAdditionalCols = New System.Windows.Forms.CheckBox()
        Me.chkAskMove = New System.Windows.Forms.CheckBox()
        Me.toolRaum = New TORTERIO.TORTERIOToolStrip()
        Me.tsbOptions = New System.Windows.Forms.ToolStripSplitButton()
        Me.mnuHideGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRoomTip = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAdditionalCols = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAskMove = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tscUAbtFilter = New System.Windows.Forms.ToolStripComboBox()
        Me.tsbEnableFilter = New System.Windows.Forms.ToolStripButton()
        Me.tssRoom = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbEditRoomTemplate = New System.Windows.Forms.ToolStripButton()
        Me.tscRoomTypes = New System.Windows.Forms.ToolStripComboBox()
        Me.tsbCreateRoomFromTemplate = New System.Windows.Forms.ToolStripButton()
        Me.hlp = New TORTERIO.BLL.TORTERIOHelpProvider()
        Me.wbInfo = New CefSharpBrowserControls.CefSharpBrowserWinForms()
        Me.cmbAbteilungAbw = New System.Windows.Forms.ComboBox()
        Me.colSelected = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colLFNR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRaumNR = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colTSNR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colArea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAreaItem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRKVID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUAbt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFMSDSTNRK = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAPlatz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAbteilung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInfo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFill = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgRaum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.toolRaum.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgRaum
        '
        Me.dgRaum.AllowDrop = True
        Me.dgRaum.AllowUserToAddRows = False
        Me.dgRaum.AllowUserToDeleteRows = False
        Me.dgRaum.AllowUserToOrderColumns = True
        Me.dgRaum.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.dgRaum.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgRaum.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgRaum.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgRaum.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(151, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgRaum.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgRaum.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgRaum.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSelected, Me.colLFNR, Me.colRaumNR, Me.colTSNR, Me.colArea, Me.colAreaItem, Me.colRKVID, Me.colUAbt, Me.colFMSDSTNRK, Me.colAPlatz, Me.colMit, Me.colAbteilung, Me.colInfo, Me.colFill})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.Gold
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgRaum.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgRaum.EnableHeadersVisualStyles = False
        Me.hlp.SetHelpKeyword(Me.dgRaum, "belegraeumenzuw")
        Me.hlp.SetHelpNavigator(Me.dgRaum, System.Windows.Forms.HelpNavigator.Topic)
        Me.dgRaum.Location = New System.Drawing.Point(0, 26)
        Me.dgRaum.MultiSelect = False
        Me.dgRaum.Name = "dgRaum"
        Me.dgRaum.RowHeadersVisible = False
        Me.dgRaum.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.hlp.SetShowHelp(Me.dgRaum, True)
        Me.dgRaum.Size = New System.Drawing.Size(705, 286)
        Me.dgRaum.TabIndex = 89
        '
        'chkHideGroup
        '
        Me.chkHideGroup.AutoSize = True
        Me.chkHideGroup.Checked = True
        Me.chkHideGroup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHideGroup.Location = New System.Drawing.Point(3, 51)
        Me.chkHideGroup.Name = "chkHideGroup"
        Me.chkHideGroup.Size = New System.Drawing.Size(133, 17)
        Me.chkHideGroup.TabIndex = 90
        Me.chkHideGroup.Text = "Gruppierte ausblenden"
        Me.chkHideGroup.UseVisualStyleBackColor = True
        Me.chkHideGroup.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.hlp.SetHelpKeyword(Me.cmdCancel, "belegraeumenzuw")
        Me.hlp.SetHelpNavigator(Me.cmdCancel, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCancel.Location = New System.Drawing.Point(566, 258)
        Me.cmdCancel.Name = "cmdCancel"
        Me.hlp.SetShowHelp(Me.cmdCancel, True)
        Me.cmdCancel.Size = New System.Drawing.Size(139, 24)
        Me.cmdCancel.TabIndex = 92
        Me.cmdCancel.Text = "Änderungen verwerfen"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.Visible = False
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.hlp.SetHelpKeyword(Me.cmdSave, "belegraeumenzuw")
        Me.hlp.SetHelpNavigator(Me.cmdSave, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdSave.Location = New System.Drawing.Point(415, 258)
        Me.cmdSave.Name = "cmdSave"
        Me.hlp.SetShowHelp(Me.cmdSave, True)
        Me.cmdSave.Size = New System.Drawing.Size(145, 24)
        Me.cmdSave.TabIndex = 91
        Me.cmdSave.Text = "Änderungen Speichern"
        Me.cmdSave.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.UseVisualStyleBackColor = True
        Me.cmdSave.Visible = False
        '
        'cmdDeleteAP
        '
        Me.cmdDeleteAP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.hlp.SetHelpKeyword(Me.cmdDeleteAP, "belegraeumenzuw")
        Me.hlp.SetHelpNavigator(Me.cmdDeleteAP, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdDeleteAP.Image = CType(resources.GetObject("cmdDeleteAP.Image"), System.Drawing.Image)
        Me.cmdDeleteAP.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdDeleteAP.Location = New System.Drawing.Point(352, 288)
        Me.cmdDeleteAP.Name = "cmdDeleteAP"
        Me.hlp.SetShowHelp(Me.cmdDeleteAP, True)
        Me.cmdDeleteAP.Size = New System.Drawing.Size(169, 24)
        Me.cmdDeleteAP.TabIndex = 93
        Me.cmdDeleteAP.Text = "Mitarbeiterzuweisung löschen"
        Me.cmdDeleteAP.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdDeleteAP.UseVisualStyleBackColor = True
        Me.cmdDeleteAP.Visible = False
        '
        'chkRoomTip
        '
        Me.chkRoomTip.AutoSize = True
        Me.chkRoomTip.Location = New System.Drawing.Point(142, 51)
        Me.chkRoomTip.Name = "chkRoomTip"
        Me.chkRoomTip.Size = New System.Drawing.Size(122, 17)
        Me.chkRoomTip.TabIndex = 94
        Me.chkRoomTip.Text = "Rauminfos anzeigen"
        Me.chkRoomTip.UseVisualStyleBackColor = True
        Me.chkRoomTip.Visible = False
        '
        'chkAdditionalCols
        '
        Me.chkAdditionalCols.AutoSize = True
        Me.chkAdditionalCols.Location = New System.Drawing.Point(270, 51)
        Me.chkAdditionalCols.Name = "chkAdditionalCols"
        Me.chkAdditionalCols.Size = New System.Drawing.Size(174, 17)
        Me.chkAdditionalCols.TabIndex = 95
        Me.chkAdditionalCols.Text = "Zusätzliche Spalten einblenden"
        Me.chkAdditionalCols.UseVisualStyleBackColor = True
        Me.chkAdditionalCols.Visible = False
        '
        'chkAskMove
        '
        Me.chkAskMove.AutoSize = True
        Me.chkAskMove.Checked = True
        Me.chkAskMove.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAskMove.Location = New System.Drawing.Point(447, 51)
        Me.chkAskMove.Name = "chkAskMove"
        Me.chkAskMove.Size = New System.Drawing.Size(169, 17)
        Me.chkAskMove.TabIndex = 94
        Me.chkAskMove.Text = "Bestätigen beim Verschieben?"
        Me.chkAskMove.UseVisualStyleBackColor = True
        Me.chkAskMove.Visible = False
        '
        'toolRaum
        '
        Me.hlp.SetHelpKeyword(Me.toolRaum, "belegraeumenzuw")
        Me.hlp.SetHelpNavigator(Me.toolRaum, System.Windows.Forms.HelpNavigator.Topic)
        Me.toolRaum.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbOptions, Me.ToolStripSeparator1, Me.tscUAbtFilter, Me.tsbEnableFilter, Me.tssRoom, Me.tsbEditRoomTemplate, Me.tscRoomTypes, Me.tsbCreateRoomFromTemplate})
        Me.toolRaum.Location = New System.Drawing.Point(0, 0)
        Me.toolRaum.Name = "toolRaum"
        Me.hlp.SetShowHelp(Me.toolRaum, True)
        Me.toolRaum.Size = New System.Drawing.Size(708, 25)
        Me.toolRaum.TabIndex = 99
        Me.toolRaum.Text = "ToolStrip1"
        '
        'tsbOptions
        '
        Me.tsbOptions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHideGroup, Me.mnuRoomTip, Me.mnuAdditionalCols, Me.mnuAskMove})
        Me.tsbOptions.Image = CType(resources.GetObject("tsbOptions.Image"), System.Drawing.Image)
        Me.tsbOptions.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbOptions.Name = "tsbOptions"
        Me.tsbOptions.Size = New System.Drawing.Size(110, 22)
        Me.tsbOptions.Text = "Spaltenoptionen"
        '
        'mnuHideGroup
        '
        Me.mnuHideGroup.Checked = True
        Me.mnuHideGroup.CheckOnClick = True
        Me.mnuHideGroup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuHideGroup.Name = "mnuHideGroup"
        Me.mnuHideGroup.Size = New System.Drawing.Size(237, 22)
        Me.mnuHideGroup.Text = "Gruppierte ausblenden"
        '
        'mnuRoomTip
        '
        Me.mnuRoomTip.CheckOnClick = True
        Me.mnuRoomTip.Name = "mnuRoomTip"
        Me.mnuRoomTip.Size = New System.Drawing.Size(237, 22)
        Me.mnuRoomTip.Text = "Rauminfos anzeigen"
        '
        'mnuAdditionalCols
        '
        Me.mnuAdditionalCols.CheckOnClick = True
        Me.mnuAdditionalCols.Name = "mnuAdditionalCols"
        Me.mnuAdditionalCols.Size = New System.Drawing.Size(237, 22)
        Me.mnuAdditionalCols.Text = "Zusätzliche Spalten einblenden"
        '
        'mnuAskMove
        '
        Me.mnuAskMove.Checked = True
        Me.mnuAskMove.CheckOnClick = True
        Me.mnuAskMove.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuAskMove.Name = "mnuAskMove"
        Me.mnuAskMove.Size = New System.Drawing.Size(237, 22)
        Me.mnuAskMove.Text = "Bestätigen beim verschieben"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tscUAbtFilter
        '
        Me.tscUAbtFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscUAbtFilter.DropDownWidth = 190
        Me.tscUAbtFilter.Name = "tscUAbtFilter"
        Me.tscUAbtFilter.Size = New System.Drawing.Size(190, 25)
        '
        'tsbEnableFilter
        '
        Me.tsbEnableFilter.CheckOnClick = True
        Me.tsbEnableFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEnableFilter.Image = CType(resources.GetObject("tsbEnableFilter.Image"), System.Drawing.Image)
        Me.tsbEnableFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEnableFilter.Name = "tsbEnableFilter"
        Me.tsbEnableFilter.Size = New System.Drawing.Size(23, 22)
        Me.tsbEnableFilter.Text = "Filter"
        '
        'tssRoom
        '
        Me.tssRoom.Name = "tssRoom"
        Me.tssRoom.Size = New System.Drawing.Size(6, 25)
        '
        'tsbEditRoomTemplate
        '
        Me.tsbEditRoomTemplate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbEditRoomTemplate.Image = CType(resources.GetObject("tsbEditRoomTemplate.Image"), System.Drawing.Image)
        Me.tsbEditRoomTemplate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEditRoomTemplate.Name = "tsbEditRoomTemplate"
        Me.tsbEditRoomTemplate.Size = New System.Drawing.Size(81, 22)
        Me.tsbEditRoomTemplate.Text = "Raumtypen..."
        Me.tsbEditRoomTemplate.ToolTipText = "Raumtypen bearbeiten..."
        '
        'tscRoomTypes
        '
        Me.tscRoomTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscRoomTypes.DropDownWidth = 180
        Me.tscRoomTypes.Name = "tscRoomTypes"
        Me.tscRoomTypes.Size = New System.Drawing.Size(190, 25)
        '
        'tsbCreateRoomFromTemplate
        '
        Me.tsbCreateRoomFromTemplate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbCreateRoomFromTemplate.Image = CType(resources.GetObject("tsbCreateRoomFromTemplate.Image"), System.Drawing.Image)
        Me.tsbCreateRoomFromTemplate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCreateRoomFromTemplate.Name = "tsbCreateRoomFromTemplate"
        Me.tsbCreateRoomFromTemplate.Size = New System.Drawing.Size(55, 22)
        Me.tsbCreateRoomFromTemplate.Text = "Erstellen"
        '
        'wbInfo
        '
        Me.wbInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.hlp.SetHelpKeyword(Me.wbInfo, "belegraeumenzuw")
        Me.hlp.SetHelpNavigator(Me.wbInfo, System.Windows.Forms.HelpNavigator.Topic)
        Me.wbInfo.Location = New System.Drawing.Point(379, 300)
        Me.wbInfo.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbInfo.Name = "wbInfo"
        Me.wbInfo.ScriptErrorsSuppressed = True
        Me.wbInfo.ScrollBarsEnabled = False
        Me.hlp.SetShowHelp(Me.wbInfo, True)
        Me.wbInfo.Size = New System.Drawing.Size(326, 42)
        Me.wbInfo.TabIndex = 97
        Me.wbInfo.Visible = False
        '
        'cmbAbteilungAbw
        '
        Me.cmbAbteilungAbw.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmbAbteilungAbw.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAbteilungAbw.FormattingEnabled = True
        Me.cmbAbteilungAbw.Location = New System.Drawing.Point(3, 318)
        Me.cmbAbteilungAbw.Name = "cmbAbteilungAbw"
        Me.cmbAbteilungAbw.Size = New System.Drawing.Size(370, 21)
        Me.cmbAbteilungAbw.TabIndex = 100
        '
        'colSelected
        '
        Me.colSelected.HeaderText = ""
        Me.colSelected.Name = "colSelected"
        Me.colSelected.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSelected.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colSelected.Width = 23
        '
        'colLFNR
        '
        Me.colLFNR.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colLFNR.DataPropertyName = "RaumLFNR"
        Me.colLFNR.HeaderText = "Nr."
        Me.colLFNR.Name = "colLFNR"
        Me.colLFNR.ReadOnly = True
        Me.colLFNR.Width = 49
        '
        'colRaumNR
        '
        Me.colRaumNR.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colRaumNR.DataPropertyName = "ID"
        Me.colRaumNR.HeaderText = "Raumtyp"
        Me.colRaumNR.Name = "colRaumNR"
        Me.colRaumNR.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colRaumNR.Width = 62
        '
        'colTSNR
        '
        Me.colTSNR.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colTSNR.DataPropertyName = "TUERSNR"
        Me.colTSNR.HeaderText = "TSNr"
        Me.colTSNR.Name = "colTSNR"
        Me.colTSNR.ReadOnly = True
        Me.colTSNR.Width = 61
        '
        'colArea
        '
        Me.colArea.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colArea.DataPropertyName = "M2"
        Me.colArea.HeaderText = "Fläche"
        Me.colArea.Name = "colArea"
        Me.colArea.ReadOnly = True
        Me.colArea.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colArea.Width = 51
        '
        'colAreaItem
        '
        Me.colAreaItem.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colAreaItem.DataPropertyName = "AREA"
        DataGridViewCellStyle4.Format = "N2"
        Me.colAreaItem.DefaultCellStyle = DataGridViewCellStyle4
        Me.colAreaItem.HeaderText = "Fläche Ist"
        Me.colAreaItem.Name = "colAreaItem"
        Me.colAreaItem.ReadOnly = True
        Me.colAreaItem.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colAreaItem.Visible = False
        Me.colAreaItem.Width = 69
        '
        'colRKVID
        '
        Me.colRKVID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colRKVID.DataPropertyName = "ShortRKVID"
        Me.colRKVID.HeaderText = "Raum ID"
        Me.colRKVID.Name = "colRKVID"
        Me.colRKVID.ReadOnly = True
        Me.colRKVID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colRKVID.Visible = False
        Me.colRKVID.Width = 62
        '
        'colUAbt
        '
        Me.colUAbt.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colUAbt.DataPropertyName = "UABTEILUNG"
        Me.colUAbt.HeaderText = "Abteilung"
        Me.colUAbt.Name = "colUAbt"
        Me.colUAbt.ReadOnly = True
        Me.colUAbt.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colUAbt.Width = 66
        '
        'colFMSDSTNRK
        '
        Me.colFMSDSTNRK.DataPropertyName = "FMSDST"
        Me.colFMSDSTNRK.HeaderText = "IPA DSTNR(Z)K"
        Me.colFMSDSTNRK.Name = "colFMSDSTNRK"
        Me.colFMSDSTNRK.ReadOnly = True
        Me.colFMSDSTNRK.Visible = False
        '
        'colAPlatz
        '
        Me.colAPlatz.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colAPlatz.DataPropertyName = "ApNR"
        Me.colAPlatz.HeaderText = "Arbeitsplatz"
        Me.colAPlatz.Name = "colAPlatz"
        Me.colAPlatz.ReadOnly = True
        Me.colAPlatz.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colAPlatz.Width = 79
        '
        'colMit
        '
        Me.colMit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colMit.DataPropertyName = "Mit"
        Me.colMit.HeaderText = "Mitarbeiter"
        Me.colMit.Name = "colMit"
        Me.colMit.ReadOnly = True
        Me.colMit.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colMit.Width = 73
        '
        'colAbteilung
        '
        Me.colAbteilung.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colAbteilung.DataPropertyName = "ABT_NAME_LANG"
        Me.colAbteilung.HeaderText = "Abteilung"
        Me.colAbteilung.Name = "colAbteilung"
        Me.colAbteilung.ReadOnly = True
        Me.colAbteilung.Width = 85
        '
        'colInfo
        '
        Me.colInfo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colInfo.DataPropertyName = "ZUST_INFO"
        Me.colInfo.HeaderText = "Zusatzinformation"
        Me.colInfo.Name = "colInfo"
        Me.colInfo.ReadOnly = True
        Me.colInfo.Width = 132
        '
        'colFill
        '
        Me.colFill.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colFill.HeaderText = ""
        Me.colFill.Name = "colFill"
        '
        'ucRaumZuw
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.cmbAbteilungAbw)
        Me.Controls.Add(Me.toolRaum)
        Me.Controls.Add(Me.chkAdditionalCols)
        Me.Controls.Add(Me.chkAskMove)
        Me.Controls.Add(Me.chkRoomTip)
        Me.Controls.Add(Me.cmdDeleteAP)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.chkHideGroup)
        Me.Controls.Add(Me.dgRaum)
        Me.Controls.Add(Me.wbInfo)
        Me.Name = "ucRaumZuw"
        Me.Size = New System.Drawing.Size(708, 345)
        CType(Me.dgRaum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.toolRaum.ResumeLayout(False)
        Me.toolRaum.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
