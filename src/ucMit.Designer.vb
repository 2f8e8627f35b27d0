Imports TORTERIO.BLL

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucMit
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucMit))
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.Label8 = New System.Windows.Forms.Label()
    Me.txtUAbt = New System.Windows.Forms.TextBox()
    Me.cmbUAbt = New System.Windows.Forms.ComboBox()
    Me.cmbFunktion = New System.Windows.Forms.ComboBox()
    Me.lblMitarbeiter = New System.Windows.Forms.Label()
    Me.lblAbt = New System.Windows.Forms.Label()
    Me.lblPNR = New System.Windows.Forms.Label()
    Me.txtFunktion = New System.Windows.Forms.TextBox()
    Me.txtBemerkung = New System.Windows.Forms.TextBox()
    Me.lblPlatzNr = New System.Windows.Forms.Label()
    Me.Panel2 = New System.Windows.Forms.Panel()
    Me.Panel3 = New System.Windows.Forms.Panel()
    Me.cmdSave = New System.Windows.Forms.Button()
    Me.cmdDelete = New System.Windows.Forms.Button()
    Me.cmdCancel = New System.Windows.Forms.Button()
    Me.txtMitarbeiter = New System.Windows.Forms.TextBox()
    Me.txtFNAM = New System.Windows.Forms.TextBox()
    Me.Label9 = New System.Windows.Forms.Label()
    Me.hlp = New TORTERIO.BLL.TORTERIOHelpProvider()
    Me.cmdDuplicate = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label1.Location = New System.Drawing.Point(13, 20)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(179, 18)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Mitarbeiter bearbeiten:"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label2.Location = New System.Drawing.Point(26, 68)
    Me.Label2.Margin = New System.Windows.Forms.Padding(4)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(59, 15)
    Me.Label2.TabIndex = 1
    Me.Label2.Text = "Vorname:"
    '
    'Panel1
    '
    Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Panel1.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.AccentColor
    Me.Panel1.Location = New System.Drawing.Point(3, 50)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(639, 3)
    Me.Panel1.TabIndex = 57
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label3.Location = New System.Drawing.Point(26, 91)
    Me.Label3.Margin = New System.Windows.Forms.Padding(4)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(78, 15)
    Me.Label3.TabIndex = 58
    Me.Label3.Text = "Personal Nr.:"
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label4.Location = New System.Drawing.Point(26, 114)
    Me.Label4.Margin = New System.Windows.Forms.Padding(4)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(61, 15)
    Me.Label4.TabIndex = 59
    Me.Label4.Text = "Abteilung:"
    '
    'Label5
    '
    Me.Label5.AutoSize = True
    Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label5.Location = New System.Drawing.Point(26, 137)
    Me.Label5.Margin = New System.Windows.Forms.Padding(4)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(135, 15)
    Me.Label5.TabIndex = 60
    Me.Label5.Text = "Unterabteilung/Gruppe:"
    '
    'Label6
    '
    Me.Label6.AutoSize = True
    Me.Label6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label6.Location = New System.Drawing.Point(26, 160)
    Me.Label6.Margin = New System.Windows.Forms.Padding(4)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(57, 15)
    Me.Label6.TabIndex = 61
    Me.Label6.Text = "Funktion:"
    '
    'Label7
    '
    Me.Label7.AutoSize = True
    Me.Label7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label7.Location = New System.Drawing.Point(26, 183)
    Me.Label7.Margin = New System.Windows.Forms.Padding(4)
    Me.Label7.Name = "Label7"
    Me.Label7.Size = New System.Drawing.Size(74, 15)
    Me.Label7.TabIndex = 62
    Me.Label7.Text = "Bemerkung:"
    '
    'Label8
    '
    Me.Label8.AutoSize = True
    Me.Label8.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label8.Location = New System.Drawing.Point(26, 206)
    Me.Label8.Margin = New System.Windows.Forms.Padding(4)
    Me.Label8.Name = "Label8"
    Me.Label8.Size = New System.Drawing.Size(91, 15)
    Me.Label8.TabIndex = 63
    Me.Label8.Text = "Arbeitsplatz Nr.:"
    '
    'txtUAbt
    '
    Me.txtUAbt.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.hlp.SetHelpKeyword(Me.txtUAbt, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Beleg" & _
        "Beschreibung")
    Me.hlp.SetHelpNavigator(Me.txtUAbt, System.Windows.Forms.HelpNavigator.Topic)
    Me.txtUAbt.Location = New System.Drawing.Point(181, 134)
    Me.txtUAbt.Name = "txtUAbt"
    Me.hlp.SetShowHelp(Me.txtUAbt, True)
    Me.txtUAbt.Size = New System.Drawing.Size(259, 21)
    Me.txtUAbt.TabIndex = 64
    '
    'cmbUAbt
    '
    Me.cmbUAbt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbUAbt.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cmbUAbt.FormattingEnabled = True
    Me.hlp.SetHelpKeyword(Me.cmbUAbt, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Beleg" & _
        "Beschreibung")
    Me.hlp.SetHelpNavigator(Me.cmbUAbt, System.Windows.Forms.HelpNavigator.Topic)
    Me.cmbUAbt.Location = New System.Drawing.Point(446, 133)
    Me.cmbUAbt.Name = "cmbUAbt"
    Me.hlp.SetShowHelp(Me.cmbUAbt, True)
    Me.cmbUAbt.Size = New System.Drawing.Size(196, 22)
    Me.cmbUAbt.TabIndex = 65
    '
    'cmbFunktion
    '
    Me.cmbFunktion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbFunktion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cmbFunktion.FormattingEnabled = True
    Me.hlp.SetHelpKeyword(Me.cmbFunktion, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Beleg" & _
        "Beschreibung")
    Me.hlp.SetHelpNavigator(Me.cmbFunktion, System.Windows.Forms.HelpNavigator.Topic)
    Me.cmbFunktion.Location = New System.Drawing.Point(446, 156)
    Me.cmbFunktion.Name = "cmbFunktion"
    Me.hlp.SetShowHelp(Me.cmbFunktion, True)
    Me.cmbFunktion.Size = New System.Drawing.Size(196, 22)
    Me.cmbFunktion.TabIndex = 67
    '
    'lblMitarbeiter
    '
    Me.lblMitarbeiter.AutoSize = True
    Me.lblMitarbeiter.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblMitarbeiter.Location = New System.Drawing.Point(178, 68)
    Me.lblMitarbeiter.Margin = New System.Windows.Forms.Padding(4)
    Me.lblMitarbeiter.Name = "lblMitarbeiter"
    Me.lblMitarbeiter.Size = New System.Drawing.Size(0, 15)
    Me.lblMitarbeiter.TabIndex = 70
    '
    'lblAbt
    '
    Me.lblAbt.AutoSize = True
    Me.lblAbt.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblAbt.Location = New System.Drawing.Point(178, 114)
    Me.lblAbt.Margin = New System.Windows.Forms.Padding(4)
    Me.lblAbt.Name = "lblAbt"
    Me.lblAbt.Size = New System.Drawing.Size(58, 15)
    Me.lblAbt.TabIndex = 71
    Me.lblAbt.Text = "Abteilung"
    '
    'lblPNR
    '
    Me.lblPNR.AutoSize = True
    Me.lblPNR.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblPNR.Location = New System.Drawing.Point(178, 91)
    Me.lblPNR.Margin = New System.Windows.Forms.Padding(4)
    Me.lblPNR.Name = "lblPNR"
    Me.lblPNR.Size = New System.Drawing.Size(51, 15)
    Me.lblPNR.TabIndex = 72
    Me.lblPNR.Text = "Pers Nr."
    '
    'txtFunktion
    '
    Me.txtFunktion.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.hlp.SetHelpKeyword(Me.txtFunktion, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Beleg" & _
        "Beschreibung")
    Me.hlp.SetHelpNavigator(Me.txtFunktion, System.Windows.Forms.HelpNavigator.Topic)
    Me.txtFunktion.Location = New System.Drawing.Point(181, 157)
    Me.txtFunktion.Name = "txtFunktion"
    Me.hlp.SetShowHelp(Me.txtFunktion, True)
    Me.txtFunktion.Size = New System.Drawing.Size(259, 21)
    Me.txtFunktion.TabIndex = 73
    '
    'txtBemerkung
    '
    Me.txtBemerkung.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.hlp.SetHelpKeyword(Me.txtBemerkung, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Beleg" & _
        "Beschreibung")
    Me.hlp.SetHelpNavigator(Me.txtBemerkung, System.Windows.Forms.HelpNavigator.Topic)
    Me.txtBemerkung.Location = New System.Drawing.Point(181, 180)
    Me.txtBemerkung.Name = "txtBemerkung"
    Me.hlp.SetShowHelp(Me.txtBemerkung, True)
    Me.txtBemerkung.Size = New System.Drawing.Size(237, 21)
    Me.txtBemerkung.TabIndex = 74
    '
    'lblPlatzNr
    '
    Me.lblPlatzNr.AutoSize = True
    Me.lblPlatzNr.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblPlatzNr.Location = New System.Drawing.Point(178, 206)
    Me.lblPlatzNr.Margin = New System.Windows.Forms.Padding(4)
    Me.lblPlatzNr.Name = "lblPlatzNr"
    Me.lblPlatzNr.Size = New System.Drawing.Size(25, 15)
    Me.lblPlatzNr.TabIndex = 75
    Me.lblPlatzNr.Text = "0-0"
    '
    'Panel2
    '
    Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Panel2.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.AccentColor
    Me.Panel2.Location = New System.Drawing.Point(3, 228)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Size = New System.Drawing.Size(639, 3)
    Me.Panel2.TabIndex = 76
    '
    'Panel3
    '
    Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Panel3.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.AccentColor
    Me.Panel3.Location = New System.Drawing.Point(3, 267)
    Me.Panel3.Name = "Panel3"
    Me.Panel3.Size = New System.Drawing.Size(639, 3)
    Me.Panel3.TabIndex = 77
    '
    'cmdSave
    '
    Me.hlp.SetHelpKeyword(Me.cmdSave, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Beleg" & _
        "Beschreibung")
    Me.hlp.SetHelpNavigator(Me.cmdSave, System.Windows.Forms.HelpNavigator.Topic)
    Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
    Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.cmdSave.Location = New System.Drawing.Point(181, 237)
    Me.cmdSave.Name = "cmdSave"
    Me.hlp.SetShowHelp(Me.cmdSave, True)
    Me.cmdSave.Size = New System.Drawing.Size(83, 24)
    Me.cmdSave.TabIndex = 69
    Me.cmdSave.Text = "Anlegen"
    Me.cmdSave.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.cmdSave.UseVisualStyleBackColor = True
    '
    'cmdDelete
    '
    Me.cmdDelete.Enabled = False
    Me.hlp.SetHelpKeyword(Me.cmdDelete, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Beleg" & _
        "Beschreibung")
    Me.hlp.SetHelpNavigator(Me.cmdDelete, System.Windows.Forms.HelpNavigator.Topic)
    Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
    Me.cmdDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.cmdDelete.Location = New System.Drawing.Point(181, 276)
    Me.cmdDelete.Name = "cmdDelete"
    Me.hlp.SetShowHelp(Me.cmdDelete, True)
    Me.cmdDelete.Size = New System.Drawing.Size(186, 24)
    Me.cmdDelete.TabIndex = 68
    Me.cmdDelete.Text = "Mitarbeiter aus Gruppe entfernen"
    Me.cmdDelete.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.cmdDelete.UseVisualStyleBackColor = True
    '
    'cmdCancel
    '
    Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.hlp.SetHelpKeyword(Me.cmdCancel, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Beleg" & _
        "Beschreibung")
    Me.hlp.SetHelpNavigator(Me.cmdCancel, System.Windows.Forms.HelpNavigator.Topic)
    Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
    Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.cmdCancel.Location = New System.Drawing.Point(559, 276)
    Me.cmdCancel.Name = "cmdCancel"
    Me.hlp.SetShowHelp(Me.cmdCancel, True)
    Me.cmdCancel.Size = New System.Drawing.Size(83, 24)
    Me.cmdCancel.TabIndex = 66
    Me.cmdCancel.Text = "Abbrechen"
    Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.cmdCancel.UseVisualStyleBackColor = True
    '
    'txtMitarbeiter
    '
    Me.txtMitarbeiter.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.hlp.SetHelpKeyword(Me.txtMitarbeiter, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Beleg" & _
        "Beschreibung")
    Me.hlp.SetHelpNavigator(Me.txtMitarbeiter, System.Windows.Forms.HelpNavigator.Topic)
    Me.txtMitarbeiter.Location = New System.Drawing.Point(181, 65)
    Me.txtMitarbeiter.MaxLength = 50
    Me.txtMitarbeiter.Name = "txtMitarbeiter"
    Me.hlp.SetShowHelp(Me.txtMitarbeiter, True)
    Me.txtMitarbeiter.Size = New System.Drawing.Size(162, 21)
    Me.txtMitarbeiter.TabIndex = 78
    Me.txtMitarbeiter.Visible = False
    '
    'txtFNAM
    '
    Me.txtFNAM.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.hlp.SetHelpKeyword(Me.txtFNAM, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#Beleg" & _
        "Beschreibung")
    Me.hlp.SetHelpNavigator(Me.txtFNAM, System.Windows.Forms.HelpNavigator.Topic)
    Me.txtFNAM.Location = New System.Drawing.Point(446, 65)
    Me.txtFNAM.MaxLength = 50
    Me.txtFNAM.Name = "txtFNAM"
    Me.hlp.SetShowHelp(Me.txtFNAM, True)
    Me.txtFNAM.Size = New System.Drawing.Size(196, 21)
    Me.txtFNAM.TabIndex = 78
    Me.txtFNAM.Visible = False
    '
    'Label9
    '
    Me.Label9.AutoSize = True
    Me.Label9.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label9.Location = New System.Drawing.Point(350, 68)
    Me.Label9.Margin = New System.Windows.Forms.Padding(4)
    Me.Label9.Name = "Label9"
    Me.Label9.Size = New System.Drawing.Size(90, 15)
    Me.Label9.TabIndex = 1
    Me.Label9.Text = "Familienname:"
    '
    'cmdDuplicate
    '
    Me.cmdDuplicate.Image = CType(resources.GetObject("cmdDuplicate.Image"), System.Drawing.Image)
    Me.cmdDuplicate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.cmdDuplicate.Location = New System.Drawing.Point(270, 237)
    Me.cmdDuplicate.Name = "cmdDuplicate"
    Me.cmdDuplicate.Size = New System.Drawing.Size(97, 24)
    Me.cmdDuplicate.TabIndex = 69
    Me.cmdDuplicate.Text = "Duplizieren"
    Me.cmdDuplicate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.cmdDuplicate.UseVisualStyleBackColor = True
    '
    'ucMit
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.txtFNAM)
    Me.Controls.Add(Me.txtMitarbeiter)
    Me.Controls.Add(Me.Panel3)
    Me.Controls.Add(Me.Panel2)
    Me.Controls.Add(Me.lblPlatzNr)
    Me.Controls.Add(Me.txtBemerkung)
    Me.Controls.Add(Me.txtFunktion)
    Me.Controls.Add(Me.lblPNR)
    Me.Controls.Add(Me.lblAbt)
    Me.Controls.Add(Me.lblMitarbeiter)
    Me.Controls.Add(Me.cmdDuplicate)
    Me.Controls.Add(Me.cmdSave)
    Me.Controls.Add(Me.cmdDelete)
    Me.Controls.Add(Me.cmbFunktion)
    Me.Controls.Add(Me.cmdCancel)
    Me.Controls.Add(Me.cmbUAbt)
    Me.Controls.Add(Me.txtUAbt)
    Me.Controls.Add(Me.Label8)
    Me.Controls.Add(Me.Label7)
    Me.Controls.Add(Me.Label6)
    Me.Controls.Add(Me.Label5)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.Label9)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label1)
    Me.Margin = New System.Windows.Forms.Padding(4)
    Me.Name = "ucMit"
    Me.Size = New System.Drawing.Size(645, 309)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents Label7 As System.Windows.Forms.Label
  Friend WithEvents Label8 As System.Windows.Forms.Label
  Friend WithEvents txtUAbt As System.Windows.Forms.TextBox
  Friend WithEvents cmbUAbt As System.Windows.Forms.ComboBox
  Friend WithEvents cmdCancel As System.Windows.Forms.Button
  Friend WithEvents cmbFunktion As System.Windows.Forms.ComboBox
  Friend WithEvents cmdDelete As System.Windows.Forms.Button
  Friend WithEvents cmdSave As System.Windows.Forms.Button
  Friend WithEvents lblMitarbeiter As System.Windows.Forms.Label
  Friend WithEvents lblAbt As System.Windows.Forms.Label
  Friend WithEvents lblPNR As System.Windows.Forms.Label
  Friend WithEvents txtFunktion As System.Windows.Forms.TextBox
  Friend WithEvents txtBemerkung As System.Windows.Forms.TextBox
  Friend WithEvents lblPlatzNr As System.Windows.Forms.Label
  Friend WithEvents Panel2 As System.Windows.Forms.Panel
  Friend WithEvents Panel3 As System.Windows.Forms.Panel
  Friend WithEvents txtMitarbeiter As System.Windows.Forms.TextBox
  Friend WithEvents txtFNAM As System.Windows.Forms.TextBox
  Friend WithEvents Label9 As System.Windows.Forms.Label
  Friend WithEvents hlp As TORTERIO.BLL.TORTERIOHelpProvider
  Friend WithEvents cmdDuplicate As Button
End Class
