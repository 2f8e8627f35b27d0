<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucBelegInfo

    Inherits System.Windows.Forms.UserControl

    'Das Benutzersteuerelement überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgInfo = New TORTERIO.TORTERIO_DataGridView()
        Me.colAbt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMaxArea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUsedArea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLeftArea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSelectedArea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFill = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgInfo
        '
        Me.dgInfo.AllowUserToAddRows = False
        Me.dgInfo.AllowUserToDeleteRows = False
        Me.dgInfo.AllowUserToOrderColumns = True
        Me.dgInfo.BackgroundColor = System.Drawing.Color.White
        Me.dgInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgInfo.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        Me.dgInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgInfo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colAbt, Me.colMaxArea, Me.colUsedArea, Me.colLeftArea, Me.colSelectedArea, Me.colFill})
        Me.dgInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgInfo.GridColor = System.Drawing.Color.White
        Me.dgInfo.Location = New System.Drawing.Point(0, 0)
        Me.dgInfo.Name = "dgInfo"
        Me.dgInfo.ReadOnly = True
        Me.dgInfo.RowHeadersVisible = False
        Me.dgInfo.Size = New System.Drawing.Size(614, 159)
        Me.dgInfo.TabIndex = 0
        '
        'colAbt
        '
        Me.colAbt.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colAbt.DataPropertyName = "ABT"
        Me.colAbt.HeaderText = "Abteilung"
        Me.colAbt.Name = "colAbt"
        Me.colAbt.ReadOnly = True
        Me.colAbt.Width = 76
        '
        'colMaxArea
        '
        Me.colMaxArea.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colMaxArea.DataPropertyName = "MAXAREA"
        DataGridViewCellStyle1.Format = "N2"
        Me.colMaxArea.DefaultCellStyle = DataGridViewCellStyle1
        Me.colMaxArea.HeaderText = "Max. Fläche"
        Me.colMaxArea.Name = "colMaxArea"
        Me.colMaxArea.ReadOnly = True
        Me.colMaxArea.Width = 90
        '
        'colUsedArea
        '
        Me.colUsedArea.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colUsedArea.DataPropertyName = "USEDAREA"
        DataGridViewCellStyle2.Format = "N2"
        Me.colUsedArea.DefaultCellStyle = DataGridViewCellStyle2
        Me.colUsedArea.HeaderText = "Zugewiesene"
        Me.colUsedArea.Name = "colUsedArea"
        Me.colUsedArea.ReadOnly = True
        Me.colUsedArea.Width = 96
        '
        'colLeftArea
        '
        Me.colLeftArea.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colLeftArea.DataPropertyName = "LEFTAREA"
        DataGridViewCellStyle3.Format = "N2"
        Me.colLeftArea.DefaultCellStyle = DataGridViewCellStyle3
        Me.colLeftArea.HeaderText = "Verbleibende"
        Me.colLeftArea.Name = "colLeftArea"
        Me.colLeftArea.ReadOnly = True
        Me.colLeftArea.Width = 94
        '
        'colSelectedArea
        '
        Me.colSelectedArea.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colSelectedArea.DataPropertyName = "SELECTEDAREA"
        DataGridViewCellStyle4.Format = "N2"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.colSelectedArea.DefaultCellStyle = DataGridViewCellStyle4
        Me.colSelectedArea.HeaderText = "Selektierte"
        Me.colSelectedArea.Name = "colSelectedArea"
        Me.colSelectedArea.ReadOnly = True
        Me.colSelectedArea.Width = 82
        '
        'colFill
        '
        Me.colFill.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colFill.HeaderText = ""
        Me.colFill.Name = "colFill"
        Me.colFill.ReadOnly = True
        '
        'ucBelegInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dgInfo)
        Me.Name = "ucBelegInfo"
        Me.Size = New System.Drawing.Size(614, 159)
        CType(Me.dgInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents dgInfo As TORTERIO.TORTERIO_DataGridView
    Friend WithEvents colAbt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMaxArea As DataGridViewTextBoxColumn
    Friend WithEvents colUsedArea As DataGridViewTextBoxColumn
    Friend WithEvents colLeftArea As DataGridViewTextBoxColumn
    Friend WithEvents colSelectedArea As DataGridViewTextBoxColumn
    Friend WithEvents colFill As DataGridViewTextBoxColumn

End Class
