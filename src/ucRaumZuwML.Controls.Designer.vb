Partial Class ucRaumZuwML
    Inherits System.Windows.Forms.UserControl
    Implements GarlaRen.IucRaumZuw

    Friend WithEvents dgRaum As TORTERIO.TORTERIO_DataGridView
    Friend WithEvents chkHideGroup As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteAP As System.Windows.Forms.Button
    Friend WithEvents chkRoomTip As System.Windows.Forms.CheckBox
    Friend WithEvents chkAdditionalCols As System.Windows.Forms.CheckBox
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
    Friend WithEvents cmbAbteilungAbw As System.Windows.Forms.ComboBox
    Friend WithEvents tsbCreateRoomFromPlan As System.Windows.Forms.ToolStripButton
    Friend WithEvents hlp As TORTERIO.BLL.TORTERIOHelpProvider
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents dgRaumContainer As TORTERIO.TORTERIO_DataGridView
    Friend WithEvents BottomToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents TopToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents RightToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents LeftToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents ContentPanel As System.Windows.Forms.ToolStripContentPanel
    Friend WithEvents tsbShowUmzugscontainer As System.Windows.Forms.ToolStripButton
    Friend WithEvents colIdent As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRaum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDelete As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colSelected As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colLFNR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAddChangeMA As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colRaumNR As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colOBJNAME As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTSNR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colArea As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAreaItem As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRKVID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUAbt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAPlatz As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAPlatzTSNR As DataGridViewTextBoxColumn
    Friend WithEvents colAPCount As DataGridViewTextBoxColumn
End Class
