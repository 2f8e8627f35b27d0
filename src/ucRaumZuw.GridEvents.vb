' Event handlers and helpers for the room-assignment grid dgRaum. They colour rows by assignment
' state, size columns cheaply, and save a room-type change to the database while a row is
' changing. During a drag, they also show a tooltip that describes what dropping would do. The
' m_EnableEvents flag is shared state: code that writes rows clears it so that dtRaumRowChanging
' does not run again for its own writes. The tooltip m_MitTip is created in DragEnter, used in
' DragOver and disposed in DragLeave, and m_OldPoint holds the last mouse position for the
' Link-mode tooltip.
Imports TORTERIO.TORTERIO_Theming
Imports TORTERIO.XMLStructure
Imports GarlaRen.Belegung
Imports System.Data.SqlClient
Imports TORTERIO.TORTERIO_DataSource
Imports TORTERIO.TORTERIO_User
Imports PlugInLib
Imports DRARALIOSecure

Partial Public Class ucRaumZuw
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw



    ''' <summary>
    ''' Korrigiert die Farbe in die die Rows eingetragen werden
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CorrectDetailTable()
         ' The current flag value is saved and restored instead of being forced back to True, so a
         ' caller that had already switched events off keeps them off.
         Dim UserEvent As Boolean
        UserEvent = m_EnableEvents
        m_EnableEvents = False

        Dim dt As DataTable = CType(dgRaum.DataSource, DataTable)

        Dim dr As DataRow
        For Each r As DataGridViewRow In dgRaum.Rows
            ' The row is taken from the grid row itself, so a sorted grid keeps each row's colour.
            dr = CType(r.DataBoundItem, DataRowView).Row
            If dr.Item("APFREI") Then
                r.DefaultCellStyle.BackColor = Color.LightSteelBlue
            Else
                ' The rules in this branch run in order and each later match overwrites the
                ' colour: Khaki, then the theme colour, then LightSalmon, then LightPink, so
                ' LightPink wins. PNR needs at least two characters or Substring throws. InStr
                ' returns 0 only when IPA_DSTNRK is not found in the quoted BEL_DSTNRK; an empty,
                ' trimmed IPA_DSTNRK counts as found.
                If dr.Item("PNR").ToString.Substring(0, 2) <> "90" AndAlso _
                InStr("'" & dr.Item("BEL_DSTNRK") & "'", dr.Item("IPA_DSTNRK").ToString.Trim) = 0 Then
                    r.DefaultCellStyle.BackColor = Color.Khaki
                End If
                ' APFREI is always False inside this Else, so only the "90" prefix can trigger
                ' this reset to the theme colour.
                If dr.Item("PNR").ToString.Substring(0, 2) = "90" OrElse dr("APFREI") = True Then
                    r.DefaultCellStyle.BackColor = Theming.CurrentTheme.PersNormalColor
                End If
                ' For example, PNR "12345" with IPA_PNR "12346" first turns Khaki if the DSTNRK
                ' test also fails, and then LightSalmon.
                If dr.Item("APFREI") = False AndAlso dr.Item("PNR").ToString.Substring(0, 2) <> "90" AndAlso _
                  dr.Item("PNR") <> dr("IPA_PNR").ToString Then
                    r.DefaultCellStyle.BackColor = Color.LightSalmon
                End If
                ' A different department overrides every earlier colour in this branch.
                If dr.Item("ABT_ID") <> m_AbtId Then
                    r.DefaultCellStyle.BackColor = Color.LightPink
                End If
            End If
        Next

        m_EnableEvents = UserEvent
    End Sub
    ''' <summary>
    ''' Setzt die AutoSizeMode Eigenschaft der DatagridViewColumns auf AllCells bzw. None. 
    ''' <para>True setzt den Wert auf AllCells</para>
    ''' <para>False setzt den Wert auf None</para>
    ''' </summary>
    ''' <param name="enable">wenn true setzt den Wert auf AllCells, anonsten auf None</param>
    ''' <remarks>Diese Methode wird mit einem spezifischen Wert als Parameter aufgerufen um
    ''' die Eigenschaft AutoSizeMode jeder DataGridViewColumn zu ändern.
    ''' Die betroffenen Columns sind in m_AutoSizeCols abgelegt.
    ''' </remarks>
    Private Sub EnableDisableAutoSizeCols(ByVal enable As Boolean)

        'Alle Spalten Schrittweise deaktivieren oder wieder aktivieren je nach dem was angegeben wurde
        For Each col As DataGridViewColumn In m_AutoSizeCols
            ' AllCells makes the grid re-measure every cell in the column whenever content
            ' changes, while None keeps the current width fixed.
            col.AutoSizeMode = If(enable, DataGridViewAutoSizeColumnMode.AllCells, DataGridViewAutoSizeColumnMode.None)
        Next
    End Sub

    ''' <summary>
    ''' Estimates a column width by measuring only the header text and the single longest value from
    ''' m_dtRaumList, not every grid cell. The larger of the two widths is returned plus 8%. For
    ''' example, a header of 80 px and a longest value of 150 px give 162.
    ''' </summary>
    Private Function FastAutoSizeColumn(ByVal dg As DataGridView, _
                                        ByVal col As DataGridViewColumn) As Integer
        '****************************************
        '*** Schnelle Bestimmung der ColumnWidth
        '****************************************

        'Liste der HeaderText und den "LÄNGSTEN VALUE" bestimmen
        Dim ls As SortedSet(Of String) = New SortedSet(Of String)
        ' Maps combo IDs to their display names so the measured text is what the combo cell
        ' actually shows, not its key.
        Dim dList As Dictionary(Of String, String) = New Dictionary(Of String, String)

        ' The room-number column is bound to an ID, so it needs its lookup table from the combo
        ' DataSource.
        If col.Name = Me.colRaumNR.Name Then
            'Spezialbehandlung für die Auswertung der ComboBoxColumn (RaumNummern)
            Dim dtcombo As DataTable = CType(CType(col, DataGridViewComboBoxColumn).DataSource, DataTable)
            Dim dr As DataRow

            For Each dr In dtcombo.Rows
                Dim Key As String = dr.Item("ID").ToString
                ' When an ID appears twice, the first name is kept.
                If Not dList.ContainsKey(Key) Then _
                    dList.Add(Key, dr.Item("name").ToString)
            Next
        End If


        'Get the longest value Wert in de Tabelle finden
        For Each dr As DataRow In m_dtRaumList.Rows

            'DataPropertyName enthält wert mit der Bindigen zur DT_Value Table
            Dim s As String = dr(col.DataPropertyName).ToString

            'So dass wir im vorhinein wissen was in der Tabelle steht
            If col.Name = Me.colRaumNR.Name Then
                If s <> String.Empty Then
                    ' An ID with no entry in the lookup is measured as the raw ID text.
                    If dList.ContainsKey(s) Then s = dList(s)
                End If
            End If

            'Wert in den Sortierlist hinzufügen
            If s <> String.Empty Then
                If Not ls.Contains(s) Then ls.Add(s)
            End If
        Next

        'Sortierte Liste (von SmallestElement bis BiggestElement)
        'Holt sich das letzte Element also das BiggestElement
        Dim BiggestElement As String = If(ls.Count > 0, ls.OrderBy(Function(v) v.Length).Last, String.Empty)

        'Jede ColumnWidth mindestens 100
        Dim valueWidth As Integer = 100
        ' headerWidth's 100 is always replaced by the measurement below. Only valueWidth's 100 can
        ' survive, when there is no non-empty value. For example, a 60 px header with no values
        ' returns 100 * 1.08 = 108. The "longest" element is chosen by character count, not by
        ' pixel width.
        Dim headerWidth As Integer = 100

        Using grafic = dg.CreateGraphics
            'GrafikObjekt erstellen für Messung
            'Message header
            headerWidth = CInt(grafic.MeasureString(col.HeaderText, dg.Font).Width)

            'Message biggest value
            If BiggestElement <> String.Empty Then _
                valueWidth = CInt(grafic.MeasureString(BiggestElement, dg.Font).Width)
        End Using

        'Plus 8% von der längsten Width
        Return CInt(If(headerWidth > valueWidth, headerWidth, valueWidth) * 1.08)

    End Function

    ''' <summary>
    ''' Builds a parameter through IDbCommand, so it works with any provider. Nothing becomes an
    ''' empty string, while DBNull.Value is passed through unchanged.
    ''' </summary>
    Private Shared Sub AddParameter(ByVal cmd As IDbCommand, ByVal name As String, ByVal value As Object)
        Dim p As IDbDataParameter = cmd.CreateParameter
        p.ParameterName = name
        p.Value = If(value Is Nothing, CObj(String.Empty), value)
        cmd.Parameters.Add(p)
    End Sub

    ''' <summary>
    ''' Row-changing handler for the room table. When a row's room type ID changes, it checks
    ''' whether the new type can hold the room's current assignments. If it can, the change is
    ''' written to T_FM_BELEGPERS_RAUM and the area is copied to every row of that room; if not, the
    ''' edit is rolled back.
    ''' </summary>
    Private Sub dtRaumRowChanging(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
        If Not m_EnableEvents Then Exit Sub
        ' Save and Cancel are enabled for any row change, not only for room-type changes.
        dtRaumChanged = True
        If e.Action = DataRowAction.Change AndAlso e.Row("ID", DataRowVersion.Current) <> e.Row("ID", DataRowVersion.Original) Then
            Try
                m_ds.OpenConnection()
                Dim Cmd As IDbCommand = m_ds.Connection.CreateCommand
                '**** Anzahl der vorhandenen Zuweisungen im Raum ermitteln
                Cmd.CommandText = "SELECT Count(Distinct Convert(nvarchar,RaumNr) + '-' + convert(nvarchar,Desk)) " & _
                    "FROM T_FM_BELEGPERS WHERE RKV_ID=@RKVId AND VERSION_ID=@Version" & _
                    " AND RaumNr=@RaumNr GROUP BY RaumNr"
                AddParameter(Cmd, "@RKVId", m_RKVId)
                AddParameter(Cmd, "@Version", m_Version)
                AddParameter(Cmd, "@RaumNr", e.Row("Raumnr"))
                Dim anz As Integer = CType(Cmd.ExecuteScalar, Integer)
                '***** Get neuen Raumtyp
                Cmd.Parameters.Clear()
                Cmd.CommandText = "SELECT KOPF FROM T_FM_RAUMTYP WHERE ID=@ID"
                AddParameter(Cmd, "@ID", e.Row("ID", DataRowVersion.Current))
                ' KOPF is the capacity of the new type; an unknown type gives 0 and so only passes
                ' for a room with no assignments.
                Dim RaumKopf As Integer = CType(Cmd.ExecuteScalar, Integer)
                ' For example, 3 occupied desks against a KOPF of 2 is rejected.
                If anz <= RaumKopf Then
                    Cmd.Parameters.Clear()
                    ' The update filters on room and version only; unlike the count, it does not
                    ' use RKV_ID.
                    Cmd.CommandText = "UPDATE T_FM_BELEGPERS_RAUM SET RaumTyp=@ID" & _
                        " WHERE RAUMNR=@RaumNr AND VERSION_ID=@Version"
                    AddParameter(Cmd, "@ID", e.Row("ID", DataRowVersion.Current))
                    AddParameter(Cmd, "@RaumNr", e.Row("RaumNr"))
                    AddParameter(Cmd, "@Version", m_Version)
                    Cmd.ExecuteNonQuery()
                    Dim Fl As Double = M_Shared.GetRoomTypFLIst(m_ds, CType(e.Row("ID", DataRowVersion.Current), Integer))
                    ' Events are switched off while M2 is written to the sibling rows, so those
                    ' writes do not re-enter this handler and query the database again.
                    m_EnableEvents = False
                    For Each r As DataRow In e.Row.Table.Rows
                        If r("RAUMNR") = e.Row("RAUMNR") Then r("M2") = Fl
                    Next
                    ' AcceptChanges makes the new ID the row's original version, so the next
                    ' change is compared against the new type.
                    e.Row.AcceptChanges()
                    m_EnableEvents = True
                Else
                    '******* Make rollback
                    e.Row.RejectChanges()
                    MsgBox("Der neue Raumtyp kann die bereits vorhandene Anzahl von Arbeitsplätzen nicht mehr aufnehmen!" & vbCrLf & _
                           "Die Änderungen wurden verworfen!", MsgBoxStyle.Exclamation, "Raumtyp ändern...")
                End If
                Cmd.Dispose()
                m_ds.CloseConnection()
            Catch ex As Exception
                ' The flag is reset in case the exception happened after events were cleared
                ' above.
                m_EnableEvents = True
                If m_ds IsNot Nothing Then m_ds.CloseConnection()
                MsgBox("Fehler beim Ändern des Raumtyps!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Raumtyp ändern...")
                e.Row.RejectChanges()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Write-only setter that keeps the changed flag and the Save and Cancel buttons in step.
    ''' </summary>
    Private WriteOnly Property dtRaumChanged() As Boolean
        Set(ByVal value As Boolean)
            m_dtRaumChanged = value
            cmdSave.Enabled = value
            cmdCancel.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Handling this event with an empty body stops the DataGridView from showing its default error
    ''' dialog, so invalid cell values are dropped without a message.
    ''' </summary>
    Private Sub dgRaum_DataError(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) _
Handles dgRaum.DataError

    End Sub
    ''' <summary>
    ''' Accepts a drag only when AllowedEffect is exactly Link or exactly Move and the data has a
    ''' single format, DataRow. A combined flag such as Move Or Link fails the equality test. The
    ''' tooltip created here is what DragOver needs in order to show anything.
    ''' </summary>
    Private Sub dgRaum_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
    Handles dgRaum.DragEnter
        If e.AllowedEffect = DragDropEffects.Link OrElse _
           e.AllowedEffect = DragDropEffects.Move Then
            Dim i() As String = e.Data.GetFormats(False)
            If i.Length = 1 AndAlso i(0) = GetType(DataRow).FullName Then
                m_MitRowDrag = CType(e.Data.GetData(GetType(DataRow)), DataRow)
                e.Effect = e.AllowedEffect
                m_MitTip = New ToolTip
            End If
        End If
    End Sub
    Private Sub dgRaum_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles dgRaum.DragLeave
        ' Disposing the tooltip ends Link-mode tooltips until the next accepted DragEnter.
        If Not m_MitTip Is Nothing Then
            m_MitTip.Dispose()
            m_MitTip = Nothing
        End If
    End Sub

    Private Sub dgRaum_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
    Handles dgRaum.DragOver
        If e.AllowedEffect = DragDropEffects.Link Then
            If m_MitTip IsNot Nothing Then
                ' DragOver fires repeatedly even when the mouse is still, so the message is
                ' rebuilt only after the position changes.
                If m_OldPoint.X <> e.X OrElse m_OldPoint.Y <> e.Y Then
                    'Cell bestimmen 
                    Dim pt As Point = Me.PointToScreen(Me.dgRaum.Location)
                    pt.X = e.X - pt.X
                    pt.Y = e.Y - pt.Y
                    Dim ht As DataGridView.HitTestInfo = dgRaum.HitTest(pt.X, pt.Y)
                    If m_MitTip IsNot Nothing Then m_MitTip.Hide(dgRaum)
                    Dim Msg As String = ""
                    'Tooltip größe bestimmen


                    Dim tipSize As SizeF
                    ' KeyState bits follow DragEventArgs: 4 is Shift, 8 is Ctrl and 32 is Alt.
                    ' With Ctrl held, a message is built even when the mouse is not over a row.
                    If ht.RowIndex >= 0 OrElse (e.KeyState And 8) = 8 Then
                        'Rowindex größer -1 oder Maustaste mit Subsituate-Key gedrückt
                        Dim dr As DataRow = Nothing
                        Dim bl As M_Shared.FM_BelegRow = Nothing
                        ' bl stays Nothing off a row. That case can only reach the Ctrl branch,
                        ' which never reads bl.
                        If ht.RowIndex >= 0 Then
                            dr = CType(dgRaum.Rows(ht.RowIndex).DataBoundItem, System.Data.DataRowView).Row
                            bl = New M_Shared.FM_BelegRow(dr)
                        End If
                        ' The dragged row is read again from the drag data rather than from
                        ' m_MitRowDrag.
                        Dim dr1 As DataRow = CType(e.Data.GetData(GetType(DataRow)), System.Data.DataRow)
                        Dim bl1 As New M_Shared.FM_BelegRow(dr1)
                        If (e.KeyState And 8) = 8 Then
                            '8 Subsituate-Key gedrückt (STRG Taste)
                            If m_SecPolicy IsNot Nothing AndAlso m_SecPolicy.GroupLevel <= 500 Then
                                If bl1.RaumNr = 0 Then
                                    Msg = "Der geschobene Arbeitsplatz wird ein einem neuem Raum erstellt"
                                Else
                                    Msg = "Der geschobene Arbeitsplatz wird ein einem neuem Raum erstellt."
                                    Msg &= vbCrLf & "Die vorhergehende Zuweisung wird durch einen freien Arbeitsplatz ersetzt."
                                End If
                            Else
                                Msg = "Sie haben leider nicht die nötigen Rechte um einen neuen Raum zu erstellen."
                            End If
                        ElseIf bl1.RaumNr = 0 Then
                            'Moved Arbeitsplatz hat Raumnummer 0
                            If bl.RaumNr = 0 Then
                                Msg = "Ein Arbeitsplatz auf 0-0 kann nicht wieder auf 0-0 geschoben oder erstellt werden!"
                            ElseIf (e.KeyState And 4) = 4 Then
                                'Control key
                                If M_Shared.APCheckRoomNOTIsFull(m_ds, bl.RaumNr, CInt(m_Version)) Then

                                    Msg = "Der geschobene Arbeitsplatz wird in den Raum: " & bl.RaumNr & " unter Desk: " & _
                                        CStr(M_Shared.APGetRoomUsedDeskCount(m_ds, bl.RaumNr, CInt(m_Version)) + 1) & " eingefügt."
                                Else
                                    Msg = "Dieser Raum ist bereits völlig belegt!"
                                End If
                            ElseIf (e.KeyState And 32) = 32 Then
                                'Shift key
                                Msg = "Einen Desksharing Arbeitsplatz in Raum: " & bl.RaumNr & " auf Desk: " & bl.Desk & " anlegen."
                            Else
                                Msg = "Bestehender Arbeitsplatz (" & bl.RaumNr & "-" & bl.Desk & ") wird durch den geschobenen (0-0) ersetzt." & vbCrLf
                                Msg &= "Die vorhergehende Zuweisung wird auf 0-0 verschoben."
                            End If
                        ElseIf bl.RaumNr = 0 Then
                            Msg = "Ein Arbeitsplatz kann nicht auf 0-0 geschoben oder erstellt werden!"
                        ElseIf (e.KeyState And 4) = 4 Then
                            'Control key
                            If M_Shared.APCheckRoomNOTIsFull(m_ds, bl.RaumNr, CInt(m_Version)) Then

                                Msg = "Der geschobene Arbeitsplatz wird in den Raum: " & bl.RaumNr & " unter Desk: " & _
                                    CStr(M_Shared.APGetRoomUsedDeskCount(m_ds, bl.RaumNr, CInt(m_Version)) + 1) & " eingefügt"

                                Msg &= vbCrLf & "Die vorhergehende Zuweisung wird durch einen freien Arbeitsplatz ersetzt."

                            Else
                                Msg = "Dieser Raum ist bereits völlig belegt!"
                            End If
                        ElseIf (e.KeyState And 32) = 32 Then
                            'Shift key
                            Msg = "Einen Desksharing Arbeitsplatz in Raum: " & bl.RaumNr & " auf Desk: " & bl.Desk & " anlegen."
                        Else
                            'Irgendeine Maustaste
                            Msg = "Bestehender Arbeitsplatz (" & bl.RaumNr & "-" & bl.Desk & ") wird durch den geschobenen (" & bl1.RaumNr & "-" & bl1.Desk & ") " & _
                            " ersetzt."

                            Msg &= vbCrLf & "Der zu überschreibende Arbeitsplatz wird auf 0-0 verschoben!"
                        End If
                    Else
                        ' Reached only when the mouse is outside every row and Ctrl is not held.
                        Msg = "Maus befindet sich über keinen Arbeitsplatz! Bitte bewegen Sie die Maus über einen Arbeitsplatz."
                    End If
                    ' The measured text size places the tooltip left of and above the point. For
                    ' example, a 220×28 text is shifted 100 px left and 20 px up.
                    Dim grafic As Graphics = Me.dgRaum.CreateGraphics
                    tipSize = grafic.MeasureString(Msg, dgRaum.DefaultCellStyle.Font)
                    grafic.Dispose()

                    m_MitTip.Show(Msg, Me, CInt(pt.X - tipSize.Width / 2.2), CInt(pt.Y - tipSize.Height / 1.4))

                    ' Remembering the point here is what lets the throttle above skip identical
                    ' positions.
                    m_OldPoint = New Point(e.X, e.Y)
                End If
            End If

        ElseIf e.AllowedEffect = DragDropEffects.Move Then
            ' Move mode previews a swap between two rows and recomputes on every DragOver, with no
            ' position check.
            Dim pt As Point = Me.PointToScreen(Me.dgRaum.Location)
            pt.X = e.X - pt.X
            pt.Y = e.Y - pt.Y
            Dim ht As DataGridView.HitTestInfo = dgRaum.HitTest(pt.X, pt.Y)
            If ht.RowIndex >= 0 Then
                ' Asking by the type's full name finds the same format that DragEnter checked by
                ' Type.
                Dim dr As DataRow = CType(e.Data.GetData(GetType(DataRow).FullName), System.Data.DataRow)
                Dim drTarget As DataRow = CType(dgRaum.Rows(ht.RowIndex).DataBoundItem, System.Data.DataRowView).Row
                Dim Msg As String = ""
                ' When the target is the same room and desk, Msg stays empty.
                If Not (dr("RAUMNR") = drTarget("RAUMNR")) OrElse Not (dr("DESK") = drTarget("DESK")) Then
                    Msg = "Mitarbeiter " & dr("IDENT") & " tauscht mit " & drTarget("IDENT")
                End If
                Dim tipSize As SizeF
                Dim grafic As Graphics = Me.dgRaum.CreateGraphics
                tipSize = grafic.MeasureString(Msg, dgRaum.DefaultCellStyle.Font)
                grafic.Dispose()
                ' m_MitTip is Nothing when DragEnter did not accept the data.
                If m_MitTip IsNot Nothing Then
                    m_MitTip.Show(Msg, Me, CInt(pt.X - tipSize.Width / 2.2), CInt(pt.Y - tipSize.Height / 1.4))
                End If
                m_OldPoint = New Point(e.X, e.Y)
            End If

        End If

    End Sub

End Class
