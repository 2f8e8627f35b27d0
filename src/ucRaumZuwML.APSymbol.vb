' Manages workplace assignment in the room grid dgRaum: dropping a captured move-container row on
' a desk row writes the destination into T_FM_BELEGPERS_UMZC, and toolbar buttons place or remove
' a workplace symbol in the drawing. Placing runs in steps: tsbPosAP_Click suspends the documents'
' AE and registers OnCommandCommitAbort, then starts the point command. A committed point goes to
' HandlePointCommand, which stores a new POS_UID and inserts the symbol. The field m_AddingNew and
' the session flag DOX_ElementPositioning_IsPositioning mark an active positioning, and each path
' that ends it resets both and calls ResumeAE.
Imports GarlaRen.Belegung
Imports System.Windows.Forms
Imports TORTERIO
Imports TORTERIO.BLL
Imports TORTERIO.XMLStructure.XMLDocument
Imports System.ComponentModel
Imports TORTERIO.PlugInLib
Imports TORTERIO.TORTERIOGeometrics
Imports TORTERIO.TORTERIO2DEngine.TORTERIODocuments
Imports System.Data
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects
Imports TORTERIO.TORTERIO2DEngine.TORTERIODocuments.ISHGDocument
Imports log4net
Imports TORTERIO.XMLStructure
Imports Markup.Core

Partial Public Class ucRaumZuwML

    Inherits System.Windows.Forms.UserControl

#Region "Member"

#End Region

#Region "Eigene Events"

    Private Sub dgRaum_DragDrop(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles dgRaum.DragDrop


        If m_doDragDropContainer IsNot Nothing Then
            Dim rowContainer As System.Data.DataRow = m_doDragDropContainer
            ' DragEventArgs gives screen coordinates, so the grid's screen origin is subtracted to
            ' get client coordinates for HitTest; e.g. origin (100,200) and drop (150,260) give
            ' (50,60).
            Dim mpoint As System.Drawing.Point = Me.dgRaum.pointtoscreen(New System.Drawing.Point(0, 0))
            mpoint.X = e.X - mpoint.X
            mpoint.Y = e.Y - mpoint.Y
            ' Entspricht HitTest Position des Controls
            Dim ht As System.Windows.Forms.DataGridView.HitTestInfo = Me.dgRaum.HitTest(mpoint.X, mpoint.Y)
            ' Prüfen ob Platz gefunden 
            If ht.RowIndex >= 0 Then
                ' The desk row under the drop point is the destination; drops on headers or empty
                ' space give RowIndex -1 and are skipped.
                Dim row As System.Data.DataRow = CType(Me.dgRaum.Rows(ht.RowIndex).DataBoundItem, DataRowView).Row
                ' Eigently if required abteilung önderqn
                Dim pnr = rowContainer.Item("SRC_PNR")
                Dim DVERNR = rowContainer.Item("SRC_DVERNR")
                Dim abtid = rowContainer.Item("SRC_ABTID")
                Dim destAbtId As String = ""
                Dim rkvID = row.Item("RKV_ID")
                ' Looks for a department with the same name as the source department but belonging
                ' to the destination RKV, using only the first 10 characters of RKV_ID.
                Dim statement As String = "select ID from T_FM_ABTEILUNG where NAME = (select NAME from T_FM_ABTEILUNG where ID=" & abtid & ") and RKV_ID = '" & rkvID.ToString _
                        .Substring(0, 10).Replace("'", "''") & "'"

                destAbtId = CType(m_dsixfms.GetValue(statement, "ID"), String)
                ' With no match the source department is kept; in VB a Nothing string also equals
                ' "", so an empty lookup result falls back the same way.
                If destAbtId = "" Then
                    destAbtId = abtid
                End If

                Dim ROW_ID = row.Item("ROW_ID")
                Dim CHUID As String =
                    TORTERIO.PlugInLib.PlugInManager.Instance.SecurityProvider.CurrentUser.ID.ToString
                'Implace Umzugspersonal
                Dim im As New TORTERIO.BLL.InsertUpateManager(Me.m_dsixfms, "T_FM_BELEGPERS_UMZC")
                im.AddDataParameter("CHUID", CHUID)
                im.AddDataParameter("CHDAT", Now)
                im.AddDataParameter("DELETED_DATE", Now)
                im.AddDataParameter("DEST_ROW_ID", ROW_ID)
                im.AddDataParameter("DEST_DVERNR", DVERNR)
                im.AddDataParameter("DEST_PNR", pnr)
                im.AddDataParameter("DEST_ABTID", destAbtId)
                im.AddDataParameter("DEST_RAUMNR", row("RAUMNR"))
                im.AddDataParameter("DEST_DESK", row("DESK"))
                im.AddDataParameter("DEST_RKV_ID", row("RKV_ID"))
                im.AddDataParameter("DEST_VERSION_ID", row("VERSION_ID"))
                im.AddWhereParameter("ID", rowContainer("ID"))
                im.PerformUpdate()
                ' After the container record, the desk row is updated with the person, then both
                ' grids reload so they show the new state.
                APUpdateRowWithPNR(m_dsixfms, pnr, DVERNR, destAbtId, ROW_ID, CHUID)
                Me.FillRaumList()
                Me.FillRaumContainerList()
            End If
        End If
        Me.m_doDragDropContainer = Nothing
    End Sub

#End Region

#Region "Private Sub's/Func's"

    Private Sub ToolStripButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbShowUmzugscontainer.Click
        ' Toggles the collapsed state of the split container's first panel.
        If Me.SplitContainer1.Panel1Collapsed Then
            Me.SplitContainer1.Panel1Collapsed = False
        Else
            Me.SplitContainer1.Panel1Collapsed = True
        End If
    End Sub

#End Region

#Region "APSymbol"

    ''' <summary>
    ''' Positioniert einen AP in der Graphik.
    ''' </summary>
    Private Sub tsbPosAP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbPosAP.Click
        Try
            ' The null-conditional gives Nothing when SelectedRows is Nothing, which If treats as
            ' False, so exactly one selected row is required.
            If Me.dgRaum.SelectedRows?.Count = 1 Then
                Dim mRow As DataRow = Me.dgRaum.SelectedRows(0).DataBoundItem.Row
                ' Three preconditions are checked in order: not yet positioned, assigned to a
                ' room, and a symbol chosen; each failure shows its own message.
                If mRow("POS_UID").ToString = String.Empty Then
                    If mRow("RKVIDRAUM").ToString <> String.Empty Then
                        If Me.tscbSymbol.ComboBox.SelectedItem IsNot Nothing Then
                            ' The matching ResumeAE calls are in the Finally block of
                            ' HandlePointCommand when a point is committed, else in
                            ' OnCommandCommitAbort.
                            XMLDocument.XMLDoc.CurrentXMLDoc.SuspendAE()
                            XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SuspendAE()

                            ' The command starts only when a graph document exists; m_AddingNew is
                            ' set before ExcecuteCmd so OnCommandCommitAbort accepts the result.
                            If RegisterDrawingCommandHandler() Then
                                m_AddingNew = True
                                XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.ExcecuteCmd(ISHGDocument.DrawCommands.PointId)
                                SessionService.Set("ucRaumZuwML", "DOX_ElementPositioning_IsPositioning", True)
                            End If
                        Else
                            MsgBox("Es wurde kein Symbol zum Positionieren ausgewählt!", MsgBoxStyle.Exclamation, "Positionieren...")
                        End If
                    Else
                        MsgBox("Der Arbeitsplatz wurde keinem Raum zugewiesen!", MsgBoxStyle.Exclamation, "Positionieren...")
                    End If
                Else
                    MsgBox("Der Arbeitsplatz wurde bereits positioniert!", MsgBoxStyle.Exclamation, "Positionieren...")
                End If
            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucRaumZuwML), "Fehler beim Positionieren des Arbeitsplatzes.", ex)
        End Try
    End Sub

    Private Sub tsbPosAPDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbPosAPDelete.Click
        Try
            If MsgBox("Möchten Sie die selektierten Arbeitsplätze wirklich löschen?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Löschen...") = MsgBoxResult.Yes Then
                ' Clears the drawing selection before positions are deleted.
                XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.DeselectObjects()
                For Each oRow As DataGridViewRow In Me.dgRaum.SelectedRows
                    Dim mRow As DataRow = oRow.DataBoundItem.Row
                    ' Rows without a position are skipped, so a mixed selection deletes only the
                    ' positioned ones.
                    If Not IsDBNull(mRow("POS_UID")) Then
                        FMBelegungLayer.DeleteAPPosition(m_dsixfms, mRow("POS_UID"))
                        oRow.DataBoundItem("POS_UID") = DBNull.Value
                        'Clear POSUID Felder in Liste
                        Dim posRows As IEnumerable(Of DataRow) = DirectCast(dgRaum.DataSource, DataView).Table.
                            Rows.Cast(Of Object)().Select(Function(row As Object) DirectCast(row, DataRow)).
                            Where(Function(row As DataRow) (row("RAUMNR") = mRow("RaumNr")) AndAlso (row("DESK") = mRow("DESK")) AndAlso (row("VERSION_ID") = mRow("VERSION_ID")))
                        ' Several grid rows can share one desk position, so every row with the
                        ' same RAUMNR, DESK and VERSION_ID loses its POS_UID, not just the
                        ' selected one.
                        For Each posRow As DataRow In posRows
                            posRow("POS_UID") = DBNull.Value
                        Next

                    End If
                Next
                ' Shown after any confirmed run, even when no selected row had a position.
                MsgBox("Die Positionen wurden erflogreich gelöscht.", MsgBoxStyle.Information, "Löschen...")

                'Update Script Icon.
                Dim handler = ISHGScriptIconManager.GetHandler("Beleg_AP_ScriptIconHandler")
                If Not handler Is Nothing Then
                    If TypeOf handler Is Beleg_AP_ScriptIconHandler Then
                        DirectCast(handler, Beleg_AP_ScriptIconHandler).OnXmlDocChanged(XMLDoc.CurrentXMLDoc, Me.m_dsixfms, Me.AllowWrite, Me.Versions)
                    End If
                End If
                SessionService.Set("ucRaumZuwML", "DOX_ElementPositioning_IsPositioning", False)
            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(ucRaumZuwML), "Fehler beim Löschen der Arbeitsplatzpositionierung.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Registers OnCommandCommitAbort once per key, so repeated clicks don't add duplicate
    ''' handlers. Returns False without a current document or graph document, and the caller then
    ''' does not start the point command.
    ''' </summary>
    Private Function RegisterDrawingCommandHandler() As Boolean
        If XMLDocument.XMLDoc.CurrentXMLDoc?.GraphDoc IsNot Nothing Then
            Dim doc = XMLDoc.CurrentXMLDoc.GraphDoc
            If Not doc.ExistEventHandler(m_CommandCommitHandlerKey) Then
                doc.AddEventHandler(m_CommandCommitHandlerKey, New CommandCommitAbort(AddressOf OnCommandCommitAbort))
            End If
            Return True
        End If
        Return False
    End Function

    Private Sub OnCommandCommitAbort(ByVal sender As Object, ByVal e As TORTERIO.TORTERIO2DEngine.TORTERIODocuments.CommandCommitAbortEventArgs)
        ' Ignores commands that this control did not start and any command other than the point
        ' command.
        If m_AddingNew Then
            If e.CommandText = ISHGDocument.DrawCommands.PointId Then
                ' Only a committed point is placed. An aborted command ends the positioning.
                If e.RealCommandText = ISHGDocument.DrawCommands.Commit AndAlso TypeOf e.CommandObj Is TORTERIOPoint Then
                    Dim pt As TORTERIOPoint = e.CommandObj
                    Dim doc As TORTERIO.XMLStructure.XMLDocument.XMLDoc = XMLDocument.XMLDoc.CurrentXMLDoc
                    HandlePointCommand(pt, doc)
                Else
                    ' Abort path: ends positioning and resumes AE here, because
                    ' HandlePointCommand, whose Finally would do it, is not called.
                    SessionService.Set("ucRaumZuwML", "DOX_ElementPositioning_IsPositioning", False)
                    m_AddingNew = False
                    XMLDocument.XMLDoc.CurrentXMLDoc.ResumeAE()
                    XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.ResumeAE()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hit-tests the transformed point against the drawing's graph elements, optionally filtered by
    ''' gewerkId (-1 is the default), and returns True when any hit has the given RKV id. The
    ''' comparison ignores case, so "R1" matches "r1"; no hits or an empty list give False.
    ''' </summary>
    Public Shared Function IsPointInRkvID(ByVal doc As XMLDocument.XMLDoc, rkvID As String, ByVal point As TORTERIOPoint, Optional gewerkId As Integer = -1) As Boolean
        Dim isPointInRkv As Boolean = False
        Dim list As ArrayList = doc.GraphDoc.GetGraphElementsByPoint(XMLDoc.CurrentXMLDoc.GraphDoc.TransformPoint(point), Nothing, False, True, True, gewerkId)
        If list IsNot Nothing AndAlso list.Count > 0 Then
            For Each o As ISHGBase In list
                If o.RKVId.ToLower = rkvID.ToLower Then
                    isPointInRkv = True
                    Exit For
                End If
            Next
        End If
        Return isPointInRkv

    End Function

    ''' <summary>
    ''' Called only for a committed point. On success it gives the desk a new Guid and inserts the
    ''' symbol; in any case it refreshes the icon handler, and the Finally block resumes the AE
    ''' suspended in tsbPosAP_Click.
    ''' </summary>
    Private Sub HandlePointCommand(ByVal point As TORTERIOPoint, doc As XMLDocument.XMLDoc)
        Try
            If m_AddingNew Then
                'TORTERIO 157653: es soll auch möglich sein, im noch nicht zugeordneten Raum zu positionieren!
                '   -> den Gewerkfilter mit einem Gewerkfilter "hide no related" mitgeben
                Dim myRow As DataRow = Me.dgRaum.SelectedRows(0).DataBoundItem.Row
                'Wenn nicht im hier gefundenen RaumRkvID, dann Abbruch!
                If IsPointInRkvID(doc, myRow("RKVIDRAUM").ToString, point, Common.ObjectKeyProvider.GewerkIds.Raum) Then


                    ' One new Guid links the grid rows and the inserted symbol: the selected row
                    ' and every row sharing its RAUMNR, DESK and VERSION_ID get the same value.
                    Dim uid As Guid = Guid.NewGuid
                    myRow("POS_UID") = uid

                    'Setzt die UID im geladenen Datensatz
                    Dim posRows As IEnumerable(Of DataRow) = DirectCast(dgRaum.DataSource, DataView).Table.Rows.
                        Cast(Of Object)().Select(Function(row As Object) DirectCast(row, DataRow)).
                        Where(Function(row As DataRow) (row("RAUMNR") = myRow("RaumNr")) AndAlso (row("DESK") = myRow("DESK")) AndAlso (row("VERSION_ID") = myRow("VERSION_ID")))
                    For Each posRow As DataRow In posRows
                        posRow("POS_UID") = uid
                    Next

                    'Symbol positionieren
                    FMBelegungLayer.InsertAPPosition(m_dsixfms, doc, point.X, point.Y, myRow("RAUMNR"), myRow("DESK"), myRow("VERSION_ID"), 0.0, 1, tscbSymbol.ComboBox.SelectedItem.ToString, myRow("RKVIDRAUM").ToString, uid, Common.ObjectKeyProvider.GewerkIds.Raum)
                Else
                    ' A point outside the room shows this message but still ends positioning
                    ' below, so the user has to click the toolbar button again.
                    MsgBox(String.Format("Der Arbeitsplatz kann in diesem Raum nicht positioniert werden! {0} Er darf nur im Raum ""{1}"" positioniert werden.", vbNewLine, myRow("RKVIDRAUM").ToString), MsgBoxStyle.Exclamation, "Positionieren...")
                End If
            End If

            'Update Script Icon.
            Dim handler = ISHGScriptIconManager.GetHandler("Beleg_AP_ScriptIconHandler")
            If Not handler Is Nothing Then
                If TypeOf handler Is Beleg_AP_ScriptIconHandler Then
                    DirectCast(handler, Beleg_AP_ScriptIconHandler).OnXmlDocChanged(doc, Me.m_dsixfms, Me.AllowWrite, Me.Versions)
                End If
            End If

            ' Reached after both success and rejection, so each committed point ends the
            ' positioning mode.
            SessionService.Set("ucRaumZuwML", "DOX_ElementPositioning_IsPositioning", False)
            m_AddingNew = False

        Catch ex As Exception
            LogHandler.ShowError(GetType(ucRaumZuwML), "Fehler beim Positionieren des Arbeitsplatzes.", ex)
        Finally
            ' Runs even after an exception, pairing with the SuspendAE calls made when positioning
            ' started.
            XMLDocument.XMLDoc.CurrentXMLDoc.ResumeAE()
            XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.ResumeAE()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Collects the block names of every palette item, sorted and without duplicates; e.g. palette
    ''' lists [B, A] and [A, C] give A, B, C. Returns Nothing when no palettes are loaded.
    ''' </summary>
    Public ReadOnly Property Symbolpalettes() As List(Of String)
        Get
            If Markup.Core.Markup.Instance.Paletts.PalettsItems IsNot Nothing Then
                Dim res As New List(Of PaletteItem)
                For Each plist In Markup.Core.Markup.Instance.Paletts.PalettsItems.Values
                    ' The null-conditional skips empty and Nothing lists.
                    If plist?.Count > 0 Then
                        res.AddRange(plist)
                    End If
                Next
                Return res.OrderBy(Function(palitem) (palitem.Item.BlockName)).Select(Function(palitem) palitem.Item.BlockName).ToList().Distinct().ToList
            End If
            Return Nothing
        End Get
    End Property

End Class
