' Handles clicks on the room-assignment control's context menu, whose Tag carries the DataRow of
' the room or workplace being acted on. The handler runs in stages. First, a Select over the
' clicked item's Name removes employees, rough allocations or changes the department, and
' DSH-prefixed items remove a single employee. Second, on a connection opened on m_dsixfms, it
' links the selected graphic element to rooms and workplaces, deletes or dissolves them, appends
' desks, renumbers desks or navigates elsewhere. Finally it refreshes the list and info panel and
' disposes the menu. Each stage catches and reports its own errors, so a failure in one stage does
' not stop the later stages.
Imports System.Linq
Imports TORTERIO.PlugInLib
Imports GarlaRen.Belegungsmanagement
Imports GarlaRen.Belegung
Imports System.Data.OleDb
Imports TORTERIO.SecurityService
Imports TORTERIO.XMLStructure
Imports TORTERIO.BLL

Partial Public Class ucRaumZuwML
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw

#Region "Rooms - Context Menu"

    ''' <summary>
    ''' Both strip and item senders resolve to the owning ContextMenuStrip, because the row to act
    ''' on lives in the strip's Tag. An item is accepted only if its Owner is a ContextMenuStrip, or
    ''' DirectCast raises InvalidCastException. Any other sender type raises
    ''' InvalidOperationException before anything is changed.
    ''' </summary>
    Private Sub RoomContextMenuClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        Dim ContextMenu As ContextMenuStrip

        If TypeOf (sender) Is ContextMenuStrip Then
            ContextMenu = TryCast(sender, ContextMenuStrip)
        ElseIf TypeOf (sender) Is ToolStripMenuItem Then
            ContextMenu = DirectCast(DirectCast(sender, ToolStripMenuItem).Owner, ContextMenuStrip)
        Else
            Throw New InvalidOperationException("Aufruf kommt aus falscher Quelle: " & sender.GetType().FullName)
        End If

        ' The menu is hidden before any message box appears, but it is disposed only at the very
        ' end, because every stage still reads its Tag.
        ContextMenu.Hide()

        ' The Tag must hold a DataRow. RoomData wraps the same row for typed access (RowId,
        ' RaumNr, VersionId, Desk, AbtId, RKV_ID), while other steps read raw columns by name;
        ' DataRow name lookup falls back to a case-insensitive match, so "version_id" and
        ' "VERSION_ID" reach the same column.
        Dim datarow = DirectCast(ContextMenu.Tag, DataRow)
        Dim RoomData = New M_Shared.FM_BelegRow(datarow)

        Try
            Select Case e.ClickedItem.Name
                Case "CLEAR_ALL"
                    'alle Mitarbeiter entfernen...
                    If MsgBox("Sind Sie sicher das Sie alle Mitarbeiter löschen wollen?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Löschen...") = MsgBoxResult.Yes Then
                        'alle Mitarbeiter aufheben...

                        Dim intoffset As Integer
                        ' The loop bound is inclusive, so with m_DSHColCount = 3 the columns DSHI0
                        ' to DSHI3 are checked. Columns absent from the table and empty values are
                        ' skipped, and each remaining value is taken as a row ID and passed to
                        ' APMove2Room with 0 and 0.
                        For intoffset = 0 To m_DSHColCount
                            If datarow.Table.Columns.Contains("DSHI" & intoffset) AndAlso datarow("DSHI" & intoffset).ToString <> String.Empty Then
                                M_Shared.APMove2Room(m_dsixfms, CInt(datarow("DSHI" & intoffset)), 0, 0)
                            End If
                        Next

                        ' Only after the individual employees have been moved is the row itself
                        ' removed via APDeleteHighLevel.
                        M_Shared.APDeleteHighLevel(m_dsixfms, RoomData)

                    End If
                Case "CLEAR_ROOT"
                    If MsgBox("Sind Sie sicher das Sie diesen Mitarbeiter löschen wollen?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Löschen...") = MsgBoxResult.Yes Then
                        ' On a desk-sharing place only this row is moved away with 0 and 0,
                        ' leaving the shared desk in place. Otherwise the row is deleted outright.
                        ' In both cases the cost-centre assignment of the room is reopened
                        ' afterwards.
                        If M_Shared.APCheckRoomIsDeskSharing(m_dsixfms, datarow("RaumNR"), datarow("DESK"), datarow("VERSION_ID")) Then
                            M_Shared.APMove2Room(m_dsixfms, RoomData.RowId, 0, 0)
                        Else
                            M_Shared.APDeleteHighLevel(m_dsixfms, RoomData)
                        End If

                        OpenKstZuweisung(m_dsixfms, CInt(datarow("version_id")), CStr(datarow("raumnr")))
                    End If

                Case "ROOM_GBELEG"
                    If MsgBox("Wollen Sie die Grobbelegung zu diesem Raum wirklich löschen?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Raumzuweisung...") = MsgBoxResult.Yes Then
                        ' The version comes from the session value GVERSID, not from the row's
                        ' VERSION_ID.
                        M_Shared.GBDeleteZuw(m_dsixfms, CStr(datarow("RAUM_ID")), CInt(TORTERIO.SessionService.Get("GVERSID")))
                        ' The info published for this RAUM_ID under the Grobbelegung publisher is
                        ' removed after the database deletion, so the drawing no longer shows the
                        ' deleted rough allocation.
                        BELDataProvider.Instance.RemoveInfo(m_PlugInManager, CStr(datarow("RAUM_ID")), BELDataProvider.InfoPublisherEnum.Grobbelegung)

                    End If

                Case "CHANGEABT"
                    ChangeAbt(RoomData.RaumNr)

            End Select

            'Mitarbeiter entfernen... (linke Spalten)
            If e.ClickedItem.Name Like "DSH*" Then
                If MsgBox("Sind sie sicher das Sie diesen Mitarbeiter löschen wollen?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Löschen...") = MsgBoxResult.Yes Then
                    Dim strDSH = datarow("DSHI" & e.ClickedItem.Name.Replace("DSH", "")).ToString.Split(";"c)

                    ' The item name selects the column: "DSH2" has "DSH" stripped to "2" and reads
                    ' column DSHI2, whose value is converted to the row ID that is moved away with
                    ' 0 and 0.
                    M_Shared.APMove2Room(m_dsixfms, CInt(datarow("DSHI" & e.ClickedItem.Name.Replace("DSH", ""))), 0, 0)

                End If
            End If

        Catch ex As Exception
            ' Errors from this stage are only shown to the user. Execution continues with the
            ' database stage and the refresh below.
            MsgBox("Fehler beim Löschen des Mitarbeiters!" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Fehler...")
        End Try


        ' *********************************************************************************************************
        ' *************************************** database Actions ************************************************
        ' *********************************************************************************************************
        Try
            Dim sqlcmdx As IDbCommand

            ' The connection is opened once for the whole stage and closed either at the end of
            ' the Try or in the Catch. The single command object is reused for every statement, so
            ' parameters added to it stay attached to later statements.
            m_dsixfms.OpenConnection()
            sqlcmdx = m_dsixfms.Connection.CreateCommand
            ' These two reads run for every clicked item. If RaumNr or DESK is DBNull, CStr
            ' raises, and no database action of this stage runs.
            Dim roomnr As String = CStr(DirectCast(ContextMenu.Tag, DataRow)("RaumNr"))
            Dim deskNumber As String = CStr(DirectCast(ContextMenu.Tag, DataRow)("DESK"))
            ' The current user's ID is what gets passed as UID to APAppendEmptyDesks.
            Dim currentUserID = TORTERIO.PlugInLib.PlugInManager.Instance.SecurityProvider.CurrentUser.ID

            Select Case e.ClickedItem.Name

                Case "ROOM_ADD" 'Hinzufügen des Arbeitsplatzes


                    ' Room linking needs exactly one selected graphic object; it is cast to
                    ' ISHGBase to read its RKV id. With zero or several selections nothing
                    ' happens.
                    If XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects.Count = 1 Then
                        Dim GewerkId As Integer = DirectCast(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).GewerkID
                        Dim RKVId As String = DirectCast(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).RKVId
                        Dim RowId As Integer = -1
                        ' Looks up whether the element is already linked to a room row in this
                        ' version. RowId stays -1 when no row exists or the value is null.
                        sqlcmdx.CommandText = "SELECT ROW_ID FROM T_FM_BELEGPERS_RAUM WHERE RKV_ID=@rkvid AND VERSION_ID=" & RoomData.VersionId
                        sqlcmdx.Parameters.Add(m_dsixfms.GetNewParameter("@rkvid", RKVId))
                        Dim intVal = sqlcmdx.ExecuteScalar
                        If intVal IsNot Nothing AndAlso Not IsDBNull(intVal) Then RowId = CInt(intVal)

                        ' There are three outcomes. If the element is already linked and the user
                        ' confirms, it is moved to this room. If it is unlinked, it is linked
                        ' directly. If it is linked and the user declines, the ElseIf is false and
                        ' nothing changes.
                        If RowId > -1 AndAlso MsgBox("Raum ist bereits zugewiesen! Vorhergehende zuweisung löschen?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Raum zuweisen...") = MsgBoxResult.Yes Then
                            BELDataProvider.Instance.RemoveInfo(m_PlugInManager, RKVId, BELDataProvider.InfoPublisherEnum.Detailbelegung)
                            If Not IsDBNull(datarow("raum_id")) Then BELDataProvider.Instance.RemoveInfo(m_PlugInManager, CStr(datarow("Raum_Id")), BELDataProvider.InfoPublisherEnum.Detailbelegung)


                            ' The old rows' links are cleared before this room's rows take the
                            ' RKV_ID, so the element ends up linked to one room only.
                            sqlcmdx.CommandText = "UPDATE T_FM_BELEGPERS_RAUM Set RKV_ID=Null WHERE RKV_ID=@rkvid AND VERSION_ID=@versid"
                            ' The @rkvid parameter added above is still on the command, so both
                            ' following UPDATEs use it. Only the first UPDATE uses @versid; the
                            ' second concatenates its values.
                            sqlcmdx.Parameters.Add(m_dsixfms.GetNewParameter("@versid", RoomData.VersionId))
                            sqlcmdx.ExecuteNonQuery()
                            sqlcmdx.CommandText = "UPDATE T_FM_BELEGPERS_RAUM Set RKV_ID=@rkvid WHERE RAUMNR=" & RoomData.RaumNr & " AND VERSION_ID=" & RoomData.VersionId
                            sqlcmdx.ExecuteNonQuery()
                            ' A non-empty Pos_uid means a placed workplace position exists for the
                            ' row, and it is removed once the room takes the new element.
                            If datarow("Pos_uid").ToString <> String.Empty Then
                                FMBelegungLayer.DeleteAPPosition(m_dsixfms, DirectCast(datarow("Pos_uid"), Guid?))
                            End If
                        ElseIf RowId = -1 Then
                            ' In the unlinked case, the published detail info of whatever element
                            ' this room had before is cleared first. When no row is found,
                            ' ExecuteScalar returns Nothing, and appending "" yields an empty
                            ' string, so no removal is attempted.
                            sqlcmdx.CommandText = "SELECT RKV_ID FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR=" & RoomData.RaumNr & " AND VERSION_ID=" & RoomData.VersionId
                            Dim strValue As String = CStr(sqlcmdx.ExecuteScalar & "")
                            If strValue <> String.Empty Then BELDataProvider.Instance.RemoveInfo(m_PlugInManager, strValue, BELDataProvider.InfoPublisherEnum.Detailbelegung)

                            sqlcmdx.CommandText = "UPDATE T_FM_BELEGPERS_RAUM Set RKV_ID=@rkvid WHERE RAUMNR=" & RoomData.RaumNr & " AND VERSION_ID=" & RoomData.VersionId
                            sqlcmdx.ExecuteNonQuery()
                            If datarow("Pos_uid").ToString <> String.Empty Then
                                FMBelegungLayer.DeleteAPPosition(m_dsixfms, DirectCast(datarow("Pos_uid"), Guid?))
                            End If
                        End If
                    End If

                Case "AP_ADD" 'Hinzufügen des Arbeitsplatzes

                    Dim GewerkId As Integer = DirectCast(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).GewerkID
                    Dim RKVId As String = DirectCast(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).RKVId

                    'Ist Rever?
                    If GewerkId = Common.ObjectKeyProvider.GewerkIds.Arbeitsplatz AndAlso RKVId <> String.Empty AndAlso RKVId.StartsWith(RoomData.RKV_ID) AndAlso RKVId.Length > 14 Then


                        ' The element's own workplace row takes precedence: if it exists, its room
                        ' and desk are overwritten. Otherwise an existing row for this room and
                        ' desk receives the element id. A new row is inserted only when neither
                        ' exists, all within the room's version.
                        If m_dsixfms.GetValue("select isnull(count(*),0) from t_fm_belegpers_ap where ap_rkv_id=@rkvidap and VersionID=@versid", m_dsixfms.GetNewParameter("@rkvidap", RKVId), m_dsixfms.GetNewParameter("@versid", RoomData.VersionId)) > 0 Then
                            Dim objim As New TORTERIO.BLL.InsertUpateManager(m_dsixfms, "t_fm_belegpers_ap")
                            objim.AddDataParameter("raumnummer", RoomData.RaumNr)
                            objim.AddDataParameter("tischnummer", RoomData.Desk)
                            objim.AddWhereParameter("ap_rkv_id", RKVId)
                            objim.AddWhereParameter("VersionID", RoomData.VersionId)
                            objim.PerformUpdate()
                        ElseIf m_dsixfms.GetValue("select isnull(count(*),0) from t_fm_belegpers_ap where Raumnummer=@raumnr and tischnummer=@tischnr  and VersionID=@versid", m_dsixfms.GetNewParameter("@raumnr", RoomData.RaumNr), m_dsixfms.GetNewParameter("@tischnr", RoomData.Desk), m_dsixfms.GetNewParameter("@versid", RoomData.VersionId)) > 0 Then

                            Dim objim As New TORTERIO.BLL.InsertUpateManager(m_dsixfms, "t_fm_belegpers_ap")
                            objim.AddDataParameter("ap_rkv_id", RKVId)
                            objim.AddWhereParameter("raumnummer", RoomData.RaumNr)
                            objim.AddWhereParameter("tischnummer", RoomData.Desk)
                            objim.AddWhereParameter("VersionID", RoomData.VersionId)
                            objim.PerformUpdate()
                        Else
                            Dim objim As New TORTERIO.BLL.InsertUpateManager(m_dsixfms, "t_fm_belegpers_ap")
                            objim.AddDataParameter("ap_rkv_id", RKVId)
                            objim.AddDataParameter("raumnummer", RoomData.RaumNr)
                            objim.AddDataParameter("tischnummer", RoomData.Desk)
                            objim.AddDataParameter("VersionID", RoomData.VersionId)
                            objim.PerformInsert()
                        End If
                        ' The room element recorded for the workplace in qrr_arbeitsplatz is then
                        ' written as RKV_ID of this room's rows in the same version.
                        Dim strZuRaumId As String = m_dsixfms.GetValue("select zu_raum_id from qrr_arbeitsplatz where rkv_id=@rkvid", m_dsixfms.GetNewParameter("@rkvId", RKVId))
                        If strZuRaumId.ToString.Length > 0 Then
                            Dim objim As New TORTERIO.BLL.InsertUpateManager(m_dsixfms, "T_FM_BELEGPERS_RAUM")
                            objim.AddDataParameter("rkv_id", strZuRaumId)
                            objim.AddWhereParameter("raumnr", RoomData.RaumNr)
                            objim.AddWhereParameter("Version_ID", RoomData.VersionId)
                            objim.PerformUpdate()
                        End If

                    End If


                Case "ROOM_DELETE" 'Löschen Raumzuweisung

                    Dim GewerkId As Integer = DirectCast(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).GewerkID


                    If MsgBox("Wollen Sie diese Zuweisung wirklich löschen?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Raumzuweisung...") = MsgBoxResult.Yes Then

                        ' In Visual Basic, Nothing compares equal to String.Empty, so when no room
                        ' row exists the RemoveInfo call is skipped and only the UPDATE runs.
                        sqlcmdx.CommandText = "Select RKV_ID FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR=" & RoomData.RaumNr & " And VERSION_ID=" & RoomData.VersionId
                        Dim strValue As String = CStr(sqlcmdx.ExecuteScalar)
                        If strValue <> String.Empty Then BELDataProvider.Instance.RemoveInfo(m_PlugInManager, strValue, BELDataProvider.InfoPublisherEnum.Detailbelegung)


                        sqlcmdx.CommandText = "UPDATE T_FM_BELEGPERS_RAUM Set RKV_ID=Null WHERE RAUMNR=" & RoomData.RaumNr & " And VERSION_ID=" & RoomData.VersionId
                        sqlcmdx.ExecuteNonQuery()
                        If datarow("Pos_uid").ToString <> String.Empty Then
                            FMBelegungLayer.DeleteAPPosition(m_dsixfms, DirectCast(datarow("Pos_uid"), Guid?))
                        End If
                    End If

                Case "AP_DELETE" 'Löschen Arbeitspatzzuweisung

                    If MsgBox("Wollen Sie diese Zuweisung wirklich löschen?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Arbeitsplatzzuweisung...") = MsgBoxResult.Yes Then

                        'Evtl. Raum löschen...
                        Dim RKVId = DirectCast(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).RKVId
                        ' The published detail info is removed before the database row, keyed by
                        ' the element's RKV id. An empty id skips only this removal; the DELETE
                        ' still runs with it.
                        If RKVId <> String.Empty Then BELDataProvider.Instance.RemoveInfo(m_PlugInManager, RKVId, BELDataProvider.InfoPublisherEnum.Detailbelegung)

                        sqlcmdx.CommandText = "delete from  T_FM_BELEGPERS_AP where ap_rkv_id=@rkvid AND VERSIONID=" & RoomData.VersionId
                        sqlcmdx.Parameters.Add(m_dsixfms.GetNewParameter("@rkvid", RKVId))
                        sqlcmdx.ExecuteNonQuery()
                        ' After the workplace row is deleted, APMakeFree is called with the room
                        ' data, and any placed position is removed.
                        M_Shared.APMakeFree(m_dsixfms, RoomData)

                        If datarow("Pos_uid").ToString <> String.Empty Then
                            FMBelegungLayer.DeleteAPPosition(m_dsixfms, DirectCast(datarow("Pos_uid"), Guid?))
                        End If
                    End If

                Case "CLEAR_AP" 'Ganzen Arbeitsplatz auflösen...
                    ' A desk-sharing place is released without confirmation by moving only this
                    ' row. A normal workplace is deleted completely after a critical confirmation.
                    ' The cost-centre view is reopened in every case, including when the user
                    ' declines.
                    If M_Shared.APCheckRoomIsDeskSharing(m_dsixfms, datarow("RaumNR"), datarow("DESK"), datarow("VERSION_ID")) Then
                        M_Shared.APMove2Room(m_dsixfms, RoomData.RowId, 0, 0)
                    Else
                        If MsgBox("Wollen Sie den Arbeitsplatz wirklich auflösen? Alle derzeitig erfassten Informationen werden gelöscht!", MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Auflösen...") = MsgBoxResult.Yes Then
                            M_Shared.APDeleteComplete(m_dsixfms, RoomData)
                            If datarow("Pos_uid").ToString <> String.Empty Then
                                FMBelegungLayer.DeleteAPPosition(m_dsixfms, DirectCast(datarow("Pos_uid"), Guid?))
                            End If
                        End If

                    End If
                    OpenKstZuweisung(m_dsixfms, CInt(datarow("version_id")), CStr(datarow("raumnr")))

                Case "CLEAR_ROOM" 'Ganzen Raum auflösen...
                    If MsgBox("Wollen Sie den Raum wirklich auflösen? Alle derzeitig erfassten Informationen werden gelöscht!", MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Auflösen...") = MsgBoxResult.Yes Then
                        ' Dissolving the room is delegated to RoomDeleteComplete. The row's own
                        ' position, if any, is removed afterwards.
                        M_Shared.RoomDeleteComplete(m_dsixfms, RoomData)
                        If datarow("Pos_uid").ToString <> String.Empty Then
                            FMBelegungLayer.DeleteAPPosition(m_dsixfms, DirectCast(datarow("Pos_uid"), Guid?))
                        End If
                    End If
                Case "APPENDDESK"
                    'Arbeitsplatz anlegen.
                    If M_Shared.APCheckRoomNOTIsFull(m_dsixfms, RoomData.RaumNr, RoomData.VersionId) Then
                        M_Shared.APAppendEmptyDesks(m_dsixfms, CInt(roomnr), RoomData.AbtId, RoomData.RKV_ID, RoomData.VersionId, currentUserID)
                        OpenKstZuweisung(m_dsixfms, RoomData.VersionId, CStr(RoomData.RaumNr))
                    Else
                        MsgBox("Die Kapazität von diesem Raum ist leider ausgeschöpft! Der zusätzliche Arbeitsplatz konnte nicht angelegt werden.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Arbeitsplatz anlegen...")
                    End If
                Case "APPENDDESKSHARING"
                    'Arbeitsplatz anlegen.
                    M_Shared.APAppendEmptyDesks(m_dsixfms, CInt(roomnr), CInt(deskNumber), RoomData.AbtId, RoomData.RKV_ID, RoomData.VersionId, currentUserID)
                    OpenKstZuweisung(m_dsixfms, RoomData.VersionId, CStr(RoomData.RaumNr))
                Case "CHANGEDDESK"
                    ' InputBox returns an empty string on Cancel, which skips the whole change.
                    Dim newDeskNumber = InputBox("Neue Desk Nummer:")
                    If newDeskNumber <> String.Empty Then
                        Dim checkdeskNumber As UInteger

                        ' Only positive whole numbers pass: "0", "-3" and "abc" are rejected.
                        ' "3000000000" passes TryParse, but CInt then raises OverflowException,
                        ' which the stage's Catch reports.
                        If UInteger.TryParse(newDeskNumber, checkdeskNumber) AndAlso checkdeskNumber > 0 Then
                            ' The uniqueness check and the change both take the row's RowId. When
                            ' a placed position exists, its desk label is updated with the same
                            ' number as text.
                            If FMBelegungLayer.ExistsDeskNumber(m_dsixfms, RoomData.RowId, CInt(checkdeskNumber)) Then
                                MsgBox("Diese Desknummer ist bereits vorhanden.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                            Else
                                FMBelegungLayer.ChangeDeskNumber(m_dsixfms, RoomData.RowId, CInt(checkdeskNumber))
                                If datarow("Pos_uid").ToString <> String.Empty Then
                                    FMBelegungLayer.UpdateAPDesk(m_dsixfms, DirectCast(datarow("Pos_uid"), Guid), CStr(checkdeskNumber))
                                End If
                            End If
                        Else
                            MsgBox("Keine gültige Desk Nummer.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                        End If

                    End If
                Case "GoToRoom"
                    ' Zooms the drawing to the room element in the "Belegung" context. This item
                    ' is also excluded from the list refresh below.
                    FMCommon.ZoomToElement(CStr(datarow("RKVIDRAUM")), m_PlugInManager, "Belegung")
                Case "GotoPersonaldatenverwaltung"
                    ' These values come from the grid's first selected row, reached late-bound
                    ' through DataBoundItem.row, not from the menu's Tag. At least one grid row
                    ' must be selected.
                    Dim pnr As String = dgRaum.SelectedRows(0).DataBoundItem.[row]("PNR").ToString()
                    Dim dvernr As String = dgRaum.SelectedRows(0).DataBoundItem.[row]("DVERNR").ToString()
                    ' The exit date and pension date columns are converted by
                    ' ParseAusgetretenStatus into the status passed along with the person and
                    ' contract numbers.
                    Dim ausgetretenStatus As String = BelegMan.ParseAusgetretenStatus(dgRaum.SelectedRows(0).DataBoundItem.[row]("AUSDAT").ToString(), dgRaum.SelectedRows(0).DataBoundItem.[row]("PENSDT").ToString())
                    TORTERIO.PlugInLib.PlugInManager.PluginSwitch.JumpToSpecificPersonInPersonaldatenverwaltungFromOutside(pnr, dvernr, ausgetretenStatus)
                Case "GotoApPosition"
                    FMCommon.ZoomToElement(CStr(datarow("RKVIDRAUM")), m_PlugInManager, "Belegung")
                    ' The view first zooms to the room and then to the workplace position
                    ' identified by the selected grid row's POS_UID.
                    TORTERIO.PlugInLib.PlugInManager.Instance.ZoomOnElement(dgRaum.SelectedRows(0).DataBoundItem.[row]("POS_UID").ToString(), "", "", "", -1, True)
            End Select

            m_dsixfms.CloseConnection()
        Catch ex As Exception
            ' The connection is closed here as well, so an error does not leave it open. The log
            ' message includes the clicked item's name.
            If m_dsixfms IsNot Nothing Then m_dsixfms.CloseConnection()
            TORTERIO.LogHandler.ShowError(GetType(ucRaumZuwML), String.Format("Fehler beim ausführen des Kontextmenü Befehls. ({0})", e.ClickedItem.Name) & vbNewLine & ex.Message, ex)
        End Try


        Select Case e.ClickedItem.Name
            Case "SEARCHBOX"
        End Select

        ' Items whose names start with CANCEL, NOTHING or GoToRoom skip the refresh. Every other
        ' item raises UpdateList and rebuilds the room list, even when the user declined a
        ' confirmation.
        If Not e.ClickedItem.Name Like "CANCEL*" AndAlso Not e.ClickedItem.Name Like "NOTHING*" AndAlso Not e.ClickedItem.Name Like "GoToRoom*" Then 'Return von Suchbox...
            'Bei Raumbelegung...
            RaiseEvent UpdateList(m_dsixfms, New EventArgs)
            FillRaumList()
        End If

        ' The info panel is refreshed after every click, including the items excluded from the
        ' list refresh.
        M_InfoPanel.UpdateInfoPanel(m_AbtId, m_PlugInManager, m_dsixfms)

        ' The menu is used for one click only and is disposed here, after every stage has finished
        ' reading its Tag.
        ContextMenu.Dispose()
    End Sub

#End Region


End Class
