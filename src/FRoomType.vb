''' <summary>
''' Editor for the room templates in T_FM_RAUMTYP (name, number of desks KOPF, KOPF_NEU and area
''' M2). New, changed and removed rows are written only when the dialog is closed with OK; the
''' caller then reloads its room types.
''' </summary>
Public Class FRoomType
    Inherits System.Windows.Forms.Form

    Private m_ds As TORTERIODataSource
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
            m_dtRaumTyp = m_ds.RunQuery("SELECT ID, NAME, KOPF, KOPF_NEU, M2 FROM T_FM_RAUMTYP ORDER BY NAME")
            dgRaumTyp.DataSource = m_dtRaumTyp
        Catch ex As Exception
            LogHandler.ShowError(GetType(FRoomType), "Fehler beim Laden der Raumtypen!" & vbNewLine & ex.Message, ex)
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

        Me.dgRaumTyp.AutoGenerateColumns = False
        Me.dgRaumTyp.AllowUserToAddRows = True
        Me.dgRaumTyp.AllowUserToDeleteRows = True
        Me.dgRaumTyp.RowHeadersWidth = 24
        Me.dgRaumTyp.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colKopf, Me.colKopfNeu, Me.colM2})
        Me.dgRaumTyp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgRaumTyp.Name = "dgRaumTyp"

        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.cmdOK.Location = New System.Drawing.Point(296, 8)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(90, 25)
        Me.cmdOK.Text = "OK"
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(392, 8)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 25)
        Me.cmdCancel.Text = "Abbrechen"

        ' The panel gets its size before the buttons, so their right anchor keeps them inside it.
        Me.panButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panButtons.Name = "panButtons"
        Me.panButtons.Size = New System.Drawing.Size(490, 41)
        Me.panButtons.Controls.Add(Me.cmdOK)
        Me.panButtons.Controls.Add(Me.cmdCancel)

        Me.ClientSize = New System.Drawing.Size(490, 320)
        Me.Controls.Add(Me.dgRaumTyp)
        Me.Controls.Add(Me.panButtons)
        Me.CancelButton = Me.cmdCancel
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRoomType"
        Me.Text = "Raumtypen bearbeiten"
        Me.ResumeLayout(False)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        dgRaumTyp.EndEdit()
        BindingContext(m_dtRaumTyp).EndCurrentEdit()

        ' The desks of a new room are created from KOPF, so a room type needs a name and KOPF.
        For Each dr As DataRow In m_dtRaumTyp.Rows
            If dr.RowState <> DataRowState.Deleted AndAlso dr.RowState <> DataRowState.Unchanged Then
                If IsDBNull(dr("NAME")) OrElse CStr(dr("NAME")).Trim = String.Empty OrElse IsDBNull(dr("KOPF")) Then
                    MsgBox("Name und Anzahl der Arbeitsplätze müssen ausgefüllt werden!", MsgBoxStyle.Exclamation, "Raumtypen...")
                    Exit Sub
                End If
            End If
        Next

        Try
            For Each dr As DataRow In m_dtRaumTyp.Rows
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
                        m_ds.ExcecuteNonQuery("DELETE FROM T_FM_RAUMTYP WHERE ID=@id",
                                              m_ds.GetNewParameter("@id", dr("ID", DataRowVersion.Original)))
                End Select
            Next
            m_dtRaumTyp.AcceptChanges()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
            LogHandler.ShowError(GetType(FRoomType), "Fehler beim Speichern der Raumtypen!" & vbNewLine & ex.Message, ex)
        End Try
    End Sub

    Private Sub dgRaumTyp_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgRaumTyp.DataError
        MsgBox("Bitte geben Sie eine gültige Zahl ein.", MsgBoxStyle.Exclamation, "Raumtypen...")
    End Sub

End Class
