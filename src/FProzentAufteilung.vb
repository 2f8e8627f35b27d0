''' <summary>
''' Assigns cost centres to the desks of one room of a detailed occupancy version: each row of the
''' room in T_FM_BELEGPERS gets a cost centre (KOSTEN_ID) and its share in percent (AP_BEL_PROZ).
''' Changes are written only when the dialog is closed with OK; the caller then reloads its list.
''' </summary>
Public Class FProzentAufteilung
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Data source for both the load query in the constructor and the updates in SaveRow; the
    ''' caller supplies it.
    ''' </summary>
    Private m_ds As TORTERIODataSource
    Private m_VersionID As Integer
    Private m_Raumnr As String
    ''' <summary>
    ''' Bound to the grid directly as its DataSource, so SaveGridRows skips its copy-back step and
    ''' edits in the grid already mark these rows Modified.
    ''' </summary>
    Private m_dtAP As DataTable

    Friend WithEvents dgAP As System.Windows.Forms.DataGridView
    Friend WithEvents colDesk As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMit As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colKosten As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProzent As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents panButtons As System.Windows.Forms.Panel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    Public Sub New(ByVal ds As TORTERIODataSource, ByVal VersionID As Integer, ByVal Raumnr As String)

        InitializeComponent()

        m_ds = ds
        m_VersionID = VersionID
        m_Raumnr = Raumnr
        Me.Text = "Kostenstellen zuweisen - Raum " & Raumnr

        Try
            ' Reads every row of the room in this version, ordered by desk. RAUMNR is passed as an
            ' integer: a room number CInt cannot convert throws here, and the Catch below handles
            ' it.
            m_dtAP = m_ds.RunQuery("SELECT ROW_ID, DESK, IDENT, KOSTEN_ID, AP_BEL_PROZ FROM T_FM_BELEGPERS " &
                                   "WHERE VERSION_ID=@vers AND RAUMNR=@raumnr ORDER BY DESK",
                                   m_ds.GetNewParameter("@vers", m_VersionID),
                                   m_ds.GetNewParameter("@raumnr", CInt(m_Raumnr)))
            ' Rows cannot be added or deleted in this grid, so binding cannot start a pending
            ' AddNew.
            dgAP.DataSource = m_dtAP
        Catch ex As Exception
            LogHandler.ShowError(GetType(FProzentAufteilung), "Fehler beim Laden der Arbeitsplätze!" & vbNewLine & ex.Message, ex)
            ' With the table not loaded, only Abbrechen is left to close the dialog.
            cmdOK.Enabled = False
        End Try

    End Sub

    Private Sub InitializeComponent()
        Me.dgAP = New System.Windows.Forms.DataGridView()
        Me.colDesk = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colKosten = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProzent = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.panButtons = New System.Windows.Forms.Panel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()

        Me.colDesk.DataPropertyName = "DESK"
        Me.colDesk.HeaderText = "AP"
        Me.colDesk.Name = "colDesk"
        Me.colDesk.ReadOnly = True
        Me.colDesk.Width = 50
        Me.colMit.DataPropertyName = "IDENT"
        Me.colMit.HeaderText = "Mitarbeiter"
        Me.colMit.Name = "colMit"
        Me.colMit.ReadOnly = True
        Me.colMit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colKosten.DataPropertyName = "KOSTEN_ID"
        Me.colKosten.HeaderText = "Kostenstelle"
        Me.colKosten.Name = "colKosten"
        Me.colProzent.DataPropertyName = "AP_BEL_PROZ"
        Me.colProzent.HeaderText = "Anteil (%)"
        Me.colProzent.Name = "colProzent"
        Me.colProzent.DefaultCellStyle.Format = "N2"

        Me.dgAP.AllowUserToAddRows = False
        Me.dgAP.AllowUserToDeleteRows = False
        Me.dgAP.Name = "dgAP"
        LayoutGridDialog(Me, Me.dgAP, New System.Windows.Forms.DataGridViewColumn() {Me.colDesk, Me.colMit, Me.colKosten, Me.colProzent},
                         Me.panButtons, Me.cmdOK, Me.cmdCancel, 300)
        Me.Name = "FProzentAufteilung"
        Me.Text = "Kostenstellen zuweisen"
        Me.ResumeLayout(False)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        SaveGridRows(Me, dgAP, m_dtAP, "Fehler beim Speichern der Kostenstellen!", AddressOf SaveRow)
    End Sub

    ''' <summary>
    ''' Only Modified rows are written, since the grid allows neither new nor deleted rows.
    ''' </summary>
    Private Sub SaveRow(ByVal dr As DataRow)
        If dr.RowState = DataRowState.Modified Then
            ' With no current user the change is stamped with user id 0.
            Dim uid As Integer = 0
            If DRARALIOSecurityProvider.CurrentUser IsNot Nothing Then uid = DRARALIOSecurityProvider.CurrentUser.ID
            ' Writes back the two editable columns, keyed by ROW_ID, with a change stamp. DESK and
            ' IDENT are shown read-only and are never written.
            m_ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET KOSTEN_ID=@kst, AP_BEL_PROZ=@proz, CHUID=@uid, CHDAT=GetDate() WHERE ROW_ID=@rowid",
                                  m_ds.GetNewParameter("@kst", dr("KOSTEN_ID")),
                                  m_ds.GetNewParameter("@proz", dr("AP_BEL_PROZ")),
                                  m_ds.GetNewParameter("@uid", uid),
                                  m_ds.GetNewParameter("@rowid", dr("ROW_ID")))
        End If
    End Sub

    ''' <summary>
    ''' Raised when cell text cannot be converted to the column type, for example "abc" in the
    ''' percent column.
    ''' </summary>
    Private Sub dgAP_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgAP.DataError
        MsgBox("Bitte geben Sie eine gültige Zahl ein.", MsgBoxStyle.Exclamation, "Kostenstellen...")
    End Sub

End Class
