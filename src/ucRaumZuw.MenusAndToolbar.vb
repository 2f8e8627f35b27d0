' Handles the room-assignment grid and its toolbar: it builds the right-click menus, moves rooms
' to another department, shows a hover info panel, mirrors menu toggles onto checkboxes, saves or
' discards grid edits, and creates rooms from templates. Menus are filled into a ContextMenuStrip
' passed in by the caller, and each actionable item gets a Name that click handlers use as its
' command key; items named NOTHING_* are bold headers. Most changes end with FillRaumList, and
' department changes also raise UpdateList so listeners can refresh. The methods share m_ds,
' m_RKVId, m_Version, m_AbtId and the security policies. Before the hover panel's HTML is
' replaced, the navigation sound is muted, and wbInfo_DocumentCompleted turns it back on.
Imports TORTERIO.TORTERIO2DEngine
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects
Imports TORTERIO.XMLStructure
Imports GarlaRen.Belegung.M_Shared
Imports TORTERIO.BLL.FMVersionLayer
Imports TORTERIO.XMLStructure.DRARALIOSecurity.DRARALIOSecurity
Partial Public Class ucRaumZuw
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw

#Region "Kontext ändern"

    ''' <summary>
    ''' Moves rooms to the department picked in FChangeAbt. RoomNr is used only when no grid row is
    ''' checked; otherwise every checked row's room is changed and RoomNr is ignored.
    ''' </summary>
    Private Sub ChangeAbt(ByVal RoomNr As Integer)

        Dim htRoomNrs As New Dictionary(Of Integer, Integer)

        'Alle selektierten Räume nehmen
        dgRaum.EndEdit()

        ' Collects RaumNr from checked rows into a dictionary keyed by room, so two checked desks
        ' in room 12 still lead to a single APChangeAbt call for 12.
        For rowCount = 0 To dgRaum.Rows.Count - 1
            If dgRaum.Rows(rowCount).Cells(colSelected.Name).Value = True Then
                Dim aktRaumNr As Integer = CType(CType(dgRaum.Rows(rowCount).DataBoundItem, DataRowView).Row("RaumNr"), Integer)
                If htRoomNrs.ContainsKey(aktRaumNr) = False Then
                    htRoomNrs.Add(aktRaumNr, aktRaumNr)
                End If
            End If
        Next
        ' With nothing checked, the room passed in by the caller is the only one changed.
        If htRoomNrs.Count = 0 Then
            'Keine selektierten Räume - Kontext ermitteln
            Dim frmAbt As New FChangeAbt(m_Abts, CInt(m_AbtId))
            If frmAbt.ShowDialog(Me) = DialogResult.OK Then
                ' The dialog yields a selection that is turned into a name, and the name is then
                ' looked up again together with m_RKVId, so the id that gets applied is the
                ' department id within the current object.
                Dim newAbtName As String = APGetAbtName(m_ds, frmAbt.SelectedAbt)
                If newAbtName <> String.Empty Then
                    Dim newAbtID = APGetAbtIDByRKVIdAndName(m_ds, newAbtName, m_RKVId)
                    ' An id of 0 or below counts as not found, and then nothing is changed.
                    If newAbtID > 0 Then
                        APChangeAbt(m_ds, RoomNr, newAbtID, m_Version)

                        ' The list is reloaded first, then UpdateList lets outside views refresh
                        ' from the changed data.
                        FillRaumList()
                        RaiseEvent UpdateList(Me, New EventArgs)

                    Else
                        MsgBox("Zu dieser Abteilung konnte keine Id gefunden werden!", MsgBoxStyle.Exclamation)
                    End If
                Else
                    MsgBox("Zu dieser Abteilung konnte kein Name gefunden werden!", MsgBoxStyle.Exclamation)
                End If
            End If
        Else
            'Räume in Liste ändern
            Dim frmAbt As New FChangeAbt(m_Abts, CInt(m_AbtId))
            If frmAbt.ShowDialog(Me) = DialogResult.OK Then
                Dim newAbtName As String = APGetAbtName(m_ds, frmAbt.SelectedAbt)
                ' In the multi-room branch an empty name ends the method with no message, while
                ' the single-room branch reports it.
                If newAbtName <> String.Empty Then
                    Dim newAbtID As Integer = APGetAbtIDByRKVIdAndName(m_ds, newAbtName, m_RKVId)
                    If newAbtID > 0 Then
                        ' Every collected room gets the same new department id and version; the
                        ' list is refilled once after the loop.
                        For Each aktRoomNr In htRoomNrs.Keys
                            APChangeAbt(m_ds, aktRoomNr, newAbtID, m_Version)
                        Next
                        FillRaumList()
                        RaiseEvent UpdateList(Me, New EventArgs)

                    Else
                        MsgBox("Abteilung konnte in diesem Kontext nicht zugewiesen werden!" & vbCrLf & "Bitte prüfen Sie das Objekt und die Abteilungsdaten.", MsgBoxStyle.Exclamation, "")

                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region "Kontextmenu"

    ''' <summary>
    ''' Builds the delete part of a desk's context menu. The occupant entries need GroupLevel 600 or
    ''' lower, and the entries that dissolve a desk or room need 100 or lower plus AllowWrite, so a
    ''' lower level grants more.
    ''' </summary>
    Private Sub BuildAPDeleteContextMenu(ByVal tMnu As ContextMenuStrip, ByVal dr As DataRow)
        Dim desksharingmenu As ToolStripMenuItem = Nothing

        ' An APFREI row is an empty desk, so it only gets a disabled hint and no occupant entries.
        If dr("APFREI") = False Then 'Leerer Arbeitsplatz kann auch nicht gelöscht werden!
            If Not m_SecPolicy Is Nothing AndAlso m_SecPolicy.GroupLevel <= 600 Then
                Dim mitarbeiterMenue As ToolStripMenuItem = CType(tMnu.Items.Add("Mitarbeiter löschen..."), ToolStripMenuItem)
                mitarbeiterMenue.Font = New Font(tMnu.Font, FontStyle.Bold)
                mitarbeiterMenue.Name = "NOTHING_CLEAR"
                tMnu.Items.Add("Alle Löschen", My.Resources.delete_16x).Name = "CLEAR_ALL"
                ' The entry that deletes the main occupant shows the row's IDENT as its text and
                ' is identified by the name CLEAR_ROOT.
                tMnu.Items.Add(CStr(dr("IDENT")), My.Resources.delete_16x).Name = "CLEAR_ROOT"
                ' CLEAR_ALL and the desksharing submenu stay hidden unless the loop below finds at
                ' least one non-empty desksharing column.
                tMnu.Items("CLEAR_ALL").Visible = False
                desksharingmenu = CType(tMnu.Items.Add("Desksharing"), ToolStripMenuItem)
                desksharingmenu.Name = "NOTHING_CLEAR1"
                desksharingmenu.Visible = False
                For x = 0 To dr.Table.Columns.Count - 1
                    ' Columns whose names start with DSH, except those starting with DSHI, hold
                    ' desksharing occupants. Each non-empty one becomes a submenu item named after
                    ' its column, so the click handler knows which column to clear.
                    If dr.Table.Columns(x).ColumnName Like "DSH*" Then
                        If dr.Table.Columns(x).ColumnName.Substring(0, 4) <> "DSHI" Then
                            If dr(x).ToString <> String.Empty Then
                                tMnu.Items("CLEAR_ALL").Visible = True
                                desksharingmenu.Visible = True
                                desksharingmenu.DropDownItems.Add(CStr(dr(x)), My.Resources.delete_16x).Name = dr.Table.Columns(x).ColumnName
                            End If
                        End If
                    End If
                Next

            Else
                tMnu.Items.Add("Sie haben leider nicht die nötigen Rechte um einen Arbeitsplatz zu löschen!")
            End If
        Else
            tMnu.Items.Add("Freier Arbeitsplatz kann nicht gelöscht werden!").Enabled = False
        End If

        ' These entries dissolve the whole desk or room, so they are offered only at the highest
        ' privilege levels and only when writing is allowed.
        If Not (m_SecPolicy Is Nothing) AndAlso m_SecPolicy.GroupLevel <= 100 AndAlso AllowWrite Then
            tMnu.Items.Add(New ToolStripSeparator)
            tMnu.Items.Add("Arbeitsplatz auflösen", My.Resources.delete_16x).Name = "CLEAR_AP"
            tMnu.Items.Add("Raum auflösen", My.Resources.delete_16x).Name = "CLEAR_ROOM"
        End If


        ' Submenu clicks raise DropDownItemClicked on the parent item rather than ItemClicked on
        ' the strip, so the handler is attached here, and only if the submenu was created.
        If Not desksharingmenu Is Nothing Then
            AddHandler desksharingmenu.DropDownItemClicked, AddressOf RoomContextMenuClicked
        End If

    End Sub

    ''' <summary>
    ''' Builds the room-assignment menu by comparing the grid row with the object currently selected
    ''' in the drawing. A selection counts only if exactly one object is selected and its RKVId is
    ''' not empty.
    ''' </summary>
    Private Sub BuildRoom2RoomContextMenu(ByVal tMnu As ContextMenuStrip, ByVal dr As DataRow)
        Try
            Dim selObj As ISHGBase = Nothing
            Dim objSel As Boolean = False
            If Not XMLDocument.XMLDoc.CurrentXMLDoc Is Nothing AndAlso Not XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc Is Nothing Then
                If XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects.Count = 1 Then
                    selObj = CType(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects.Item(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase)
                    If selObj.RKVId <> String.Empty Then
                        objSel = True
                    End If
                End If
            End If

            Dim roomMenu As ToolStripMenuItem = CType(tMnu.Items.Add("Raumzuweisungen..."), ToolStripMenuItem)
            roomMenu.Font = New Font(tMnu.Font, FontStyle.Bold)
            roomMenu.Name = "NOTHING_ROOM"

            ' The add and delete entries depend on whether the selected object is a room or a
            ' desk; any other kind adds only the header.
            If Not selObj Is Nothing Then
                If selObj.GewerkID = ObjectKeyProvider.GewerkIds.Raum Then
                    If objSel Then

                        ' The selected object's RKVId must begin with the current object's
                        ' m_RKVId. For example, with m_RKVId "A01", "A01.003" is accepted and
                        ' "B02.001" is reported as belonging to another object.
                        If selObj.RKVId.Substring(0, m_RKVId.Length) <> m_RKVId Then
                            tMnu.Items.Add("Aktuell ausgew. Raum ist im falschem Objekt").Enabled = False
                        Else
                            tMnu.Items.Add("Aktuell ausgew. Raum zuweisen (" & selObj.RKVId & ")").Name = "ROOM_ADD"
                        End If
                    Else
                        tMnu.Items.Add("Aktuell ausgew. Raum zuweisen").Enabled = False
                    End If

                    ' A DBNull RAUM_ID means the row has no room assigned, so there is nothing to
                    ' delete and the entry is shown disabled.
                    If IsDBNull(dr("RAUM_ID")) Then
                        tMnu.Items.Add("Raumzuweisung löschen").Enabled = False
                    Else
                        tMnu.Items.Add("Raumzuweisung löschen (" & dr("ShortRKVID") & ")").Name = "ROOM_DELETE"
                    End If
                ElseIf selObj.GewerkID = ObjectKeyProvider.GewerkIds.Arbeitsplatz Then
                    If objSel Then

                        If selObj.RKVId.Substring(0, m_RKVId.Length) <> m_RKVId Then
                            tMnu.Items.Add("Aktuell ausgew. Arbeitsplatz ist im falschem Objekt").Enabled = False
                        Else
                            tMnu.Items.Add("Aktuell ausgew. Arbeitsplatz zuweisen (" & selObj.RKVId & ")").Name = "AP_ADD"
                        End If
                    Else
                        tMnu.Items.Add("Aktuell ausgew. Arbeitsplatz zuweisen").Enabled = False
                    End If

                    If IsDBNull(dr("RAUM_ID")) Then
                        tMnu.Items.Add("Arbeitsplatzzuweisung löschen").Enabled = False
                    Else
                        tMnu.Items.Add("Arbeitsplatzzuweisung löschen (" & selObj.RKVId & ")").Name = "AP_DELETE"
                    End If
                End If
            End If


            ' The jump entry appears only for assigned rows and is labelled with the row's door
            ' number.
            If Not IsDBNull(dr("RAUM_ID")) Then
                Dim itemGoToRoom As New ToolStripMenuItem
                itemGoToRoom.Text = "Gehe zu Raum (" & dr("tuersnr").ToString & ")"
                itemGoToRoom.Name = "GoToRoom"
                tMnu.Items.Add(itemGoToRoom)
            End If

            ' GVERSID comes from the session with -1 as default when it is absent.
            Dim gbGefunden = GBCheckZuw(m_ds, dr("RAUM_ID").ToString, CInt(TORTERIO.SessionService.Get("GVERSID", -1)))
            Dim versBestand = IsVersionBestand(CInt(TORTERIO.SessionService.Get("GVERSID", -1)), m_ds)

            If Not gbGefunden Then
                tMnu.Items.Add("Grobbelegung löschen").Enabled = False
            Else
                ' VB's And binds tighter than Or, so this reads (Best.AllowWrite And versBestand)
                ' Or (Plan.AllowWrite And Not versBestand): the existing-stock policy applies to
                ' stock versions and the planning policy to all others. Without the right
                ' permission, no entry is added at all.
                If (m_SecPolicyBest.AllowWrite And versBestand Or m_SecPolicyPlan.AllowWrite And Not versBestand) Then
                    tMnu.Items.Add("Grobbelegung löschen").Name = "ROOM_GBELEG"
                End If
            End If

            ' The department change entry is always added, and it is disabled below for
            ' low-privilege users.
            tMnu.Items.Add("Abteilung ändern").Name = "CHANGEABT"

            ' At level 600 and above, the write entries are disabled after the menu is built.
            ' ContainsKey is needed because some of them exist only in certain branches above.
            If m_SecPolicy.GroupLevel >= 600 Then
                If tMnu.Items.ContainsKey("ROOM_ADD") Then tMnu.Items.Item("ROOM_ADD").Enabled = False
                If tMnu.Items.ContainsKey("ROOM_DELETE") Then tMnu.Items.Item("ROOM_DELETE").Enabled = False
                If tMnu.Items.ContainsKey("ROOM_GBELEG") Then tMnu.Items.Item("ROOM_GBELEG").Enabled = False
                If tMnu.Items.ContainsKey("CHANGEABT") Then tMnu.Items.Item("CHANGEABT").Enabled = False

            End If


        Catch ex As Exception
            ' A failure while building leaves the items already added in the menu and shows the
            ' message.
            MsgBox("Fehler beim erstellen des Kontextmenüs (Raum zu Raumzuweisung)!" & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Appends the empty-desk entry only for level 500 or lower when writing is allowed; otherwise
    ''' the menu is left as it is.
    ''' </summary>
    Private Sub BuildAddDeskMenu(ByVal tMnu As ContextMenuStrip)
        'checken ob neue einträge dahinzufügen sind und ob es nötigen rechte gibt:
        If (m_SecPolicy.GroupLevel <= 500) And AllowWrite Then

            tMnu.Items.Add(New ToolStripSeparator)
            Dim itemOfContextMenu As New ToolStripMenuItem("Leeren Arbeitsplatz anfügen")
            itemOfContextMenu.Name = "APPENDDESK"
            tMnu.Items.Add(itemOfContextMenu)

        End If
    End Sub

    ''' <summary>
    ''' Always adds the entry; its handler finds it by the name GotoPersonaldatenverwaltung.
    ''' </summary>
    Private Sub BuildGotoPersonaldatenverwaltungMenu(ByVal tMnu As ContextMenuStrip)

        tMnu.Items.Add(New ToolStripSeparator)
        Dim itemOfContextMenu As New ToolStripMenuItem("In Personaldatenverwaltung anzeigen")
        itemOfContextMenu.Name = "GotoPersonaldatenverwaltung"
        tMnu.Items.Add(itemOfContextMenu)
    End Sub


#End Region

    ''' <summary>
    ''' Resets the info panel to a blank page as the mouse enters, with the sound muted around the
    ''' change, and makes the panel visible only if room tips are enabled.
    ''' </summary>
    Private Sub dgRaum_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgRaum.MouseEnter


        TurnOnOff_IENavSound(False)

        wbInfo.Visible = chkRoomTip.Checked
        wbInfo.DocumentText = ""
        wbInfo.ScrollBarsEnabled = False

        TurnOnOff_IENavSound(True)
    End Sub


    Private Sub ToolDraw(ByVal sender As Object, ByVal e As DrawToolTipEventArgs)

    End Sub


    ''' <summary>
    ''' Hides the panel whenever the pointer leaves the grid, whatever the tip setting.
    ''' </summary>
    Private Sub dgRaum_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgRaum.MouseLeave

        wbInfo.Visible = False

    End Sub

    ''' <summary>
    ''' Starts a drag only when the left button is held and m_doDragDrop has been prepared.
    ''' DoDragDrop blocks until the drop ends, and clearing the field afterwards keeps later moves
    ''' from starting the same drag again.
    ''' </summary>
    Private Sub dgRaum_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgRaum.MouseMove
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            If Not m_doDragDrop Is Nothing Then
                dgRaum.DoDragDrop(m_doDragDrop, DragDropEffects.Move)
                m_doDragDrop = Nothing
            End If

        End If
        If chkRoomTip.Checked Then
            Try



                ' HitTest returns a RowIndex of -1 over headers or empty space, and that case
                ' hides the panel.
                Dim rowIndex As Integer = dgRaum.HitTest(e.X, e.Y).RowIndex

                If rowIndex >= 0 Then

                    Dim dtr As DataRow = CType(dgRaum.Rows.Item(rowIndex).DataBoundItem, DataRowView).Row
                    Dim ident As String = String.Empty


                    If chkRoomTip.Checked Then

                        Dim tuerschild As String = dtr("TUERSNR").ToString
                        Dim raumbuch As String = dtr("RAUMBUCHNUMMER").ToString
                        Dim raumnutz As String = dtr("NUTZUNG").ToString
                        Dim info As String = ""

                        info &= "<html>" & vbCrLf
                        info &= "<head>" & vbCrLf
                        info &= "<style>" & vbCrLf
                        info &= "i { color:#000080; font-size:12px; font-family:'Arial'; font-style:Normal;   }" & vbCrLf
                        info &= "p { color:black; font-size:12px; font-family:'Arial'; font-weight:bold; }" & vbCrLf
                        info &= "</style></head>" & vbCrLf
                        info &= "<body bgcolor=#FFFFFF>" & vbCrLf
                        info &= "<table border=0 cellspacing=0 cellpadding=0 width=100% height=100%>" & vbCrLf
                        info &= "<tr>" & vbCrLf
                        info &= "<td align='left' width=115><i>Türschildnummer:</i></td>" & vbCrLf
                        info &= "<td align='center' width=20%><p>@tsnum</p></td>" & vbCrLf
                        info &= "<td align='left' width=120><i>Raumbuchnummer:</i></td>" & vbCrLf
                        info &= "<td align='center' width=20%><p>@rbnum</p></td>" & vbCrLf
                        info &= "<td align='left' width=100><i>Raumnutzung:</i></td>" & vbCrLf
                        info &= "<td align='center' width=60%><p>@rnutz</p></td>" & vbCrLf
                        info &= "</tr>" & vbCrLf
                        info &= "</table>" & vbCrLf
                        info &= "</body></html>" & vbCrLf

                        ' The three values are HTML-encoded before they replace the @
                        ' placeholders, so characters such as < in a room use stay displayed text.
                        info = info.Replace("@tsnum", System.Net.WebUtility.HtmlEncode(tuerschild)).Replace("@rbnum", System.Net.WebUtility.HtmlEncode(raumbuch)).Replace("@rnutz", System.Net.WebUtility.HtmlEncode(raumnutz))

                        ' Assigning DocumentText starts a new navigation, so it is done only when
                        ' the content differs. The sound is muted here and turned back on in
                        ' wbInfo_DocumentCompleted.
                        If wbInfo.DocumentText <> info Then
                            TurnOnOff_IENavSound(False)
                            Me.wbInfo.DocumentText = info
                        End If

                        wbInfo.Visible = True
                    Else
                        wbInfo.Visible = False
                    End If



                Else

                    wbInfo.Visible = False

                End If

            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' schaltet den int. Explore Sound an und aus
    ''' </summary>
    ''' <param name="OnOff">true ind Sound an</param>
    Private Sub TurnOnOff_IENavSound(ByVal OnOff As Boolean)

        ' Mutes or restores the navigation sound by writing the default value of the current
        ' user's scheme key. Any registry failure is swallowed.
        Try
            'Auslesen des RegKeys für den SoundPfad
            Static RegValue As String = String.Empty
            Dim RegKey As String = "HKEY_CURRENT_USER\AppEvents\Schemes\Apps\Explorer\Navigating\.Current"

            'Holt den RegKey Wert bei erstern Aufruf
            Dim tmp As String = CType(Microsoft.Win32.Registry.GetValue(RegKey, "", String.Empty), String)
            ' The static RegValue keeps the first non-empty value read across calls. After muting,
            ' the key reads empty, and the cached value is what gets written back when the sound
            ' is turned on.
            If RegValue = String.Empty Then
                RegValue = tmp
            End If

            'On/Off-Aktionen
            If OnOff Then
                'Sound On
                Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\AppEvents\Schemes\Apps\Explorer\Navigating\.Current", "", RegValue)
            Else
                'Sound Off

                Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\AppEvents\Schemes\Apps\Explorer\Navigating\.Current", "", "")
            End If
        Catch ex As Exception

        End Try

    End Sub


    Private Sub tsbEnableFilter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbEnableFilter.Click
        FillRaumList()

    End Sub

    ''' <summary>
    ''' Changing the sub-department only reloads the list while the filter button is on.
    ''' </summary>
    Private Sub tscUAbtFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tscUAbtFilter.SelectedIndexChanged
        If tsbEnableFilter.Checked Then FillRaumList()
    End Sub

    ''' <summary>
    ''' The menu toggles only copy their state to the checkboxes; the checkbox handlers below do the
    ''' actual work.
    ''' </summary>
    Private Sub mnuHideGroup_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuHideGroup.CheckedChanged
        chkHideGroup.Checked = mnuHideGroup.Checked
    End Sub

    Private Sub mnuRoomTip_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRoomTip.CheckedChanged
        chkRoomTip.Checked = mnuRoomTip.Checked
    End Sub

    Private Sub mnuAdditionalCols_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAdditionalCols.CheckedChanged
        chkAdditionalCols.Checked = mnuAdditionalCols.Checked
    End Sub

    Private Sub mnuAskMove_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAskMove.CheckedChanged
        chkAskMove.Checked = mnuAskMove.Checked
    End Sub

    Private Sub chkHideGroup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHideGroup.CheckedChanged

        ' Grouping is applied only after the data set and the grid binding exist, because the
        ' toggle may change before the list is loaded.
        If Not m_ds Is Nothing AndAlso dgRaum.DataSource IsNot Nothing Then
            GroupUngroupGrid()

        End If


    End Sub

    ''' <summary>
    ''' The area, RKV id and FMSDSTNRK columns are shown or hidden together.
    ''' </summary>
    Private Sub chkAdditionalCols_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAdditionalCols.CheckedChanged

        colAreaItem.Visible = chkAdditionalCols.Checked
        colRKVID.Visible = chkAdditionalCols.Checked
        colFMSDSTNRK.Visible = chkAdditionalCols.Checked

    End Sub

    Private Sub chkRoomTip_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRoomTip.CheckedChanged
        FillRaumList()

    End Sub

    ''' <summary>
    ''' Writes grid edits back to T_BELEG_DETAIL on the connection of m_ds. Only Modified rows
    ''' produce an UPDATE; Added and Unchanged rows are skipped.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try
            m_ds.OpenConnection()
            ' SET takes the current values, and WHERE matches the row by its loaded department,
            ' PNR, DVERNR and object, so edits to those key columns still find the stored record.
            Dim strSQL As String = "UPDATE T_BELEG_DETAIL Set ABTEILUNG=@abt, PNR=@pnr, DVERNR=@dvernr, IDENT=@ident, " & _
               "UABTEILUNG=@uabt, FUNKTION=@funktion, Bemerkung=@bemerk, Name=@name, ipa_pnr=@ipa_pnr, ipa_dvernr=@ipa_dvernr,ipa_dstnrk=@ipa_dstnrk, ipa_dstnrzk=@ipa_dstnrzk  WHERE ABTEILUNG=@orgabt AND PNR=@orgpnr " & _
               "AND DVERNR=@orgdvernr AND LIEGOBJ=@liegobj"
            'Alle Rows durchgehen
            Dim dbCmd As IDbCommand = m_ds.Connection.CreateCommand
            ' One command is reused for all rows, and its parameters are cleared before each row
            ' is bound.
            For Each row As DataRow In m_dtRaumList.Rows
                Select Case row.RowState
                    Case DataRowState.Added

                    Case DataRowState.Modified
                        'Update

                        Dim newName As String = row("name").ToString
                        ' New values from the row, the WHERE from its values as loaded.
                        dbCmd.Parameters.Clear()
                        ' The ABT_ID column is written into the ABTEILUNG field.
                        AddParameter(dbCmd, "@abt", row("ABT_ID"))
                        AddParameter(dbCmd, "@pnr", row("PNR"))
                        AddParameter(dbCmd, "@dvernr", row("DVERNR"))
                        AddParameter(dbCmd, "@ident", row("IDENT"))
                        AddParameter(dbCmd, "@uabt", row("UABTEILUNG"))
                        AddParameter(dbCmd, "@funktion", row("FUNKTION"))
                        AddParameter(dbCmd, "@bemerk", row("BEMERKUNG"))
                        AddParameter(dbCmd, "@name", newName)
                        AddParameter(dbCmd, "@ipa_pnr", row("IPA_PNR"))
                        AddParameter(dbCmd, "@ipa_dvernr", row("IPA_DVERNR"))
                        AddParameter(dbCmd, "@ipa_dstnrk", row("IPA_DSTNRK"))
                        AddParameter(dbCmd, "@ipa_dstnrzk", row("IPA_DSTNRZK"))
                        ' The Original row version supplies the values the row had when it was
                        ' loaded, or when AcceptChanges was last called.
                        AddParameter(dbCmd, "@orgabt", row("ABT_ID", DataRowVersion.Original))
                        AddParameter(dbCmd, "@orgpnr", row("PNR", DataRowVersion.Original))
                        AddParameter(dbCmd, "@orgdvernr", row("DVERNR", DataRowVersion.Original))
                        AddParameter(dbCmd, "@liegobj", row("RKV_ID", DataRowVersion.Original))

                        dbCmd.CommandText = strSQL
                        dbCmd.ExecuteNonQuery()
                    Case DataRowState.Unchanged

                End Select
            Next
            dbCmd.Dispose()
            ' AcceptChanges runs only after every row has been written. If an error stops the
            ' loop, all rows stay Modified, and the rows already written are sent again on the
            ' next save.
            m_dtRaumList.AcceptChanges()

            dtRaumChanged = False
            m_ds.CloseConnection()
        Catch ex As Exception
            ' On failure the connection is closed here, because the close call in the try block
            ' was skipped.
            If Not m_ds Is Nothing Then
                m_ds.CloseConnection()
            End If
            MsgBox("Fehler beim Speichern der Änderungen!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Fehler...")
        End Try
    End Sub

    ''' <summary>
    ''' Discards all grid edits back to their original values. The grid is unbound and rebound so
    ''' that it rebuilds from the restored table, and GroupUngroupGrid then reapplies the grouping.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        m_dtRaumList.RejectChanges()
        dgRaum.Refresh()
        dgRaum.DataSource = Nothing
        dgRaum.DataSource = m_dtRaumList
        dtRaumChanged = False


        GroupUngroupGrid()

    End Sub

    ''' <summary>
    ''' Turns the sound back on once the panel has finished loading the HTML set in
    ''' dgRaum_MouseMove.
    ''' </summary>
    Private Sub wbInfo_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wbInfo.DocumentCompleted
        TurnOnOff_IENavSound(True)

    End Sub

    ''' <summary>
    ''' Loads the room templates into the type combo, showing NAME and using ID as the value. An
    ''' empty result or an error disables both the combo and the create button.
    ''' </summary>
    Private Sub FillRoomTypes()
        Try
            'Lade die Raumvorlagen aus Tabelle
            Dim dtRoomTemplates As DataTable = m_ds.RunQuery("SELECT * FROM T_FM_RAUMTYP ORDER BY NAME")

            If Not dtRoomTemplates Is Nothing AndAlso dtRoomTemplates.Rows.Count > 0 Then
                'Alles klar - da sind Raumtypen in der Tabelle
                tscRoomTypes.ComboBox.DisplayMember = "NAME"
                tscRoomTypes.ComboBox.ValueMember = "ID"
                tscRoomTypes.ComboBox.DataSource = dtRoomTemplates
                tscRoomTypes.Enabled = True
                tsbCreateRoomFromTemplate.Enabled = True
                ' The table is kept only when it has rows, so an empty result leaves the previous
                ' m_dtRaumTyp in place.
                m_dtRaumTyp = dtRoomTemplates
            Else
                'Keine Werte in der Tabelle
                tscRoomTypes.Enabled = False
                tsbCreateRoomFromTemplate.Enabled = False
            End If
        Catch ex As Exception
            MsgBox("Fehler beim Laden der Raumtypen!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Raumtypen laden...")
            tscRoomTypes.Enabled = False
            tsbCreateRoomFromTemplate.Enabled = False
        End Try
    End Sub

    Private Sub tsbEditRoomTemplate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbEditRoomTemplate.Click
        'Raumtyp editor öffnen
        Dim roomTypeForm As New FRoomType(m_ds)
        ' The templates are reloaded only when the editor closes with OK.
        If roomTypeForm.ShowDialog = DialogResult.OK Then
            'war OK also alles neu laden
            FillRoomTypes()
        End If
    End Sub

    ''' <summary>
    ''' Creates a room from the selected template, then copies the template's head desk into empty
    ''' desks for the new room.
    ''' </summary>
    Private Sub tsbCreateRoomFromTemplate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbCreateRoomFromTemplate.Click
        Try
            'Raumtyp aus Liste ermitteln
            'Test ob ein Integer
            If TypeOf tscRoomTypes.SelectedItem("id") Is Integer Then
                'Head-ID holen
                Dim headAPID As Integer = CType(CType(tscRoomTypes.ComboBox.SelectedItem(), DataRowView).Item("KOPF"), Integer)
                Dim roomType As Integer = CType(CType(tscRoomTypes.ComboBox.SelectedItem(), DataRowView).Item("ID"), Integer)
                ' A room number above 0 means the room was created; 0 or below only shows a
                ' message.
                Dim newRoomNr As Integer = APCreateNewRoom(m_ds, m_Version, roomType, "")
                ' The id stays 0 when no user is logged on.
                Dim prozId As Integer = 0
                If Not DRARALIOSecurityProvider.CurrentUser Is Nothing Then
                    prozId = DRARALIOSecurityProvider.CurrentUser.ID
                End If
                If newRoomNr > 0 Then
                    'Jetzt Heads nehmen und kopieren
                    If Not APCreateEmptyDesks(m_ds, newRoomNr, CInt(m_AbtId), m_RKVId, CInt(m_Version), headAPID, prozId) Then
                        MsgBox("Fehler beim anlegen der neuen Arbeitzplätze!", MsgBoxStyle.Critical, "Arbeitzplätze anlegen...")
                    Else
                        MsgBox("Arbeitsplätze wurden erfolgreich angelegt!", MsgBoxStyle.Information, "Arbeitsplätze anlegen...")
                    End If
                    ' The list is refreshed after the desk step whether it succeeded or not, then
                    ' the detail table is corrected and the grouping reapplied, in that order.
                    FillRaumList()
                    CorrectDetailTable()
                    GroupUngroupGrid()
                Else
                    MsgBox("Der Raum wurde aus unbekannten Gründen nicht angelegt!", MsgBoxStyle.Exclamation, "Raum anlegen...")
                End If
            Else
                MsgBox("Ausgewählter Raumtyp ist fehlerhaft! Bitte prüfen Sie diesen Raumtyp.", MsgBoxStyle.Exclamation, "Raumtyp...")
            End If
        Catch ex As Exception
            MsgBox("Fehler beim Anlegen des Raumes!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Raum anlegen...")
        End Try


    End Sub


#Region "Dialog RaumTypen"


#End Region

    ''' <summary>
    ''' While the combo's Tag holds any value, the change is ignored. Otherwise the new department
    ''' becomes m_AbtId, the list is reloaded, and then the sub-department filter is refilled.
    ''' </summary>
    Private Sub cmbAbteilungAbw_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAbteilungAbw.SelectedValueChanged

        If cmbAbteilungAbw.Tag Is Nothing Then
            m_AbtId = CStr(cmbAbteilungAbw.SelectedValue)
            FillRaumList()
            FillUAbtFilter()
        End If

    End Sub

End Class
