<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FCopyAbt
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.cmdSelectObjekt = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtObjekt = New System.Windows.Forms.TextBox()
        Me.cmbSrcVersions = New System.Windows.Forms.ComboBox()
        Me.cmbDestVersions = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(348, 110)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Enabled = False
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'cmdSelectObjekt
        '
        Me.cmdSelectObjekt.Location = New System.Drawing.Point(423, 12)
        Me.cmdSelectObjekt.Name = "cmdSelectObjekt"
        Me.cmdSelectObjekt.Size = New System.Drawing.Size(26, 22)
        Me.cmdSelectObjekt.TabIndex = 71
        Me.cmdSelectObjekt.Text = "..."
        Me.cmdSelectObjekt.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(27, 13)
        Me.Label4.TabIndex = 70
        Me.Label4.Text = "Ziel:"
        '
        'txtObjekt
        '
        Me.txtObjekt.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.InfoColor
        Me.txtObjekt.Location = New System.Drawing.Point(122, 12)
        Me.txtObjekt.Name = "txtObjekt"
        Me.txtObjekt.ReadOnly = True
        Me.txtObjekt.Size = New System.Drawing.Size(295, 20)
        Me.txtObjekt.TabIndex = 69
        '
        'cmbSrcVersions
        '
        Me.cmbSrcVersions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSrcVersions.FormattingEnabled = True
        Me.cmbSrcVersions.Location = New System.Drawing.Point(122, 38)
        Me.cmbSrcVersions.Name = "cmbSrcVersions"
        Me.cmbSrcVersions.Size = New System.Drawing.Size(221, 21)
        Me.cmbSrcVersions.TabIndex = 72
        '
        'cmbDestVersions
        '
        Me.cmbDestVersions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDestVersions.Enabled = False
        Me.cmbDestVersions.FormattingEnabled = True
        Me.cmbDestVersions.Location = New System.Drawing.Point(122, 65)
        Me.cmbDestVersions.Name = "cmbDestVersions"
        Me.cmbDestVersions.Size = New System.Drawing.Size(221, 21)
        Me.cmbDestVersions.TabIndex = 72
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 73
        Me.Label1.Text = "Quellversionen:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 13)
        Me.Label2.TabIndex = 73
        Me.Label2.Text = "Zielversionen:"
        '
        'FCopyAbt
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(506, 151)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbDestVersions)
        Me.Controls.Add(Me.cmbSrcVersions)
        Me.Controls.Add(Me.cmdSelectObjekt)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtObjekt)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FCopyAbt"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Abteilung kopieren"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents cmdSelectObjekt As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents txtObjekt As TextBox
    Friend WithEvents cmbSrcVersions As ComboBox
    Friend WithEvents cmbDestVersions As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
End Class
