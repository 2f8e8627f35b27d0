<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAbtEdit
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        m_ParentSplitter.Panel1Collapsed = False
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucAbtEdit))
        Me.splMain = New System.Windows.Forms.SplitContainer
        Me.dgvAbtFilter = New ISH.DataGridFilterBox
        Me.dgAbt = New TORTERIO.TORTERIO_DataGridView
        Me.colAbtID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colStockwerk = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colKopf = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colDirektion = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colDSTNRK = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colDSTNRZK = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colFill = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cmnuGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuCopyAbtToNewLieg = New System.Windows.Forms.ToolStripMenuItem
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.cmbSelLieg = New System.Windows.Forms.ComboBox
        Me.cmbSelAbt = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtNameGrp = New System.Windows.Forms.TextBox
        Me.cmdSelectObjekt = New System.Windows.Forms.Button
        Me.cmdCopyAbt = New System.Windows.Forms.Button
        Me.imgButt = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdAbtGrpEdit = New System.Windows.Forms.Button
        Me.cmdNRK = New System.Windows.Forms.Button
        Me.cmdAddNRZK = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmbNRZK = New System.Windows.Forms.ComboBox
        Me.cmbNRK = New System.Windows.Forms.ComboBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmdDeleteAbt = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lstNRZK = New System.Windows.Forms.ListBox
        Me.lstNRK = New System.Windows.Forms.ListBox
        Me.txtDirektion = New System.Windows.Forms.TextBox
        Me.txtObjekt = New System.Windows.Forms.TextBox
        Me.txtKopf = New System.Windows.Forms.TextBox
        Me.txtNameLang = New System.Windows.Forms.TextBox
        Me.txtNameKurz = New System.Windows.Forms.TextBox
        Me.cmdNewAbt = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.hlp = New TORTERIO.BLL.TORTERIOHelpProvider
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splMain.Panel1.SuspendLayout()
        Me.splMain.Panel2.SuspendLayout()
        Me.splMain.SuspendLayout()
        CType(Me.dgAbt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmnuGrid.SuspendLayout()
        Me.SuspendLayout()
        '
        'splMain
        '
        Me.splMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splMain.Location = New System.Drawing.Point(0, 0)
        Me.splMain.Name = "splMain"
        Me.splMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splMain.Panel1
        '
        Me.splMain.Panel1.Controls.Add(Me.dgvAbtFilter)
        Me.splMain.Panel1.Controls.Add(Me.Label11)
        Me.splMain.Panel1.Controls.Add(Me.Label10)
        Me.splMain.Panel1.Controls.Add(Me.cmbSelLieg)
        Me.splMain.Panel1.Controls.Add(Me.cmbSelAbt)
        Me.splMain.Panel1.Controls.Add(Me.dgAbt)
        '
        'splMain.Panel2
        '
        Me.splMain.Panel2.AutoScroll = True
        Me.splMain.Panel2.Controls.Add(Me.Label12)
        Me.splMain.Panel2.Controls.Add(Me.txtNameGrp)
        Me.splMain.Panel2.Controls.Add(Me.cmdSelectObjekt)
        Me.splMain.Panel2.Controls.Add(Me.cmdCopyAbt)
        Me.splMain.Panel2.Controls.Add(Me.cmdAbtGrpEdit)
        Me.splMain.Panel2.Controls.Add(Me.cmdNRK)
        Me.splMain.Panel2.Controls.Add(Me.cmdAddNRZK)
        Me.splMain.Panel2.Controls.Add(Me.Label8)
        Me.splMain.Panel2.Controls.Add(Me.Label7)
        Me.splMain.Panel2.Controls.Add(Me.Label6)
        Me.splMain.Panel2.Controls.Add(Me.Label5)
        Me.splMain.Panel2.Controls.Add(Me.cmbNRZK)
        Me.splMain.Panel2.Controls.Add(Me.cmbNRK)
        Me.splMain.Panel2.Controls.Add(Me.Panel1)
        Me.splMain.Panel2.Controls.Add(Me.cmdDeleteAbt)
        Me.splMain.Panel2.Controls.Add(Me.cmdSave)
        Me.splMain.Panel2.Controls.Add(Me.Label9)
        Me.splMain.Panel2.Controls.Add(Me.Label4)
        Me.splMain.Panel2.Controls.Add(Me.Label3)
        Me.splMain.Panel2.Controls.Add(Me.Label2)
        Me.splMain.Panel2.Controls.Add(Me.Label1)
        Me.splMain.Panel2.Controls.Add(Me.lstNRZK)
        Me.splMain.Panel2.Controls.Add(Me.lstNRK)
        Me.splMain.Panel2.Controls.Add(Me.txtDirektion)
        Me.splMain.Panel2.Controls.Add(Me.txtObjekt)
        Me.splMain.Panel2.Controls.Add(Me.txtKopf)
        Me.splMain.Panel2.Controls.Add(Me.txtNameLang)
        Me.splMain.Panel2.Controls.Add(Me.txtNameKurz)
        Me.splMain.Panel2.Controls.Add(Me.cmdNewAbt)
        Me.splMain.Size = New System.Drawing.Size(861, 502)
        Me.splMain.SplitterDistance = 331
        Me.splMain.TabIndex = 0
        '
        'dgvAbtFilter
        '
        Me.dgvAbtFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvAbtFilter.Datagrid = Me.dgAbt
        Me.dgvAbtFilter.ExcludeColumns = New String(-1) {}
        Me.dgvAbtFilter.FilterDelay = 500
        Me.dgvAbtFilter.FilterLabel = Nothing
        Me.dgvAbtFilter.FilterPrefix = Nothing
        Me.dgvAbtFilter.FilterPrefixOr = False
        Me.dgvAbtFilter.Location = New System.Drawing.Point(662, 25)
        Me.dgvAbtFilter.ManualFilter = Nothing
        Me.dgvAbtFilter.ManualFilterOr = False
        Me.dgvAbtFilter.MinimumSize = New System.Drawing.Size(0, 22)
        Me.dgvAbtFilter.Name = "dgvAbtFilter"
        Me.dgvAbtFilter.SetFiltertext = ""
        Me.dgvAbtFilter.Size = New System.Drawing.Size(196, 23)
        Me.dgvAbtFilter.TabIndex = 93
        '
        'dgAbt
        '
        Me.dgAbt.AllowDrop = True
        Me.dgAbt.AllowUserToAddRows = False
        Me.dgAbt.AllowUserToDeleteRows = False
        Me.dgAbt.AllowUserToOrderColumns = True
        Me.dgAbt.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.dgAbt.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgAbt.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgAbt.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(151, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgAbt.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgAbt.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgAbt.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colAbtID, Me.colStockwerk, Me.colID, Me.colName, Me.colKopf, Me.colDirektion, Me.colDSTNRK, Me.colDSTNRZK, Me.colFill})
        Me.dgAbt.ContextMenuStrip = Me.cmnuGrid
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.Khaki
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgAbt.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgAbt.EnableHeadersVisualStyles = False
        Me.hlp.SetHelpKeyword(Me.dgAbt, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.dgAbt, System.Windows.Forms.HelpNavigator.Topic)
        Me.dgAbt.Location = New System.Drawing.Point(3, 52)
        Me.dgAbt.MultiSelect = False
        Me.dgAbt.Name = "dgAbt"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgAbt.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgAbt.RowHeadersVisible = False
        Me.dgAbt.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.hlp.SetShowHelp(Me.dgAbt, True)
        Me.dgAbt.Size = New System.Drawing.Size(855, 276)
        Me.dgAbt.TabIndex = 2
        '
        'colAbtID
        '
        Me.colAbtID.DataPropertyName = "AbteilungsID"
        Me.colAbtID.HeaderText = "Abt. ID"
        Me.colAbtID.Name = "colAbtID"
        Me.colAbtID.ReadOnly = True
        Me.colAbtID.Width = 70
        '
        'colStockwerk
        '
        Me.colStockwerk.DataPropertyName = "OBJBEZ"
        Me.colStockwerk.HeaderText = "Objekt / Gebäude"
        Me.colStockwerk.Name = "colStockwerk"
        Me.colStockwerk.ReadOnly = True
        Me.colStockwerk.Width = 210
        '
        'colID
        '
        Me.colID.DataPropertyName = "NAME_KURZ"
        Me.colID.HeaderText = "Name Kurz"
        Me.colID.Name = "colID"
        Me.colID.ReadOnly = True
        Me.colID.Width = 93
        '
        'colName
        '
        Me.colName.DataPropertyName = "NAME_LANG"
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        Me.colName.Width = 185
        '
        'colKopf
        '
        Me.colKopf.DataPropertyName = "KOPF"
        Me.colKopf.HeaderText = "Kopf"
        Me.colKopf.Name = "colKopf"
        Me.colKopf.ReadOnly = True
        '
        'colDirektion
        '
        Me.colDirektion.DataPropertyName = "direktion"
        Me.colDirektion.HeaderText = "Direktion"
        Me.colDirektion.Name = "colDirektion"
        Me.colDirektion.ReadOnly = True
        Me.colDirektion.Width = 150
        '
        'colDSTNRK
        '
        Me.colDSTNRK.DataPropertyName = "FILTER_DSTNRK"
        Me.colDSTNRK.HeaderText = "DSTNRK"
        Me.colDSTNRK.Name = "colDSTNRK"
        Me.colDSTNRK.ReadOnly = True
        '
        'colDSTNRZK
        '
        Me.colDSTNRZK.DataPropertyName = "FILTER_DSTNRZK"
        Me.colDSTNRZK.HeaderText = "DSTNRZK"
        Me.colDSTNRZK.Name = "colDSTNRZK"
        Me.colDSTNRZK.ReadOnly = True
        '
        'colFill
        '
        Me.colFill.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colFill.HeaderText = ""
        Me.colFill.Name = "colFill"
        '
        'cmnuGrid
        '
        Me.cmnuGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopyAbtToNewLieg})
        Me.cmnuGrid.Name = "cmnuGrid"
        Me.cmnuGrid.Size = New System.Drawing.Size(288, 26)
        '
        'mnuCopyAbtToNewLieg
        '
        Me.mnuCopyAbtToNewLieg.Name = "mnuCopyAbtToNewLieg"
        Me.mnuCopyAbtToNewLieg.Size = New System.Drawing.Size(287, 22)
        Me.mnuCopyAbtToNewLieg.Text = "Abteilung in neue Liegenschaft kopieren"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(13, 28)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(71, 13)
        Me.Label11.TabIndex = 92
        Me.Label11.Text = "Liegenschaft:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(25, 6)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(54, 13)
        Me.Label10.TabIndex = 92
        Me.Label10.Text = "Abteilung:"
        '
        'cmbSelLieg
        '
        Me.cmbSelLieg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSelLieg.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSelLieg.DropDownWidth = 500
        Me.cmbSelLieg.FormattingEnabled = True
        Me.cmbSelLieg.Location = New System.Drawing.Point(85, 25)
        Me.cmbSelLieg.MaxDropDownItems = 16
        Me.cmbSelLieg.Name = "cmbSelLieg"
        Me.cmbSelLieg.Size = New System.Drawing.Size(495, 21)
        Me.cmbSelLieg.TabIndex = 1
        '
        'cmbSelAbt
        '
        Me.cmbSelAbt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSelAbt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSelAbt.FormattingEnabled = True
        Me.hlp.SetHelpKeyword(Me.cmbSelAbt, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.cmbSelAbt, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmbSelAbt.Location = New System.Drawing.Point(85, 3)
        Me.cmbSelAbt.MaxDropDownItems = 16
        Me.cmbSelAbt.Name = "cmbSelAbt"
        Me.hlp.SetShowHelp(Me.cmbSelAbt, True)
        Me.cmbSelAbt.Size = New System.Drawing.Size(568, 21)
        Me.cmbSelAbt.TabIndex = 0
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(286, 115)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(38, 13)
        Me.Label12.TabIndex = 70
        Me.Label12.Text = "Name:"
        '
        'txtNameGrp
        '
        Me.hlp.SetHelpKeyword(Me.txtNameGrp, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.txtNameGrp, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtNameGrp.Location = New System.Drawing.Point(330, 112)
        Me.txtNameGrp.Name = "txtNameGrp"
        Me.hlp.SetShowHelp(Me.txtNameGrp, True)
        Me.txtNameGrp.Size = New System.Drawing.Size(90, 20)
        Me.txtNameGrp.TabIndex = 5
        '
        'cmdSelectObjekt
        '
        Me.cmdSelectObjekt.Location = New System.Drawing.Point(394, 86)
        Me.cmdSelectObjekt.Name = "cmdSelectObjekt"
        Me.cmdSelectObjekt.Size = New System.Drawing.Size(26, 22)
        Me.cmdSelectObjekt.TabIndex = 68
        Me.cmdSelectObjekt.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdSelectObjekt, "Fügt die ausgewählte Dienststelle der Liste Unterhalb hinzu.")
        Me.cmdSelectObjekt.UseVisualStyleBackColor = True
        '
        'cmdCopyAbt
        '
        Me.hlp.SetHelpKeyword(Me.cmdCopyAbt, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.cmdCopyAbt, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdCopyAbt.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCopyAbt.ImageIndex = 0
        Me.cmdCopyAbt.ImageList = Me.imgButt
        Me.cmdCopyAbt.Location = New System.Drawing.Point(117, 138)
        Me.cmdCopyAbt.Name = "cmdCopyAbt"
        Me.hlp.SetShowHelp(Me.cmdCopyAbt, True)
        Me.cmdCopyAbt.Size = New System.Drawing.Size(120, 24)
        Me.cmdCopyAbt.TabIndex = 67
        Me.cmdCopyAbt.Text = "Abteilung kopieren"
        Me.cmdCopyAbt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCopyAbt.UseVisualStyleBackColor = True
        '
        'imgButt
        '
        Me.imgButt.ImageStream = CType(resources.GetObject("imgButt.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgButt.TransparentColor = System.Drawing.Color.Black
        Me.imgButt.Images.SetKeyName(0, "NewCardHS.bmp")
        '
        'cmdAbtGrpEdit
        '
        Me.hlp.SetHelpKeyword(Me.cmdAbtGrpEdit, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.cmdAbtGrpEdit, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdAbtGrpEdit.Location = New System.Drawing.Point(559, 138)
        Me.cmdAbtGrpEdit.Name = "cmdAbtGrpEdit"
        Me.hlp.SetShowHelp(Me.cmdAbtGrpEdit, True)
        Me.cmdAbtGrpEdit.Size = New System.Drawing.Size(210, 24)
        Me.cmdAbtGrpEdit.TabIndex = 66
        Me.cmdAbtGrpEdit.Text = "Abteilungsgruppen bearbeiten..."
        Me.cmdAbtGrpEdit.UseVisualStyleBackColor = True
        Me.cmdAbtGrpEdit.Visible = False
        '
        'cmdNRK
        '
        Me.cmdNRK.Image = My.Resources.Resources.FillDownHS
        Me.cmdNRK.Location = New System.Drawing.Point(612, 57)
        Me.cmdNRK.Name = "cmdNRK"
        Me.cmdNRK.Size = New System.Drawing.Size(26, 22)
        Me.cmdNRK.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.cmdNRK, "Fügt die ausgewählte Dienststelle der Liste Unterhalb hinzu.")
        Me.cmdNRK.UseVisualStyleBackColor = True
        '
        'cmdAddNRZK
        '
        Me.cmdAddNRZK.Image = My.Resources.Resources.FillDownHS
        Me.cmdAddNRZK.Location = New System.Drawing.Point(832, 59)
        Me.cmdAddNRZK.Name = "cmdAddNRZK"
        Me.cmdAddNRZK.Size = New System.Drawing.Size(26, 22)
        Me.cmdAddNRZK.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.cmdAddNRZK, "Fügt die ausgewählte Dienststelle der Liste Unterhalb hinzu.")
        Me.cmdAddNRZK.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(645, 37)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(64, 15)
        Me.Label8.TabIndex = 63
        Me.Label8.Text = "DSTNRZK"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(426, 37)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(57, 15)
        Me.Label7.TabIndex = 62
        Me.Label7.Text = "DSTNRK"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(132, 18)
        Me.Label6.TabIndex = 61
        Me.Label6.Text = "Abteilungsdaten"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(423, 6)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(123, 18)
        Me.Label5.TabIndex = 60
        Me.Label5.Text = "Abteilungsfilter"
        '
        'cmbNRZK
        '
        Me.cmbNRZK.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNRZK.FormattingEnabled = True
        Me.hlp.SetHelpKeyword(Me.cmbNRZK, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.cmbNRZK, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmbNRZK.Location = New System.Drawing.Point(648, 59)
        Me.cmbNRZK.MaxDropDownItems = 12
        Me.cmbNRZK.Name = "cmbNRZK"
        Me.hlp.SetShowHelp(Me.cmbNRZK, True)
        Me.cmbNRZK.Size = New System.Drawing.Size(180, 21)
        Me.cmbNRZK.TabIndex = 8
        '
        'cmbNRK
        '
        Me.cmbNRK.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNRK.FormattingEnabled = True
        Me.hlp.SetHelpKeyword(Me.cmbNRK, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.cmbNRK, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmbNRK.Location = New System.Drawing.Point(426, 59)
        Me.cmbNRK.MaxDropDownItems = 12
        Me.cmbNRK.Name = "cmbNRK"
        Me.hlp.SetShowHelp(Me.cmbNRK, True)
        Me.cmbNRK.Size = New System.Drawing.Size(180, 21)
        Me.cmbNRK.TabIndex = 6
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.AccentColor
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(869, 3)
        Me.Panel1.TabIndex = 57
        '
        'cmdDeleteAbt
        '
        Me.hlp.SetHelpKeyword(Me.cmdDeleteAbt, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.cmdDeleteAbt, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdDeleteAbt.Image = My.Resources.Resources.delete_16x
        Me.cmdDeleteAbt.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdDeleteAbt.Location = New System.Drawing.Point(298, 138)
        Me.cmdDeleteAbt.Name = "cmdDeleteAbt"
        Me.hlp.SetShowHelp(Me.cmdDeleteAbt, True)
        Me.cmdDeleteAbt.Size = New System.Drawing.Size(122, 24)
        Me.cmdDeleteAbt.TabIndex = 15
        Me.cmdDeleteAbt.Text = "Abteilung entfernen"
        Me.cmdDeleteAbt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdDeleteAbt.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Enabled = False
        Me.hlp.SetHelpKeyword(Me.cmdSave, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.cmdSave, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdSave.Image = My.Resources.Resources.icon_save
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdSave.Location = New System.Drawing.Point(775, 138)
        Me.cmdSave.Name = "cmdSave"
        Me.hlp.SetShowHelp(Me.cmdSave, True)
        Me.cmdSave.Size = New System.Drawing.Size(83, 24)
        Me.cmdSave.TabIndex = 11
        Me.cmdSave.Text = "Speichern"
        Me.cmdSave.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(13, 37)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(52, 13)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Direktion:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 89)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Objekt:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(206, 115)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Kopf:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Name lang:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 115)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Name kurz:"
        '
        'lstNRZK
        '
        Me.lstNRZK.FormattingEnabled = True
        Me.hlp.SetHelpKeyword(Me.lstNRZK, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.lstNRZK, System.Windows.Forms.HelpNavigator.Topic)
        Me.lstNRZK.Location = New System.Drawing.Point(648, 89)
        Me.lstNRZK.Name = "lstNRZK"
        Me.hlp.SetShowHelp(Me.lstNRZK, True)
        Me.lstNRZK.Size = New System.Drawing.Size(210, 43)
        Me.lstNRZK.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.lstNRZK, "ENTF - Drücken um einen Eintrag zu löschen.")
        '
        'lstNRK
        '
        Me.lstNRK.FormattingEnabled = True
        Me.hlp.SetHelpKeyword(Me.lstNRK, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.lstNRK, System.Windows.Forms.HelpNavigator.Topic)
        Me.lstNRK.Location = New System.Drawing.Point(426, 89)
        Me.lstNRK.Name = "lstNRK"
        Me.hlp.SetShowHelp(Me.lstNRK, True)
        Me.lstNRK.Size = New System.Drawing.Size(212, 43)
        Me.lstNRK.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.lstNRK, "ENTF - Drücken um einen Eintrag zu löschen.")
        '
        'txtDirektion
        '
        Me.hlp.SetHelpKeyword(Me.txtDirektion, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.txtDirektion, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtDirektion.Location = New System.Drawing.Point(93, 34)
        Me.txtDirektion.Name = "txtDirektion"
        Me.hlp.SetShowHelp(Me.txtDirektion, True)
        Me.txtDirektion.Size = New System.Drawing.Size(327, 20)
        Me.txtDirektion.TabIndex = 0
        '
        'txtObjekt
        '
        Me.txtObjekt.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.InfoColor
        Me.hlp.SetHelpKeyword(Me.txtObjekt, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.txtObjekt, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtObjekt.Location = New System.Drawing.Point(93, 86)
        Me.txtObjekt.Name = "txtObjekt"
        Me.txtObjekt.ReadOnly = True
        Me.hlp.SetShowHelp(Me.txtObjekt, True)
        Me.txtObjekt.Size = New System.Drawing.Size(295, 20)
        Me.txtObjekt.TabIndex = 2
        '
        'txtKopf
        '
        Me.hlp.SetHelpKeyword(Me.txtKopf, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.txtKopf, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtKopf.Location = New System.Drawing.Point(244, 112)
        Me.txtKopf.Name = "txtKopf"
        Me.hlp.SetShowHelp(Me.txtKopf, True)
        Me.txtKopf.Size = New System.Drawing.Size(36, 20)
        Me.txtKopf.TabIndex = 4
        '
        'txtNameLang
        '
        Me.hlp.SetHelpKeyword(Me.txtNameLang, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.txtNameLang, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtNameLang.Location = New System.Drawing.Point(93, 60)
        Me.txtNameLang.Name = "txtNameLang"
        Me.hlp.SetShowHelp(Me.txtNameLang, True)
        Me.txtNameLang.Size = New System.Drawing.Size(327, 20)
        Me.txtNameLang.TabIndex = 1
        '
        'txtNameKurz
        '
        Me.hlp.SetHelpKeyword(Me.txtNameKurz, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.txtNameKurz, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtNameKurz.Location = New System.Drawing.Point(93, 112)
        Me.txtNameKurz.Name = "txtNameKurz"
        Me.hlp.SetShowHelp(Me.txtNameKurz, True)
        Me.txtNameKurz.Size = New System.Drawing.Size(111, 20)
        Me.txtNameKurz.TabIndex = 3
        '
        'cmdNewAbt
        '
        Me.hlp.SetHelpKeyword(Me.cmdNewAbt, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Bele" & _
        "gAbtEdit")
        Me.hlp.SetHelpNavigator(Me.cmdNewAbt, System.Windows.Forms.HelpNavigator.Topic)
        Me.cmdNewAbt.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdNewAbt.ImageIndex = 0
        Me.cmdNewAbt.ImageList = Me.imgButt
        Me.cmdNewAbt.Location = New System.Drawing.Point(8, 138)
        Me.cmdNewAbt.Name = "cmdNewAbt"
        Me.hlp.SetShowHelp(Me.cmdNewAbt, True)
        Me.cmdNewAbt.Size = New System.Drawing.Size(103, 24)
        Me.cmdNewAbt.TabIndex = 0
        Me.cmdNewAbt.Text = "Neue Abteilung"
        Me.cmdNewAbt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdNewAbt.UseVisualStyleBackColor = True
        '
        'ucAbtEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.splMain)
        Me.Name = "ucAbtEdit"
        Me.Size = New System.Drawing.Size(861, 502)
        Me.splMain.Panel1.ResumeLayout(False)
        Me.splMain.Panel1.PerformLayout()
        Me.splMain.Panel2.ResumeLayout(False)
        Me.splMain.Panel2.PerformLayout()
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splMain.ResumeLayout(False)
        CType(Me.dgAbt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmnuGrid.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents splMain As System.Windows.Forms.SplitContainer
    Friend WithEvents dgAbt As TORTERIO.TORTERIO_DataGridView
    Friend WithEvents lstNRZK As System.Windows.Forms.ListBox
    Friend WithEvents lstNRK As System.Windows.Forms.ListBox
    Friend WithEvents txtObjekt As System.Windows.Forms.TextBox
    Friend WithEvents txtKopf As System.Windows.Forms.TextBox
    Friend WithEvents txtNameLang As System.Windows.Forms.TextBox
    Friend WithEvents txtNameKurz As System.Windows.Forms.TextBox
    Friend WithEvents cmdNewAbt As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdDeleteAbt As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmbNRZK As System.Windows.Forms.ComboBox
    Friend WithEvents cmbNRK As System.Windows.Forms.ComboBox
    Friend WithEvents imgButt As System.Windows.Forms.ImageList
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdAddNRZK As System.Windows.Forms.Button
    Friend WithEvents cmdNRK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtDirektion As System.Windows.Forms.TextBox
    Friend WithEvents cmdAbtGrpEdit As System.Windows.Forms.Button
    Friend WithEvents hlp As System.Windows.Forms.HelpProvider
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbSelLieg As System.Windows.Forms.ComboBox
    Friend WithEvents cmbSelAbt As System.Windows.Forms.ComboBox
    Friend WithEvents cmdCopyAbt As System.Windows.Forms.Button
    Friend WithEvents cmdSelectObjekt As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtNameGrp As System.Windows.Forms.TextBox
    Friend WithEvents dgvAbtFilter As ISH.DataGridFilterBox
    Friend WithEvents cmnuGrid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuCopyAbtToNewLieg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colAbtID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStockwerk As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colKopf As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDirektion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDSTNRK As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDSTNRZK As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFill As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
