' Stand-in for the host's plug-in header bar (TORTERIO.PlugInLib.ucHeader): title, help, report and reserve buttons.
Imports TORTERIO.TORTERIO_Theming

Namespace TORTERIO.PlugInLib
    Public Class ucHeader
        Inherits UserControl

        Private WithEvents m_Title As Label
        Private WithEvents m_Help As Button
        Private WithEvents m_Report As Button
        Private WithEvents m_Reserve As Button
        Private m_ShowReserve As Boolean

        Public Event HelpClicked As EventHandler
        Public Event ReportClicked As EventHandler
        Public Event ReserveClicked As EventHandler

        Public Sub New()
            Me.BackColor = Theming.CurrentTheme.AccentColor
            Me.Height = 28

            m_Reserve = NewButton("cmdReserve", "Reserve")
            m_Reserve.Visible = False
            m_Report = NewButton("cmdReport", "Berichte")
            m_Help = NewButton("cmdHelp", "Hilfe")

            m_Title = New Label()
            m_Title.Name = "lblTitle"
            m_Title.Dock = DockStyle.Fill
            m_Title.TextAlign = ContentAlignment.MiddleLeft
            m_Title.ForeColor = Color.White
            m_Title.Font = New Font("Arial", 11.0!, FontStyle.Bold)

            ' Docked controls are laid out in reverse order of adding: the title fills what the buttons leave.
            Me.Controls.Add(m_Title)
            Me.Controls.Add(m_Reserve)
            Me.Controls.Add(m_Report)
            Me.Controls.Add(m_Help)
        End Sub

        Private Shared Function NewButton(name As String, text As String) As Button
            Dim cmd As New Button()
            cmd.Name = name
            cmd.Text = text
            cmd.Dock = DockStyle.Right
            cmd.AutoSize = True
            cmd.BackColor = SystemColors.Control
            cmd.UseVisualStyleBackColor = True
            Return cmd
        End Function

        Public Property Title As String
            Get
                Return m_Title.Text
            End Get
            Set(value As String)
                m_Title.Text = value
            End Set
        End Property

        ''' <summary>Shows the reserve button, which the plug-in may label and use for its own job.</summary>
        Public Property ShowReserve As Boolean
            Get
                Return m_ShowReserve
            End Get
            Set(value As Boolean)
                m_ShowReserve = value
                m_Reserve.Visible = value
            End Set
        End Property

        Public ReadOnly Property CMDReserve As Button
            Get
                Return m_Reserve
            End Get
        End Property

        Private Sub m_Help_Click(sender As Object, e As EventArgs) Handles m_Help.Click
            RaiseEvent HelpClicked(Me, e)
        End Sub

        Private Sub m_Report_Click(sender As Object, e As EventArgs) Handles m_Report.Click
            RaiseEvent ReportClicked(Me, e)
        End Sub

        Private Sub m_Reserve_Click(sender As Object, e As EventArgs) Handles m_Reserve.Click
            RaiseEvent ReserveClicked(Me, e)
        End Sub
    End Class
End Namespace
