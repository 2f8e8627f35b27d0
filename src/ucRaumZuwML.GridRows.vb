' Drives the room-assignment grid of the user control: it hides repeated room numbers, builds a
' status text for each detail row, saves room-type and remark edits to the database as rows
' change, and starts dialogs, drag operations and context menus from mouse events on the grid.
' dtRaumRowChanging depends on the shared m_EnableEvents flag. It clears that flag while it writes
' M2 values itself, so those writes do not run its database logic again. The dtRaumChanged setter
' keeps the changed flag and the Save/Cancel buttons in step. The context menu keeps the clicked
' row in its Tag and the clicked column in m_SearchCol, and the click and search handlers use
' them.
Imports TORTERIO.BLL
Imports GarlaRen.Belegung

Partial Public Class ucRaumZuwML
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw
#Region "Members"
#End Region

    ''' <summary>
    ''' Collapsing only works when rows of the same room are adjacent, because each row is compared
    ''' with the previous one only. Example: RAUMNR 101, 101, 102 replaces the cell only in the
    ''' second row. The start value -1 keeps the first row from matching any real room number.
    ''' </summary>
    Private Sub GroupUngroupGrid()
        ' Raumzusammenführung 
        Dim lastRaumNR As Integer = -1
        For Each r As System.Windows.Forms.DataGridViewRow In dgRaum.Rows
            If chkHideGroup.Checked Then
                If CType(r.DataBoundItem, DataRowView).Item("RAUMNR") = lastRaumNR Then
                    ' Swapping in a fresh text box cell hides the repeated room number. The Else
                    ' branch undoes this by cloning the column template.
                    r.Cells("colRaumNr") = New DataGridViewTextBoxCell
                End If
                lastRaumNR = CType(r.DataBoundItem, DataRowView).Item("RAUMNR")
            Else
                ' Cloning the template restores the cell type. The colours are reset to black in
                ' both the normal and the selected style.
                r.Cells(colRaumNR.Name) = colRaumNR.CellTemplate.Clone
                r.Cells(colRaumNR.Name).Style.ForeColor = System.Drawing.Color.Black
                r.Cells(colUAbt.Name).Style.ForeColor = System.Drawing.Color.Black
                r.Cells(colArea.Name).Style.ForeColor = System.Drawing.Color.Black
                r.Cells(colLFNR.Name).Style.ForeColor = System.Drawing.Color.Black
                r.Cells(colTSNR.Name).Style.ForeColor = System.Drawing.Color.Black

                r.Cells(colRaumNR.Name).Style.SelectionForeColor = System.Drawing.Color.Black
                r.Cells(colUAbt.Name).Style.SelectionForeColor = System.Drawing.Color.Black
                r.Cells(colArea.Name).Style.SelectionForeColor = System.Drawing.Color.Black
                r.Cells(colLFNR.Name).Style.SelectionForeColor = System.Drawing.Color.Black
                r.Cells(colTSNR.Name).Style.SelectionForeColor = System.Drawing.Color.Black
            End If

        Next

    End Sub

    ''' <summary>
    ''' Fills ZUST_INFO row by row. The checks run in a fixed order and each later match overwrites
    ''' the earlier text. A department mismatch beats a missing person, which beats the staff-office
    ''' or additional-employee text. The exit status is then appended. Free workplaces get only
    ''' their own text.
    ''' </summary>
    Private Sub CorrectDetailTable(ByVal dt As DataTable)

        If Not dt.Columns.Contains("ZUST_INFO") Then
            dt.Columns.Add("ZUST_INFO", GetType(System.String))
        End If

        For Each r As DataRow In dt.Rows
            If CBool(r("APFREI")) Then
                r("ZUST_INFO") = "freier Arbeitsplatz"
            Else
                'Abweicheung Personaldaten
                If r("PersType").ToString = "10" Then
                    ' Wraps BEL_DSTNRK in quotes and searches it for the trimmed IPA_DSTNRK; 0
                    ' means not found. Example: BEL_DSTNRK A1 gives 'A1', so IPA A1 is found at 2
                    ' and B2 gives 0. An empty IPA value is never flagged, because InStr returns
                    ' the start position for an empty search string.
                    If InStr("'" & r("BEL_DSTNRK") & "'", r("IPA_DSTNRK").ToString.Trim) = 0 Then
                        r("ZUST_INFO") = "Abweichung der Dienststelle zur Personaldatenbank"
                    End If
                End If

                If r("PersType").ToString <> "10" Then 'zusätzlicher MA
                    r("ZUST_INFO") = "zusätzlicher Mitarbeiter"
                End If

                If r("FMS_PNR").ToString = String.Empty Then 'leerer Arbeitsplatz, MA nicht mehr in Personaldatenbank vorhanden
                    r("ZUST_INFO") = "Mitarbeiter nicht mehr in Personaldatenbank vorhanden"
                End If

                ' "-1" in m_AbtId means no department is selected, so the department check is
                ' skipped.
                If m_AbtId <> "-1" Then
                    If r("ABT_ID") <> m_AbtId Then
                        r("ZUST_INFO") = "Abweichung der Abteilung"
                    End If
                End If

                ' An empty status means the person has neither left nor retired, and nothing is
                ' appended.
                Dim Status As String = BelegMan.ParseAusgetretenStatus(r("AUSDAT"), r("PENSDT"))
                If Status <> "" Then
                    ' The separator is added only when an earlier check already wrote text. That
                    ' gives, for example, "Abweichung der Abteilung, Person " followed by the
                    ' status.
                    If r("ZUST_INFO") IsNot DBNull.Value AndAlso r("ZUST_INFO") IsNot Nothing _
                                            AndAlso r("ZUST_INFO") IsNot String.Empty Then
                        r("ZUST_INFO") &= ", "
                    End If

                    Dim newr As String = "Person " & Status

                    If Not IsDBNull(r("ZUST_INFO")) AndAlso Not r("ZUST_INFO") Is Nothing Then
                        r("ZUST_INFO") &= newr
                    Else
                        r("ZUST_INFO") = newr
                    End If
                End If
            End If

            ' Runs for every row, free workplaces included, and rebuilds the long department name
            ' from the long name, short name and id columns.
            r("abt_name_lang") = FMBelegungLayer.GetFormattedAbteilungsString(r, "abt_name_lang", "abt_name_kurz", "abt_id")
        Next

    End Sub

    'Fehler-> Anzahl Desk in Person + raum liegt über 1 siehe strSQL
    Private Sub dtRaumRowChanging(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)

        ' Ignored while m_EnableEvents is False, which is the case while the code itself writes M2
        ' values into the table.
        If m_EnableEvents Then
            dtRaumChanged = True

            Dim rkvid As String = e.Row.Item("RKV_ID").ToString
            Dim verid As String = e.Row.Item("VERSION_ID").ToString
            Dim rwid As String = e.Row.Item("ROW_ID").ToString
            Dim newBem = e.Row.Item("BEMERKUNG")
            Dim strSQL As String = ""
            'Wird auch bei Klick auf neue Zeile ausgeführt
            If e.Action = DataRowAction.Change Then
                ' A room-type change shows up as the ID column differing from its original value.
                ' Other edits skip the capacity check.
                If e.Row.Item("ID", DataRowVersion.Current) <> e.Row.Item("ID", DataRowVersion.Original) Then
                    Try
                        ' Counts the distinct room-desk pairs already used in this room for the
                        ' RKV and version, which is the number of desks in use.
                        strSQL = "SELECT Count(Distinct Convert(nvarchar,RaumNr) + '-' + convert(nvarchar,Desk)) FROM T_FM_BELEGPERS" & _
                                " WHERE RKV_ID='" & rkvid.Replace("'", "''") & "' AND VERSION_ID=" & verid & " AND RaumNr=" & e.Row.Item("Raumnr") & _
                                " GROUP BY RaumNr"
                        Dim maxdesk As Integer = m_dsixfms.GetValue(strSQL)
                        strSQL = "SELECT KOPF FROM T_FM_RAUMTYP WHERE ID=" & e.Row.Item("ID", DataRowVersion.Current)
                        ' KOPF of the new room type is taken as its desk capacity. Example: 3
                        ' desks in use with KOPF 4 is accepted; with KOPF 2 the change is
                        ' rejected.
                        Dim anzdesk As Integer = m_dsixfms.GetValue(strSQL)
                        If maxdesk <= anzdesk Then
                            strSQL = "UPDATE T_FM_BELEGPERS_RAUM SET RaumTyp=@typ" & _
                                        " WHERE RAUMNR=@raumnr" & _
                                        " AND VERSION_ID=@verid"
                            ' Sets the new room type for every record of the room in this version,
                            ' not only for the edited row.
                            m_dsixfms.ExcecuteNonQuery(strSQL, m_dsixfms.GetNewParameter("@typ", e.Row.Item("ID", DataRowVersion.Current)), _
                                                       m_dsixfms.GetNewParameter("@raumnr", e.Row.Item("RaumNr")), _
                                                       m_dsixfms.GetNewParameter("@verid", verid))
                            'updategrid  - Change Nutzungsprozent
                            Dim newnutzm2 As Double = M_Shared.GetRoomTypFLIst(m_dsixfms, e.Row.Item("ID", DataRowVersion.Current))
                            ' Events are off while M2 is updated on all rows of the same room, so
                            ' these writes do not trigger the save logic again.
                            m_EnableEvents = False
                            For Each r As DataRow In e.Row.Table.Rows
                                If r("RAUMNR") = e.Row.Item("RAUMNR") Then
                                    r("M2") = newnutzm2
                                End If
                            Next
                            ' Accepting makes the new room type the original value, so later
                            ' comparisons start from it.
                            e.Row.AcceptChanges()
                            m_EnableEvents = True
                            FillRaumList()
                        Else
                            ' Rejecting restores the old room type in the row when the new type
                            ' has too little capacity.
                            e.Row.RejectChanges()

                            MsgBox("Der neue Raumtyp kann die bereits vorhandene Anzahl von Arbeitsplätzen nicht mehr aufnehmen!" & vbCrLf & _
                                   "Die Änderungen wurden verworfen!", MsgBoxStyle.Exclamation, "Raumtyp ändern...")
                        End If
                    Catch ex As Exception
                        ' Events are switched back on here too, because the exception may have
                        ' happened after they were turned off.
                        m_EnableEvents = True
                        MsgBox("Fehler beim Ändern des Raumtyps!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Raumtyp ändern...")
                        e.Row.RejectChanges()
                    End Try
                End If
            End If
            If e.Action = DataRowAction.Change Then
                ' Remarks are saved by ROW_ID, independently of the room-type branch, whenever
                ' their text differs from the original.
                If e.Row.Item("BEMERKUNG", DataRowVersion.Current).ToString <> e.Row.Item("BEMERKUNG", DataRowVersion.Original).ToString Then
                    strSQL = "UPDATE T_FM_BELEGPERS SET BEMERKUNG=@bem WHERE ROW_ID=@rowid"
                    m_dsixfms.ExcecuteNonQuery(strSQL, m_dsixfms.GetNewParameter("@bem", newBem), m_dsixfms.GetNewParameter("@rowid", rwid))
                    ' The saved remark becomes the original, so a later edit back to the loaded text is saved too.
                    e.Row.AcceptChanges()
                End If
            End If
        End If



    End Sub

    ''' <summary>
    ''' Keeps the changed flag and the Save/Cancel buttons in step, so the buttons are enabled
    ''' exactly when changes are pending.
    ''' </summary>
    Private WriteOnly Property dtRaumChanged() As Boolean
        Set(ByVal Value As Boolean)
            m_dtRaumChanged = Value
            cmdSave.Enabled = Value
            cmdCancel.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Because a handler is attached, the grid does not show its own error dialog, and data errors
    ''' are dropped without notice.
    ''' </summary>
    Private Sub dgRaum_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgRaum.DataError

    End Sub


#Region "Drag Drop"
    Private Sub dgRaum_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgRaum.MouseDown
        ' Write rights are checked against the policy for the current mode: the Bestand policy
        ' when Bestand is set, otherwise the plan policy.
        If (m_SecPolicyBest.AllowWrite And Bestand) Or (m_SecPolicyPlan.AllowWrite And Not Bestand) Then
            If e.Button = MouseButtons.Left Then   'maybe this is not necessary
                Dim hit As DataGridView.HitTestInfo = dgRaum.HitTest(e.X, e.Y)
                ' Get the row from the current mouse point
                If hit.RowIndex >= 0 Then
                    If hit.ColumnIndex >= 0 Then
                        ' Clicks on the room-number column start no action.
                        If dgRaum.Columns(hit.ColumnIndex).Name <> colRaumNR.Name Then

                            Select Case dgRaum.Columns(hit.ColumnIndex).Name
                                Case colZuw.Name
                                    Dim drv As DataRowView = dgRaum.Rows(hit.RowIndex).DataBoundItem
                                    ' Opens the assignment for the clicked row's version and room.
                                    OpenKstZuweisung(m_dsixfms, drv("version_id"), drv("raumnr"))
                                Case colAddChangeMA.Name
                                    Dim drv As DataRowView = dgRaum.Rows(hit.RowIndex).DataBoundItem

                                    Dim curBel As New M_Shared.FM_BelegRow(drv.Row)
                                    Dim mit As String = drv("PNR").ToString
                                    ' A free workplace passes an empty person number, so the
                                    ' dialog opens without a preset person.
                                    If drv("apfrei") = True Then mit = ""
                                    Dim FAddMit As New FAddChangeMit(m_dsixfms, mit, drv("DVERNR").ToString, drv("ABT_ID"), drv("RKV_ID"))

                                    ' Proceeds only when the dialog returns OK and a person was
                                    ' chosen. The current occupancy is cleared first, then the row
                                    ' is written with the chosen person and the current user's ID,
                                    ' and the grid is reloaded.
                                    If FAddMit.ShowDialog = System.Windows.Forms.DialogResult.OK And FAddMit.PNR <> String.Empty Then
                                        CheckCurrentBelegMakeAPFrei(curBel, FAddMit.PNR, FAddMit.DVERNR)
                                        Dim currentUserID As Integer = TORTERIO.PlugInLib.PlugInManager.Instance.SecurityProvider.CurrentUser.ID
                                        M_Shared.APUpdateRowWithPNR(m_dsixfms, FAddMit.PNR, FAddMit.DVERNR, FAddMit.AbtId, curBel.RowId, currentUserID)
                                        FillRaumList()
                                    End If
                                Case Else
                                    Dim dr As DataRow = CType(dgRaum.Rows(hit.RowIndex).DataBoundItem, DataRowView).Row
                                    ' Only occupied workplaces can be dragged. m_doDragDrop holds
                                    ' the dragged row until the mouse button is released.
                                    If Not dr("APFREI") Then
                                        m_doDragDrop = dr
                                        dgRaum.DoDragDrop(dr, DragDropEffects.Move)
                                    End If
                            End Select

                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub dgRaum_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgRaum.MouseUp
        m_doDragDrop = Nothing
    End Sub
#End Region


    ''' <summary>
    ''' Builds a new menu on every request. Header cells have a row index of -1, so the Rows lookup
    ''' throws, the exception is swallowed and no menu is shown.
    ''' </summary>
    Private Sub dgRaum_CellContextMenuStripNeeded(ByVal sender As Object, ByVal e As DataGridViewCellContextMenuStripNeededEventArgs) Handles dgRaum.CellContextMenuStripNeeded
        Try
            Dim drv As DataRow = CType(dgRaum.Rows(e.RowIndex).DataBoundItem, DataRowView).Row
            Dim currentCell As DataGridViewCell = dgRaum.Rows(e.RowIndex).Cells(e.ColumnIndex)


            Dim buildingMenu As New ContextMenuStrip

            ' Stores the clicked column for the search box handler, which searches in this column.
            m_SearchCol = e.ColumnIndex

            buildingMenu.Tag = drv

            ' Löschen Optionen anbauen
            If (m_SecPolicyBest.AllowWrite And Bestand) Or (m_SecPolicyPlan.AllowWrite And Not Bestand) Then

                ' Löschen Optione
                BuildAPDeleteContextMenu(buildingMenu, drv)

                ' Seperator einfügen
                buildingMenu.Items.Add(New ToolStripSeparator)

                ' Raum2Rau
                BuildRoom2RoomContextMenu(buildingMenu, drv)

                ' deskmenu bauen
                BuildAddDeskMenu(buildingMenu)

                BuildChangeDeskMenu(buildingMenu)

                ' Gotomenu bauen
                BuildGotoPersonaldatenverwaltungMenu(buildingMenu)
            Else
                ' Users without write rights see only a disabled hint instead of the editing
                ' entries.
                buildingMenu.Items.Add("Keine Rechte zum löschen!").Enabled = False
            End If

            buildingMenu.Items.Add(New ToolStripSeparator)

            Dim searchToolStrip As ToolStripItem = buildingMenu.Items.Add("Suchen in Spalte")
            searchToolStrip.Name = "CANCEL2"
            searchToolStrip.Font = New System.Drawing.Font(searchToolStrip.Font, FontStyle.Bold)
            Dim searchTextBox As New ToolStripTextBox("SEARCHBOX")
            ' Key presses in the search box go to SearchTextBoxEnter, which works with the column
            ' stored in m_SearchCol.
            AddHandler searchTextBox.KeyPress, AddressOf SearchTextBoxEnter
            buildingMenu.Items.Add(searchTextBox)

            buildingMenu.Items.Add(New ToolStripSeparator)
            buildingMenu.Items.Add("Abbrechen").Name = "CANCEL"

            ' The jump to the workplace position is offered only when the row has a POS_UID.
            If Not IsDBNull(drv("POS_UID")) Then
                BuildGotoApPositionMenu(buildingMenu)
            End If

            ' A single ItemClicked handler serves every entry. It can reach the clicked row
            ' through the menu's Tag.
            AddHandler buildingMenu.ItemClicked, AddressOf RoomContextMenuClicked

            e.ContextMenuStrip = buildingMenu

        Catch ex As Exception

        End Try

    End Sub


End Class
