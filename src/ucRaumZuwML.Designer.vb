Partial Class ucRaumZuwML
    Inherits System.Windows.Forms.UserControl

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucRaumZuwML))
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgRaum = New TORTERIO.TORTERIO_DataGridView()
        Me.colSelected = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colLFNR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAddChangeMA = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colRaumNR = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colOBJNAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTSNR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colArea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAreaItem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRKVID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUAbt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAPlatz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAPlatzTSNR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAPCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAbteilung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFMSDSTNRK = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colKosten = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRaumnutzung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProzent = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colZuw = New System.Windows.Forms.DataGridViewImageColumn()
        Me.APNummer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInfo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFill = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chkHideGroup = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdDeleteAP = New System.Windows.Forms.Button()
        Me.chkRoomTip = New System.Windows.Forms.CheckBox()
        Me.chkAdditionalCols = New System.Windows.Forms.CheckBox()
        Me.chkAskMove = New System.Windows.Forms.CheckBox()
        Me.toolRaum = New TORTERIO.TORTERIOToolStrip()
        Me.tsbShowUmzugscontainer = New System.Windows.Forms.ToolStripButton()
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
        Me.tsbCreateRoomFromPlan = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.tsbPosAP = New System.Windows.Forms.ToolStripButton()
        Me.tsbPosAPDelete = New System.Windows.Forms.ToolStripButton()
        Me.tscbSymbol = New System.Windows.Forms.ToolStripComboBox()
        Me.cmbAbteilungAbw = New System.Windows.Forms.ComboBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.dgRaumContainer = New TORTERIO.TORTERIO_DataGridView()
        Me.colIdent = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRaum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDelete = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.BottomToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.TopToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.RightToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.LeftToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.ContentPanel = New System.Windows.Forms.ToolStripContentPanel()
        Me.hlp = New TORTERIO.BLL.TORTERIOHelpProvider()
        CType(Me.dgRaum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.toolRaum.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.dgRaumContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.dgRaum.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(151, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgRaum.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgRaum.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSelected, Me.colLFNR, Me.colAddChangeMA, Me.colRaumNR, Me.colOBJNAME, Me.colTSNR, Me.colArea, Me.colAreaItem, Me.colRKVID, Me.colUAbt, Me.colAPlatz, Me.colAPlatzTSNR, Me.colAPCount, Me.colMit, Me.colBem, Me.colAbteilung, Me.colFMSDSTNRK, Me.colKosten, Me.colRaumnutzung, Me.colProzent, Me.colZuw, Me.APNummer, Me.colInfo, Me.colFill})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.Gold
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgRaum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgRaum.EnableHeadersVisualStyles = False
        Me.hlp.SetHelpKeyword(Me.dgRaum, "belegraeumenzuw")
        Me.hlp.SetHelpNavigator(Me.dgRaum, System.Windows.Forms.HelpNavigator.Topic)
        Me.dgRaum.Location = New System.Drawing.Point(0, 0)
        Me.dgRaum.MultiSelect = False
        Me.dgRaum.Name = "dgRaum"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgRaum.RowHeadersVisible = False
        Me.dgRaum.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.hlp.SetShowHelp(Me.dgRaum, True)
        Me.dgRaum.Size = New System.Drawing.Size(1013, 618)
        Me.dgRaum.TabIndex = 89
        '
        'colSelected
        '
        Me.colSelected.HeaderText = ""
        Me.colSelected.Name = "colSelected"
        Me.colSelected.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSelected.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colSelected.Visible = False
        Me.colSelected.Width = 23
        '
        'colLFNR
        '
        Me.colLFNR.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colLFNR.DataPropertyName = "RaumLFNR"
        Me.colLFNR.HeaderText = "Nr."
        Me.colLFNR.Name = "colLFNR"
        Me.colLFNR.ReadOnly = True
        Me.colLFNR.Visible = False
        '
        'colAddChangeMA
        '
        Me.colAddChangeMA.HeaderText = ""
        Me.colAddChangeMA.Image = Global.GarlaRen.My.Resources.Resources.PersonSelect
        Me.colAddChangeMA.Name = "colAddChangeMA"
        Me.colAddChangeMA.Width = 25
        '
        'colRaumNR
        '
        Me.colRaumNR.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colRaumNR.DataPropertyName = "ID"
        Me.colRaumNR.HeaderText = "Raumtyp"
        Me.colRaumNR.Name = "colRaumNR"
        Me.colRaumNR.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colRaumNR.Width = 130
        '
        'colOBJNAME
        '
        Me.colOBJNAME.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colOBJNAME.DataPropertyName = "OBJEKT_NAME"
        Me.colOBJNAME.HeaderText = "Objekt"
        Me.colOBJNAME.Name = "colOBJNAME"
        Me.colOBJNAME.ReadOnly = True
        Me.colOBJNAME.Width = 69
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
        Me.colArea.Visible = False
        '
        'colAreaItem
        '
        Me.colAreaItem.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colAreaItem.DataPropertyName = "AREA"
        DataGridViewCellStyle5.Format = "N2"
        Me.colAreaItem.DefaultCellStyle = DataGridViewCellStyle5
        Me.colAreaItem.HeaderText = "Fläche Ist"
        Me.colAreaItem.Name = "colAreaItem"
        Me.colAreaItem.ReadOnly = True
        Me.colAreaItem.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colAreaItem.Width = 62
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
        '
        'colUAbt
        '
        Me.colUAbt.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colUAbt.DataPropertyName = "UABTEILUNG"
        Me.colUAbt.HeaderText = "U-Abteilung"
        Me.colUAbt.Name = "colUAbt"
        Me.colUAbt.ReadOnly = True
        Me.colUAbt.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colUAbt.Visible = False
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
        'colAPlatzTSNR
        '
        Me.colAPlatzTSNR.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colAPlatzTSNR.DataPropertyName = "ApNR_TSNR"
        Me.colAPlatzTSNR.HeaderText = "Arbeitsplatz"
        Me.colAPlatzTSNR.Name = "colAPlatzTSNR"
        Me.colAPlatzTSNR.ReadOnly = True
        Me.colAPlatzTSNR.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colAPlatzTSNR.Visible = False
        '
        'colAPCount
        '
        Me.colAPCount.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colAPCount.DataPropertyName = "AP_CNT"
        Me.colAPCount.HeaderText = "AP aus CAD"
        Me.colAPCount.Name = "colAPCount"
        Me.colAPCount.ReadOnly = True
        Me.colAPCount.Width = 72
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
        'colBem
        '
        Me.colBem.DataPropertyName = "BEMERKUNG"
        Me.colBem.HeaderText = "Bemerkung"
        Me.colBem.Name = "colBem"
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
        'colFMSDSTNRK
        '
        Me.colFMSDSTNRK.DataPropertyName = "FMSDST"
        Me.colFMSDSTNRK.HeaderText = "IPA DSTNR(Z)K"
        Me.colFMSDSTNRK.Name = "colFMSDSTNRK"
        Me.colFMSDSTNRK.ReadOnly = True
        Me.colFMSDSTNRK.Visible = False
        '
        'colKosten
        '
        Me.colKosten.DataPropertyName = "kosten_id"
        Me.colKosten.HeaderText = "Kostenstelle"
        Me.colKosten.Name = "colKosten"
        Me.colKosten.ReadOnly = True
        '
        'colRaumnutzung
        '
        Me.colRaumnutzung.DataPropertyName = "NUTZUNG"
        Me.colRaumnutzung.HeaderText = "Raumnutzung"
        Me.colRaumnutzung.Name = "colRaumnutzung"
        Me.colRaumnutzung.ReadOnly = True
        Me.colRaumnutzung.Visible = False
        '
        'colProzent
        '
        Me.colProzent.DataPropertyName = "AP_BEL_PROZ"
        Me.colProzent.HeaderText = "%"
        Me.colProzent.Name = "colProzent"
        Me.colProzent.ReadOnly = True
        '
        'colZuw
        '
        Me.colZuw.HeaderText = ""
        Me.colZuw.Image = CType(resources.GetObject("colZuw.Image"), System.Drawing.Image)
        Me.colZuw.Name = "colZuw"
        Me.colZuw.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colZuw.Width = 25
        '
        'APNummer
        '
        Me.APNummer.DataPropertyName = "APNUMMER"
        Me.APNummer.HeaderText = "APNr Zugew."
        Me.APNummer.Name = "APNummer"
        Me.APNummer.ReadOnly = True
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
        'chkHideGroup
        '
        Me.chkHideGroup.AutoSize = True
        Me.chkHideGroup.Checked = True
        Me.chkHideGroup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHideGroup.Location = New System.Drawing.Point(4, 27)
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
        Me.cmdCancel.Location = New System.Drawing.Point(857, 540)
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
        Me.cmdSave.Location = New System.Drawing.Point(706, 540)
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
        Me.cmdDeleteAP.Location = New System.Drawing.Point(321, 540)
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
        Me.chkRoomTip.Location = New System.Drawing.Point(143, 27)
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
        Me.chkAdditionalCols.Location = New System.Drawing.Point(271, 27)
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
        Me.chkAskMove.Location = New System.Drawing.Point(448, 27)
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
        Me.toolRaum.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbShowUmzugscontainer, Me.tsbOptions, Me.ToolStripSeparator1, Me.tscUAbtFilter, Me.tsbEnableFilter, Me.tssRoom, Me.tsbEditRoomTemplate, Me.tscRoomTypes, Me.tsbCreateRoomFromTemplate, Me.tsbCreateRoomFromPlan, Me.ToolStripSeparator2, Me.ToolStripLabel1, Me.tsbPosAP, Me.tsbPosAPDelete, Me.tscbSymbol})
        Me.toolRaum.Location = New System.Drawing.Point(0, 0)
        Me.toolRaum.Name = "toolRaum"
        Me.hlp.SetShowHelp(Me.toolRaum, True)
        Me.toolRaum.Size = New System.Drawing.Size(1237, 27)
        Me.toolRaum.TabIndex = 99
        Me.toolRaum.Text = "ToolStrip1"
        '
        'tsbShowUmzugscontainer
        '
        Me.tsbShowUmzugscontainer.CheckOnClick = True
        Me.tsbShowUmzugscontainer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbShowUmzugscontainer.Image = Global.GarlaRen.My.Resources.Resources.verschieben_blue
        Me.tsbShowUmzugscontainer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbShowUmzugscontainer.Name = "tsbShowUmzugscontainer"
        Me.tsbShowUmzugscontainer.Size = New System.Drawing.Size(23, 24)
        Me.tsbShowUmzugscontainer.Text = "ToolStripButton2"
        Me.tsbShowUmzugscontainer.ToolTipText = "Umzungscontainer Ein-/Ausblenden"
        '
        'tsbOptions
        '
        Me.tsbOptions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHideGroup, Me.mnuRoomTip, Me.mnuAdditionalCols, Me.mnuAskMove})
        Me.tsbOptions.Image = CType(resources.GetObject("tsbOptions.Image"), System.Drawing.Image)
        Me.tsbOptions.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbOptions.Name = "tsbOptions"
        Me.tsbOptions.Size = New System.Drawing.Size(110, 24)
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
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'tscUAbtFilter
        '
        Me.tscUAbtFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscUAbtFilter.DropDownWidth = 190
        Me.tscUAbtFilter.Name = "tscUAbtFilter"
        Me.tscUAbtFilter.Size = New System.Drawing.Size(190, 27)
        '
        'tsbEnableFilter
        '
        Me.tsbEnableFilter.CheckOnClick = True
        Me.tsbEnableFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEnableFilter.Image = CType(resources.GetObject("tsbEnableFilter.Image"), System.Drawing.Image)
        Me.tsbEnableFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEnableFilter.Name = "tsbEnableFilter"
        Me.tsbEnableFilter.Size = New System.Drawing.Size(23, 24)
        Me.tsbEnableFilter.Text = "Filter"
        '
        'tssRoom
        '
        Me.tssRoom.Name = "tssRoom"
        Me.tssRoom.Size = New System.Drawing.Size(6, 27)
        '
        'tsbEditRoomTemplate
        '
        Me.tsbEditRoomTemplate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbEditRoomTemplate.Image = CType(resources.GetObject("tsbEditRoomTemplate.Image"), System.Drawing.Image)
        Me.tsbEditRoomTemplate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEditRoomTemplate.Name = "tsbEditRoomTemplate"
        Me.tsbEditRoomTemplate.Size = New System.Drawing.Size(81, 24)
        Me.tsbEditRoomTemplate.Text = "Raumtypen..."
        Me.tsbEditRoomTemplate.ToolTipText = "Raumtypen bearbeiten..."
        '
        'tscRoomTypes
        '
        Me.tscRoomTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscRoomTypes.DropDownWidth = 180
        Me.tscRoomTypes.Name = "tscRoomTypes"
        Me.tscRoomTypes.Size = New System.Drawing.Size(190, 27)
        '
        'tsbCreateRoomFromTemplate
        '
        Me.tsbCreateRoomFromTemplate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbCreateRoomFromTemplate.Image = CType(resources.GetObject("tsbCreateRoomFromTemplate.Image"), System.Drawing.Image)
        Me.tsbCreateRoomFromTemplate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCreateRoomFromTemplate.Name = "tsbCreateRoomFromTemplate"
        Me.tsbCreateRoomFromTemplate.Size = New System.Drawing.Size(55, 24)
        Me.tsbCreateRoomFromTemplate.Text = "Erstellen"
        '
        'tsbCreateRoomFromPlan
        '
        Me.tsbCreateRoomFromPlan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbCreateRoomFromPlan.Image = CType(resources.GetObject("tsbCreateRoomFromPlan.Image"), System.Drawing.Image)
        Me.tsbCreateRoomFromPlan.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCreateRoomFromPlan.Name = "tsbCreateRoomFromPlan"
        Me.tsbCreateRoomFromPlan.Size = New System.Drawing.Size(254, 24)
        Me.tsbCreateRoomFromPlan.Text = "Raum aus gewählten Raum im Plan erstellen..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(87, 24)
        Me.ToolStripLabel1.Text = "Positionierung:"
        '
        'tsbPosAP
        '
        Me.tsbPosAP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPosAP.Image = CType(resources.GetObject("tsbPosAP.Image"), System.Drawing.Image)
        Me.tsbPosAP.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPosAP.Name = "tsbPosAP"
        Me.tsbPosAP.Size = New System.Drawing.Size(23, 24)
        Me.tsbPosAP.Text = "ToolStripButton1"
        Me.tsbPosAP.ToolTipText = "Arbeitsplartzplatzierung"
        '
        'tsbPosAPDelete
        '
        Me.tsbPosAPDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPosAPDelete.Image = CType(resources.GetObject("tsbPosAPDelete.Image"), System.Drawing.Image)
        Me.tsbPosAPDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPosAPDelete.Name = "tsbPosAPDelete"
        Me.tsbPosAPDelete.Size = New System.Drawing.Size(23, 24)
        Me.tsbPosAPDelete.Text = "ToolStripButton2"
        Me.tsbPosAPDelete.ToolTipText = "Arbeitsplartzplatzierung löschen"
        '
        'tscbSymbol
        '
        Me.tscbSymbol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscbSymbol.Name = "tscbSymbol"
        Me.tscbSymbol.Size = New System.Drawing.Size(131, 23)
        '
        'cmbAbteilungAbw
        '
        Me.cmbAbteilungAbw.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmbAbteilungAbw.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAbteilungAbw.FormattingEnabled = True
        Me.cmbAbteilungAbw.Location = New System.Drawing.Point(4, 570)
        Me.cmbAbteilungAbw.Name = "cmbAbteilungAbw"
        Me.cmbAbteilungAbw.Size = New System.Drawing.Size(370, 21)
        Me.cmbAbteilungAbw.TabIndex = 100
        Me.cmbAbteilungAbw.Visible = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 27)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.dgRaumContainer)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.chkAdditionalCols)
        Me.SplitContainer1.Panel2.Controls.Add(Me.chkHideGroup)
        Me.SplitContainer1.Panel2.Controls.Add(Me.chkRoomTip)
        Me.SplitContainer1.Panel2.Controls.Add(Me.chkAskMove)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cmdCancel)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cmdSave)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cmdDeleteAP)
        Me.SplitContainer1.Panel2.Controls.Add(Me.cmbAbteilungAbw)
        Me.SplitContainer1.Panel2.Controls.Add(Me.dgRaum)
        Me.SplitContainer1.Size = New System.Drawing.Size(1237, 618)
        Me.SplitContainer1.SplitterDistance = 220
        Me.SplitContainer1.TabIndex = 101
        '
        'dgRaumContainer
        '
        Me.dgRaumContainer.AllowDrop = True
        Me.dgRaumContainer.AllowUserToAddRows = False
        Me.dgRaumContainer.AllowUserToDeleteRows = False
        Me.dgRaumContainer.AllowUserToOrderColumns = True
        Me.dgRaumContainer.AllowUserToResizeRows = False
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.dgRaumContainer.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(151, Byte), Integer))
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgRaumContainer.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgRaumContainer.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colIdent, Me.colRaum, Me.colDelete})
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.Gold
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgRaumContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgRaumContainer.EnableHeadersVisualStyles = False
        Me.hlp.SetHelpKeyword(Me.dgRaumContainer, "belegraeumenzuw")
        Me.hlp.SetHelpNavigator(Me.dgRaumContainer, System.Windows.Forms.HelpNavigator.Topic)
        Me.dgRaumContainer.Location = New System.Drawing.Point(0, 0)
        Me.dgRaumContainer.MultiSelect = False
        Me.dgRaumContainer.Name = "dgRaumContainer"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgRaumContainer.RowHeadersVisible = False
        Me.dgRaumContainer.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.hlp.SetShowHelp(Me.dgRaumContainer, True)
        Me.dgRaumContainer.Size = New System.Drawing.Size(220, 618)
        Me.dgRaumContainer.TabIndex = 90
        '
        'colIdent
        '
        Me.colIdent.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colIdent.DataPropertyName = "Ident"
        Me.colIdent.HeaderText = "Name"
        Me.colIdent.Name = "colIdent"
        Me.colIdent.ReadOnly = True
        Me.colIdent.Width = 110
        '
        'colRaum
        '
        Me.colRaum.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colRaum.DataPropertyName = "SRC_RAUMNR"
        DataGridViewCellStyle11.NullValue = Nothing
        Me.colRaum.DefaultCellStyle = DataGridViewCellStyle11
        Me.colRaum.HeaderText = "Raum"
        Me.colRaum.Name = "colRaum"
        Me.colRaum.ReadOnly = True
        Me.colRaum.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'colDelete
        '
        Me.colDelete.HeaderText = ""
        Me.colDelete.Image = Global.GarlaRen.My.Resources.Resources.delete_16x
        Me.colDelete.Name = "colDelete"
        Me.colDelete.Width = 20
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'BottomToolStripPanel
        '
        Me.BottomToolStripPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomToolStripPanel.Location = New System.Drawing.Point(0, 144)
        Me.BottomToolStripPanel.Name = "BottomToolStripPanel"
        Me.BottomToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.BottomToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.BottomToolStripPanel.Size = New System.Drawing.Size(150, 25)
        '
        'TopToolStripPanel
        '
        Me.TopToolStripPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopToolStripPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopToolStripPanel.Name = "TopToolStripPanel"
        Me.TopToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.TopToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.TopToolStripPanel.Size = New System.Drawing.Size(150, 25)
        '
        'RightToolStripPanel
        '
        Me.RightToolStripPanel.Dock = System.Windows.Forms.DockStyle.Right
        Me.RightToolStripPanel.Location = New System.Drawing.Point(150, 25)
        Me.RightToolStripPanel.Name = "RightToolStripPanel"
        Me.RightToolStripPanel.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.RightToolStripPanel.RowMargin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.RightToolStripPanel.Size = New System.Drawing.Size(0, 119)
        '
        'LeftToolStripPanel
        '
        Me.LeftToolStripPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.LeftToolStripPanel.Location = New System.Drawing.Point(0, 25)
        Me.LeftToolStripPanel.Name = "LeftToolStripPanel"
        Me.LeftToolStripPanel.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.LeftToolStripPanel.RowMargin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.LeftToolStripPanel.Size = New System.Drawing.Size(0, 119)
        '
        'ContentPanel
        '
        Me.ContentPanel.Size = New System.Drawing.Size(150, 119)
        '
        'ucRaumZuwML
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.toolRaum)
        Me.Name = "ucRaumZuwML"
        Me.Size = New System.Drawing.Size(1237, 645)
        CType(Me.dgRaum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.toolRaum.ResumeLayout(False)
        Me.toolRaum.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.dgRaumContainer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
