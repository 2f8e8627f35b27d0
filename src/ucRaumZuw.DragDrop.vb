' Handles drag-and-drop and right-click menus on the room grid dgRaum, rewriting desk rows in
' T_FM_BELEGPERS through m_ds. A left press on a writable cell stores that row in m_doDragDrop and
' a release clears it. A drop reads the dragged DataRow from the drag data and, depending on the
' allowed effect and the Ctrl, Shift and Alt key bits, moves, copies, swaps, frees or deletes desk
' rows. The connection is opened before the drop's work and closed on both the normal and the
' error path, and changes are followed by FillRaumList and an UpdateList event.
Imports ISH.M_Utility
Imports ISH.Localize
Imports ISH.XMLStructure
Imports GarlaRen.Belegung.M_Shared
Imports LANDeskUtils.LROOESecure
Imports ISH.WinForm.Utility
Imports DataField = ISH.XMLStructure.XMLDataListV2.XMLDataList.DataField

Partial Public Class ucRaumZuw
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw

#Region "Class Level Variable"
#End Region

#Region "Class Level Event"
#End Region

#Region "Methode"

#Region "Drag & Drop function"

    ''' <summary>
    ''' Picks the target row under the cursor, then branches: a Link drop assigns the dragged desk
    ''' row by the helper routines, while a Move drop swaps two grid rows with direct SQL.
    ''' </summary>
    Private Sub dgRaum_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgRaum.DragDrop
        m_MitTip.Dispose()
        m_MitTip = Nothing
        Try
            m_ds.OpenConnection()

            ' e.X and e.Y are screen coordinates, so the grid's screen origin is subtracted. For
            ' example, a grid at (10,40) in a control whose screen origin is (200,100) gives
            ' pp=(210,140), and a drop at (300,180) hits grid point (90,40).
            Dim pp As Point = Me.PointToScreen((dgRaum.Location))
            pp.X = e.X - pp.X
            pp.Y = e.Y - pp.Y
            Dim rowindex As Integer = dgRaum.HitTest(pp.X, pp.Y).RowIndex
            ' KeyState bits are 4 for Shift, 8 for Ctrl and 32 for Alt. Ctrl also allows a drop
            ' below the last row, because that path creates a new room and needs no target row.
            If rowindex >= 0 OrElse (e.KeyState And 8) = 8 Then
                ' Copy-Move
                If e.AllowedEffect = DragDropEffects.Link Then
                    ' aRow and aAPRow stay Nothing only on the Ctrl path; the other branches run
                    ' only when rowindex >= 0.
                    Dim aRow As DataRow = Nothing
                    Dim aAPRow As FM_BelegRow = Nothing
                    If rowindex >= 0 Then
                        aRow = CType(dgRaum.Rows(rowindex).DataBoundItem, DataRowView).Row
                        aAPRow = New FM_BelegRow(aRow)
                    End If


                    Dim aDragRow As DataRow = CType(e.Data.GetData(GetType(DataRow)), DataRow)
                    Dim aDragAPRow As New FM_BelegRow(aDragRow)
                    Dim sErr As String = String.Empty

                    m_ds.Connection.CreateCommand()

                    If (e.KeyState And 8) = 8 Then
                        ' Needs a security policy with GroupLevel of 500 or less; otherwise a Ctrl
                        ' drop changes nothing but UpdateList is still raised.
                        If Not IsNothing(m_SecPolicy) AndAlso m_SecPolicy.GroupLevel <= 500 Then
                            Dim val As Integer
                            val = APCreateNewRoom(m_ds, CType(m_Version, Integer), 1, "")
                            ' A RaumNr of 0 is the 0-0 pool. Rows from it are moved, while rows
                            ' from a real room are copied to desk 1 of the new room and the source
                            ' is made free, so the old desk remains.
                            If aDragRow("RaumNr") = 0 Then
                                APMove2Room(m_ds, aDragAPRow.RowId, val, 1)
                            Else
                                APCopy2Room(m_ds, aDragAPRow.RowId, val, 1)
                                APMakeFree(m_ds, aDragAPRow)
                            End If
                            FillRaumList()
                            ' After the refill, the last grid row is selected and scrolled into
                            ' view.
                            dgRaum.Rows(dgRaum.Rows.Count - 1).Selected = True
                            dgRaum.FirstDisplayedScrollingRowIndex = dgRaum.Rows.Count - 1
                        End If
                    Else
                        If aDragRow("RaumNr") = 0 Then
                            If aRow("RaumNr") = 0 Then
                                sErr = "Ein Arbeitsplatz auf 0-0 kann nicht wieder auf 0-0 geschoben oder erstellt werden!"
                            Else
                                ' Move free room to used room
                                ' Prüfen ob der neue Raum noch freie Plätze hat.
                                If (e.KeyState And 4) = 4 Then
                                    ' Shift appends a desk: with 3 desks used the dragged row goes
                                    ' to desk 4, and only if the room is not full.
                                    If APCheckRoomNOTIsFull(m_ds, aAPRow.RaumNr, m_Version) = True Then
                                        Dim iDes As Integer = APGetRoomUsedDeskCount(m_ds, aAPRow.RaumNr, m_Version) + 1
                                        APMove2Room(m_ds, aDragAPRow.RowId, aAPRow.RaumNr, iDes)
                                        FillRaumList()
                                    Else
                                        sErr = "Dieser Raum ist bereits völlig belegt!"
                                    End If
                                ElseIf (e.KeyState And 32) = 32 Then
                                    ' Alt shares the target desk: a free placeholder there is
                                    ' deleted, an occupied row stays, and the dragged row joins
                                    ' the same room and desk.
                                    If aAPRow.APFrei = True Then
                                        APDelete(m_ds, aAPRow)
                                    End If
                                    APMove2Room(m_ds, aDragAPRow.RowId, aAPRow.RaumNr, aAPRow.Desk)
                                    FillRaumList()
                                Else
                                    ' A plain drop takes over the desk: an occupied target is
                                    ' pushed to 0-0, a free one is deleted, then the dragged row
                                    ' gets the target's room and desk.
                                    If aAPRow.APFrei = False Then
                                        APMove2Room(m_ds, aAPRow.RowId, 0, 0)
                                    Else
                                        APDelete(m_ds, aAPRow)
                                    End If
                                    APMove2Room(m_ds, aDragAPRow.RowId, aAPRow.RaumNr, aAPRow.Desk)
                                    FillRaumList()
                                End If
                            End If
                        Else
                            If aRow("RaumNr") = 0 Then
                                sErr = "Ein Arbeitsplatz kann nicht auf 0-0 geschoben oder erstellt werden!"
                            Else
                                ' Decides move versus copy for all three modes below. A shared
                                ' source desk row is moved, while a non-shared source is copied
                                ' and then made free so its desk is kept.
                                Dim bSrcIsSharing = APCheckRoomIsDeskSharing(m_ds, aDragAPRow.RaumNr, aDragAPRow.Desk, m_Version)
                                ' move to new room
                                If (e.KeyState And 4) = 4 Then
                                    ' Prüfen ob der neue Raum noch freie Plätze hat.
                                    If APCheckRoomNOTIsFull(m_ds, aAPRow.RaumNr, m_Version) = True Then
                                        Dim iDes As Integer = APGetRoomUsedDeskCount(m_ds, aAPRow.RaumNr, m_Version) + 1
                                        If bSrcIsSharing = True Then
                                            APMove2Room(m_ds, aDragAPRow.RowId, aAPRow.RaumNr, iDes)
                                        Else
                                            APCopy2Room(m_ds, aDragAPRow.RowId, aAPRow.RaumNr, iDes)
                                            APMakeFree(m_ds, aDragAPRow)
                                        End If
                                        FillRaumList()
                                    Else
                                        sErr = "Dieser Raum ist bereits völlig belegt!"
                                    End If
                                ElseIf (e.KeyState And 32) = 32 Then
                                    If aAPRow.APFrei = True Then
                                        APDelete(m_ds, aAPRow)
                                    End If
                                    If bSrcIsSharing = True Then
                                        APMove2Room(m_ds, aDragAPRow.RowId, aAPRow.RaumNr, aAPRow.Desk)
                                    Else
                                        APCopy2Room(m_ds, aDragAPRow.RowId, aAPRow.RaumNr, aAPRow.Desk)
                                        APMakeFree(m_ds, aDragAPRow)
                                    End If
                                    FillRaumList()
                                Else
                                    If aRow("APFREI") = False Then
                                        APMove2Room(m_ds, aAPRow.RowId, 0, 0)
                                    Else
                                        APDelete(m_ds, aAPRow)
                                    End If
                                    If bSrcIsSharing = True Then
                                        APMove2Room(m_ds, aDragAPRow.RowId, aAPRow.RaumNr, aAPRow.Desk)
                                    Else
                                        APCopy2Room(m_ds, aDragAPRow.RowId, aAPRow.RaumNr, aAPRow.Desk)
                                        APMakeFree(m_ds, aDragAPRow)
                                    End If
                                    FillRaumList()
                                End If
                            End If
                        End If
                    End If
                    ' All error branches only set sErr, so at most one message appears and
                    ' UpdateList is raised either way.
                    If Not sErr = String.Empty Then
                        MsgBox(sErr, vbInformation, "Zuweisen...")
                    End If
                    RaiseEvent UpdateList(Me, New System.EventArgs)

                ElseIf e.AllowedEffect = DragDropEffects.Move Then
                    ' The Move effect swaps the dragged row and the target row.
                    Dim dRow As DataRow = CType(e.Data.GetData(GetType(DataRow).FullName), DataRow)
                    Dim aRow As DataRow = CType(dgRaum.Rows(rowindex).DataBoundItem, DataRowView).Row

                    ' Dropping a row on itself does nothing.
                    If dRow("ROW_ID") <> aRow("ROW_ID") Then
                        ' The confirmation is asked only when chkAskMove is checked.
                        If (chkAskMove.Checked = False OrElse (chkAskMove.Checked = True AndAlso _
                                 MsgBox("Wollen Sie den Arbeitsplatz wirklich verschieben?", vbQuestion + vbYesNo, "") = vbYes)) Then

                            Dim cmd As IDbCommand
                            cmd = m_ds.Connection.CreateCommand

                            ' Rows already on the same room and desk are left as they are.
                            If Not (dRow("RAUMNR") = aRow("RAUMNR") AndAlso _
                                    dRow("DESK") = aRow("DESK")) Then
                                ' Rnd() is in [0,1), so TempRaum lies between 0 and -10000, e.g.
                                ' 0.25 gives -2500.
                                Dim TempRaum As Integer = CType(System.Math.Abs(Rnd() * 10000) * -1, Integer)
                                ' All four flags are read before any update, from the database for
                                ' sharing and from the in-memory rows for APFREI.
                                Dim bSrcIsSharing As Boolean = APCheckRoomIsDeskSharing(m_ds, dRow("RAUMNR"), dRow("DESK"), m_Version)
                                Dim bTargetIsSharing As Boolean = APCheckRoomIsDeskSharing(m_ds, aRow("RAUMNR"), aRow("DESK"), m_Version)
                                Dim bTargetEmpty As Boolean = aRow("APFREI")
                                Dim bSrcisEmpty As Boolean = dRow("APFREI")
                                ' TempRaum
                                cmd.CommandText = "UPDATE T_FM_BELEGPERS SET RaumNr=" & TempRaum & " WHERE ROW_ID=" & dRow("ROW_ID")
                                ' The source row is parked in the negative TempRaum before the
                                ' target is moved onto the source's room and desk.
                                cmd.ExecuteNonQuery()

                                ' Ziel auf Source
                                If bSrcIsSharing AndAlso bTargetEmpty Then
                                    ' If the source desk is shared and the target is a free
                                    ' placeholder, the target row is removed rather than moved
                                    ' onto the source's desk.
                                    cmd.CommandText = "DELETE FROM T_FM_BELEGPERS WHERE ROW_ID=" & aRow("ROW_ID")
                                    cmd.ExecuteNonQuery()
                                Else
                                    ' dRow still holds the source's original RaumNr and DESK,
                                    ' because the TempRaum update changed only the database.
                                    cmd.CommandText = "UPDATE T_FM_BELEGPERS SET " & _
                                            "RaumNr=" & dRow("RaumNr") & ", " & _
                                            "DESK=" & dRow("DESK") & _
                                            " WHERE ROW_ID=" & aRow("ROW_ID")
                                    cmd.ExecuteNonQuery()
                                End If

                                ' Source auf Ziel
                                If bSrcisEmpty AndAlso bTargetIsSharing Then
                                    ' Mirrors the step above: a free source moving onto a shared
                                    ' desk is removed instead of being added there.
                                    cmd.CommandText = "DELETE FROM T_FM_BELEGPERS WHERE ROW_ID=" & dRow("ROW_ID")
                                    cmd.ExecuteNonQuery()
                                Else
                                    cmd.CommandText = "UPDATE T_FM_BELEGPERS SET " & _
                                            "RaumNr=" & aRow("RaumNr") & ", " & _
                                            "DESK=" & aRow("DESK") & _
                                            " WHERE ROW_ID=" & dRow("ROW_ID")
                                    cmd.ExecuteNonQuery()
                                End If

                                ' Refills the grid and raises UpdateList only when a swap was
                                ' written.
                                FillRaumList()

                                RaiseEvent UpdateList(Me, New System.EventArgs)
                            End If
                        End If

                    End If
                End If

            Else
                MsgBox("Die Maus befand sich über keinen Raum!", vbExclamation, "Zuweisung...")
            End If
            ' The Catch closes the connection too, so both paths end with it closed.
            m_ds.CloseConnection()
        Catch ex As Exception
            ' Any failure ends the drop with a message; the connection is still closed.
            If Not m_ds Is Nothing Then m_ds.CloseConnection()
            ' Any exception aborts the rest of the drop and shows its message; statements already
            ' run are not undone here.
            MsgBox("Fehler beim Zuweisen des Arbeitsplatzes!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Zuweisung...")
        End Try
    End Sub

    ''' <summary>
    ''' Selects the pressed row and, for a left press with write rights, records it in m_doDragDrop
    ''' as the pending drag row.
    ''' </summary>
    Private Sub dgRaum_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgRaum.MouseDown
        Dim hti As DataGridView.HitTestInfo = dgRaum.HitTest(e.X, e.Y)
        ' Header hits (index -1) and the RaumNR column never select a row or start a drag.
        If hti.RowIndex >= 0 AndAlso hti.ColumnIndex >= 0 AndAlso dgRaum.Columns(hti.ColumnIndex).Name <> colRaumNR.Name Then
            ' An already selected row keeps the current selection, so pressing on it does not
            ' reset other selected rows.
            If dgRaum.Rows(hti.RowIndex).Selected = False Then
                dgRaum.ClearSelection()
                dgRaum.Select()
                dgRaum.Rows(hti.RowIndex).Selected = True
            End If
            ' Bestand chooses the policy: m_SecPolicyBest when True, m_SecPolicyPlan when False.
            ' And and Or do not short-circuit, so both policies are read each time.
            If (((m_SecPolicyBest.AllowWrite = True And Bestand = True) Or (m_SecPolicyPlan.AllowWrite = True And Bestand = False))) _
                       And e.Button = MouseButtons.Left Then
                m_doDragDrop = CType(dgRaum.Rows(hti.RowIndex).DataBoundItem, DataRowView).Row()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Releasing the mouse discards the pending drag row set in MouseDown.
    ''' </summary>
    Private Sub dgRaum_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgRaum.MouseUp
        m_doDragDrop = Nothing
    End Sub
#End Region

#Region "RoomContextMenu"
    ''' <summary>
    ''' Builds a new context menu for each requested cell, with the cell's DataRow in its Tag for
    ''' RoomContextMenuClicked.
    ''' </summary>
    Private Sub dgRaum_CellContextMenuStripNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellContextMenuStripNeededEventArgs) Handles dgRaum.CellContextMenuStripNeeded
        Try
            ' A header cell has index -1, which throws here; the empty Catch then leaves
            ' e.ContextMenuStrip unset, so no menu appears.
            Dim Row As DataRow = CType(dgRaum.Rows(e.RowIndex).DataBoundItem, DataRowView).Row()
            Dim Cell As DataGridViewCell = dgRaum.Rows(e.RowIndex).Cells(e.ColumnIndex)

            ' Must Open Menu
            Dim oCmT As New System.Windows.Forms.ContextMenuStrip
            ' Stores the clicked column so the search box below searches in it.
            m_SearchCol = e.ColumnIndex
            oCmT.Tag = Row

            ' Uses the same Bestand-based write check as MouseDown. Without rights, only a
            ' disabled notice replaces the editing entries.
            If (((m_SecPolicyBest.AllowWrite = True And Bestand = True) Or (m_SecPolicyPlan.AllowWrite = True And Bestand = False))) Then
                BuildAPDeleteContextMenu(oCmT, Row)
                oCmT.Items.Add(New ToolStripSeparator)

                BuildRoom2RoomContextMenu(oCmT, Row)
                BuildAddDeskMenu(oCmT)
                BuildGotoPersonaldatenverwaltungMenu(oCmT)
            Else
                oCmT.Items.Add("Keine Rechte zum löschen!").Enabled = False
            End If

            oCmT.Items.Add(New ToolStripSeparator)

            ' The bold "Suchen in Spalte" item is named CANCEL2, the same style of name as the
            ' "Abbrechen" item named CANCEL.
            Dim oSearch As ToolStripItem = oCmT.Items.Add("Suchen in Spalte")
            oSearch.Name = "CANCEL2"
            oSearch.Font = New Font(oSearch.Font, FontStyle.Bold)

            ' Typing in this box is handled by SearchTextBoxEnter through its KeyPress event.
            Dim oTStrS As New ToolStripTextBox("SEARCHBOX")
            AddHandler oTStrS.KeyPress, AddressOf SearchTextBoxEnter
            oCmT.Items.Add(oTStrS)

            oCmT.Items.Add(New ToolStripSeparator)
            oCmT.Items.Add("Abbrechen").Name = "CANCEL"
            ' One ItemClicked handler serves every item, told apart by the Name values set above.
            AddHandler oCmT.ItemClicked, AddressOf RoomContextMenuClicked
            e.ContextMenuStrip = oCmT
        Catch ex As Exception

        End Try
    End Sub
#End Region

#End Region

End Class
