<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FAddChangeMit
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FAddChangeMit))
		Me.cmdExit = New System.Windows.Forms.Button()
		Me.cmdSave = New System.Windows.Forms.Button()
		Me.txtMitarbeiter = New System.Windows.Forms.TextBox()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.cmdMit = New System.Windows.Forms.Button()
		Me.cmbAbteilung = New System.Windows.Forms.ComboBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'cmdExit
		'
		Me.cmdExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdExit.Image = CType(resources.GetObject("cmdExit.Image"), System.Drawing.Image)
		Me.cmdExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.cmdExit.Location = New System.Drawing.Point(263, 132)
		Me.cmdExit.Name = "cmdExit"
		Me.cmdExit.Size = New System.Drawing.Size(79, 23)
		Me.cmdExit.TabIndex = 12
		Me.cmdExit.Text = "Abbrechen"
		Me.cmdExit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.cmdExit.UseVisualStyleBackColor = True
		'
		'cmdSave
		'
		Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdSave.Image = My.Resources.Resources.icon_save
		Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.cmdSave.Location = New System.Drawing.Point(171, 132)
		Me.cmdSave.Name = "cmdSave"
		Me.cmdSave.Size = New System.Drawing.Size(86, 23)
		Me.cmdSave.TabIndex = 13
		Me.cmdSave.Text = "Speichern"
		Me.cmdSave.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.cmdSave.UseVisualStyleBackColor = True
		'
		'txtMitarbeiter
		'
		Me.txtMitarbeiter.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.InfoColor
		Me.txtMitarbeiter.Location = New System.Drawing.Point(15, 35)
		Me.txtMitarbeiter.Name = "txtMitarbeiter"
		Me.txtMitarbeiter.ReadOnly = True
		Me.txtMitarbeiter.Size = New System.Drawing.Size(299, 20)
		Me.txtMitarbeiter.TabIndex = 14
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(12, 19)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(56, 13)
		Me.Label1.TabIndex = 15
		Me.Label1.Text = "Mitarbeiter"
		'
		'cmdMit
		'
		Me.cmdMit.AutoSize = True
		Me.cmdMit.BackgroundImage = CType(resources.GetObject("cmdMit.BackgroundImage"), System.Drawing.Image)
		Me.cmdMit.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
		Me.cmdMit.FlatAppearance.BorderSize = 0
		Me.cmdMit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdMit.ImageKey = "(Keine)"
		Me.cmdMit.Location = New System.Drawing.Point(320, 36)
		Me.cmdMit.MinimumSize = New System.Drawing.Size(21, 17)
		Me.cmdMit.Name = "cmdMit"
		Me.cmdMit.Size = New System.Drawing.Size(21, 17)
		Me.cmdMit.TabIndex = 16
		Me.cmdMit.UseVisualStyleBackColor = True
		'
		'cmbAbteilung
		'
		Me.cmbAbteilung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbAbteilung.FormattingEnabled = True
		Me.cmbAbteilung.Location = New System.Drawing.Point(15, 74)
		Me.cmbAbteilung.Name = "cmbAbteilung"
		Me.cmbAbteilung.Size = New System.Drawing.Size(299, 21)
		Me.cmbAbteilung.TabIndex = 17
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(12, 58)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(51, 13)
		Me.Label2.TabIndex = 15
		Me.Label2.Text = "Abteilung"
		'
		'FAddChangeMit
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Window
		Me.ClientSize = New System.Drawing.Size(354, 167)
		Me.Controls.Add(Me.cmbAbteilung)
		Me.Controls.Add(Me.cmdMit)
		Me.Controls.Add(Me.txtMitarbeiter)
		Me.Controls.Add(Me.cmdExit)
		Me.Controls.Add(Me.cmdSave)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Name = "FAddChangeMit"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Mitarbeiterauswahl"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents cmdExit As System.Windows.Forms.Button
	Friend WithEvents cmdSave As System.Windows.Forms.Button
	Friend WithEvents txtMitarbeiter As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents cmdMit As System.Windows.Forms.Button
	Friend WithEvents cmbAbteilung As System.Windows.Forms.ComboBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
