Partial Class BelegMan
    Inherits ISH.PlugInLib.AbstractPlugInUC

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BelegMan))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.panNav = New System.Windows.Forms.Panel()
        Me.cmdVersionsvergleich = New System.Windows.Forms.Button()
        Me.chkAbt = New System.Windows.Forms.CheckBox()
        Me.cmdFindPerson = New System.Windows.Forms.Button()
        Me.imgButtons = New System.Windows.Forms.ImageList(Me.components)
        Me.cmbObjekt = New System.Windows.Forms.ComboBox()
        Me.cmbDBelegVersion = New System.Windows.Forms.ComboBox()
        Me.cmbGBelegVersion = New System.Windows.Forms.ComboBox()
        Me.cmdVersion = New System.Windows.Forms.Button()
        Me.cmdGrobBelegung = New System.Windows.Forms.Button()
        Me.cmdRefreshAbtList = New System.Windows.Forms.Button()
        Me.cmdAbtList = New System.Windows.Forms.Button()
        Me.cmdRaumZuw = New System.Windows.Forms.Button()
        Me.cmdAbtEdit = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbAbteilung = New System.Windows.Forms.ComboBox()
        Me.cmbUAbt = New System.Windows.Forms.ComboBox()
        Me.chkOnlyZugew = New System.Windows.Forms.CheckBox()
        Me.splMain = New System.Windows.Forms.SplitContainer()
        Me.dgvFilterPersTree = New ISH.DataGridFilterBox()
        Me.dgPersList = New TORTERIO.TORTERIO_DataGridView()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkShowAllPers = New System.Windows.Forms.CheckBox()
        Me.lblNoAbt = New System.Windows.Forms.Label()
        Me.panBeleg = New System.Windows.Forms.Panel()
        Me.dgBeleg = New TORTERIO.TORTERIO_DataGridView()
        Me.colUAbt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMitarbeiter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFunktion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBemerkung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDSTNRZK = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDSTNRZK_IPA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAusgetreten = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFill = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmnuBelegGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuEditMit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTextUAbt = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTextFunktion = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTextBemerkung = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTextPersonaldatenverwaltung = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuBelegCancel = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdCancelPersGridChanges = New System.Windows.Forms.Button()
        Me.cmdSavePersGridChanges = New System.Windows.Forms.Button()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.lblNoDataSource = New System.Windows.Forms.Label()
        Me.lblNoDrawing = New System.Windows.Forms.Label()
        Me.lblNoKeyData = New System.Windows.Forms.Label()
        Me.cmdReloadDataSources = New System.Windows.Forms.Button()
        Me.panTop = New System.Windows.Forms.Panel()
        Me.hlp = New TORTERIO.BLL.TORTERIOHelpProvider()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.panNav.SuspendLayout()
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splMain.Panel1.SuspendLayout()
        Me.splMain.Panel2.SuspendLayout()
        Me.splMain.SuspendLayout()
        CType(Me.dgPersList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panBeleg.SuspendLayout()
        CType(Me.dgBeleg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmnuBelegGrid.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'panNav
        '
        Me.panNav.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panNav.Controls.Add(Me.cmdVersionsvergleich)
        Me.panNav.Controls.Add(Me.chkAbt)
        Me.panNav.Controls.Add(Me.cmdFindPerson)
        Me.panNav.Controls.Add(Me.cmbObjekt)
        Me.panNav.Controls.Add(Me.cmbDBelegVersion)
        Me.panNav.Controls.Add(Me.cmbGBelegVersion)
        Me.panNav.Controls.Add(Me.cmdVersion)
        Me.panNav.Controls.Add(Me.cmdGrobBelegung)
        Me.panNav.Controls.Add(Me.cmdRefreshAbtList)
        Me.panNav.Controls.Add(Me.cmdAbtList)
        Me.panNav.Controls.Add(Me.cmdRaumZuw)
        Me.panNav.Controls.Add(Me.cmdAbtEdit)
        Me.panNav.Controls.Add(Me.Panel1)
        Me.panNav.Controls.Add(Me.Label6)
        Me.panNav.Controls.Add(Me.Label5)
        Me.panNav.Controls.Add(Me.Label4)
        Me.panNav.Controls.Add(Me.cmbAbteilung)
        Me.panNav.Location = New System.Drawing.Point(3, 3)
        Me.panNav.Name = "panNav"
        Me.panNav.Size = New System.Drawing.Size(732, 101)
        Me.panNav.TabIndex = 8
        '
        'cmdVersionsvergleich
        '
        Me.cmdVersionsvergleich.Enabled = False
        Me.cmdVersionsvergleich.Location = New System.Drawing.Point(374, 68)
        Me.cmdVersionsvergleich.Name = "cmdVersionsvergleich"
        Me.cmdVersionsvergleich.Size = New System.Drawing.Size(106, 23)
        Me.cmdVersionsvergleich.TabIndex = 66
        Me.cmdVersionsvergleich.Text = "Versionsvergleich"
        Me.cmdVersionsvergleich.UseVisualStyleBackColor = True
        Me.cmdVersionsvergleich.Visible = False
        '
        'chkAbt
        '
        Me.chkAbt.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkAbt.BackColor = System.Drawing.Color.Khaki
        Me.chkAbt.Checked = True
        Me.chkAbt.CheckState = System.Windows.Forms.CheckState.Checked
        Me.hlp.SetHelpKeyword(Me.chkAbt, "belegabt")
        Me.hlp.SetHelpNavigator(Me.chkAbt, System.Windows.Forms.HelpNavigator.Topic)
        Me.chkAbt.Image = CType(resources.GetObject("chkAbt.Image"), System.Drawing.Image)
        Me.chkAbt.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAbt.Location = New System.Drawing.Point(13, 10)
        Me.chkAbt.Name = "chkAbt"
        Me.hlp.SetShowHelp(Me.chkAbt, True)
        Me.chkAbt.Size = New System.Drawing.Size(78, 24)
        Me.chkAbt.TabIndex = 65
        Me.chkAbt.Text = "Abteilung:"
        Me.chkAbt.UseVisualStyleBackColor = False
        '
        'cmdFindPerson
        '
        Me.hlp.SetHelpKeyword(Me.cmdFindPerson, "belegsearchpers")
        Me.hlp.SetHelpNavigator(Me.cmdFindPerson, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdFindPerson.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdFindPerson.ImageKey = "search4people"
        Me.cmdFindPerson.ImageList = Me.imgButtons
        Me.cmdFindPerson.Location = New System.Drawing.Point(269, 68)
        Me.cmdFindPerson.Name = "cmdFindPerson"
        Me.hlp.SetShowHelp(Me.cmdFindPerson, True)
        Me.cmdFindPerson.Size = New System.Drawing.Size(99, 24)
        Me.cmdFindPerson.TabIndex = 6
        Me.cmdFindPerson.Text = "Suche Person"
        Me.cmdFindPerson.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdFindPerson.UseVisualStyleBackColor = True
        '
        'imgButtons
        '
        Me.imgButtons.ImageStream = CType(resources.GetObject("imgButtons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgButtons.TransparentColor = System.Drawing.Color.White
        Me.imgButtons.Images.SetKeyName(0, "search4people")
        Me.imgButtons.Images.SetKeyName(1, "delete")
        Me.imgButtons.Images.SetKeyName(2, "save")
        '
        'cmbObjekt
        '
        Me.cmbObjekt.DisplayMember = "NAME"
        Me.cmbObjekt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbObjekt.FormattingEnabled = True
        Me.hlp.SetHelpKeyword(Me.cmbObjekt, "belegabt")
        Me.hlp.SetHelpNavigator(Me.cmbObjekt, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmbObjekt.Location = New System.Drawing.Point(97, 41)
        Me.cmbObjekt.Name = "cmbObjekt"
        Me.hlp.SetShowHelp(Me.cmbObjekt, True)
        Me.cmbObjekt.Size = New System.Drawing.Size(392, 21)
        Me.cmbObjekt.TabIndex = 63
        Me.cmbObjekt.ValueMember = "RKV_ID"
        '
        'cmbDBelegVersion
        '
        Me.cmbDBelegVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDBelegVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDBelegVersion.FormattingEnabled = True
        Me.cmbDBelegVersion.Location = New System.Drawing.Point(572, 71)
        Me.cmbDBelegVersion.Name = "cmbDBelegVersion"
        Me.cmbDBelegVersion.Size = New System.Drawing.Size(158, 21)
        Me.cmbDBelegVersion.TabIndex = 62
        '
        'cmbGBelegVersion
        '
        Me.cmbGBelegVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbGBelegVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGBelegVersion.FormattingEnabled = True
        Me.cmbGBelegVersion.Location = New System.Drawing.Point(572, 44)
        Me.cmbGBelegVersion.Name = "cmbGBelegVersion"
        Me.cmbGBelegVersion.Size = New System.Drawing.Size(158, 21)
        Me.cmbGBelegVersion.TabIndex = 62
        '
        'cmdVersion
        '
        Me.cmdVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdVersion.Image = CType(resources.GetObject("cmdVersion.Image"), System.Drawing.Image)
        Me.cmdVersion.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdVersion.Location = New System.Drawing.Point(396, 68)
        Me.cmdVersion.Name = "cmdVersion"
        Me.cmdVersion.Size = New System.Drawing.Size(127, 24)
        Me.cmdVersion.TabIndex = 61
        Me.cmdVersion.Text = "Versionen verwalten"
        Me.cmdVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdVersion.UseVisualStyleBackColor = True
        '
        'cmdGrobBelegung
        '
        Me.cmdGrobBelegung.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdGrobBelegung.Image = CType(resources.GetObject("cmdGrobBelegung.Image"), System.Drawing.Image)
        Me.cmdGrobBelegung.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdGrobBelegung.Location = New System.Drawing.Point(425, 41)
        Me.cmdGrobBelegung.Name = "cmdGrobBelegung"
        Me.cmdGrobBelegung.Size = New System.Drawing.Size(98, 24)
        Me.cmdGrobBelegung.TabIndex = 61
        Me.cmdGrobBelegung.Text = "Grobbelegung"
        Me.cmdGrobBelegung.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdGrobBelegung.UseVisualStyleBackColor = True
        '
        'cmdRefreshAbtList
        '
        Me.cmdRefreshAbtList.Image = CType(resources.GetObject("cmdRefreshAbtList.Image"), System.Drawing.Image)
        Me.cmdRefreshAbtList.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdRefreshAbtList.Location = New System.Drawing.Point(495, 11)
        Me.cmdRefreshAbtList.Name = "cmdRefreshAbtList"
        Me.cmdRefreshAbtList.Size = New System.Drawing.Size(90, 24)
        Me.cmdRefreshAbtList.TabIndex = 60
        Me.cmdRefreshAbtList.Text = "Aktualisieren"
        Me.cmdRefreshAbtList.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdRefreshAbtList.UseVisualStyleBackColor = True
        '
        'cmdAbtList
        '
        Me.cmdAbtList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.hlp.SetHelpKeyword(Me.cmdAbtList, "belegabtverwalten")
        Me.hlp.SetHelpNavigator(Me.cmdAbtList, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdAbtList.Image = CType(resources.GetObject("cmdAbtList.Image"), System.Drawing.Image)
        Me.cmdAbtList.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAbtList.Location = New System.Drawing.Point(591, 11)
        Me.cmdAbtList.Name = "cmdAbtList"
        Me.hlp.SetShowHelp(Me.cmdAbtList, True)
        Me.cmdAbtList.Size = New System.Drawing.Size(141, 24)
        Me.cmdAbtList.TabIndex = 59
        Me.cmdAbtList.Text = "Abteilungen verwalten"
        Me.cmdAbtList.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdAbtList.UseVisualStyleBackColor = True
        '
        'cmdRaumZuw
        '
        Me.hlp.SetHelpKeyword(Me.cmdRaumZuw, "belegraeumenzuw")
        Me.hlp.SetHelpNavigator(Me.cmdRaumZuw, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdRaumZuw.Image = CType(resources.GetObject("cmdRaumZuw.Image"), System.Drawing.Image)
        Me.cmdRaumZuw.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdRaumZuw.Location = New System.Drawing.Point(149, 68)
        Me.cmdRaumZuw.Name = "cmdRaumZuw"
        Me.hlp.SetShowHelp(Me.cmdRaumZuw, True)
        Me.cmdRaumZuw.Size = New System.Drawing.Size(114, 24)
        Me.cmdRaumZuw.TabIndex = 58
        Me.cmdRaumZuw.Text = "Räume zuweisen"
        Me.cmdRaumZuw.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdRaumZuw.UseVisualStyleBackColor = True
        '
        'cmdAbtEdit
        '
        Me.hlp.SetHelpKeyword(Me.cmdAbtEdit, "belegabtedit")
        Me.hlp.SetHelpNavigator(Me.cmdAbtEdit, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdAbtEdit.Image = CType(resources.GetObject("cmdAbtEdit.Image"), System.Drawing.Image)
        Me.cmdAbtEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAbtEdit.Location = New System.Drawing.Point(13, 68)
        Me.cmdAbtEdit.Name = "cmdAbtEdit"
        Me.hlp.SetShowHelp(Me.cmdAbtEdit, True)
        Me.cmdAbtEdit.Size = New System.Drawing.Size(130, 24)
        Me.cmdAbtEdit.TabIndex = 57
        Me.cmdAbtEdit.Text = "Abteilung bearbeiten"
        Me.cmdAbtEdit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdAbtEdit.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = Global.TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.AccentColor
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 98)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(732, 3)
        Me.Panel1.TabIndex = 56
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(524, 73)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(42, 15)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Detail:"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(529, 46)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 15)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Grob:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(16, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Objekt:"
        '
        'cmbAbteilung
        '
        Me.cmbAbteilung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAbteilung.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbAbteilung.FormattingEnabled = True
        Me.hlp.SetHelpKeyword(Me.cmbAbteilung, "belegabt")
        Me.hlp.SetHelpNavigator(Me.cmbAbteilung, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmbAbteilung.Location = New System.Drawing.Point(97, 12)
        Me.cmbAbteilung.MaxDropDownItems = 16
        Me.cmbAbteilung.Name = "cmbAbteilung"
        Me.hlp.SetShowHelp(Me.cmbAbteilung, True)
        Me.cmbAbteilung.Size = New System.Drawing.Size(392, 23)
        Me.cmbAbteilung.TabIndex = 0
        '
        'cmbUAbt
        '
        Me.cmbUAbt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbUAbt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUAbt.FormattingEnabled = True
        Me.cmbUAbt.Location = New System.Drawing.Point(0, 49)
        Me.cmbUAbt.MaxDropDownItems = 14
        Me.cmbUAbt.Name = "cmbUAbt"
        Me.cmbUAbt.Size = New System.Drawing.Size(182, 21)
        Me.cmbUAbt.TabIndex = 59
        '
        'chkOnlyZugew
        '
        Me.chkOnlyZugew.AutoSize = True
        Me.chkOnlyZugew.Location = New System.Drawing.Point(3, 3)
        Me.chkOnlyZugew.Name = "chkOnlyZugew"
        Me.chkOnlyZugew.Size = New System.Drawing.Size(140, 17)
        Me.chkOnlyZugew.TabIndex = 60
        Me.chkOnlyZugew.Text = "Nur Angelegte anzeigen"
        Me.chkOnlyZugew.UseVisualStyleBackColor = True
        '
        'splMain
        '
        Me.splMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splMain.Location = New System.Drawing.Point(3, 110)
        Me.splMain.Name = "splMain"
        '
        'splMain.Panel1
        '
        Me.splMain.Panel1.Controls.Add(Me.dgvFilterPersTree)
        Me.splMain.Panel1.Controls.Add(Me.Label3)
        Me.splMain.Panel1.Controls.Add(Me.Label2)
        Me.splMain.Panel1.Controls.Add(Me.cmbUAbt)
        Me.splMain.Panel1.Controls.Add(Me.chkShowAllPers)
        Me.splMain.Panel1.Controls.Add(Me.chkOnlyZugew)
        Me.splMain.Panel1.Controls.Add(Me.lblNoAbt)
        Me.splMain.Panel1.Controls.Add(Me.dgPersList)
        '
        'splMain.Panel2
        '
        Me.splMain.Panel2.Controls.Add(Me.panBeleg)
        Me.splMain.Size = New System.Drawing.Size(732, 266)
        Me.splMain.SplitterDistance = 184
        Me.splMain.TabIndex = 9
        '
        'dgvFilterPersTree
        '
        Me.dgvFilterPersTree.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvFilterPersTree.Datagrid = Me.dgPersList
        Me.dgvFilterPersTree.ExcludeColumns = New String(-1) {}
        Me.dgvFilterPersTree.FilterDelay = 500
        Me.dgvFilterPersTree.FilterLabel = Nothing
        Me.dgvFilterPersTree.FilterPrefix = Nothing
        Me.dgvFilterPersTree.FilterPrefixOr = False
        Me.dgvFilterPersTree.Location = New System.Drawing.Point(0, 76)
        Me.dgvFilterPersTree.ManualFilter = Nothing
        Me.dgvFilterPersTree.ManualFilterOr = False
        Me.dgvFilterPersTree.MinimumSize = New System.Drawing.Size(0, 22)
        Me.dgvFilterPersTree.Name = "dgvFilterPersTree"
        Me.dgvFilterPersTree.SetFiltertext = ""
        Me.dgvFilterPersTree.Size = New System.Drawing.Size(182, 22)
        Me.dgvFilterPersTree.TabIndex = 64
        '
        'dgPersList
        '
        Me.dgPersList.AllowUserToAddRows = False
        Me.dgPersList.AllowUserToDeleteRows = False
        Me.dgPersList.AllowUserToResizeColumns = False
        Me.dgPersList.AllowUserToResizeRows = False
        Me.dgPersList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgPersList.BackgroundColor = System.Drawing.Color.White
        Me.dgPersList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgPersList.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        Me.dgPersList.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgPersList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgPersList.ColumnHeadersVisible = False
        Me.dgPersList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Arial", 9.0!)
        DataGridViewCellStyle3.ForeColor = Global.TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.TextColor
        DataGridViewCellStyle3.SelectionBackColor = Global.TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.AccentColor
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgPersList.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgPersList.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.dgPersList.GridColor = System.Drawing.Color.White
        Me.dgPersList.Location = New System.Drawing.Point(0, 101)
        Me.dgPersList.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.dgPersList.MultiSelect = False
        Me.dgPersList.Name = "dgPersList"
        Me.dgPersList.ReadOnly = True
        Me.dgPersList.RowHeadersVisible = False
        Me.dgPersList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgPersList.Size = New System.Drawing.Size(184, 90)
        Me.dgPersList.TabIndex = 63
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colName.DataPropertyName = "MName"
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.PeachPuff
        Me.Label3.Location = New System.Drawing.Point(0, 214)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(184, 14)
        Me.Label3.TabIndex = 62
        Me.Label3.Text = "Zugewiesen auf 0-0"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = Global.TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.PersNormalColor
        Me.Label2.Location = New System.Drawing.Point(0, 200)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(184, 14)
        Me.Label2.TabIndex = 61
        Me.Label2.Text = "Zugewiesen"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkShowAllPers
        '
        Me.chkShowAllPers.AutoSize = True
        Me.chkShowAllPers.Location = New System.Drawing.Point(3, 26)
        Me.chkShowAllPers.Name = "chkShowAllPers"
        Me.chkShowAllPers.Size = New System.Drawing.Size(89, 17)
        Me.chkShowAllPers.TabIndex = 60
        Me.chkShowAllPers.Text = "Alle anzeigen"
        Me.chkShowAllPers.UseVisualStyleBackColor = True
        '
        'lblNoAbt
        '
        Me.lblNoAbt.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblNoAbt.AutoSize = True
        Me.lblNoAbt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoAbt.ForeColor = System.Drawing.Color.Gray
        Me.lblNoAbt.Location = New System.Drawing.Point(9, 130)
        Me.lblNoAbt.Name = "lblNoAbt"
        Me.lblNoAbt.Size = New System.Drawing.Size(168, 16)
        Me.lblNoAbt.TabIndex = 57
        Me.lblNoAbt.Text = "Keine Abteilung gewählt!"
        '
        'panBeleg
        '
        Me.panBeleg.Controls.Add(Me.dgBeleg)
        Me.panBeleg.Controls.Add(Me.cmdCancelPersGridChanges)
        Me.panBeleg.Controls.Add(Me.cmdSavePersGridChanges)
        Me.panBeleg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panBeleg.Location = New System.Drawing.Point(0, 0)
        Me.panBeleg.Name = "panBeleg"
        Me.panBeleg.Size = New System.Drawing.Size(544, 266)
        Me.panBeleg.TabIndex = 89
        '
        'dgBeleg
        '
        Me.dgBeleg.AllowUserToAddRows = False
        Me.dgBeleg.AllowUserToDeleteRows = False
        Me.dgBeleg.AllowUserToResizeRows = False
        Me.dgBeleg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgBeleg.BackgroundColor = System.Drawing.Color.White
        Me.dgBeleg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgBeleg.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        Me.dgBeleg.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgBeleg.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgBeleg.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colUAbt, Me.colMitarbeiter, Me.colFunktion, Me.colBemerkung, Me.colDSTNRZK, Me.colDSTNRZK_IPA, Me.colAusgetreten, Me.colFill})
        Me.dgBeleg.ContextMenuStrip = Me.cmnuBelegGrid
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Arial", 9.0!)
        DataGridViewCellStyle4.ForeColor = Global.TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.TextColor
        DataGridViewCellStyle4.SelectionBackColor = Global.TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.AccentColor
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgBeleg.DefaultCellStyle = DataGridViewCellStyle4
        Me.dgBeleg.EnableHeadersVisualStyles = False
        Me.dgBeleg.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.dgBeleg.GridColor = System.Drawing.Color.White
        Me.dgBeleg.Location = New System.Drawing.Point(2, 0)
        Me.dgBeleg.Name = "dgBeleg"
        Me.dgBeleg.RowHeadersVisible = False
        Me.dgBeleg.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgBeleg.Size = New System.Drawing.Size(542, 236)
        Me.dgBeleg.TabIndex = 88
        '
        'colUAbt
        '
        Me.colUAbt.DataPropertyName = "UABTEILUNG"
        Me.colUAbt.HeaderText = "Unterabteilung / Gruppe"
        Me.colUAbt.Name = "colUAbt"
        Me.colUAbt.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colMitarbeiter
        '
        Me.colMitarbeiter.DataPropertyName = "Name"
        Me.colMitarbeiter.HeaderText = "Mitarbeiter"
        Me.colMitarbeiter.Name = "colMitarbeiter"
        Me.colMitarbeiter.ReadOnly = True
        Me.colMitarbeiter.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colMitarbeiter.Width = 160
        '
        'colFunktion
        '
        Me.colFunktion.DataPropertyName = "FUNKTION"
        Me.colFunktion.HeaderText = "Funktion"
        Me.colFunktion.Name = "colFunktion"
        Me.colFunktion.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colFunktion.Width = 160
        '
        'colBemerkung
        '
        Me.colBemerkung.DataPropertyName = "BEMERKUNG"
        Me.colBemerkung.HeaderText = "Bemerkung"
        Me.colBemerkung.Name = "colBemerkung"
        Me.colBemerkung.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colBemerkung.Width = 130
        '
        'colDSTNRZK
        '
        Me.colDSTNRZK.DataPropertyName = "DSTNRZK_BE"
        Me.colDSTNRZK.HeaderText = "DSTNRK / DSTNRZK (Belegung)"
        Me.colDSTNRZK.Name = "colDSTNRZK"
        Me.colDSTNRZK.ReadOnly = True
        Me.colDSTNRZK.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colDSTNRZK.Width = 170
        '
        'colDSTNRZK_IPA
        '
        Me.colDSTNRZK_IPA.DataPropertyName = "DSTNRZK_IPA"
        Me.colDSTNRZK_IPA.HeaderText = "DSTNRK / DSTNRZK (IPA)"
        Me.colDSTNRZK_IPA.Name = "colDSTNRZK_IPA"
        Me.colDSTNRZK_IPA.ReadOnly = True
        Me.colDSTNRZK_IPA.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colDSTNRZK_IPA.Width = 160
        '
        'colAusgetreten
        '
        Me.colAusgetreten.DataPropertyName = "IsAusgetreten"
        Me.colAusgetreten.HeaderText = "Ausgetreten"
        Me.colAusgetreten.Name = "colAusgetreten"
        Me.colAusgetreten.ReadOnly = True
        Me.colAusgetreten.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colFill
        '
        Me.colFill.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colFill.HeaderText = ""
        Me.colFill.Name = "colFill"
        Me.colFill.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'cmnuBelegGrid
        '
        Me.cmnuBelegGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEditMit, Me.ToolStripSeparator1, Me.mnuTextUAbt, Me.mnuTextFunktion, Me.mnuTextBemerkung, Me.ToolStripSeparator3, Me.mnuTextPersonaldatenverwaltung, Me.ToolStripSeparator2, Me.mnuBelegCancel})
        Me.cmnuBelegGrid.Name = "cmnuBelegGrid"
        Me.cmnuBelegGrid.Size = New System.Drawing.Size(272, 154)
        '
        'mnuEditMit
        '
        Me.mnuEditMit.Image = CType(resources.GetObject("mnuEditMit.Image"), System.Drawing.Image)
        Me.mnuEditMit.Name = "mnuEditMit"
        Me.mnuEditMit.Size = New System.Drawing.Size(271, 22)
        Me.mnuEditMit.Text = "Mitarbeiter bearbeiten..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(268, 6)
        '
        'mnuTextUAbt
        '
        Me.mnuTextUAbt.Name = "mnuTextUAbt"
        Me.mnuTextUAbt.Size = New System.Drawing.Size(271, 22)
        Me.mnuTextUAbt.Text = "Unterabteilung"
        '
        'mnuTextFunktion
        '
        Me.mnuTextFunktion.Name = "mnuTextFunktion"
        Me.mnuTextFunktion.Size = New System.Drawing.Size(271, 22)
        Me.mnuTextFunktion.Text = "Funktion"
        '
        'mnuTextBemerkung
        '
        Me.mnuTextBemerkung.Name = "mnuTextBemerkung"
        Me.mnuTextBemerkung.Size = New System.Drawing.Size(271, 22)
        Me.mnuTextBemerkung.Text = "Bemerkung"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(268, 6)
        '
        'mnuTextPersonaldatenverwaltung
        '
        Me.mnuTextPersonaldatenverwaltung.Name = "mnuTextPersonaldatenverwaltung"
        Me.mnuTextPersonaldatenverwaltung.Size = New System.Drawing.Size(271, 22)
        Me.mnuTextPersonaldatenverwaltung.Text = "In Personaldatenverwaltung anzeigen"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(268, 6)
        '
        'mnuBelegCancel
        '
        Me.mnuBelegCancel.Name = "mnuBelegCancel"
        Me.mnuBelegCancel.Size = New System.Drawing.Size(271, 22)
        Me.mnuBelegCancel.Text = "Abbrechen"
        '
        'cmdCancelPersGridChanges
        '
        Me.cmdCancelPersGridChanges.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancelPersGridChanges.Enabled = False
        Me.cmdCancelPersGridChanges.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCancelPersGridChanges.ImageKey = "delete"
        Me.cmdCancelPersGridChanges.ImageList = Me.imgButtons
        Me.cmdCancelPersGridChanges.Location = New System.Drawing.Point(466, 242)
        Me.cmdCancelPersGridChanges.Name = "cmdCancelPersGridChanges"
        Me.cmdCancelPersGridChanges.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancelPersGridChanges.TabIndex = 6
        Me.cmdCancelPersGridChanges.Text = "Verwerfen"
        Me.cmdCancelPersGridChanges.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancelPersGridChanges.UseVisualStyleBackColor = True
        '
        'cmdSavePersGridChanges
        '
        Me.cmdSavePersGridChanges.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSavePersGridChanges.Enabled = False
        Me.cmdSavePersGridChanges.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdSavePersGridChanges.ImageKey = "save"
        Me.cmdSavePersGridChanges.ImageList = Me.imgButtons
        Me.cmdSavePersGridChanges.Location = New System.Drawing.Point(379, 242)
        Me.cmdSavePersGridChanges.Name = "cmdSavePersGridChanges"
        Me.cmdSavePersGridChanges.Size = New System.Drawing.Size(81, 24)
        Me.cmdSavePersGridChanges.TabIndex = 6
        Me.cmdSavePersGridChanges.Text = "Speichern"
        Me.cmdSavePersGridChanges.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSavePersGridChanges.UseVisualStyleBackColor = True
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.panNav)
        Me.panMain.Controls.Add(Me.splMain)
        Me.panMain.Location = New System.Drawing.Point(3, 114)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(738, 379)
        Me.panMain.TabIndex = 10
        '
        'lblNoDataSource
        '
        Me.lblNoDataSource.AutoSize = True
        Me.lblNoDataSource.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoDataSource.ForeColor = System.Drawing.Color.Firebrick
        Me.lblNoDataSource.Location = New System.Drawing.Point(3, 83)
        Me.lblNoDataSource.Name = "lblNoDataSource"
        Me.lblNoDataSource.Size = New System.Drawing.Size(240, 18)
        Me.lblNoDataSource.TabIndex = 13
        Me.lblNoDataSource.Text = "Datenquellen nicht vorhanden!"
        '
        'lblNoDrawing
        '
        Me.lblNoDrawing.AutoSize = True
        Me.lblNoDrawing.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoDrawing.ForeColor = System.Drawing.Color.Firebrick
        Me.lblNoDrawing.Location = New System.Drawing.Point(3, 65)
        Me.lblNoDrawing.Name = "lblNoDrawing"
        Me.lblNoDrawing.Size = New System.Drawing.Size(204, 18)
        Me.lblNoDrawing.TabIndex = 12
        Me.lblNoDrawing.Text = "Keine Zeichnung geladen!"
        '
        'lblNoKeyData
        '
        Me.lblNoKeyData.AutoSize = True
        Me.lblNoKeyData.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoKeyData.ForeColor = System.Drawing.Color.Firebrick
        Me.lblNoKeyData.Location = New System.Drawing.Point(203, 65)
        Me.lblNoKeyData.Name = "lblNoKeyData"
        Me.lblNoKeyData.Size = New System.Drawing.Size(541, 18)
        Me.lblNoKeyData.TabIndex = 14
        Me.lblNoKeyData.Text = "Keine Liegenschafts und Objektdaten in aktueller Zeichnung gefunden!"
        '
        'cmdReloadDataSources
        '
        Me.cmdReloadDataSources.Location = New System.Drawing.Point(277, 87)
        Me.cmdReloadDataSources.Name = "cmdReloadDataSources"
        Me.cmdReloadDataSources.Size = New System.Drawing.Size(114, 21)
        Me.cmdReloadDataSources.TabIndex = 15
        Me.cmdReloadDataSources.Text = "Erneut prüfen..."
        Me.cmdReloadDataSources.UseVisualStyleBackColor = True
        '
        'panTop
        '
        Me.panTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTop.Location = New System.Drawing.Point(0, 0)
        Me.panTop.Name = "panTop"
        Me.panTop.Size = New System.Drawing.Size(744, 60)
        Me.panTop.TabIndex = 16
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "MName"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "UABTEILUNG"
        Me.DataGridViewTextBoxColumn2.HeaderText = "Unterabteilung / Gruppe"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn3.HeaderText = "Mitarbeiter"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn3.Width = 160
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.DataPropertyName = "FUNKTION"
        Me.DataGridViewTextBoxColumn4.HeaderText = "Funktion"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn4.Width = 160
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.DataPropertyName = "BEMERKUNG"
        Me.DataGridViewTextBoxColumn5.HeaderText = "Bemerkung"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn5.Width = 130
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.DataPropertyName = "DSTNRZK_BE"
        Me.DataGridViewTextBoxColumn6.HeaderText = "DSTNRK / DSTNRZK (Belegung)"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn6.Width = 170
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.DataPropertyName = "DSTNRZK_IPA"
        Me.DataGridViewTextBoxColumn7.HeaderText = "DSTNRK / DSTNRZK (IPA)"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn7.Width = 160
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.DataPropertyName = "IsGoneInAnyWayShapeOrForm"
        Me.DataGridViewTextBoxColumn8.HeaderText = "Ausgetreten"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn9.HeaderText = ""
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'BelegMan
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.panTop)
        Me.Controls.Add(Me.cmdReloadDataSources)
        Me.Controls.Add(Me.lblNoKeyData)
        Me.Controls.Add(Me.lblNoDataSource)
        Me.Controls.Add(Me.lblNoDrawing)
        Me.Controls.Add(Me.panMain)
        Me.Name = "BelegMan"
        Me.Size = New System.Drawing.Size(744, 496)
        Me.panNav.ResumeLayout(False)
        Me.panNav.PerformLayout()
        Me.splMain.Panel1.ResumeLayout(False)
        Me.splMain.Panel1.PerformLayout()
        Me.splMain.Panel2.ResumeLayout(False)
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splMain.ResumeLayout(False)
        CType(Me.dgPersList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panBeleg.ResumeLayout(False)
        CType(Me.dgBeleg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmnuBelegGrid.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
