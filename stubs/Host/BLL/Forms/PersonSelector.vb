' Stand-in for the host's person selection dialog (TORTERIO.BLL.Persons.PersonSelector): pick persons of the personnel
' table T_FMS_PERSON; the caller reads PNRs and Names.
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL.Persons
    Public Class PersonSelector
        Public Enum FormContent
            DatenFelder
        End Enum

        Public Enum FormInitialState
            [Default]
        End Enum

        Public Enum ExternalActions
            None
        End Enum

        Private m_ds As TORTERIODataSource
        Private m_PreselectedPNRs As String
        Private m_MaxSelection As Integer
        Private m_PNRs As String = ""
        Private m_Names As String = ""

        Private m_Form As Form
        Private WithEvents txtFilter As TextBox
        Private WithEvents dgPersons As DataGridView
        Private m_View As DataView

        ''' <param name="pnrs">Persons selected at the start (';'-separated PNRs).</param>
        ''' <param name="maxSelection">How many persons may be picked (1 = one).</param>
        Public Sub New(pnrs As String, maxSelection As Integer, ds As TORTERIODataSource, content As FormContent,
                       initialState As FormInitialState, actions As ExternalActions, tag As Object)
            m_PreselectedPNRs = If(pnrs, "")
            m_MaxSelection = maxSelection
            m_ds = ds
        End Sub

        ''' <summary>The picked persons' PNRs, each followed by ';'.</summary>
        Public ReadOnly Property PNRs As String
            Get
                Return m_PNRs
            End Get
        End Property

        ''' <summary>The picked persons' names, separated by "; ".</summary>
        Public ReadOnly Property Names As String
            Get
                Return m_Names
            End Get
        End Property

        Public Function ShowSelector(owner As IWin32Window) As DialogResult
            Dim dt As DataTable = m_ds.RunQuery(Forms.FIPAFindPers.PersonQuery & "ORDER BY IDENT, PNR")
            m_View = dt.DefaultView

            m_Form = New Form()
            m_Form.Text = "Mitarbeiterauswahl"
            m_Form.Size = New Size(640, 460)
            m_Form.StartPosition = FormStartPosition.CenterParent

            Dim lbl As Label = Forms.FIPAFindPers.NewNameLabel()

            txtFilter = New TextBox()
            txtFilter.Name = "txtFilter"
            txtFilter.Location = New Point(60, 8)
            txtFilter.Width = 300

            dgPersons = Forms.FIPAFindPers.NewPersonGrid()
            dgPersons.MultiSelect = m_MaxSelection > 1
            dgPersons.DataSource = m_View

            Dim cmdOK As New Button()
            cmdOK.Name = "cmdOK"
            cmdOK.Text = "OK"
            cmdOK.DialogResult = DialogResult.OK
            cmdOK.Location = New Point(460, 380)
            cmdOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right

            Dim cmdCancel As New Button()
            cmdCancel.Name = "cmdCancel"
            cmdCancel.Text = "Abbrechen"
            cmdCancel.DialogResult = DialogResult.Cancel
            cmdCancel.Location = New Point(541, 380)
            cmdCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right

            m_Form.Controls.AddRange(New Control() {lbl, txtFilter, dgPersons, cmdOK, cmdCancel})
            m_Form.AcceptButton = cmdOK
            m_Form.CancelButton = cmdCancel
            AddHandler m_Form.Shown, AddressOf Form_Shown

            Dim result As DialogResult = m_Form.ShowDialog(owner)
            If result = DialogResult.OK Then
                Dim pnrs As New List(Of String)
                Dim names As New List(Of String)
                For Each row As DataGridViewRow In dgPersons.SelectedRows
                    Dim dr As DataRow = CType(row.DataBoundItem, DataRowView).Row
                    pnrs.Add(dr("PNR").ToString().Trim() & ";")
                    names.Add(dr("IDENT").ToString())
                    If pnrs.Count >= Math.Max(1, m_MaxSelection) Then Exit For
                Next
                If pnrs.Count = 0 Then
                    result = DialogResult.Cancel
                Else
                    m_PNRs = String.Join("", pnrs)
                    m_Names = String.Join("; ", names)
                End If
            End If
            m_Form.Dispose()
            Return result
        End Function

        ''' <summary>Selects the persons given at the start.</summary>
        Private Sub Form_Shown(sender As Object, e As EventArgs)
            Dim pre As New List(Of String)(m_PreselectedPNRs.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))
            If pre.Count = 0 Then Return
            dgPersons.ClearSelection()
            For Each row As DataGridViewRow In dgPersons.Rows
                If pre.Contains(CType(row.DataBoundItem, DataRowView).Row("PNR").ToString().Trim()) Then
                    row.Selected = True
                    dgPersons.FirstDisplayedScrollingRowIndex = row.Index
                End If
            Next
        End Sub

        Private Sub txtFilter_TextChanged(sender As Object, e As EventArgs) Handles txtFilter.TextChanged
            Dim sb As New System.Text.StringBuilder()
            For Each ch As Char In txtFilter.Text.Trim()
                Select Case ch
                    Case "["c, "]"c, "*"c, "%"c
                        sb.Append("[").Append(ch).Append("]")
                    Case "'"c
                        sb.Append("''")
                    Case Else
                        sb.Append(ch)
                End Select
            Next
            Dim text As String = sb.ToString()
            If text = String.Empty Then
                m_View.RowFilter = ""
            Else
                m_View.RowFilter = "IDENT LIKE '*" & text & "*' OR FNAM LIKE '*" & text & "*' OR VNAM LIKE '*" & text & "*'"
            End If
        End Sub
    End Class
End Namespace
