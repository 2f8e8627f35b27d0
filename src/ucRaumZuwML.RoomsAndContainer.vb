' Creates room records for rooms picked in the graphic plan, lists rooms and desks with their
' occupants, assigns people to desks, and moves people between the room grid (dgRaum) and the
' container grid (dgRaumContainer) by drag and drop. Plan selections are matched to a version
' through m_VersionsRkvIds, and rows are written through M_Shared and InsertUpateManager on
' m_dsixfms. After each write, FillRaumList or FillRaumContainerList reloads the grids. Dragged
' rows pass between handlers in m_doDragDrop and m_doDragDropContainer, which are cleared after a
' drop or mouse-up.
Imports ISH
Imports ISH.XMLStructure
Imports ISH.PlugInLib
Imports ISH.ISHCollections
Imports ISH.BLL
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports GarlaRen.Belegung

Partial Public Class ucRaumZuwML
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw
#Region "Declaration"

#End Region


    'Raum Typ zuweisung
    'führt Aktionen aus um einen Raum vom Typ X an einer markierten Stelle im Plan
    'einzufügen.
    Private Sub tsbCreateRoomFromPlan_Click(sender As Object, e As EventArgs) Handles tsbCreateRoomFromPlan.Click
        ' Any exception anywhere in the loop is caught below and logged. Rooms already created for
        ' earlier selected items stay created, but FillRaumList is then skipped, so the grid can
        ' lag behind the data.
        Try
            'get current seleted row for Raumtyp from Room type list
            Dim drv As DataRowView = CType(tscRoomTypes.SelectedItem, DataRowView)

            'get ID value for checking if a correct element is selected for creating a Room
            Dim rowId = drv("id")

            'Get a list of the items currently selected in plan
            Dim listSelected As ArrayList = Common.ObjectKeyProvider.GetFromSelectionByGewerkId(Common.ObjectKeyProvider.GewerkIds.Raum)

            'if list is nothing or items not selected in tree then user have no element selected in plan
            'give a warning
            If listSelected Is Nothing OrElse listSelected.Count = 0 Then
                MsgBox("Bitte wählen Sie zuerst einen Raum im Plan aus.", MsgBoxStyle.Information, "Raum erstellen...")
            Else 'user have an element selected in plan

                'validations
                If TypeOf rowId Is Int32 Then
                    ' KOPF_NEU takes precedence over KOPF whenever it is not DBNull: KOPF_NEU = 4
                    ' and KOPF = 2 gives 4, while KOPF_NEU = DBNull and KOPF = 2 gives 2.
                    Dim Kopf As Int32 = If(Not IsDBNull(drv("KOPF_NEU")), drv("KOPF_NEU"), drv("KOPF"))
                    Dim RaumTyp As Int32 = drv("ID")


                    'for each item of list, create a room
                    For Each gb As ISHGBase In listSelected

                        'check if is a valid rkv_id for insert
                        If gb.RKVId <> String.Empty AndAlso gb.RKVId.Length >= 10 Then

                            'get object ID from rkv_id
                            'if is not a valid object id, or this version have a rkv_id that cannot be exists
                            'then give a warning
                            Dim ObjektRkvId As String = gb.RKVId.Substring(0, 10)
                            ' The length check above guarantees Substring(0, 10) cannot throw. A
                            ' 14-character RKV id is reduced to its first 10 characters, and only
                            ' keys present in m_VersionsRkvIds give a version to create the room
                            ' in.
                            If m_VersionsRkvIds.ContainsKey(ObjektRkvId) Then

                                'get version_id valid for this object rkv_id
                                Dim NewVersionId As Int32 = m_VersionsRkvIds.Item(ObjektRkvId)

                                'insert only if not exists
                                'when a room graphic element is present on other layers it could be added twice in the same list
                                If Not FMBelegungLayer.ExistRoomRkvId(m_dsixfms, gb.RKVId, NewVersionId) Then

                                    'add room and eventually workplaces
                                    Dim roomId As Integer = M_Shared.APCreateNewRoom(m_dsixfms, NewVersionId, RaumTyp, gb.RKVId)
                                    ' The changer id falls back to 0 when no user is logged in, so
                                    ' desk creation still runs.
                                    Dim ChangerUserID As Integer = 0
                                    If Not LROOESecurityProvider.CurrentUser Is Nothing Then
                                        ChangerUserID = LROOESecurityProvider.CurrentUser.ID
                                    End If
                                    ' A room id of 0 or less is treated as a failed room insert,
                                    ' and in that case no desks are attempted.
                                    If roomId > 0 Then
                                        ' Kopf, resolved once before the loop, is passed for every
                                        ' selected room, so all rooms created in one click share
                                        ' the same value.
                                        If Not M_Shared.APCreateEmptyDesks(m_dsixfms, roomId, m_AbtId, ObjektRkvId, NewVersionId, Kopf, ChangerUserID) Then
                                            MsgBox("Fehler beim anlegen der neuen Arbeitzplätze!", MsgBoxStyle.Critical, "Arbeitzplätze anlegen...")
                                        Else
                                            MsgBox("Arbeitsplätze wurden erfolgreich angelegt!", MsgBoxStyle.Information, "Arbeitsplätze anlegen...")
                                        End If
                                    Else
                                        MsgBox("Der Raum wurde aus unbekannten Gründen nicht angelegt!", MsgBoxStyle.Exclamation, "Raum anlegen...")
                                    End If
                                Else
                                    ' Each rejection message is shown per selected item, so a
                                    ' multi-selection can raise several message boxes in a row
                                    ' while the remaining items are still processed.
                                    MsgBox("Ein gewählter Raum ist bereits zugewiesen.", MsgBoxStyle.Information, "Raum erstellen...")
                                End If
                            Else
                                MsgBox("Ein gewählter Raum besitzt keine gültige Objekt-Id für diese Belegung.", MsgBoxStyle.Information, "Raum erstellen...")
                            End If
                        Else
                            MsgBox("Ein gewählter Raum besitzt keine oder eine Fehlerhafte RKV-Id.", MsgBoxStyle.Information, "Raum erstellen...")
                        End If
                    Next

                    'refresh data view / room info table
                    FillRaumList()
                Else
                    ' Reached when the selected room type has a non-integer id (for example
                    ' DBNull), in which case nothing is created.
                    MsgBox("Ausgewählter Raumtyp ist fehlerhaft! Bitte prüfen Sie diesen Raumtyp.", MsgBoxStyle.Exclamation, "Raumtyp...")
                End If
            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucRaumZuwML), "Fehler beim erstellen des neuen Raumes.", ex)
        End Try
    End Sub


#Region "Tree/List - View"

    Private Sub cmbAbteilungAbw_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbAbteilungAbw.SelectedValueChanged
    End Sub


    ''' <summary>
    ''' Den SQL für die Platzansicht aufbauen
    ''' </summary>
    Private Function GetSQL_RaumListItemArea() As String
        ' Returns a query template, not executable SQL. The tokens @abtid, @dvers, @rkvid and
        ' @UABTFILTER are textual placeholders to be replaced by literal values. Because '@abtid'
        ' also appears quoted, substituting -1 turns that comparison into '-1'='-1' and disables
        ' the department filter.
        Dim sql As String
        ' Room, desk and room id come from T_FM_BELEGPERS_AP when a desk row matches, else from
        ' the occupancy row. APNummer is the text after the last '-' in ap_rkv_id: "A-B-12"
        ' reversed is "21-B-A", CHARINDEX gives 3, RIGHT(...,2) gives "12". TUERSNR_SORT left-pads
        ' to 12 digits ("45" becomes "000000000045"). The QRR_RAUM join maps a NULL room id to
        ' '$$$' against '', so NULL never matches NULL.
        sql = "" &
                        "SELECT" & vbNewLine &
                        "db.VERSION_ID,db.ABT_ID,db.PNR,db.DVERNR," & vbNewLine &
                        "CASE db.APFREI WHEN 0 THEN db.IDENT ELSE '*** FREIER AP (' + db.IDENT + ') ***' END AS IDENT," & vbNewLine &
                        "db.APFREI,db.UABTEILUNG,db.FUNKTION,db.BEMERKUNG," & vbNewLine &
                        "case when apraum.ap_rkv_id is null then convert(nvarchar(max),db.RAUMNR) else apraum.raumnummer end as RAUMNR," & vbNewLine &
                        "case when apraum.ap_rkv_id is null then convert(nvarchar(max),db.DESK) else apraum.tischnummer end as DESK," &
                        "db.FNAM,db.VNAM,db.IPA_PNR,db.IPA_DVERNR," & vbNewLine &
                        "db.IPA_DSTNRK,db.IPA_DSTNRZK,db.RKV_ID,db.RKV_LEN,db.ROW_ID," & vbNewLine &
                        "db.CRUID,db.CRDAT,db.CHUID,db.CHDAT, " & vbNewLine &
                        "T_FM_RAUMTYP.ID, T_FM_RAUMTYP.M2,fms.AUSDAT, fms.PENSDT," & vbNewLine &
                        "obj.BEZ AS OBJEKT_NAME," & vbNewLine &
                        "case when apraum.ap_rkv_id is null then dbr.RKV_ID  else apraum.ap_rkv_id end AS RAUM_ID, " & vbNewLine &
                        "qrr.FLAECHE AS AREA, qrr.TUERSNR AS TUERSNR, qrr.RAUMBUCHNUMMER AS RAUMBUCHNUMMER, qrr.NUTZUNG AS NUTZUNG,right('000000000000' + qrr.TUERSNR,12) as TUERSNR_SORT," & vbNewLine &
                        "abt.FILTER_DSTNRK AS BEL_DSTNRK,abt.FILTER_DSTNRZK AS BEL_DSTNRZK," & vbNewLine &
                        "abt.NAME_LANG AS ABT_NAME_LANG," & vbNewLine &
                        "fms.DSTNRK AS FMS_DSTNRK,fms.DSTNRZK AS FMS_DSTNRZK, fms.DSTNRK  + ' / ' + fms.DSTNRZK  AS FMSDST,fms.PersType,fms.PNR as FMS_PNR,apraum.ap_rkv_id,db.KOSTEN_ID,format(db.AP_BEL_PROZ, 'N2', 'de-de') as AP_BEL_PROZ" & vbNewLine &
                        ",isnull(right(apraum.ap_rkv_id,  CHARINDEX('-', reverse(apraum.ap_rkv_id))-1),'') as APNummer, CNT.AP_CNT,qrr.rkv_id as RKVIDRAUM, abt.name_kurz abt_name_kurz, abt.id abt_id,appos.POS_UID" & vbNewLine &
                        "FROM T_FM_BELEGPERS db" & vbNewLine &
                        "LEFT JOIN T_FM_BELEGPERS_RAUM dbr ON db.RAUMNR = dbr.RAUMNR AND db.VERSION_ID=dbr.VERSION_ID " & vbNewLine &
                        "LEFT JOIN T_FM_RAUMTYP ON dbr.RAUMTYP = T_FM_RAUMTYP.ID " & vbNewLine &
                        "LEFT JOIN T_FM_ABTEILUNG abt ON db.ABT_ID = abt.ID " & vbNewLine &
                        "LEFT JOIN T_FMS_Person fms ON db.PNR = fms.PNR AND db.DVERNR = fms.DVERNR" & vbNewLine &
                        "left Join QRR_RAUM qrr ON isnull(dbr.RKV_ID,'$$$') = isnull(qrr.RKV_ID,'')" & vbNewLine &
                        "left join T_OBJEKT obj on db.RKV_ID=obj.LIEGID + '-' + obj.OBJID" & vbNewLine &
                        "Left Join T_FM_BELEGPERS_AP APRaum On Apraum.Raumnummer = db.RAUMNR and APRaum.TischNummer = db.DESK and APRaum.versionid= db.VERSION_ID" & vbNewLine &
                        "left join (select count (*) as AP_CNT, ZU_RAUM_ID from QRR_ARBEITSPLATZ group by ZU_RAUM_Id) as CNT on CNT.ZU_RAUM_ID = qrr.RKV_ID" & vbNewLine &
                        "left join [dbo].[T_FM_BELEGPERS_AP_POSITION] appos on db.VERSION_ID = appos.versionid and lower(db.RAUMNR) = appos.RAUMNUMMER and lower(db.DESK) = appos.TISCHNUMMER" & vbNewLine &
                        "WHERE " & vbNewLine &
                        "db.RAUMNR in" & vbNewLine &
                        "(" & vbNewLine &
                        vbTab & "SELECT RAUMNR FROM T_FM_BELEGPERS " & vbNewLine &
                        vbTab & "WHERE (db.ABT_ID in (@abtid) or '@abtid'='-1') AND db.VERSION_ID in (@dvers) AND db.RKV_ID in (@rkvid)  AND db.RaumNr>0 " & vbNewLine &
                        ") AND db.VERSION_ID in (@dvers)" & vbNewLine &
                        "@UABTFILTER" & vbNewLine &
                        "ORDER BY qrr.TUERSNR, db.RAUMNR, db.DESK" & vbNewLine

        Return sql
    End Function

    Private Sub dgRaum_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgRaum.CellContentClick

        Try
            ' Header clicks report index -1 and are ignored.
            If e.RowIndex < 0 Then Exit Sub
            If e.ColumnIndex < 0 Then Exit Sub

            Dim Columnname As String = dgRaum.Columns(e.ColumnIndex).Name
            If Columnname = colZuw.Name Then
                'Kostenstellen zuweisen und prozentual aufteilen
                Dim drv As DataRowView = dgRaum.Rows(e.RowIndex).DataBoundItem
                ' The assignment column opens the percentage split of cost centres for this row's
                ' version and room number.
                OpenKstZuweisung(m_dsixfms, drv.Item("version_id"), drv.Item("raumnr"))
            ElseIf Columnname = colAddChangeMA.Name Then
                Dim drv As DataRowView = dgRaum.Rows(e.RowIndex).DataBoundItem
                Dim Belegung As Belegung.M_Shared.FM_BelegRow = New Belegung.M_Shared.FM_BelegRow(drv.Row)
                Dim PNR As String = drv.Item("PNR").ToString
                ' For a free desk the person number is cleared, so the dialog opens empty instead
                ' of showing a placeholder occupant.
                If drv.Item("apfrei") = True Then PNR = "" 'rem PNR wenn freier Arbeitsplatz zur Bearbeitung geöffnet wird
                Dim FAdd As FAddChangeMit = New FAddChangeMit(m_dsixfms, PNR, drv.Item("DVERNR").ToString, drv.Item("ABT_ID"), drv.Item("RKV_ID"))
                ' The dialog result must be OK and a person must have been chosen. And (not
                ' AndAlso) evaluates both sides even after Cancel.
                If FAdd.ShowDialog = Windows.Forms.DialogResult.OK And Not FAdd.PNR = String.Empty Then
                    ' Other assignments of the chosen person are resolved, with the user's
                    ' confirmation, before this row is overwritten.
                    CheckCurrentBelegMakeAPFrei(Belegung, FAdd.PNR, FAdd.DVERNR)
                    If Not Belegung.APFrei Then
                        If Not Belegung.PNR = "0000000" Then
                            'Die Person "{0} {1}" wird in der Belegung von der Kostenstelle "{2} {3}" nach Kostenstelle "{4} {5}" übernommen. Mitarbeiter vorher entfernen"
                        End If
                    End If

                    Dim ChangerUserID As Integer = PlugInManager.Instance.SecurityProvider.CurrentUser.ID
                    ' Writes the chosen person, employment number and department into the row
                    ' identified by its ROW_ID, then reloads the list.
                    M_Shared.APUpdateRowWithPNR(m_dsixfms, FAdd.PNR, FAdd.DVERNR, FAdd.AbtId, Belegung.RowId, ChangerUserID)
                    FillRaumList() 'new
                End If
            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucRaumZuwML), "Fehler " & vbNewLine & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Check current belegRow entry if have this PNR and DVERNR and make it free also in other RKV_ID
    ''' </summary>
    Private Sub CheckCurrentBelegMakeAPFrei(ByVal belegRow As Belegung.M_Shared.FM_BelegRow, ByVal newPNR As String, ByVal newDVERNR As String)
        'get all rows with this PNR and DVERNR current selected version
        'exclude this ROW_ID because the user is inserting changing this row person in this line!
        Dim dt As DataTable = M_Shared.APGetRowsByPNR(m_dsixfms, newPNR, newDVERNR, m_Versions)

        'check for row to be freed before this operation
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            ' Delete only marks rows inside this local table, so iterating Rows while deleting is
            ' safe. AcceptChanges then removes them, leaving only real conflicts in other rows.
            For Each dr As DataRow In dt.Rows
                ' The row being edited is not a conflict, and rows with room number 0 are not desk
                ' assignments, so neither asks to be freed.
                If dr.Item("ROW_ID") = belegRow.RowId OrElse dr.Item("RAUMNR") = 0 Then
                    dr.Delete()
                End If
            Next
            dt.AcceptChanges()
            'if still row exists, announce a warning
            If dt.Rows.Count > 0 Then
                Dim msg As String = ""
                If MsgBox("Mitarbeiter ist bereits innerhalb der Liegenschaft / Objekt zugewiesen." & vbNewLine _
                          & "Wollen Sie den Mitarbeiter von den anderen Orten entfernen? (wird ein freier Arbeitsplatz)" & vbNewLine _
                          & vbNewLine & msg,
                        MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo,
                        "Mitarbeiter entfernen...") = MsgBoxResult.Yes Then

                    ' On Yes, every conflicting row in the selected versions becomes a free desk.
                    ' On No, the person keeps those places and is also placed here.
                    For Each dr As DataRow In dt.Rows
                        Belegung.M_Shared.APMakeFree(m_dsixfms, dr.Item("ROW_ID"))
                    Next
                End If
            End If
        End If

        'get all rows with this PNR and DVERNR in other versions (but same RKV_ID)
        'exclude this ROW_ID because the user is inserting changing this row person in this line!
        If FMVersionLayer.IsVersionBestand(belegRow.VersionId, m_dsixfms) Then
            ' A non-empty result is shown to the user as the other location's RKV id.
            Dim RKV_ID As String = M_Shared.APIsPNRUsedOtherRkvIds(m_dsixfms, newPNR, newDVERNR, belegRow.RKV_ID)
            If RKV_ID <> String.Empty Then
                'check for row to be freed before this operation
                Dim r As MsgBoxResult = MsgBox("Mitarbeiter ist bereits bei einer anderen Liegenschaft / Objekt zugewiesen." & vbNewLine _
                          & "Wollen Sie den Mitarbeiter von den anderen Orten entfernen? (wird ein freier Arbeitsplatz)" & vbNewLine _
                          & vbNewLine & RKV_ID,
                        MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo,
                        "Mitarbeiter entfernen...")

                If r = MsgBoxResult.Yes Then
                    'for each RKV_ID entry with same PNR and DVERNR, check version id if is a version_bestand then make it free
                    Dim dtOther As DataTable = M_Shared.APGetRowsByPNR_ExcludeRkvId(m_dsixfms, newPNR, newDVERNR, belegRow.RKV_ID)
                    ' Only rows whose own version is a Bestand version are freed, so plan versions
                    ' elsewhere keep the person.
                    For Each dr As DataRow In dtOther.Rows
                        If FMVersionLayer.IsVersionBestand(dr.Item("VERSION_ID"), m_dsixfms) Then
                            Belegung.M_Shared.APMakeFree(m_dsixfms, dr.Item("ROW_ID"))
                        End If
                    Next
                ElseIf r = MsgBoxResult.No Then
                    'nothing to do
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Kostenstellen zuweisen über die Prozentwerte
    ''' </summary>
    Private Sub OpenKstZuweisung(ByVal ds As ISHDataSource, ByVal VersionID As Integer, ByVal Raumnr As String)
        Try
            Dim frm As New FProzentAufteilung(ds, VersionID, Raumnr)
            frm.StartPosition = FormStartPosition.CenterParent
            ' The room list is reloaded only when the split dialog is confirmed.
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                FillRaumList()
            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucRaumZuwML), "Fehler " & vbNewLine & ex.Message, ex)
        End Try

    End Sub


    ''' <summary>
    ''' Dropping into the container first stores a snapshot of the source desk row in
    ''' T_FM_BELEGPERS_UMZC, then frees that desk. The person thus moves into the container, and the
    ''' desk stays as a free place.
    ''' </summary>
    Private Sub dgRaumContainer_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles dgRaumContainer.DragDrop
        If Not m_doDragDrop Is Nothing Then

            Dim dr As DataRow = m_doDragDrop

            Dim im As InsertUpateManager = New InsertUpateManager(m_dsixfms, "T_FM_BELEGPERS_UMZC")
            im.AddDataParameter("SRC_ROW_ID", dr.Item("ROW_ID"))
            im.AddDataParameter("SRC_DVERNR", dr.Item("DVERNR"))
            im.AddDataParameter("SRC_PNR", dr.Item("PNR"))
            im.AddDataParameter("SRC_ABTID", dr.Item("ABT_ID"))
            im.AddDataParameter("SRC_RAUMNR", dr.Item("RAUMNR"))
            im.AddDataParameter("SRC_DESK", dr.Item("DESK"))
            im.AddDataParameter("SRC_RKV_ID", dr.Item("RKV_ID"))
            im.AddDataParameter("SRC_VERSION_ID", dr.Item("VERSION_ID"))
            im.AddDataParameter("CRUID", PlugInManager.Instance.SecurityProvider.CurrentUser.ID.ToString)
            im.AddDataParameter("CHUID", PlugInManager.Instance.SecurityProvider.CurrentUser.ID.ToString)
            im.AddDataParameter("CRDAT", Now)
            im.AddDataParameter("CHDAT", Now)
            im.PerformInsert()

            ' Runs after the insert, so the snapshot keeps the occupant's values before the desk
            ' is freed.
            M_Shared.APMakeFree(m_dsixfms, dr.Item("ROW_ID"))

            FillRaumList()
            FillRaumContainerList()
        End If
        ' Cleared on every drop, including drops without a pending row, so a stale row can never
        ' be dropped twice.
        m_doDragDrop = Nothing
    End Sub

    Public Sub SelectedGraphElementsChanged(Elements As ISHHashArrayList) Implements IucRaumZuw.SelectedGraphElementsChanged
        ' The grid is synchronised only when exactly one graphic element is selected.
        If Elements Is Nothing OrElse CType(Elements, ArrayList).Count <> 1 Then Exit Sub
        Dim obj As ISHGBase = CType(Elements.Item(0), ISHGBase)
        ' Only room elements with an RKV id are searched, and the first grid row whose RKVIDRAUM
        ' equals that id is scrolled into view.
        If obj.GewerkID = Common.ObjectKeyProvider.GewerkIds.Raum AndAlso obj.RKVId <> String.Empty Then
            For Each x As DataGridViewRow In dgRaum.Rows
                If CType(x.DataBoundItem, DataRowView).Item("RKVIDRAUM").ToString = obj.RKVId Then
                    BringFoundRowIntoView(x.Index)
                    Exit For
                End If
            Next
        End If

    End Sub

    Private Sub dgRaumContainer_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles dgRaumContainer.DragEnter
        ' Without a pending row the effect stays None, so the grid refuses the drop.
        If Not m_doDragDrop Is Nothing Then
            e.Effect = DragDropEffects.Move
        End If
    End Sub

    Private Sub dgRaumContainer_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgRaumContainer.MouseMove
        If dgRaumContainer.AllowDrop = True Then
            If e.Button = Windows.Forms.MouseButtons.Left AndAlso Not m_doDragDrop Is Nothing Then
                ' DoDragDrop blocks until the drag ends, so the field is cleared only after the
                ' drop handler has run.
                dgRaumContainer.DoDragDrop(m_doDragDrop, DragDropEffects.Move)
                m_doDragDrop = Nothing
            End If
        End If
    End Sub

    Private Sub dgRaumContainer_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles dgRaumContainer.MouseDown
        ' And binds tighter than Or, so the test reads (Bestand write right and Bestand) or (plan
        ' write right and not Bestand). And and Or do not short-circuit, so both AllowWrite calls
        ' always run.
        If Not (m_SecPolicyBest.AllowWrite() And Bestand = True Or m_SecPolicyPlan.AllowWrite() And Bestand = False) Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Left Then

            Dim dg As Windows.Forms.DataGridView = dgRaumContainer

            'Namensplatz aus dem Container drag und dropen
            Dim hit As DataGridView.HitTestInfo = dg.HitTest(e.X, e.Y)

            If hit.RowIndex >= 0 Then
                If hit.ColumnIndex >= 0 Then

                    Dim col As DataGridViewColumn = dg.Columns(hit.ColumnIndex)

                    ' The delete column marks the container row as deleted with DELETED_DATE and
                    ' the change user/date, matched by its ID, instead of removing it.
                    If col.Name = colDelete.Name Then
                        If (MsgBox("Möchten Sie die gewählte Person löschen?", MsgBoxStyle.YesNo + MsgBoxStyle.Information)) = MsgBoxResult.Yes Then
                            Dim row As DataRow = CType(dg.Rows(hit.RowIndex).DataBoundItem, DataRowView).Row

                            Dim im As InsertUpateManager = New InsertUpateManager(m_dsixfms, "T_FM_BELEGPERS_UMZC")
                            im.AddDataParameter("CHUID", PlugInManager.Instance.SecurityProvider.CurrentUser.ID.ToString)
                            im.AddDataParameter("CHDAT", Now)
                            im.AddDataParameter("DELETED_DATE", Now)
                            im.AddWhereParameter("ID", row.Item("ID"))
                            im.PerformUpdate()
                            FillRaumContainerList()
                        End If
                    Else

                        ' Any other column starts dragging the container row toward dgRaum. The
                        ' row is kept in m_doDragDropContainer so dgRaum_DragEnter accepts it.
                        Dim dr As DataRow = CType(dg.Rows(hit.RowIndex).DataBoundItem, DataRowView).Row

                        'Drag and Drop
                        m_doDragDropContainer = dr
                        dgRaum.DoDragDrop(dr, DragDropEffects.Move)

                    End If
                End If
            End If
        End If
    End Sub

    Private Sub dgRaumContainer_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles dgRaumContainer.MouseUp
        ' Clearing on mouse-up means a click without a drag leaves no pending container row.
        m_doDragDropContainer = Nothing
    End Sub


    Private Sub dgRaum_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles dgRaum.DragEnter
        ' The move effect is offered only while a container row is being dragged. Any other drag
        ' data is refused.
        If Not m_doDragDropContainer Is Nothing Then
            e.Effect = DragDropEffects.Move
        End If
    End Sub


#End Region


End Class
