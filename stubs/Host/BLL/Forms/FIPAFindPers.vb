' Stand-in for the host's person finder window (TORTERIO.BLL.Forms.FIPAFindPers): finds persons of the personnel table
' T_FMS_PERSON by name and lists them.
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL.Forms
    Public Class FIPAFindPers
        Inherits Form

        Private m_ds As TORTERIODataSource
        Private WithEvents txtName As TextBox
        Private WithEvents cmdSearch As Button
        Private WithEvents dgPersons As DataGridView

        Public Sub New(ds As TORTERIODataSource)
            m_ds = ds

            Me.Text = "Person suchen"
            Me.Size = New Size(640, 420)
            Me.StartPosition = FormStartPosition.CenterScreen

            Dim lbl As Label = NewNameLabel()

            txtName = New TextBox()
            txtName.Name = "txtName"
            txtName.Location = New Point(60, 8)
            txtName.Width = 300

            cmdSearch = New Button()
            cmdSearch.Name = "cmdSearch"
            cmdSearch.Text = "Suchen"
            cmdSearch.Location = New Point(370, 7)

            dgPersons = NewPersonGrid()

            Me.Controls.AddRange(New Control() {lbl, txtName, cmdSearch, dgPersons})
            Me.AcceptButton = cmdSearch
        End Sub

        Private Sub cmdSearch_Click(sender As Object, e As EventArgs) Handles cmdSearch.Click
            Try
                Dim sql As String = PersonQuery & "WHERE upper(IDENT) LIKE @name OR upper(FNAM) LIKE @name OR upper(VNAM) LIKE @name " &
                    "ORDER BY IDENT, PNR"
                dgPersons.DataSource = m_ds.RunQuery(sql, m_ds.GetNewParameter("@name", "%" & txtName.Text.Trim().ToUpper() & "%"))
            Catch ex As Exception
                MessageBox.Show(Me, "Fehler bei der Personensuche." & vbNewLine & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Friend Const PersonQuery As String = "SELECT PNR, DVERNR, rtrim(IDENT) AS IDENT, rtrim(FNAM) AS FNAM, rtrim(VNAM) AS VNAM, DSTNRK, DSTNRZK " &
            "FROM T_FMS_PERSON "

        Friend Shared Function NewNameLabel() As Label
            Dim lbl As New Label()
            lbl.Text = "Name:"
            lbl.AutoSize = True
            lbl.Location = New Point(8, 12)
            Return lbl
        End Function

        ''' <summary>The read-only person grid (whole rows) under the name box, here and in PersonSelector.</summary>
        Friend Shared Function NewPersonGrid() As DataGridView
            Dim dgPersons As New DataGridView()
            dgPersons.Name = "dgPersons"
            dgPersons.Location = New Point(8, 38)
            dgPersons.Size = New Size(608, 330)
            dgPersons.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
            dgPersons.ReadOnly = True
            dgPersons.AllowUserToAddRows = False
            dgPersons.AllowUserToDeleteRows = False
            dgPersons.RowHeadersVisible = False
            dgPersons.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgPersons.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            Return dgPersons
        End Function
    End Class
End Namespace
