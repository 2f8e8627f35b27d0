' Part of the BelegMan plug-in that lists people for the selected department and lets the user
' edit their sub-department, function and remark texts, either inline in the dgBeleg grid or by
' opening a ucMit editor in the right-hand split panel. Grid edits stay in the bound DataTable
' until the save button writes each modified row back to T_FM_BELEGPERS. After a save, the three
' text drop-down menus are reloaded. Opening ucMit hides panBeleg and subscribes to the editor's
' Closing and UpdateList events, which refresh the grids and restore the panel when the editor
' finishes.
Imports ISH.PlugInLib
Imports Secure.Interface
Imports Securve.PlugInService
Imports ISH.Interfaces
Imports ISH.TaskList
Imports ISH.XMLStructure
Imports ISH.BLL
Imports ISH.Persistence
Imports GarlaRen.Belegung


Partial Public Class BelegMan
    Inherits AbstractPlugInUC

    Private Function GetSqlFMPersList()
        ' NameSort puts people without a matching T_FM_BELEGPERS row ('00' prefix) first, then
        ' those with RaumNr 0 ('0' prefix), then the rest by surname and first name. For example,
        ' FNAM 'ABC' with a null RaumNr becomes '00ABC', which sorts before '0ABC'. PNR_DV joins
        ' PNR and DVERNR with ';' so that dgPersList_MouseClick can split them back apart.
        Try
            GetSqlFMPersList = _
        "" + _
          "  SELECT " + vbCrLf + _
        "CASE WHEN T_FMS_PERSON.PersType=10 THEN 'fms' ELSE 'bel' END as src," + vbCrLf + _
        "CASE WHEN T_FM_BELEGPERS.RaumNr=0 THEN '0' + RTrim(T_FMS_PERSON.FNAM) ELSE " + vbCrLf + _
        "CASE WHEN  T_FM_BELEGPERS.RaumNr is null THEN '00' + RTrim(T_FMS_PERSON.FNAM) ELSE  RTrim(T_FMS_PERSON.FNAM)+RTrim(T_FMS_PERSON.VNAM) END END as NameSort," + vbCrLf + _
        "T_FMS_PERSON.IDENT, " + vbCrLf + _
        "T_FMS_PERSON.DSTNRK, " + vbCrLf + _
        "T_FMS_PERSON.DSTNRZK, " + vbCrLf + _
        "" + vbCrLf + _
        "RTrim(isnull(T_FMS_PERSON.AUSDAT,'')) AS AUSDAT," + vbCrLf + _
        "RTrim(isnull(T_FMS_PERSON.ABWVON,'')) AS ABWVON," + vbCrLf + _
        "RTrim(isnull(T_FMS_PERSON.ABWBIS,'')) AS ABWBIS," + vbCrLf + _
        "RTrim(isnull(T_FMS_PERSON.PENSDT,'')) AS PENSDT," + vbCrLf + _
        "" + vbCrLf + _
        "(T_FMS_PERSON.PNR + ';' + T_FMS_PERSON.DVERNR) AS PNR_DV, " + vbCrLf + _
        "T_FM_BELEGPERS.*" + vbCrLf + _
        "" + vbCrLf + _
        "FROM T_FMS_PERSON LEFT OUTER JOIN " + vbCrLf + _
        "(" + vbCrLf + _
        vbTab + "SELECT T_FM_BELEGPERS.*, T_FM_ABTEILUNG.NAME, T_FM_ABTEILUNG.NAME_KURZ, T_FM_ABTEILUNG.NAME_LANG" + vbCrLf + _
        vbTab + "FROM T_FM_BELEGPERS INNER JOIN T_FM_ABTEILUNG ON T_FM_BELEGPERS.ABT_ID=T_FM_ABTEILUNG.ID" + vbCrLf + _
        vbTab + "WHERE " + vbCrLf + _
        vbTab + "T_FM_BELEGPERS.RKV_ID in (@rkvids) AND " + vbCrLf + _
        vbTab + "T_FM_BELEGPERS.VERSION_ID in (@dvers) AND " + vbCrLf + _
        vbTab + "T_FM_BELEGPERS.ABT_ID=@abtid AND " + vbCrLf + _
        vbTab + "T_FM_BELEGPERS.UABTEILUNG like '@uabt' AND" + vbCrLf + _
        vbTab + "T_FM_BELEGPERS.APFREI=0" + vbCrLf + _
        ") AS T_FM_BELEGPERS " + vbCrLf + _
        "" + vbCrLf + _
        "ON (T_FMS_PERSON.DVERNR = T_FM_BELEGPERS.DVERNR) AND (T_FMS_PERSON.PNR = T_FM_BELEGPERS.PNR)" + vbCrLf + _
        "" + vbCrLf + _
        "WHERE T_FMS_PERSON.PersType in (10,15,20,30,45,40,90,100)" + vbCrLf + _
        "And" + vbCrLf + _
        vbTab + vbTab + "(" + _
        vbTab + vbTab + vbTab + vbTab + "((convert(DateTime,T_FMS_PERSON.PENSDT,104) > Convert(DateTime,'@ausdt',104)  and (convert(DateTime,T_FMS_PERSON.PENSDT,104) > getdate())) OR T_FMS_PERSON.PENSDT IS NULL OR Len(RTrim(T_FMS_PERSON.PENSDT))=0)" + vbCrLf + _
        vbTab + "" + vbTab + vbTab + vbTab + "AND " + vbCrLf + _
        vbTab + "" + vbTab + vbTab + vbTab + "((convert(DateTime,T_FMS_PERSON.AUSDAT,104) > Convert(DateTime,'@ausdt',104)  and (convert(DateTime,T_FMS_PERSON.AUSDAT,104) > getdate())) OR T_FMS_PERSON.AUSDAT IS NULL OR Len(RTrim(T_FMS_PERSON.AUSDAT))=0)" + vbCrLf + _
        vbTab + "" + vbTab + vbTab + vbTab + "AND " + vbCrLf + _
        vbTab + "" + vbTab + vbTab + vbTab + "((convert(DateTime,T_FMS_PERSON.ABWBIS,104) < getdate()) OR T_FMS_PERSON.ABWBIS IS NULL OR Len(RTrim(T_FMS_PERSON.ABWBIS))=0)" + vbCrLf + _
        vbTab + "" + vbTab + vbTab + vbTab + "and not (ISNULL(ABWVON,'') <> '' and (ABWBIS is null or Len(RTrim(T_FMS_PERSON.ABWBIS))=0))" + vbCrLf + _
        ") AND" + vbCrLf + _
        "((T_FMS_PERSON.DSTNRZK In (@dstnrzk) OR @2dstnrzk = '*') OR " + vbCrLf + _
        "(T_FMS_PERSON.DSTNRK In (@dstnrk) OR @2dstnrzk = '*')  OR " + vbCrLf + _
        "T_FM_BELEGPERS.PNR IS NOT NULL) " + vbCrLf + _
        "@onlyzugew" + vbCrLf + _
        "ORDER BY NameSort" + vbCrLf
        Catch ex As Exception
            ' On any failure the error is shown and logged, and the function returns Nothing
            ' instead of SQL text.
            ISH.LogHandler.ShowError(GetType(BelegMan), " " + vbCrLf + ex.Message, ex)
        End Try
    End Function

    Private Sub FillTextMenus()
        Try
            ' All three queries run on one open connection; errors are swallowed, so on failure
            ' the menus keep whatever they had already been given.
            m_dssql.OpenConnection()
            Dim query As String = "SELECT DISTINCT @field FROM T_FM_BELEGPERS WHERE @field is not null and len(@field)>0 and ABT_ID='" & AbtIDObjectDependend & "' AND VERSION_ID in (" & DVersIDs & ")"
            Dim dtUAbt As DataTable = m_dssql.RunQuery(query.Replace("@field", "UABTEILUNG"))
            Dim dtFunk As DataTable = m_dssql.RunQuery(query.Replace("@field", "FUNKTION"))
            Dim dtBemerk As DataTable = m_dssql.RunQuery(query.Replace("@field", "BEMERKUNG"))

            mnuTextUAbt.DropDownItems.Clear()
            mnuTextFunktion.DropDownItems.Clear()
            mnuTextBemerkung.DropDownItems.Clear()

            ' Each menu starts with a "(leer)" entry named "empty", followed by a separator. The
            ' click handlers check for that name to write an empty string instead of the item's
            ' text.
            mnuTextUAbt.DropDownItems.Add("(leer)").Name = "empty"
            mnuTextUAbt.DropDownItems.Add(New ToolStripSeparator())
            mnuTextFunktion.DropDownItems.Add("(leer)").Name = "empty"
            mnuTextFunktion.DropDownItems.Add(New ToolStripSeparator())
            mnuTextBemerkung.DropDownItems.Add("(leer)").Name = "empty"
            mnuTextBemerkung.DropDownItems.Add(New ToolStripSeparator())

            For Each R As DataRow In dtUAbt.Rows
                mnuTextUAbt.DropDownItems.Add(R.Item(0))
            Next

            For Each R As DataRow In dtFunk.Rows
                mnuTextFunktion.DropDownItems.Add(R.Item(0))
            Next

            For Each R As DataRow In dtBemerk.Rows
                mnuTextBemerkung.DropDownItems.Add(R.Item(0).ToString)
            Next
        Catch ex As Exception
        End Try
        ' Runs after the Try block whether or not a query failed, so the connection opened above
        ' is closed on both paths.
        m_dssql.CloseConnection()
    End Sub

    ''' <summary>
    ''' Opens the ucMit editor for the row of the first selected cell. The write check accepts the
    ''' Bestand policy when DVersBestand is set, and the Plan policy otherwise.
    ''' </summary>
    Private Sub mnuEditMit_Click(sender As Object, e As EventArgs) Handles mnuEditMit.Click
        If ((m_SecPolicyBest.AllowWrite And DVersBestand) Or (m_SecPolicyPlan.AllowWrite And Not DVersBestand)) Then
            Try
                Dim rowidx As Integer = dgBeleg.SelectedCells(0).RowIndex
                Dim RowSel As DataRow = DirectCast(dgBeleg.Rows(rowidx).DataBoundItem, DataRowView).Row
                ' Only one editor lives in the panel at a time; the previous one is disposed
                ' before the new one is created.
                If m_ucMit IsNot Nothing Then
                    m_ucMit.Dispose()
                    m_ucMit = Nothing
                End If
                panBeleg.Visible = False
                m_ucMit = New ucMit(m_dssql, AbtIDObjectDependend, DVersIDObjectDependend, m_UID, RowSel.Item("ROW_ID"), RowSel.Item("PNR"), RowSel.Item("DVERNR"), SelectedObjectIds(), False, False)
                m_ucMit.Dock = DockStyle.Fill
                splMain.Panel2.Controls.Add(m_ucMit)
                m_ucMit.Visible = True
                'if userControl gets closed, the datagrid has to be updated
                AddHandler m_ucMit.Closing, AddressOf ucMitClosing
                'update the list of persons when manually ucMit is switched to a different DVers
                AddHandler m_ucMit.UpdateList, AddressOf ucMitRequestUpdate
            Catch ex As Exception
                ' If the row lookup or editor construction fails, panBeleg is shown again so the
                ' user is not left with an empty panel.
                MsgBox("Fehler beim Ermitteln der Mitarbeiterdaten!", MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Fehler...")
                panBeleg.Visible = True
            End Try
        End If
    End Sub

#Region "Detail Bearbeiten Men-Strip"
    ''' <summary>
    ''' Sets UABTEILUNG on every selected row's DataRow. This marks each row Modified, which is what
    ''' cmdSavePersGridChanges_Click looks for.
    ''' </summary>
    Private Sub mnuTextUAbt_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles mnuTextUAbt.DropDownItemClicked
        For SelRowIdx As Integer = 0 To dgBeleg.SelectedRows.Count - 1
            Dim dataR = DirectCast(dgBeleg.SelectedRows(SelRowIdx).DataBoundItem, DataRowView).Row
            If e.ClickedItem.Name = "empty" Then
                dataR.Item("UABTEILUNG") = ""
            Else
                dataR.Item("UABTEILUNG") = e.ClickedItem.Text
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same pattern as the sub-department menu, applied to FUNKTION.
    ''' </summary>
    Private Sub mnuTextFunktion_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles mnuTextFunktion.DropDownItemClicked
        For SelRowIdx As Integer = 0 To dgBeleg.SelectedRows.Count - 1
            Dim dataR = DirectCast(dgBeleg.SelectedRows(SelRowIdx).DataBoundItem, DataRowView).Row
            If e.ClickedItem.Name = "empty" Then
                dataR.Item("FUNKTION") = ""

            Else
                dataR.Item("FUNKTION") = e.ClickedItem.Text
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same pattern as the sub-department menu, applied to BEMERKUNG.
    ''' </summary>
    Private Sub mnuTextBemerkung_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles mnuTextBemerkung.DropDownItemClicked
        For SelRowIdx As Integer = 0 To dgBeleg.SelectedRows.Count - 1
            Dim dataR = DirectCast(dgBeleg.SelectedRows(SelRowIdx).DataBoundItem, DataRowView).Row
            If e.ClickedItem.Name = "empty" Then
                dataR.Item("BEMERKUNG") = ""
            Else
                dataR.Item("BEMERKUNG") = e.ClickedItem.Text
            End If
        Next
    End Sub

    ''' <summary>
    ''' Jumps to the person's record in the other plug-in, but only when exactly one row is
    ''' selected. It passes PNR, DVERNR and the IsAusgetreten flag as strings.
    ''' </summary>
    Private Sub mnuTextPersonaldatenverwaltung_Click(sender As Object, e As EventArgs) Handles mnuTextPersonaldatenverwaltung.Click
        Try

            If dgBeleg.SelectedRows.Count = 1 Then
                Dim row_a As DataRow = DirectCast(dgBeleg.SelectedRows(0).DataBoundItem, DataRowView).Row
                Dim pnr As String = row_a("PNR").ToString()
                Dim dvernr As String = row_a("DVERNR").ToString()
                Dim ist_ausgetreten As String = row_a("IsAusgetreten").ToString()
                PlugInManager.PluginSwitch.JumpToSpecificPersonInPersonaldatenverwaltungFromOutside(pnr, dvernr, ist_ausgetreten)
            End If
        Catch ex As Exception
            ISH.LogHandler.ShowError(GetType(BelegMan), "Fehler beim switchen zu einer Person in Personaldatenverwaltung", ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Has the DataTable row-change event signature. It enables save and cancel only when a real
    ''' version set is loaded (DVersIDs is not "-1") and the same write rule as mnuEditMit_Click
    ''' allows it.
    ''' </summary>
    Private Sub PersGridRowChanged(sender As Object, e As DataRowChangeEventArgs)
        If DVersIDs = "-1" Then Return
        cmdSavePersGridChanges.Enabled = (m_SecPolicyBest.AllowWrite And DVersBestand) Or (m_SecPolicyPlan.AllowWrite And Not DVersBestand)
        cmdCancelPersGridChanges.Enabled = (m_SecPolicyBest.AllowWrite And DVersBestand) Or (m_SecPolicyPlan.AllowWrite And Not DVersBestand)
    End Sub

    ''' <summary>
    ''' Writes the three text columns of each Modified row back to T_FM_BELEGPERS, keyed by ROW_ID.
    ''' Rows in any other state are skipped.
    ''' </summary>
    Private Sub cmdSavePersGridChanges_Click(sender As Object, e As EventArgs) Handles cmdSavePersGridChanges.Click
        Dim DT As DataTable = DirectCast(dgBeleg.DataSource, DataTable)
        Try
            m_dssql.OpenConnection()
            Dim Icmd As IDbCommand = m_dssql.Connection.CreateCommand()
            For Each R As DataRow In DT.Rows
                If R.RowState = DataRowState.Modified Then
                    Dim SQL As String = "UPDATE T_FM_BELEGPERS SET UABTEILUNG=@uabt, FUNKTION=@func, BEMERKUNG=@bemerk WHERE ROW_ID=" & R.Item("ROW_ID")
                    ' One command object is reused for every row, so its parameters are cleared
                    ' before the next row's three are added.
                    Icmd.Parameters.Clear()
                    AddTextParameter(Icmd, "@uabt", R.Item("UABTEILUNG", DataRowVersion.Current).ToString())
                    AddTextParameter(Icmd, "@func", R.Item("FUNKTION", DataRowVersion.Current).ToString())
                    AddTextParameter(Icmd, "@bemerk", R.Item("BEMERKUNG", DataRowVersion.Current).ToString())
                    Icmd.CommandText = SQL
                    Icmd.ExecuteNonQuery()
                End If
            Next
            ' AcceptChanges runs only after every update has succeeded. If an update throws, all
            ' rows stay Modified, and a later save sends them again, including rows already
            ' written.
            DT.AcceptChanges()
            ' Reloads the menus so that texts just saved appear as choices.
            FillTextMenus()
            CorrectDetailTable()

            cmdCancelPersGridChanges.Enabled = False
            cmdSavePersGridChanges.Enabled = False
            MsgBox("Änderungen erfolgreich gespeichert!", MsgBoxStyle.Information, "Speichern...")
        Catch ex As Exception
            MsgBox("Fehler beim Speichern der Änderungen!", MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Speichern...")
        End Try
        m_dssql.CloseConnection()
    End Sub

    ''' <summary>
    ''' Adds a String-typed parameter through the provider-neutral IDbCommand interface, so this
    ''' works with whatever connection m_dssql supplies.
    ''' </summary>
    Private Shared Sub AddTextParameter(cmd As IDbCommand, name As String, value As String)
        Dim p As IDbDataParameter = cmd.CreateParameter()
        p.ParameterName = name
        p.DbType = DbType.String
        p.Value = value
        cmd.Parameters.Add(p)
    End Sub

    ''' <summary>
    ''' RejectChanges restores every row to the values it had at the last load or AcceptChanges,
    ''' discarding inline edits not yet saved.
    ''' </summary>
    Private Sub cmdCancelPersGridChanges_Click(sender As Object, e As EventArgs) Handles cmdCancelPersGridChanges.Click
        Dim DT As DataTable = DirectCast(dgBeleg.DataSource, DataTable)
        DT.RejectChanges()
        cmdCancelPersGridChanges.Enabled = False
        cmdSavePersGridChanges.Enabled = False
    End Sub

    ''' <summary>
    ''' CorrectDetailTable runs after every column-header click, which is when the grid re-sorts.
    ''' </summary>
    Private Sub dgBeleg_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgBeleg.ColumnHeaderMouseClick
        CorrectDetailTable()
    End Sub
    ''' <summary>
    ''' On a right-click over a data cell whose row is not selected, the selection is replaced by
    ''' that single row. The context-menu actions then apply to the clicked row. Right-clicking a
    ''' row that is already selected keeps the whole multi-row selection.
    ''' </summary>
    Private Sub dgBeleg_MouseDown(sender As Object, e As MouseEventArgs) Handles dgBeleg.MouseDown
        If e.Button = MouseButtons.Right Then
            Dim hti As DataGridView.HitTestInfo = dgBeleg.HitTest(e.X, e.Y)
            If hti.ColumnIndex >= 0 AndAlso _
                   hti.RowIndex >= 0 AndAlso _
                   dgBeleg.Rows(hti.RowIndex).Selected = False Then
                dgBeleg.SuspendLayout()
                For Each r As DataGridViewRow In dgBeleg.SelectedRows
                    r.Selected = False
                Next
                dgBeleg.Rows(hti.RowIndex).Selected = True
                dgBeleg.ResumeLayout()
            End If
        End If
    End Sub

    ''' <summary>
    ''' DataChanged is read before Dispose so the grid is refilled only when the editor reports a
    ''' change. The panel is then restored and the person filter text is cleared.
    ''' </summary>
    Private Sub ucMitClosing(sender As Object, e As EventArgs)
        Try
            If m_ucMit.DataChanged Then
                FillPersGrid()
            End If
            panBeleg.Visible = True
            m_ucMit.Dispose()
            m_ucMit = Nothing
            dgvFilterPersTree.SetFiltertext = ""
        Catch ex As Exception
            MsgBox("Fehler beim Schließen der Mitarbeiterbearbeitung!" & vbNewLine & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Mitarbeiter...")
        End Try
    End Sub

    ''' <summary>
    ''' The "all sub-departments" choice becomes "%", the LIKE wildcard. Any other choice passes its
    ''' value through to FillPersListTree together with the two checkbox states.
    ''' </summary>
    Private Sub ucMitRequestUpdate(sender As Object, e As EventArgs)
        Dim sUAbt As String = CStr(IIf(cmbUAbt.SelectedValue = AllUAbt, "%", cmbUAbt.SelectedValue))
        FillPersListTree(sUAbt, chkOnlyZugew.Checked, chkShowAllPers.Checked)
    End Sub

    ''' <summary>
    ''' Acts only when events are enabled, GroupLevel is 600 or lower, and the version write rule
    ''' holds. A click on a row from index 3 upward edits an existing person. A click on row 1 or 2
    ''' creates a new person.
    ''' </summary>
    Private Sub dgPersList_MouseClick(sender As Object, e As MouseEventArgs) Handles dgPersList.MouseClick
        If m_EnableEvents AndAlso m_SecPolicy.GroupLevel <= 600 AndAlso ((m_SecPolicyBest.AllowWrite And DVersBestand) Or (m_SecPolicyPlan.AllowWrite And Not DVersBestand)) Then
            Dim hti As DataGridView.HitTestInfo = dgPersList.HitTest(e.X, e.Y)
            ' Only rows whose Tag holds a DataRow are people; rows without a Tag just bring
            ' panBeleg back.
            If hti.RowIndex >= 3 Then
                Dim RowSel As DataGridViewRow = dgPersList.Rows(hti.RowIndex)
                If RowSel.Tag IsNot Nothing Then
                    'Mitarbeiterübersicht....
                    Dim RowPers As DataRow = DirectCast(RowSel.DataBoundItem, DataRowView).Row
                    Me.SuspendLayout()
                    Try

                        ' Nothing happens while a room editor (m_ucRaum) is open.
                        If m_ucRaum Is Nothing Then
                            Dim PNRDVERS As String() = CType(RowSel.Tag, DataRow).Item("PNR_DV").Split(";")
                            ' The editor receives -1 as ROW_ID when the person has no
                            ' T_FM_BELEGPERS row yet.
                            Dim RowID As Integer = -1
                            If Not IsDBNull(RowPers.Item("ROW_ID")) Then
                                RowID = CInt(RowPers.Item("ROW_ID"))
                            End If
                            'AP oder Person löschen...
                            'Wenn der Pers.Datensatz schon einen Arbeitsplatz 
                            'in einem anderen Raum hat, dann diesen löschen...
                            Dim SessSQL As String = CStr(ISH.SessionService.Get(SessionDVersSQL))
                            Dim bCancel As Boolean = False
                            Dim oldRows As DataTable = Nothing
                            ' Appending "" turns DBNull into an empty string, so a null NameSort
                            ' counts as empty here too.
                            If RowPers.Item("NameSort") & "" = String.Empty Then
                                oldRows = APGetRowsByPNR(m_dssql, PNRDVERS(0), PNRDVERS(1), SessSQL)
                            End If

                            ' Each existing workplace record for this PNR/DVERNR is handled in
                            ' turn. RAUMNR 0 is deleted without asking, while RAUMNR above 0 needs
                            ' the user's confirmation. Any row that is not deleted, including a
                            ' refused prompt, sets bCancel and stops the loop. Rows deleted before
                            ' that point stay deleted.
                            If RowPers.Item("NameSort") & "" = String.Empty AndAlso Not oldRows Is Nothing Then
                                For Each rdb As DataRow In oldRows.Rows
                                    Dim bDelete As Boolean = False
                                    'Wenn er im gleichen Raum steht, dann löschen...
                                    If rdb.Item("RAUMNR") = 0 Then
                                        bDelete = True
                                    End If
                                    If rdb.Item("RAUMNR") > 0 Then
                                        If MsgBox("Die Person hat bereits einen Arbeitsplatz in einem anderen Raum. Wollen Sie diesen Arbeitsplatz löschen?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
                                            bDelete = True
                                        End If
                                    End If
                                    If bDelete = True Then
                                        APDeleteHighLevel(m_dssql, rdb.Item("RAUMNR"), rdb.Item("DESK"), rdb.Item("ROW_ID"), rdb.Item("VERSION_ID"), 1)
                                    Else
                                        bCancel = True
                                        Exit For
                                    End If
                                Next
                            End If

                            ' And binds tighter than OrElse, so the editor opens when NameSort is
                            ' non-empty, or when it is empty and no deletion was refused.
                            If RowPers.Item("NameSort") & "" <> String.Empty OrElse _
                            bCancel = False And RowPers.Item("NameSort") & "" = String.Empty Then
                                panBeleg.Visible = False
                                If m_ucMit IsNot Nothing Then
                                    m_ucMit.Dispose()
                                    m_ucMit = Nothing
                                End If
                                m_ucMit = New ucMit(m_dssql, AbtIDObjectDependend, DVersIDObjectDependend, m_UID, RowID, PNRDVERS(0), PNRDVERS(1), SelectedObjectIds(), False, False)
                                m_ucMit.Dock = DockStyle.Fill
                                splMain.Panel2.Controls.Add(m_ucMit)
                                m_ucMit.Visible = True
                                'if userControl gets closed, the datagrid has to be updated
                                AddHandler m_ucMit.Closing, AddressOf ucMitClosing
                                'update the list of persons when manually ucMit is switched to a different DVers
                                AddHandler m_ucMit.UpdateList, AddressOf ucMitRequestUpdate
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox("Fehler beim Ermitteln der Mitarbeiterdaten!", MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Fehler...")
                        panBeleg.Visible = True
                    End Try
                    ' Placed after the Try block so layout resumes even when opening the editor
                    ' failed.
                    Me.ResumeLayout()
                Else
                    panBeleg.Visible = True
                End If
            ElseIf m_SecPolicy.GroupLevel <= 600 AndAlso hti.RowIndex > 0 And hti.RowIndex < 3 Then
                Dim RowPersZusatz As DataGridViewRow = dgPersList.Rows(hti.RowIndex)
                'Daten einer neuen Person für Spezial-Arbeitsplatz anzeigen
                'Person kann hier angelegt werden, ohne dass hier ein eigener AP erstellt wird
                If m_ucRaum Is Nothing Then
                    If m_ucMit IsNot Nothing Then
                        m_ucMit.Dispose()
                        m_ucMit = Nothing
                    End If
                    ' A new PNR is fetched first; if GetNext90PNR returns 0 or less, no editor is
                    ' opened.
                    Dim PNR As Integer = BelegDetail.GetNext90PNR(m_dssql)
                    If PNR > 0 Then
                        Dim namePerson As Object = RowPersZusatz.Cells(colName.Name).Value
                        ' ZustMit sets ucMit's first flag and ZustAus its second. Both new-person
                        ' editors use ROW_ID -1 and DVERNR 1.
                        If namePerson = ZustMit Then
                            m_ucMit = New ucMit(m_dssql, AbtIDObjectDependend, DVersIDObjectDependend, m_UID, -1, CStr(PNR), 1, SelectedObjectIds(), True, False)
                        ElseIf namePerson = ZustAus Then
                            m_ucMit = New ucMit(m_dssql, AbtIDObjectDependend, DVersIDObjectDependend, m_UID, -1, CStr(PNR), 1, SelectedObjectIds(), False, True)
                        End If
                        panBeleg.Visible = False
                        m_ucMit.Dock = DockStyle.Fill
                        splMain.Panel2.Controls.Add(m_ucMit)
                        m_ucMit.Visible = True
                        'if userControl gets closed, the datagrid has to be updated
                        AddHandler m_ucMit.Closing, AddressOf ucMitClosing
                        'update the list of persons when manually ucMit is switched to a different DVers
                        AddHandler m_ucMit.UpdateList, AddressOf ucMitRequestUpdate
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub dgBeleg_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgBeleg.CellDoubleClick
    End Sub

End Class
