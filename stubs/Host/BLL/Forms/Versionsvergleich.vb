' Stand-in for the host's version comparison window (TORTERIO.BLL.Versionsvergleich): lists the site's versions of
' the compared kind side by side with their number of occupancy rows and marks the chosen ones.
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL
    Public Class Versionsvergleich
        Inherits Form

        Private m_ds As TORTERIODataSource
        Private m_LiegId As String
        Private m_VersionIds As String
        Private m_Fall As Integer

        Private dgVersions As DataGridView

        ''' <param name="liegId">The site.</param>
        ''' <param name="versionIds">The chosen version ids (a comma list).</param>
        ''' <param name="reportName">Name of the comparison report.</param>
        ''' <param name="fall">Kind of versions compared (the version area BER_ID).</param>
        Public Sub New(ds As TORTERIODataSource, liegId As String, versionIds As String, userName As String, reportName As String, fall As Integer)
            m_ds = ds
            m_LiegId = If(liegId, "")
            m_VersionIds = If(versionIds, "")
            m_Fall = fall

            Me.Text = "Versionsvergleich - " & m_LiegId & " (" & reportName & ", " & userName & ")"
            Me.Size = New Size(700, 420)
            Me.StartPosition = FormStartPosition.CenterParent

            dgVersions = New DataGridView()
            dgVersions.Name = "dgVersions"
            dgVersions.Dock = DockStyle.Fill
            dgVersions.ReadOnly = True
            dgVersions.AllowUserToAddRows = False
            dgVersions.AllowUserToDeleteRows = False
            dgVersions.RowHeadersVisible = False
            dgVersions.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgVersions.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            Me.Controls.Add(dgVersions)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Dim sql As String = "SELECT v.ID, v.NAME, v.VERSION, v.RKV_ID, v.BESTAND, " &
                "(SELECT count(*) FROM T_FM_BELEGPERS p WHERE p.VERSION_ID = v.ID) AS PERSONEN, " &
                "(SELECT count(DISTINCT p.RAUMNR) FROM T_FM_BELEGPERS p WHERE p.VERSION_ID = v.ID AND p.RAUMNR > 0) AS RAEUME " &
                "FROM T_FM_VERSION v WHERE v.BER_ID = @ber AND v.RKV_ID LIKE @lieg ORDER BY v.RKV_ID, v.ID"
            Dim dt As DataTable = m_ds.RunQuery(sql, m_ds.GetNewParameter("@ber", m_Fall), m_ds.GetNewParameter("@lieg", m_LiegId & "%"))
            dt.Columns.Add("GEWAEHLT", GetType(Boolean))
            Dim chosen As New List(Of String)
            For Each id As String In m_VersionIds.Split(","c)
                chosen.Add(id.Trim())
            Next
            For Each dr As DataRow In dt.Rows
                dr("GEWAEHLT") = chosen.Contains(dr("ID").ToString())
            Next
            dgVersions.DataSource = dt
        End Sub
    End Class
End Namespace
