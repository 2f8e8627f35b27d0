' Stand-in for the host's object selection dialog (TORTERIO.BLL.FObjektSelect): pick an object of T_OBJEKT that the
' user may read; the caller reads ObjektId ("LIEGID-OBJID") and ObjektBez.
Imports TORTERIO.XMLStructure
Imports Secure.DRARALIOSecurity

Namespace TORTERIO.BLL
    Public Class FObjektSelect
        Inherits Form

        Private m_ds As TORTERIODataSource
        Private m_SecArea As String
        Private m_SecProvider As DRARALIOSecurityProvider
        Private m_PreselectedId As String

        Private WithEvents dgObjekte As DataGridView
        Private WithEvents cmdOK As Button
        Private cmdCancel As Button

        Private m_ObjektId As String = ""
        Private m_ObjektBez As String = ""

        ''' <param name="secArea">Security area whose read right, per site, decides which objects are listed.</param>
        ''' <param name="objektId">The object selected at the start ("" for none).</param>
        Public Sub New(ds As TORTERIODataSource, secArea As String, secProvider As DRARALIOSecurityProvider, objektId As String)
            m_ds = ds
            m_SecArea = secArea
            m_SecProvider = secProvider
            m_PreselectedId = If(objektId, "")

            Me.Text = "Objektauswahl"
            Me.Size = New Size(520, 420)
            Me.StartPosition = FormStartPosition.CenterParent
            Me.MinimizeBox = False
            Me.MaximizeBox = False

            dgObjekte = New DataGridView()
            dgObjekte.Name = "dgObjekte"
            dgObjekte.Location = New Point(8, 8)
            dgObjekte.Size = New Size(488, 330)
            dgObjekte.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
            dgObjekte.ReadOnly = True
            dgObjekte.AllowUserToAddRows = False
            dgObjekte.AllowUserToDeleteRows = False
            dgObjekte.RowHeadersVisible = False
            dgObjekte.MultiSelect = False
            dgObjekte.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgObjekte.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            dgObjekte.AutoGenerateColumns = False
            dgObjekte.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "RKV_ID", .DataPropertyName = "RKV_ID", .HeaderText = "Objekt-Id"})
            dgObjekte.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "BEZ", .DataPropertyName = "BEZ", .HeaderText = "Bezeichnung"})

            cmdOK = New Button()
            cmdOK.Name = "cmdOK"
            cmdOK.Text = "OK"
            cmdOK.Location = New Point(340, 348)
            cmdOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right

            cmdCancel = New Button()
            cmdCancel.Name = "cmdCancel"
            cmdCancel.Text = "Abbrechen"
            cmdCancel.DialogResult = DialogResult.Cancel
            cmdCancel.Location = New Point(421, 348)
            cmdCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right

            Me.Controls.AddRange(New Control() {dgObjekte, cmdOK, cmdCancel})
            Me.AcceptButton = cmdOK
            Me.CancelButton = cmdCancel
        End Sub

        Public ReadOnly Property ObjektId As String
            Get
                Return m_ObjektId
            End Get
        End Property

        Public ReadOnly Property ObjektBez As String
            Get
                Return m_ObjektBez
            End Get
        End Property

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Dim dt As DataTable = m_ds.RunQuery("SELECT rtrim(LIEGID) || '-' || rtrim(OBJID) AS RKV_ID, rtrim(LIEGID) AS LIEGID, BEZ " &
                                                "FROM T_OBJEKT ORDER BY LIEGID, OBJID")
            For Each dr As DataRow In dt.Select()
                If Not m_SecProvider.GetInheritedSecPolicyProjectDependend(m_SecArea, dr("LIEGID").ToString()).AllowRead Then
                    dr.Delete()
                End If
            Next
            dt.AcceptChanges()
            dt.Columns.Remove("LIEGID")
            dgObjekte.DataSource = dt
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            For Each row As DataGridViewRow In dgObjekte.Rows
                If row.Cells("RKV_ID").Value.ToString() = m_PreselectedId Then
                    dgObjekte.CurrentCell = row.Cells("RKV_ID")
                    Exit For
                End If
            Next
        End Sub

        Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
            TakeCurrent()
        End Sub

        Private Sub dgObjekte_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgObjekte.CellDoubleClick
            If e.RowIndex >= 0 Then TakeCurrent()
        End Sub

        ''' <summary>Takes the current row as the result; the description is written like the plug-in's own lists,
        ''' "BEZ (LIEGID-OBJID)".</summary>
        Private Sub TakeCurrent()
            If dgObjekte.CurrentRow Is Nothing Then Return
            Dim dr As DataRow = CType(dgObjekte.CurrentRow.DataBoundItem, DataRowView).Row
            m_ObjektId = dr("RKV_ID").ToString()
            m_ObjektBez = dr("BEZ").ToString() & " (" & m_ObjektId & ")"
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End Sub
    End Class
End Namespace
