' Stand-in for the host's version management window (TORTERIO.BLL.FVersionAdmin with its control ucVersionAdmin):
' the versions (T_FM_VERSION) of the given areas and objects in a grid to edit as the caller's rights allow.
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL
    Public Class FVersionAdmin
        Inherits Form

        Private m_VersionAdmin As ucVersionAdmin

        ''' <param name="berId">Version area new versions get.</param>
        ''' <param name="rkvIds">Site or object ids (a comma list); versions whose RKV_ID starts with one of them are listed.</param>
        ''' <param name="berIds">Version areas listed.</param>
        Public Sub New(ds As TORTERIODataSource, berId As Integer, rkvIds As String, userId As Integer, berIds As Integer())
            Me.Text = "Versionsverwaltung"
            Me.Size = New Size(760, 460)
            Me.StartPosition = FormStartPosition.CenterParent
            m_VersionAdmin = New ucVersionAdmin(ds, berId, rkvIds, userId, berIds)
            m_VersionAdmin.Dock = DockStyle.Fill
            Me.Controls.Add(m_VersionAdmin)
        End Sub

        Public ReadOnly Property VersionAdmin As ucVersionAdmin
            Get
                Return m_VersionAdmin
            End Get
        End Property
    End Class

    Public Class ucVersionAdmin
        Inherits UserControl

        Private m_ds As TORTERIODataSource
        Private m_BerId As Integer
        Private m_RKVIds As String()
        Private m_UserId As Integer
        Private m_BerIds As Integer()
        Private m_Table As DataTable

        Private WithEvents dgVersions As DataGridView
        Private WithEvents cmdSave As Button
        Private WithEvents cmdReload As Button

        Public Property AllowNew As Boolean
        Public Property AllowDelete As Boolean
        ''' <summary>Copying versions is not offered by the stand-in.</summary>
        Public Property AllowCopy As Boolean
        Public Property AllowBestand As Boolean
        Public Property AllowEdit As Boolean
        Public Property BerIdSelectable As Boolean
        Public Property RKVIdSelectable As Boolean

        Public Sub New(ds As TORTERIODataSource, berId As Integer, rkvIds As String, userId As Integer, berIds As Integer())
            m_ds = ds
            m_BerId = berId
            m_RKVIds = If(rkvIds, "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            m_UserId = userId
            m_BerIds = If(berIds, New Integer() {berId})

            dgVersions = New DataGridView()
            dgVersions.Name = "dgVersions"
            dgVersions.Dock = DockStyle.Fill
            dgVersions.RowHeadersVisible = True

            Dim panButtons As New FlowLayoutPanel()
            panButtons.Dock = DockStyle.Bottom
            panButtons.FlowDirection = FlowDirection.RightToLeft
            panButtons.Height = 34

            cmdSave = New Button()
            cmdSave.Name = "cmdSave"
            cmdSave.Text = "Speichern"
            cmdReload = New Button()
            cmdReload.Name = "cmdReload"
            cmdReload.Text = "Verwerfen"
            panButtons.Controls.Add(cmdSave)
            panButtons.Controls.Add(cmdReload)

            Me.Controls.Add(dgVersions)
            Me.Controls.Add(panButtons)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            LoadVersions()
        End Sub

        Private Sub LoadVersions()
            Dim params As New List(Of System.Data.Common.DbParameter)
            Dim bers As New List(Of String)
            For i As Integer = 0 To m_BerIds.Length - 1
                bers.Add("@ber" & i)
                params.Add(m_ds.GetNewParameter("@ber" & i, m_BerIds(i)))
            Next
            Dim rkvs As New List(Of String)
            For i As Integer = 0 To m_RKVIds.Length - 1
                rkvs.Add("RKV_ID LIKE @rkv" & i)
                params.Add(m_ds.GetNewParameter("@rkv" & i, m_RKVIds(i).Trim() & "%"))
            Next
            Dim sql As String = "SELECT ID, NAME, VERSION, BER_ID, RKV_ID, BESTAND FROM T_FM_VERSION WHERE BER_ID IN (" & String.Join(",", bers) & ")"
            If rkvs.Count > 0 Then
                sql &= " AND (" & String.Join(" OR ", rkvs) & ")"
            End If
            sql &= " ORDER BY BER_ID, RKV_ID, VERSION, ID"
            m_Table = m_ds.RunQuery(sql, params.ToArray())
            For Each col As DataColumn In m_Table.Columns
                col.ColumnName = col.ColumnName.ToUpper()
            Next

            m_Table.Columns("BER_ID").DefaultValue = m_BerId
            If m_RKVIds.Length > 0 Then m_Table.Columns("RKV_ID").DefaultValue = m_RKVIds(0).Trim()
            m_Table.Columns("BESTAND").DefaultValue = False
            m_Table.Columns("NAME").DefaultValue = "Neue Version"

            ' The grid is filled, not bound: bound to the table, Mono's grid cancels a new row's pending AddNew when its
            ' first edit ends and then fails on the removed row. Each grid row keeps its table row in Tag; "Speichern"
            ' writes the rows back. Without the new-row line while filling (Mono's grid fails to size columns on it).
            dgVersions.CurrentCell = Nothing
            dgVersions.AllowUserToAddRows = False
            dgVersions.Rows.Clear()
            If dgVersions.Columns.Count = 0 Then
                For Each col As DataColumn In m_Table.Columns
                    Dim gridCol As DataGridViewColumn = New DataGridViewTextBoxColumn()
                    If col.DataType Is GetType(Boolean) Then gridCol = New DataGridViewCheckBoxColumn()
                    gridCol.Name = col.ColumnName
                    gridCol.HeaderText = col.ColumnName
                    gridCol.CellTemplate.ValueType = col.DataType
                    dgVersions.Columns.Add(gridCol)
                Next
            End If
            For Each dr As DataRow In m_Table.Rows
                Dim gridRow As New DataGridViewRow()
                gridRow.CreateCells(dgVersions, dr.ItemArray)
                gridRow.Tag = dr
                dgVersions.Rows.Add(gridRow)
            Next
            dgVersions.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            dgVersions.AllowUserToAddRows = AllowNew
            dgVersions.AllowUserToDeleteRows = AllowDelete
            dgVersions.Columns("ID").ReadOnly = True
            dgVersions.Columns("NAME").ReadOnly = Not (AllowEdit Or AllowNew)
            dgVersions.Columns("VERSION").ReadOnly = Not (AllowEdit Or AllowNew)
            dgVersions.Columns("BER_ID").ReadOnly = Not BerIdSelectable
            dgVersions.Columns("RKV_ID").ReadOnly = Not RKVIdSelectable
            dgVersions.Columns("BESTAND").ReadOnly = Not AllowBestand
            cmdSave.Enabled = AllowNew Or AllowDelete Or AllowEdit Or AllowBestand
        End Sub

        Private Sub cmdReload_Click(sender As Object, e As EventArgs) Handles cmdReload.Click
            LoadVersions()
        End Sub

        ''' <summary>Writes added, changed and deleted versions.</summary>
        Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
            Try
                dgVersions.EndEdit()
                ' A table row without its grid row was deleted; a grid row without a table row is a new version with
                ' the defaults.
                For Each dr As DataRow In m_Table.Select().Where(Function(r) Not dgVersions.Rows.Cast(Of DataGridViewRow)().Any(Function(g) g.Tag Is r))
                    dr.Delete()
                Next
                For Each gridRow As DataGridViewRow In dgVersions.Rows
                    If gridRow.IsNewRow Then Continue For
                    If gridRow.Tag Is Nothing Then gridRow.Tag = m_Table.Rows.Add()
                    For Each cell As DataGridViewCell In gridRow.Cells
                        If cell.Value IsNot Nothing AndAlso Not cell.Value.Equals(gridRow.Tag(cell.ColumnIndex)) Then gridRow.Tag(cell.ColumnIndex) = cell.Value
                    Next
                Next
                For Each dr As DataRow In m_Table.Rows
                    Select Case dr.RowState
                        Case DataRowState.Added
                            m_ds.ExcecuteNonQuery("INSERT INTO T_FM_VERSION (NAME, VERSION, BER_ID, RKV_ID, BESTAND, CRUID, CRDAT) " &
                                                  "VALUES (@name, @version, @ber, @rkv, @bestand, @uid, localtimestamp)",
                                                  m_ds.GetNewParameter("@name", dr("NAME")), m_ds.GetNewParameter("@version", dr("VERSION")),
                                                  m_ds.GetNewParameter("@ber", dr("BER_ID")), m_ds.GetNewParameter("@rkv", dr("RKV_ID")),
                                                  m_ds.GetNewParameter("@bestand", dr("BESTAND")), m_ds.GetNewParameter("@uid", m_UserId))
                        Case DataRowState.Modified
                            m_ds.ExcecuteNonQuery("UPDATE T_FM_VERSION SET NAME=@name, VERSION=@version, BER_ID=@ber, RKV_ID=@rkv, BESTAND=@bestand, " &
                                                  "CHUID=@uid, CHDAT=localtimestamp WHERE ID=@id",
                                                  m_ds.GetNewParameter("@name", dr("NAME")), m_ds.GetNewParameter("@version", dr("VERSION")),
                                                  m_ds.GetNewParameter("@ber", dr("BER_ID")), m_ds.GetNewParameter("@rkv", dr("RKV_ID")),
                                                  m_ds.GetNewParameter("@bestand", dr("BESTAND")), m_ds.GetNewParameter("@uid", m_UserId),
                                                  m_ds.GetNewParameter("@id", dr("ID")))
                        Case DataRowState.Deleted
                            m_ds.ExcecuteNonQuery("DELETE FROM T_FM_VERSION WHERE ID=@id", m_ds.GetNewParameter("@id", dr("ID", DataRowVersion.Original)))
                    End Select
                Next
                LoadVersions()
            Catch ex As Exception
                MessageBox.Show(Me, "Fehler beim Speichern der Versionen." & vbNewLine & ex.Message, "Versionsverwaltung", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub
    End Class
End Namespace
