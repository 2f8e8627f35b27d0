Imports TORTERIO.PlugInLib
Imports TORTERIO.XMLStructure
Imports TORTERIO.BLL
Imports FMCommon = TORTERIO.BLL.FMCommon

Partial Public Class ucRaumZuw
   Inherits System.Windows.Forms.UserControl
   Implements IucRaumZuw

#Region "Variablen"

#End Region

#Region "Context Menü"

   ''' <summary>
   ''' Aktionen im Context Menü
   ''' </summary>
   ''' <remarks></remarks>
   Private Sub RoomContextMenuClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)

      ' The handler is attached either to the strip itself or to one of its items; both paths lead
      ' to the strip whose Tag holds the row.
      Dim menu As System.Windows.Forms.ContextMenuStrip

      If TypeOf sender Is System.Windows.Forms.ContextMenuStrip Then
         menu = CType(sender, System.Windows.Forms.ContextMenuStrip)
      ElseIf TypeOf sender Is System.Windows.Forms.ToolStripMenuItem Then
         menu = CType(DirectCast(sender, System.Windows.Forms.ToolStripMenuItem).Owner, System.Windows.Forms.ContextMenuStrip)
      Else
         ' Any other sender has no strip, and so no row, to act on.
         Throw New InvalidOperationException("Aufruf kommt aus falscher Quelle: " & sender.GetType.FullName)
      End If

      ' The strip is hidden first so the confirmation boxes below are not shown over the open
      ' menu.
      menu.Hide()

      ' The data row the menu was opened for. Every action reads its room, desk and version from
      ' this row.
      Dim dr As DataRow = CType(menu.Tag, DataRow)

      'Hilfsstruktur initialisieren
      Dim belegRow As New Belegung.M_Shared.FM_BelegRow(dr)

      ' The first block handles removing people. An error is shown, but execution still goes on to
      ' the second block and the list refresh.
      Try
         Select Case e.ClickedItem.Name
            Case "CLEAR_ALL"
               If MsgBox("Sind sie sicher das Sie alle Mitarbeiter löschen wollen?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Löschen...") = MsgBoxResult.Yes Then
                  ' The loop runs from 0 to m_DSHColCount inclusive. Missing columns and empty
                  ' cells are skipped. Each person found is moved with the arguments 0, 0 before
                  ' the row itself is deleted.
                  For iColDSH As Integer = 0 To m_DSHColCount
                     If dr.Table.Columns.Contains("DSHI" & iColDSH) Then
                        If dr.Item("DSHI" & iColDSH).ToString <> String.Empty Then
                           Belegung.M_Shared.APMove2Room(m_ds, CInt(dr.Item("DSHI" & iColDSH)), 0, 0)
                        End If
                     End If
                  Next
                  Belegung.M_Shared.APDeleteHighLevel(m_ds, belegRow)
               End If
            Case "CLEAR_ROOT"     'Mitarbeiter löschen     
               If MsgBox("Sind sie sicher das Sie diesen Mitarbeiter löschen wollen?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Löschen...") = MsgBoxResult.Yes Then
                  ' In a desk-sharing room the person is moved with 0, 0 rather than deleted.
                  If Belegung.M_Shared.APCheckRoomIsDeskSharing(m_ds, dr.Item("RaumNR"), CInt(dr.Item("DESK")), m_Version) Then
                     Belegung.M_Shared.APMove2Room(m_ds, belegRow.RowId, 0, 0)
                  Else
                     Belegung.M_Shared.APDeleteHighLevel(m_ds, belegRow)
                  End If
               End If
            Case "ROOM_GBELEG"
               If MsgBox("Wollen Sie die Grobbelegung zu diesem Raum wirklich löschen?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Raumzuweisung...") = MsgBoxResult.Yes Then
                  ' The version comes from the session value GVERSID, not from m_Version.
                  Belegung.M_Shared.GBDeleteZuw(m_ds, dr.Item("RAUM_ID"), TORTERIO.SessionService.Get("GVERSID"))
                  Belegungsmanagement.BELDataProvider.Instance.RemoveInfo(m_PlugInManager, dr.Item("RAUM_ID"), Belegungsmanagement.BELDataProvider.InfoPublisherEnum.Grobbelegung)
               End If
            Case "CHANGEABT"
               ChangeAbt(belegRow.RaumNr)
         End Select

         ' Kept outside the Select because these item names carry a suffix: item "DSH3" reads
         ' column "DSHI3".
         If e.ClickedItem.Name Like "DSH*" Then     'Mitarbeiter löschen
            If MsgBox("Sind sie sicher das Sie diesen Mitarbeiter löschen wollen?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Löschen...") = MsgBoxResult.Yes Then
               Dim dshnr As String() = dr.Item("DSHI" & e.ClickedItem.Name.Replace("DSH", "")).ToString.Split(CType(";", Char))    'Muss ja nur eins sein
               Belegung.M_Shared.APMove2Room(m_ds, dr.Item("DSHI" & e.ClickedItem.Name.Replace("DSH", "")), 0, 0)
            End If
         End If

      Catch ex As Exception
         ' This one message covers every action of the first block.
         MsgBox("Fehler beim Löschen des Mitarbeiters!" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Fehler...")
      End Try


      ' The second block runs room and desk assignments on one opened connection, through raw
      ' commands and m_ds queries.
      Try
         m_ds.OpenConnection()
         Dim Command As System.Data.IDbCommand = m_ds.Connection.CreateCommand

         Dim strRaumNr As String = CType(CType(menu.Tag, DataRow).Item("RaumNr"), String)

         Select Case e.ClickedItem.Name
            Case "ROOM_ADD"   'Diesen Raum einer Kostenstelle zuweisen...
               ' The action only runs when exactly one graph object is selected; otherwise nothing
               ' is changed.
               If TORTERIO.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects.Count = 1 Then
                  ' RKV_ID ermitteln 
                  Dim GewerkID = CType(TORTERIO.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).GewerkID
                  Dim strRKV As String = CType(TORTERIO.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).RKVId
                  Dim iRowID As Integer = -1
                  ' Checks whether the selected object's RKV id is already assigned to a room of
                  ' this version. Quotes are doubled in the literal.
                  Command.CommandText = "SELECT ROW_ID FROM T_FM_BELEGPERS_RAUM WHERE RKV_ID='" & Replace(strRKV, "'", "''") & "' AND VERSION_ID=" & CInt(m_Version)
                  Dim oRowID As Object = Command.ExecuteScalar()

                  ' No row gives Nothing and a null ROW_ID gives DBNull; both leave iRowID at -1.
                  If Not oRowID Is Nothing AndAlso Not IsDBNull(oRowID) Then
                     iRowID = CInt(oRowID)
                  End If

                  ' Already assigned: on Yes, the published info for the old assignment is removed
                  ' and the id is moved to this room. On No, nothing changes.
                  If iRowID > -1 Then
                     If MsgBox("Raum ist bereits zugewiesen! Vorhergehende zuweisung löschen?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Raum zuweisen...") = MsgBoxResult.Yes Then
                        Belegungsmanagement.BELDataProvider.Instance.RemoveInfo(m_PlugInManager, strRKV, Belegungsmanagement.BELDataProvider.InfoPublisherEnum.Detailbelegung)
                        If Not IsDBNull(dr.Item("raum_id")) Then
                           Belegungsmanagement.BELDataProvider.Instance.RemoveInfo(m_PlugInManager, dr.Item("Raum_Id"), Belegungsmanagement.BELDataProvider.InfoPublisherEnum.Detailbelegung)
                        End If
                        ' The old row is cleared before this room's rows are set, so the id ends
                        ' up on this room only.
                        Command.CommandText = "UPDATE T_FM_BELEGPERS_RAUM Set RKV_ID=Null WHERE ROW_ID=" & iRowID
                        Command.ExecuteNonQuery()
                        Command.CommandText = "UPDATE T_FM_BELEGPERS_RAUM Set RKV_ID='" & Replace(strRKV, "'", "''") & "' WHERE RAUMNR=" & belegRow.RaumNr & " AND VERSION_ID=" & CInt(m_Version)
                        Command.ExecuteNonQuery()
                     End If
                  ElseIf iRowID = -1 Then
                     'EXISTIERT DIE RAUMZUWEISUNG IN DER DB???
                     Command.CommandText = "SELECT RKV_ID FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR=" & belegRow.RaumNr & " AND VERSION_ID=" & CInt(m_Version)
                     ' When no row exists, Nothing & "" gives an empty string.
                     Dim strRKV2 As String = Command.ExecuteScalar() & ""
                     ' The room held another object: that object's published info is removed
                     ' before the id is overwritten.
                     If strRKV2 <> String.Empty Then
                        Belegungsmanagement.BELDataProvider.Instance.RemoveInfo(m_PlugInManager, strRKV2, Belegungsmanagement.BELDataProvider.InfoPublisherEnum.Detailbelegung)
                     End If
                     Command.CommandText = "UPDATE T_FM_BELEGPERS_RAUM Set RKV_ID='" & Replace(strRKV, "'", "''") & "' WHERE RAUMNR=" & belegRow.RaumNr & " AND VERSION_ID=" & CInt(m_Version)
                     Command.ExecuteNonQuery()
                  End If
               End If
            ' Reads SelectedObjects(0) with no count check.
            Case "AP_ADD"    'Arbeitsplatz anlegen
               Dim GewerkID = CType(TORTERIO.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).GewerkID
               Dim strRKV As String = CType(TORTERIO.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).RKVId
               Dim strELZuRaumZuw = strRKV
               Dim strAPNr As String = ""
               ' Only workplace objects are handled; any other selection changes nothing here.
               If GewerkID = ObjectKeyProvider.GewerkIds.Arbeitsplatz Then 'Arbeitsplatz 
                  Dim qry As String = "select zu_raum_id,nummer from qrr_arbeitsplatz where rkv_id = '" & Replace(strRKV, "'", "''") & "'"
                  Dim dt As DataTable = m_ds.RunQuery(qry)
                  If dt.Rows.Count > 0 Then
                     ' The workplace's own room replaces the selected id. The desk number is the
                     ' last three characters of nummer, so a value ending in "012" gives 12.
                     strELZuRaumZuw = dt.Rows(0).Item("zu_raum_id")
                     strAPNr = CInt(Microsoft.VisualBasic.Right(dt.Rows(0)!nummer, 3))
                  End If
                  '' überprüfen ob Raum schon angelegt ist
                  Dim qry1 As String = "select * from t_fm_belegpers_ap where raumnummer='" & belegRow.RaumNr & "' and tischnummer='" & strAPNr & "'"
                  ' The t_fm_belegpers_ap row is inserted only if none exists yet for this room
                  ' number and desk number.
                  If m_ds.RunQuery(qry1).Rows.Count = 0 Then
                     'den raum anlegen
                     Dim qry2 As String = "select * from qrr_raum where rkv_id = '" & Replace(strELZuRaumZuw, "'", "''") & "'"
                     Dim dt2 As DataTable = m_ds.RunQuery(qry2)
                     ' Takes the door number and RKV id from the first qrr_raum row. With no row,
                     ' Rows(0) throws and the Catch below shows the error.
                     Dim apInsert As New InsertUpateManager(m_ds, "t_fm_belegpers_ap")
                     apInsert.AddDataParameter("tuersnr", dt2.Rows(0).Item("tuersnr"))
                     apInsert.AddDataParameter("rkv_id", dt2.Rows(0).Item("rkv_id"))
                     apInsert.AddDataParameter("ap_rkv_id", strRKV)
                     apInsert.AddDataParameter("raumnummer", belegRow.RaumNr)
                     apInsert.AddDataParameter("tischnummer", strAPNr)
                     apInsert.AddDataParameter("VersionID", belegRow.VersionId)
                     apInsert.PerformInsert()
                  End If
                  ' Only the first 10 characters of the room id are compared with rkv_id.
                  Dim qry3 As String = "select * from t_fm_belegpers where rkv_id=left('" & Replace(strELZuRaumZuw, "'", "''") & "',10) and raumnr='" & belegRow.RaumNr & "' and version_id=" & belegRow.VersionId & " and desk=" & belegRow.Desk
                  If m_ds.RunQuery(qry3).Rows.Count > 0 Then
                     ' hier muss der AP vorgesetzt werden 
                     Dim qry4 As String = "update t_fm_belegpers set desk=" & strAPNr & " where rkv_id=left('" & Replace(strELZuRaumZuw, "'", "''") & "',10) and raumnr='" & belegRow.RaumNr & "' and version_id=" & belegRow.VersionId & " and desk=" & belegRow.Desk
                     ' Renumbers the clicked row's desk to the workplace's number.
                     m_ds.ExcecuteNonQuery(qry4)
                  End If
               End If

            Case "ROOM_DELETE"   'Raumzuweisung löschen...

               Dim GewerkID = CType(TORTERIO.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).GewerkID

               If MsgBox("Wollen Sie diese Zuweisung wirklich löschen?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Raumzuweisung...") = MsgBoxResult.Yes Then
                  ' Uses the row's VersionId, while ROOM_ADD uses m_Version.
                  Command.CommandText = "Select RKV_ID FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR=" & belegRow.RaumNr & " And VERSION_ID=" & belegRow.VersionId
                  Dim exRKVNew As String = Command.ExecuteScalar() & ""

                  If exRKVNew <> String.Empty Then
                     Belegungsmanagement.BELDataProvider.Instance.RemoveInfo(m_PlugInManager, exRKVNew, Belegungsmanagement.BELDataProvider.InfoPublisherEnum.Detailbelegung)
                  End If
                  Command.CommandText = "UPDATE T_FM_BELEGPERS_RAUM Set RKV_ID=Null WHERE RAUMNR=" & belegRow.RaumNr & " And VERSION_ID=" & belegRow.VersionId
                  Command.ExecuteNonQuery()
               End If
            Case "AP_DELETE"   'Arbeitsplatzzuweisung löschen...
               If MsgBox("Wollen Sie diese Zuweisung wirklich löschen?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Arbeitsplatzzuweisung...") = MsgBoxResult.Yes Then
                  Dim strRKV As String = CType(TORTERIO.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase).RKVId
                  If strRKV <> String.Empty Then
                     Belegungsmanagement.BELDataProvider.Instance.RemoveInfo(m_PlugInManager, strRKV, Belegungsmanagement.BELDataProvider.InfoPublisherEnum.Detailbelegung)
                  End If
                  ' Removes the desk record for the selected object in this version, then frees
                  ' the clicked row.
                  Dim qry As String = "delete from  T_FM_BELEGPERS_AP where ap_rkv_id='" & Replace(strRKV, "'", "''") & "' AND VERSIONID=" & belegRow.VersionId
                  m_ds.ExcecuteNonQuery(qry)
                  Belegung.M_Shared.APMakeFree(m_ds, belegRow)
               End If
            Case "CLEAR_AP"   'Arbeitsplatz auflösen
               If MsgBox("Wollen Sie den Arbeitsplatz wirklich auflösen? Alle derzeitig erfassten Informationen werden gelöscht!", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "Auflösen...") = MsgBoxResult.Yes Then
                  Belegung.M_Shared.APDeleteComplete(m_ds, belegRow)
               End If
            Case "CLEAR_ROOM"   'Raum auflösen
               If MsgBox("Wollen Sie den Raum wirklich auflösen? Alle derzeitig erfassten Informationen werden gelöscht!", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "Auflösen...") = MsgBoxResult.Yes Then
                  Belegung.M_Shared.RoomDeleteComplete(m_ds, belegRow)
               End If
            Case "APPENDDESK"
               ' With no current user, the desks are appended with user id -1.
               Dim UserID As Integer = -1
               If Not DRARALIOSecurityProvider.CurrentUser Is Nothing Then
                  UserID = DRARALIOSecurityProvider.CurrentUser.ID
               End If
               ' Desks are appended only while the room has spare capacity.
               If Belegung.M_Shared.APCheckRoomNOTIsFull(m_ds, belegRow.RaumNr, belegRow.VersionId) Then
                  Belegung.M_Shared.APAppendEmptyDesks(m_ds, CInt(strRaumNr), belegRow.AbtId, belegRow.RKV_ID, belegRow.VersionId, UserID)
               Else
                  MsgBox("Die Kapazität von diesem Raum ist leider ausgeschöpft! Der zusätzliche Arbeitsplatz konnte nicht angelegt werden.", MsgBoxStyle.Exclamation, "Arbeitsplatz anlegen...")
               End If
            Case "GoToRoom"
               TORTERIO.BLL.FMCommon.ZoomToElement(CType(CType(menu.Tag, DataRow).Item("RAUM_ID"), String), m_PlugInManager, "Belegung")
            Case "GotoPersonaldatenverwaltung"
               ' Reads from the grid's first selected row, not from menu.Tag, so a row must be
               ' selected.
               Dim pnr As String = dgRaum.SelectedRows(0).DataBoundItem.row("PNR").ToString
               Dim dvernr As String = dgRaum.SelectedRows(0).DataBoundItem.row("DVERNR").ToString
               Dim ausgetreten As String = BelegMan.ParseAusgetretenStatus(dgRaum.SelectedRows(0).DataBoundItem.row("AUSDAT").ToString, dgRaum.SelectedRows(0).DataBoundItem.row("PENSDT").ToString)
               TORTERIO.PlugInLib.PlugInManager.PluginSwitch.JumpToSpecificPersonInPersonaldatenverwaltungFromOutside(pnr, dvernr, ausgetreten)

         End Select
         ' The Catch also closes the connection, so it is closed on both paths.
         m_ds.CloseConnection()
      Catch ex As Exception
         If Not m_ds Is Nothing Then
            m_ds.CloseConnection()
         End If

         MsgBox("Fehler beim Löschen oder Erstellen der Raumzuweisung!" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Fehler...")
      End Try

      Select Case e.ClickedItem.Name
         Case "SEARCHBOX"     '' darf ignoriert werden
      End Select

      ' Like with * is a prefix test. Every other item, including ones whose action failed or was
      ' declined in a message box, triggers UpdateList and a reload of the room list.
      If Not e.ClickedItem.Name Like "CANCEL*" AndAlso Not e.ClickedItem.Name Like "NOTHING*" AndAlso Not e.ClickedItem.Name Like "GoToRoom*" Then
         RaiseEvent UpdateList(m_ds, New EventArgs)
         Me.FillRaumList()
      End If

      ' Runs after every click, even when the list is not refreshed.
      M_InfoPanel.UpdateInfoPanel(CInt(m_AbtId), m_PlugInManager, m_ds)

      ' The strip is disposed here after each click.
      menu.Dispose()

   End Sub

#End Region

#Region "Suchen"

   ''' <summary>
   ''' Suchen beendet
   ''' </summary>
   ''' <remarks></remarks>
   Private Sub SearchTextBoxEnter(ByVal sender As Object, ByVal e As KeyPressEventArgs)

      ' Only Enter ends the search; other keys reach the text box as typed.
      If e.KeyChar = vbCr Then
         Dim txtSearch As ToolStripTextBox = CType(sender, ToolStripTextBox)

         ' Wrapping the text in * gives a substring match with Like, so "mei" becomes "*mei*".
         ' Characters such as ? # [ in the text act as Like wildcards.
         SearchInColumn(m_SearchCol, "*" & txtSearch.Text & "*")

         ' The search box and its strip are used once and disposed after the search.
         txtSearch.Owner.Hide()
         txtSearch.Owner.Dispose()
         txtSearch.Dispose()

         ' Handled keeps the Enter character out of the text box.
         e.Handled = True
      End If

   End Sub

   ''' <summary>
   ''' Springt in der Tabelle zur ersten Zeile in der im übergebenen Index angegebenen Spalte, welche dem übergebenen Suchmuster entspricht
   ''' </summary>
   ''' <param name="ColIndex"></param>
   ''' <param name="Pattern"></param>
   ''' <remarks></remarks>
   Private Sub SearchInColumn(ByVal ColIndex As Integer, ByVal Pattern As String)
      ' Stops at the first matching row; later matches are never reached.
      For Each row As DataGridViewRow In dgRaum.Rows
         ' Both sides are lower-cased, so the match ignores case.
         If row.Cells(ColIndex).Value.ToString.ToLower Like Pattern.ToLower Then
            ' Scrolls the match to mid-view. Row 40 with 10 rows displayed gives 40 - 5 = 35. With
            ' 9 displayed it gives 35.5, which CInt rounds to 36.
            Dim rowIndex As Integer = CInt(row.Index - (dgRaum.DisplayedRowCount(True) / 2))
            ' Rows near the top would go negative; row 3 with 10 displayed gives -2, which becomes
            ' 0.
            If rowIndex < 0 Then rowIndex = 0
            dgRaum.FirstDisplayedScrollingRowIndex = rowIndex
            row.Selected = True
            Exit For
         End If
      Next
   End Sub

#End Region

#Region "Events"

#End Region

End Class
