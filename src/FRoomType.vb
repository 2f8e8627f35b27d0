''' <summary>
''' Editor for the room templates in T_FM_RAUMTYP (name, number of desks KOPF, KOPF_NEU and area
''' M2). New, changed and removed rows are written only when the dialog is closed with OK; the
''' caller then reloads its room types.
''' </summary>
Public Class FRoomType
    Inherits System.Windows.Forms.Form

    Private m_ds As TORTERIODataSource
    ''' <summary>
    ''' Not bound to the grid. FillGridRows copies its rows, and each grid row keeps its table row
    ''' in Tag; SaveGridRows then turns grid changes back into Added, Modified or Deleted rows here.
    ''' </summary>
    Private m_dtRaumTyp As DataTable

    Friend WithEvents dgRaumTyp As System.Windows.Forms.DataGridView
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colKopf As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colKopfNeu As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colM2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents panButtons As System.Windows.Forms.Panel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    Public Sub New(ByVal ds As TORTERIODataSource)

        InitializeComponent()

        m_ds = ds
        Try
            ' ID is loaded though no column shows it: the UPDATE and DELETE in SaveRow are keyed
            ' by it.
            m_dtRaumTyp = m_ds.RunQuery("SELECT ID, NAME, KOPF, KOPF_NEU, M2 FROM T_FM_RAUMTYP ORDER BY NAME")
            ' Filled rather than bound, because this grid lets the user add rows.
            FillGridRows(dgRaumTyp, m_dtRaumTyp)
        Catch ex As Exception
            LogHandler.ShowError(GetType(FRoomType), "Fehler beim Laden der Raumtypen!" & vbNewLine & ex.Message, ex)
            ' A failed load leaves m_dtRaumTyp empty, so OK is disabled and nothing can be saved
            ' over it.
            cmdOK.Enabled = False
        End Try

    End Sub

    Private Sub InitializeComponent()
        Me.dgRaumTyp = New System.Windows.Forms.DataGridView()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colKopf = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colKopfNeu = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colM2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.panButtons = New System.Windows.Forms.Panel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()

        Me.colName.DataPropertyName = "NAME"
        Me.colName.HeaderText = "Raumtyp"
        Me.colName.Name = "colName"
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colKopf.DataPropertyName = "KOPF"
        Me.colKopf.HeaderText = "Arbeitsplätze"
        Me.colKopf.Name = "colKopf"
        Me.colKopfNeu.DataPropertyName = "KOPF_NEU"
        Me.colKopfNeu.HeaderText = "Arbeitsplätze neu"
        Me.colKopfNeu.Name = "colKopfNeu"
        Me.colM2.DataPropertyName = "M2"
        Me.colM2.HeaderText = "Fläche (m²)"
        Me.colM2.Name = "colM2"

        Me.dgRaumTyp.AllowUserToAddRows = True
        Me.dgRaumTyp.AllowUserToDeleteRows = True
        Me.dgRaumTyp.Name = "dgRaumTyp"
        LayoutGridDialog(Me, Me.dgRaumTyp, New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colKopf, Me.colKopfNeu, Me.colM2},
                         Me.panButtons, Me.cmdOK, Me.cmdCancel, 320)
        Me.Name = "FRoomType"
        Me.Text = "Raumtypen bearbeiten"
        Me.ResumeLayout(False)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' By the time SaveRow runs, SaveGridRows has deleted the table rows whose grid row is gone
        ' and added table rows for new grid rows.
        SaveGridRows(Me, dgRaumTyp, m_dtRaumTyp, "Fehler beim Speichern der Raumtypen!", AddressOf SaveRow)
    End Sub

    Private Sub SaveRow(ByVal dr As DataRow)
        ' Unchanged rows fall through and write nothing. A row typed into the new-row line arrives
        ' as Added and becomes an INSERT, which leaves ID to the database.
        Select Case dr.RowState
            Case DataRowState.Added
                m_ds.ExcecuteNonQuery("INSERT INTO T_FM_RAUMTYP (NAME, KOPF, KOPF_NEU, M2) VALUES (@name, @kopf, @kopfneu, @m2)",
                                      m_ds.GetNewParameter("@name", dr("NAME")),
                                      m_ds.GetNewParameter("@kopf", dr("KOPF")),
                                      m_ds.GetNewParameter("@kopfneu", dr("KOPF_NEU")),
                                      m_ds.GetNewParameter("@m2", dr("M2")))
            Case DataRowState.Modified
                m_ds.ExcecuteNonQuery("UPDATE T_FM_RAUMTYP SET NAME=@name, KOPF=@kopf, KOPF_NEU=@kopfneu, M2=@m2 WHERE ID=@id",
                                      m_ds.GetNewParameter("@name", dr("NAME")),
                                      m_ds.GetNewParameter("@kopf", dr("KOPF")),
                                      m_ds.GetNewParameter("@kopfneu", dr("KOPF_NEU")),
                                      m_ds.GetNewParameter("@m2", dr("M2")),
                                      m_ds.GetNewParameter("@id", dr("ID")))
            Case DataRowState.Deleted
                ' A Deleted row's current values can no longer be read, so its key comes from the
                ' Original version.
                m_ds.ExcecuteNonQuery("DELETE FROM T_FM_RAUMTYP WHERE ID=@id",
                                      m_ds.GetNewParameter("@id", dr("ID", DataRowVersion.Original)))
        End Select
    End Sub

    ''' <summary>
    ''' Handling the event replaces the grid's own error dialog with this message.
    ''' </summary>
    Private Sub dgRaumTyp_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgRaumTyp.DataError
        MsgBox("Bitte geben Sie eine gültige Zahl ein.", MsgBoxStyle.Exclamation, "Raumtypen...")
    End Sub

End Class
