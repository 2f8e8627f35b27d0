' Runs the search, context-menu and toolbar logic for the room-assignment grid dgRaum. A column
' search is started from a toolstrip text box or repeated with Ctrl+G, and the last column and
' pattern are kept in m_LastSearchColumnIndex and m_LastSearchText. The Build…Menu methods fill a
' ContextMenuStrip with items whose Name keys (CLEAR_ALL, ROOM_ADD, CHANGEABT and so on) a click
' handler later dispatches on; m_SecPolicy.GroupLevel gates them, with lower levels meaning more
' rights. ChangeAbt, the room-type loader and the template room creation all write through
' m_dsixfms and then call FillRaumList to reload the grid.
Option Explicit On

Imports TORTERIO.SessionService
Imports TORTERIO.BLL.Functions
Imports System.Collections.Generic
Imports GarlaRen.Belegung.M_Shared
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphElements
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphTypes
Imports System.Windows.Forms
Imports System.Linq
Imports System.Drawing
Imports TORTERIO.LogHandler.LogHandlerSimple
Imports log4net.Core
Imports TORTERIO.BLL
Imports TORTERIO.BLL.Queries
Imports TORTERIO.BLL.Notification
Imports TORTERIO.XMLStructure
Imports TORTERIO.Localization
Imports TORTERIO.Configuration

Imports DOSPIsButton

Partial Public Class ucRaumZuwML
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw

#Region " Window-Vars "

    ' Für das Drag'n Drop, um beim MouseMove die Daten-Row anzuhängen

#End Region

#Region " Events "

#End Region

#Region "KeyDown Event"
    ''' <summary>
    ''' Ctrl+G repeats the last search. It runs only once SearchInColumn has stored a non-negative
    ''' column index. The stored pattern already carries its * wrapping, so it is passed on
    ''' unchanged.
    ''' </summary>
    Private Sub dgRaum_KeyDown(sender As Object, e As KeyEventArgs) Handles dgRaum.KeyDown
        If e.KeyCode = Keys.G AndAlso e.Control AndAlso m_LastSearchColumnIndex >= 0 Then
            SearchInColumn(m_LastSearchColumnIndex, m_LastSearchText)
        End If
    End Sub

#End Region

#Region "Suche"

    ''' <summary>
    ''' Reacts only to Enter. The sender is cast to ToolStripTextBox, so this handler must only be
    ''' attached to such a box.
    ''' </summary>
    Private Sub SearchTextBoxEnter(sender As Object, e As KeyPressEventArgs)
        If CStr(e.KeyChar) = vbCr Then
            Dim txtBox = DirectCast(sender, ToolStripTextBox)
            ' The text is wrapped in * so Like matches it anywhere in the cell. Any ? or # the
            ' user types still acts as a Like wildcard; a [ is matched as typed.
            Me.SearchInColumn(m_SearchCol, "*" & txtBox.Text.Replace("[", "[[]") & "*")
            ' The owning strip and the box are hidden and disposed after one search, so each new
            ' search needs a freshly built box. Setting Handled stops the Enter key from being
            ' processed any further.
            txtBox.Owner.Hide()
            txtBox.Owner.Dispose()
            txtBox.Dispose()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Finds the next row after the current selection whose cell in ColIndex matches Pattern, and
    ''' wraps to the first match when nothing lies below. For example, with matches at rows 3, 8 and
    ''' 15 and row 8 selected, row 15 is shown; with row 15 selected, it wraps to row 3.
    ''' </summary>
    Private Sub SearchInColumn(ColIndex As Integer, Pattern As String)
        m_LastSearchColumnIndex = ColIndex
        m_LastSearchText = Pattern
        Dim possibleRowIndexes As New HashSet(Of Integer)
        ' With no selected row, selIdx is -1 and the search jumps straight to the first match.
        Dim selIdx As Integer = If((Me.dgRaum.SelectedRows.Count > 0), Me.dgRaum.SelectedRows(0).Index, -1)
        For Each dgR As DataGridViewRow In Me.dgRaum.Rows
            ' Both sides are lower-cased, so the Like match ignores case. Rows are visited in grid
            ' order, so indexes go into the set in ascending order.
            If dgR.Cells(ColIndex).Value.ToString().ToLower Like Pattern.ToLower Then
                possibleRowIndexes.Add(dgR.Index)
            End If
        Next
        If possibleRowIndexes.Count > 0 Then
            If selIdx = -1 Then
                BringFoundRowIntoView(possibleRowIndexes.ElementAt(0))
            Else
                Dim fromNow As Boolean = True
                ' This loop and the ElementAt(0) fallback rely on the set enumerating in that
                ' ascending insertion order.
                For Each rindex As Integer In possibleRowIndexes
                    If rindex > selIdx Then
                        fromNow = False
                        BringFoundRowIntoView(rindex)
                        Exit For
                    End If
                Next
                If fromNow Then
                    BringFoundRowIntoView(possibleRowIndexes.ElementAt(0))
                End If
            End If
        Else
            MsgBox("Es konnte leider kein Eintrag gefunden werden.", MsgBoxStyle.Information, "Suchen in Spalte...")
        End If
    End Sub

    ''' <summary>
    ''' Scrolls so the found row sits about mid-view, then selects it. For example, with index 40
    ''' and 20 displayed rows (partial rows counted), the first displayed row becomes 30. For index
    ''' 5 the result is negative and is clamped to 0.
    ''' </summary>
    Private Sub BringFoundRowIntoView(ByVal index As Integer)
        ' The division yields a Double, and CInt rounds it to even. For example, index 7 with 15
        ' displayed rows gives -0.5, which becomes 0.
        Dim rowsBefore As Integer = CInt(index - (Me.dgRaum.DisplayedRowCount(True) / 2))
        If (rowsBefore < 0) Then
            rowsBefore = 0
        End If
        Me.dgRaum.FirstDisplayedScrollingRowIndex = rowsBefore
        Me.dgRaum.Rows(index).Selected = True
    End Sub


    ''' <summary>
    ''' Moves the chosen rows to another department. The rows are the ones ticked in colSelected or,
    ''' if none are ticked, the selected grid rows. The user picks the department in FChangeAbt, and
    ''' each row then gets the id that department has within its own RKV_ID.
    ''' </summary>
    Private Sub ChangeAbt(RoomNr As Integer)
        Dim r As Integer

        Dim rw As DataRow
        Dim rid As Integer
        Dim rows As New Dictionary(Of Integer, DataRow)

        ' EndEdit commits a checkbox that is still being edited; without it, the last tick would
        ' not yet show in the cell value.
        Me.dgRaum.EndEdit()

        For r = 0 To Me.dgRaum.Rows.Count - 1
            If Me.dgRaum.Rows(r).Cells(colSelected.Name).Value = True Then
                rw = CType(Me.dgRaum.Rows(r).DataBoundItem, DataRowView).Row
                rid = CInt(rw.Item("ROW_ID"))
                ' Rows are keyed by ROW_ID, so a data row reached through more than one grid row
                ' is changed only once.
                If Not rows.ContainsKey(rid) Then
                    rows.Add(rid, rw)
                End If
            End If
        Next

        'If nothing selected, get from SelectedRows...
        If rows.Count = 0 Then
            For Each raums As DataGridViewRow In Me.dgRaum.SelectedRows
                ' This is late-bound access to the DataRowView behind the grid row.
                Dim raum As DataRow = raums.DataBoundItem.Row
                rows.Add(CInt(raums.DataBoundItem("ROW_ID")), raum)
            Next
        End If

        If rows.Count > 0 Then
            Dim fAbt As New FChangeAbt(m_Abts, CInt(m_AbtId))

            If fAbt.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' Only the department's name crosses over from the dialog's selection. The id is
                ' then looked up again per object, because the same name can have a different id
                ' in each RKV_ID.
                Dim newAbt As String = APGetAbtName(m_dsixfms, fAbt.SelectedAbt)

                If newAbt <> String.Empty Then
                    Dim vRowId As Integer
                    Dim vRKVID As String
                    Dim newAbtId As Integer
                    'Für jeden gewählten Raum durchlaufen 
                    For Each vRowId In rows.Keys
                        vRKVID = rows.Item(vRowId).Item("RKV_ID").ToString()
                        newAbtId = APGetAbtIDByRKVIdAndName(m_dsixfms, newAbt, vRKVID)
                        ' A zero or negative id means the department does not exist in that
                        ' object. That row is skipped with a message, and the loop goes on with
                        ' the rest.
                        If newAbtId > 0 Then
                            APChangeAbt(m_dsixfms, vRowId, newAbtId)
                        Else
                            MsgBox(String.Format("Zu dieser Abteilung ({0}) konnte keine Id im Objekt ({1}) gefunden werden!", _
                                                 newAbt, vRKVID), MsgBoxStyle.Exclamation)
                        End If
                    Next
                    ' The list is reloaded and UpdateList is raised once, after all rows are
                    ' processed, even if some of them were skipped.
                    Me.FillRaumList()
                    RaiseEvent UpdateList(Me, New EventArgs)
                Else
                    MsgBox("Zu dieser Abteilung konnte kein Name gefunden werden!", MsgBoxStyle.Exclamation)
                End If
            End If
            ' The dialog is disposed whether or not it was confirmed.
            fAbt.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Builds the delete part of a desk's context menu. Occupied desks (APFREI False) get delete
    ''' items for users at level 600 or lower. Desksharing occupants are read from the columns that
    ''' begin with DSH but not DSHI, and each non-empty one becomes a sub-item named after its
    ''' column.
    ''' </summary>
    Private Sub BuildAPDeleteContextMenu(ByVal tMnu As System.Windows.Forms.ContextMenuStrip, ByVal dr As System.Data.DataRow)
        Dim miDesk As ToolStripMenuItem = Nothing

        'Löschen von MA aus AP
        If dr.Item("APFREI") = False Then
            If m_SecPolicy IsNot Nothing AndAlso m_SecPolicy.GroupLevel <= 600 Then   'Administrator, Super, Admin, Bearbeiter
                ' The bold item is only a heading; its NOTHING_ name marks it as having no action.
                Dim mi As ToolStripMenuItem = CType(tMnu.Items.Add("Mitarbeiter löschen..."), ToolStripMenuItem)
                mi.Font = New Font(tMnu.Font, FontStyle.Bold)
                mi.Name = "NOTHING_CLEAR" 'Dummy

                tMnu.Items.Add("Alle Löschen", My.Resources.delete_16x).Name = "CLEAR_ALL"

                'APnr
                tMnu.Items.Add(CStr(dr.Item("IDENT")), My.Resources.delete_16x).Name = "CLEAR_ROOT"

                ' "Alle Löschen" and the Desksharing submenu stay hidden until at least one filled
                ' desksharing column is found below.
                tMnu.Items("CLEAR_ALL").Visible = False

                miDesk = CType(tMnu.Items.Add("Desksharing"), ToolStripMenuItem)
                miDesk.Name = "NOTHING_CLEAR1"
                miDesk.Visible = False

                For c As Int32 = 0 To dr.Table.Columns.Count - 1
                    If dr.Table.Columns(c).ColumnName Like "DSH*" Then
                        If dr.Table.Columns(c).ColumnName.Substring(0, 4) <> "DSHI" Then
                            If dr.Item(c).ToString <> String.Empty Then
                                tMnu.Items("CLEAR_ALL").Visible = True
                                miDesk.Visible = True

                                miDesk.DropDownItems.Add(CStr(dr.Item(c)), My.Resources.delete_16x).Name = dr.Table.Columns(c).ColumnName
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

        ' The remove-desk and remove-room items need level 100 or lower and AllowWrite. They are
        ' added whether or not the desk is free.
        If m_SecPolicy IsNot Nothing AndAlso m_SecPolicy.GroupLevel <= 100 AndAlso CBool(Me.AllowWrite) Then   'Nur Admin
            tMnu.Items.Add(New ToolStripSeparator)
            tMnu.Items.Add("Arbeitsplatz auflösen", My.Resources.delete_16x).Name = "CLEAR_AP"
            tMnu.Items.Add("Raum auflösen", My.Resources.delete_16x).Name = "CLEAR_ROOM"
        End If

        ' Clicks on submenu items are raised on the parent item's DropDownItemClicked, not on the
        ' strip's own ItemClicked, so the handler is attached here.
        If miDesk IsNot Nothing Then
            AddHandler miDesk.DropDownItemClicked, AddressOf RoomContextMenuClicked
        End If
    End Sub

    ''' <summary>
    ''' Builds the room-assignment menu from the single object selected in the current graphic
    ''' document. A room or a desk can be assigned only if its RKV id prefix belongs to one of this
    ''' control's objects (m_RKVIds). Delete and "Gehe zu Raum" items depend on the row's RAUM_ID.
    ''' Any exception is shown in a message box rather than passed on.
    ''' </summary>
    Private Sub BuildRoom2RoomContextMenu(ByVal tMnu As System.Windows.Forms.ContextMenuStrip, ByVal dr As System.Data.DataRow)
        Try
            Dim gb As ISHGBase = Nothing
            Dim bRKVFound As Boolean = False
            If XMLDocument.XMLDoc.CurrentXMLDoc IsNot Nothing AndAlso XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc IsNot Nothing _
                AndAlso XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects.Count = 1 Then
                gb = CType(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects(0), ISHGBase)
                If gb.RKVId <> String.Empty Then bRKVFound = True
            End If

            Dim mi As ToolStripMenuItem = CType(tMnu.Items.Add("Raumzuweisungen..."), ToolStripMenuItem)
            mi.Font = New Font(tMnu.Font, FontStyle.Bold)
            mi.Name = "NOTHING_ROOM" 'Dummy

            If gb IsNot Nothing Then
                ' Only the first 10 characters of the RKV id are compared with m_RKVIds. For
                ' example, a 14-character id is cut to 10, and an id shorter than 10 gives an
                ' empty string.
                Dim sRKV_ID As String = If(gb.RKVId <> String.Empty AndAlso gb.RKVId.Length >= 10, gb.RKVId.Substring(0, 10), "")
                If gb.GewerkID = Common.ObjectKeyProvider.GewerkIds.Raum Then
                    'Zuweisungsfunktion
                    If bRKVFound Then
                        If Not m_RKVIds.Contains(sRKV_ID) Then
                            tMnu.Items.Add("Aktuell ausgew. Raum ist im falschem Objekt").Enabled = False
                        Else
                            Dim sRoomName As String = FMRKVLayer.GetRoomName(m_dsixfms, gb.RKVId, True, "Kein Raum gefunden")
                            tMnu.Items.Add(String.Concat("Aktuell ausgew. Raum zuweisen (", sRoomName, ")")).Name = "ROOM_ADD"
                        End If
                    Else
                        tMnu.Items.Add("Aktuell ausgew. Raum zuweisen").Enabled = False
                    End If

                    'Löschfunktion
                    If IsDBNull(dr.Item("RAUM_ID")) Then
                        tMnu.Items.Add("Raumzuweisung löschen").Enabled = False
                    Else
                        tMnu.Items.Add("Raumzuweisung löschen (" & dr.Item("tuersnr").ToString & ")").Name = "ROOM_DELETE"
                    End If

                ElseIf gb.GewerkID = Common.ObjectKeyProvider.GewerkIds.Arbeitsplatz Then
                    'Zuweisungsfunktion
                    If bRKVFound Then
                        If Not m_RKVIds.Contains(sRKV_ID) Then
                            tMnu.Items.Add("Aktuell ausgew. Arbeitsplatz ist im falschem Objekt").Enabled = False
                        Else
                            tMnu.Items.Add("Aktuell ausgew. Arbeitsplatz zuweisen (" & gb.RKVId & ")").Name = "AP_ADD"
                        End If
                    Else
                        tMnu.Items.Add("Aktuell ausgew. Arbeitsplatz zuweisen").Enabled = False
                    End If

                    'Löschfunktion
                    If IsDBNull(dr.Item("RAUM_ID")) Then
                        tMnu.Items.Add("Arbeitsplatzzuweisung löschen").Enabled = False
                    Else
                        tMnu.Items.Add("Arbeitsplatzzuweisung löschen (" & dr.Item("tuersnr").ToString & ")").Name = "AP_DELETE"
                    End If
                End If
            End If

            If Not IsDBNull(dr.Item("RAUM_ID")) Then
                Dim mi2 As New ToolStripMenuItem
                mi2.Text = "Gehe zu Raum (" & dr.Item("tuersnr").ToString & ")"
                mi2.Name = "GoToRoom"
                tMnu.Items.Add(mi2)
            End If

            ' GVERSID is read with -1 as its default. The item is disabled when the room has no
            ' rough allocation. When it has one, write rights are taken from the stock policy for
            ' a stock version and from the plan policy otherwise; without that right, no item is
            ' added at all.
            Dim bGruHas As Boolean = GBCheckZuw(m_dsixfms, dr.Item("RAUM_ID").ToString, CInt([Get]("GVERSID", -1)))
            Dim bIsVBest As Boolean = FMVersionLayer.IsVersionBestand(CInt([Get]("GVERSID", -1)), m_dsixfms)
            If Not bGruHas Then
                tMnu.Items.Add("Grobbelegung löschen").Enabled = False
            ElseIf (m_SecPolicyBest.AllowWrite And bIsVBest) Or _
                   (m_SecPolicyPlan.AllowWrite And Not bIsVBest) Then
                tMnu.Items.Add("Grobbelegung löschen").Name = "ROOM_GBELEG"
            End If

            tMnu.Items.Add("Abteilung ändern").Name = "CHANGEABT"

            ' Level 600 and above disables the action items. Level 600 itself still got the delete
            ' items in BuildAPDeleteContextMenu, which allows levels up to 600.
            If m_SecPolicy.GroupLevel >= 600 Then 'Gast, Nur Lesen, Mit Management
                If tMnu.Items.ContainsKey("ROOM_ADD") Then tMnu.Items.Item("ROOM_ADD").Enabled = False
                If tMnu.Items.ContainsKey("ROOM_DELETE") Then tMnu.Items.Item("ROOM_DELETE").Enabled = False
                If tMnu.Items.ContainsKey("ROOM_GBELEG") Then tMnu.Items.Item("ROOM_GBELEG").Enabled = False
                If tMnu.Items.ContainsKey("CHANGEABT") Then tMnu.Items.Item("CHANGEABT").Enabled = False
            End If
        Catch ex As Exception
            MsgBox("Fehler beim erstellen des Kontextmenüs (Raum zu Raumzuweisung)!" & vbNewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Both the level check (500 or lower) and AllowWrite must hold for the append items to appear.
    ''' </summary>
    Private Sub BuildAddDeskMenu(ByVal tMnu As System.Windows.Forms.ContextMenuStrip)
        If CBool(m_SecPolicy.GroupLevel <= 500 And Me.AllowWrite) Then
            tMnu.Items.Add(New ToolStripSeparator)

            Dim mi As New ToolStripMenuItem("Leeren Arbeitsplatz anfügen")
            mi.Name = "APPENDDESK"
            tMnu.Items.Add(mi)
            mi = New ToolStripMenuItem("Leeren Desksharing-Arbeitsplatz anfügen")
            mi.Name = "APPENDDESKSHARING"
            tMnu.Items.Add(mi)
        End If
    End Sub

    Private Sub BuildChangeDeskMenu(ByVal tMnu As System.Windows.Forms.ContextMenuStrip)
        If CBool(m_SecPolicy.GroupLevel <= 500 And Me.AllowWrite) Then
            tMnu.Items.Add(New ToolStripSeparator)
            Dim mi As New ToolStripMenuItem("Desk Nummer ändern")
            mi.Name = "CHANGEDDESK"
            tMnu.Items.Add(mi)
        End If
    End Sub

    ''' <summary>
    ''' This navigation item and the one below are added without any rights check.
    ''' </summary>
    Private Sub BuildGotoPersonaldatenverwaltungMenu(ByVal tMnu As System.Windows.Forms.ContextMenuStrip)
        tMnu.Items.Add(New ToolStripSeparator())
        Dim mi As New ToolStripMenuItem("In Personaldatenverwaltung anzeigen")
        mi.Name = "GotoPersonaldatenverwaltung"
        tMnu.Items.Add(mi)
    End Sub

    Private Sub BuildGotoApPositionMenu(ByVal tMnu As System.Windows.Forms.ContextMenuStrip)
        tMnu.Items.Add(New ToolStripSeparator())
        Dim mi As New ToolStripMenuItem("Zur Positionierung springen")
        mi.Name = "GotoApPosition"
        tMnu.Items.Add(mi)
    End Sub


    ''' <summary>
    ''' m_doDragDrop is set elsewhere when a row is picked up. DoDragDrop blocks until the drop
    ''' ends, and the field is then cleared, so one mouse press starts at most one drag.
    ''' </summary>
    Private Sub dgRaum_MouseMove(sender As Object, e As MouseEventArgs) Handles dgRaum.MouseMove
        If Me.dgRaum.AllowDrop AndAlso e.Button = MouseButtons.Left Then
            If m_doDragDrop IsNot Nothing Then
                Me.dgRaum.DoDragDrop(m_doDragDrop, DragDropEffects.Move)
                m_doDragDrop = Nothing
            End If
        End If
    End Sub


    Private Sub tsbEnableFilter_Click(sender As Object, e As EventArgs) Handles tsbEnableFilter.Click
        FillRaumList()
    End Sub

    ''' <summary>
    ''' Changing the sub-department combo reloads the list only while the filter button is checked.
    ''' </summary>
    Private Sub tscUAbtFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tscUAbtFilter.SelectedIndexChanged
        If tsbEnableFilter.Checked Then
            FillRaumList()
        End If
    End Sub


    ''' <summary>
    ''' The menu items only mirror their state into the matching checkboxes; those checkbox handlers
    ''' do the actual work.
    ''' </summary>
    Private Sub mnuHideGroup_CheckedChanged(sender As Object, e As EventArgs) Handles mnuHideGroup.CheckedChanged
        chkHideGroup.Checked = mnuHideGroup.Checked
    End Sub

    Private Sub mnuRoomTip_CheckedChanged(sender As Object, e As EventArgs) Handles mnuRoomTip.CheckedChanged
        chkRoomTip.Checked = mnuRoomTip.Checked
    End Sub

    Private Sub mnuAdditionalCols_CheckedChanged(sender As Object, e As EventArgs) Handles mnuAdditionalCols.CheckedChanged
        chkAdditionalCols.Checked = mnuAdditionalCols.Checked
    End Sub

    Private Sub mnuAskMove_CheckedChanged(sender As Object, e As EventArgs) Handles mnuAskMove.CheckedChanged
        chkAskMove.Checked = mnuAskMove.Checked
    End Sub

    Private Sub chkHideGroup_CheckedChanged(sender As Object, e As EventArgs) Handles chkHideGroup.CheckedChanged
        ' Regrouping is skipped until the data source and the grid are loaded.
        If m_dsixfms IsNot Nothing AndAlso Me.dgRaum.DataSource IsNot Nothing Then
            GroupUngroupGrid()
        End If
    End Sub

    Private Sub chkAdditionalCols_CheckedChanged(sender As Object, e As EventArgs) Handles chkAdditionalCols.CheckedChanged
        ' The four extra columns are always shown or hidden together.
        colAreaItem.Visible = chkAdditionalCols.Checked
        colRKVID.Visible = chkAdditionalCols.Checked
        colFMSDSTNRK.Visible = chkAdditionalCols.Checked
        colRaumnutzung.Visible = chkAdditionalCols.Checked
    End Sub

    Private Sub chkRoomTip_CheckedChanged(sender As Object, e As EventArgs) Handles chkRoomTip.CheckedChanged
        FillRaumList()
    End Sub

    ''' <summary>
    ''' Loads the room types ordered by NAME into the combo. The loaded table is kept in m_dtRaumTyp
    ''' only when at least one type exists. Any failure or an empty result disables the combo and
    ''' both create buttons.
    ''' </summary>
    Private Sub FillRoomTypes()
        Try
            Dim dtRoomTypes As DataTable = m_dsixfms.RunQuery("SELECT * FROM T_FM_RAUMTYP ORDER BY NAME")
            If dtRoomTypes IsNot Nothing AndAlso dtRoomTypes.Rows.Count > 0 Then
                Me.tscRoomTypes.ComboBox.DisplayMember = "NAME"
                Me.tscRoomTypes.ComboBox.ValueMember = "ID"
                Me.tscRoomTypes.ComboBox.DataSource = dtRoomTypes
                Me.tscRoomTypes.Enabled = True
                ' Template creation converts m_Versions with CInt, so it is enabled only when
                ' m_Versions holds a single version, meaning it has no comma.
                Me.tsbCreateRoomFromTemplate.Enabled = Not m_Versions.Contains(",")
                Me.tsbCreateRoomFromPlan.Enabled = True

                m_dtRaumTyp = dtRoomTypes
            Else
                Me.tscRoomTypes.Enabled = False
                Me.tsbCreateRoomFromTemplate.Enabled = False
                Me.tsbCreateRoomFromPlan.Enabled = False
            End If
        Catch ex As Exception
            MsgBox("Fehler beim Laden der Raumtypen!" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Raumtypen laden...")
            Me.tscRoomTypes.Enabled = False
            Me.tsbCreateRoomFromTemplate.Enabled = False
            Me.tsbCreateRoomFromPlan.Enabled = False
        End Try
    End Sub

    Private Sub tsbEditRoomTemplate_Click(sender As Object, e As EventArgs) Handles tsbEditRoomTemplate.Click
        Dim fRoomType As New FRoomType(m_dsixfms)
        ' The room types are reloaded only when the editor closes with OK.
        If fRoomType.ShowDialog = DialogResult.OK Then
            FillRoomTypes()
        End If
        fRoomType.Dispose()
    End Sub

    Private Sub tsbCreateRoomFromTemplate_Click(sender As Object, e As EventArgs) Handles tsbCreateRoomFromTemplate.Click
        Try
            ' Makes sure the selected type has an integer id before reading its KOPF and ID values
            ' from the bound DataRowView.
            If TypeOf Me.tscRoomTypes.SelectedItem("id") Is Integer Then
                Dim rmHead As Integer = CInt(DirectCast(Me.tscRoomTypes.ComboBox.SelectedItem, DataRowView)("KOPF"))
                Dim rmId As Integer = CInt(DirectCast(Me.tscRoomTypes.ComboBox.SelectedItem, DataRowView)("ID"))
                ' The room is created in the single version held by m_Versions. A result of zero
                ' or less counts as failure.
                Dim newRoomID As Integer = APCreateNewRoom(m_dsixfms, CInt(m_Versions), rmId, "")
                Dim userId As Integer = 0
                ' Without a current user, 0 is passed as the user id.
                If LROOESecurityProvider.CurrentUser IsNot Nothing Then
                    userId = LROOESecurityProvider.CurrentUser.ID()
                End If
                If newRoomID > 0 Then
                    If Not APCreateEmptyDesks(m_dsixfms, newRoomID, CInt(m_AbtId), m_RKVIds, CInt(m_Versions), rmHead, userId) Then
                        MsgBox("Fehler beim anlegen der neuen Arbeitzplätze!", MsgBoxStyle.Critical, "Arbeitzplätze anlegen...")
                    Else
                        MsgBox("Arbeitsplätze wurden erfolgreich angelegt!", MsgBoxStyle.Information, "Arbeitsplätze anlegen...")
                    End If
                    ' The list is reloaded after desk creation whether or not it succeeded.
                    FillRaumList()
                Else
                    MsgBox("Der Raum wurde aus unbekannten Gründen nicht angelegt!", MsgBoxStyle.Exclamation, "Raum anlegen...")
                End If
            Else
                MsgBox("Ausgewählter Raumtyp ist fehlerhaft! Bitte prüfen Sie diesen Raumtyp.", MsgBoxStyle.Exclamation, "Raumtyp...")
            End If
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(ucRaumZuwML), "Fehler beim erstellen des neuen Raumes.", ex)
        End Try
    End Sub
#End Region

End Class
