' Event handlers and helpers for the BelegMan plug-in control: they swap editor user controls in
' and out of the right pane of splMain, keep the version combos and person lists in sync, and open
' report, search and update windows. At most one of m_ucMit, m_ucRaum, m_ucAbtListEdit and
' m_ucGBeleg is meant to be shown at a time, so each opening path disposes the others first and
' hides panBeleg, and CloseAllEdits shows panBeleg again. The shared flag m_EnableEvents stops
' cmbGBelegVersion_SelectedValueChanged from saving settings and publishing while the combo is
' filled or synced from code. Most list refreshes go through FillPersListTree, with the current
' sub-department filter and the two check boxes.
Imports System.Data.SqlClient
Imports TORTERIO
Imports TORTERIO.PlugInLib
Imports TORTERIO.BLL
Imports TORTERIO.BLL.Common
Imports TORTERIO.BLL.Forms
Imports GarlaRen.Belegungsmanagement
Imports System.Resources

Partial Public Class BelegMan
    Inherits TORTERIO.PlugInLib.AbstractPlugInUC

#Region "Private Methods"
    ''' <summary>
    ''' Keeps the previous selection's index and fore colour in Static locals, which persist across
    ''' calls for this handler. It writes that colour back to the previously selected row's colUAbt
    ''' cell, then remembers the newly selected row.
    ''' </summary>
    Private Sub dgBeleg_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgBeleg.SelectionChanged
        Static iLastIdx As Integer = -1
        Static sColor As Color = Color.Black
        If iLastIdx >= 0 Then
            ' The grid may have been reloaded with fewer rows since the last selection, so the old
            ' index is used only if it still exists.
            If iLastIdx <= (dgBeleg.Rows.Count - 1) Then
                dgBeleg.Rows(iLastIdx).Cells(colUAbt.Name).Style.ForeColor = sColor
            End If
        End If
        If dgBeleg.SelectedRows.Count > 0 Then
            Dim cellAbt As DataGridViewCell = dgBeleg.SelectedRows(0).Cells(colUAbt.Name)
            sColor = cellAbt.Style.ForeColor
            iLastIdx = dgBeleg.SelectedRows(0).Index
            ' When the text colour equals the cell background, the text is hidden. Setting the
            ' selection fore colour to the selection back colour keeps it hidden while the row is
            ' highlighted.
            If cellAbt.InheritedStyle.BackColor = cellAbt.Style.ForeColor Then
                cellAbt.Style.SelectionForeColor = cellAbt.InheritedStyle.SelectionBackColor
            End If
        Else
            ' With no selection there is no row to restore next time, so the index is reset to -1
            ' and the restore step is skipped.
            iLastIdx = -1
            Exit Sub
        End If
    End Sub

    Private Sub chkOnlyZugew_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOnlyZugew.CheckedChanged
        ' When the combo shows the AllUAbt entry, "%" is passed as the sub-department argument
        ' instead of a concrete value. IIf evaluates both branches before choosing one.
        Dim sSelUAbt As String = IIf(cmbUAbt.SelectedValue = AllUAbt, "%", cmbUAbt.SelectedValue)
        Me.FillPersListTree(sSelUAbt, Me.chkOnlyZugew.Checked, Me.chkShowAllPers.Checked)
    End Sub

    Private Sub chkShowAllPers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowAllPers.Click
        Dim sSelUAbt As String = IIf(cmbUAbt.SelectedValue = AllUAbt, "%", cmbUAbt.SelectedValue)
        Me.FillPersListTree(sSelUAbt, Me.chkOnlyZugew.Checked, Me.chkShowAllPers.Checked)
    End Sub

    ''' <summary>
    ''' Returns one more than the value from FMPerson.GetNextFreeExtPNR; for example, a returned
    ''' "9005" gives 9006. On any exception, including a non-numeric result in CInt, the result is
    ''' -1.
    ''' </summary>
    Private Function GetNextFree90PNR() As Integer
        Try
            ' The connection state is recorded first so that a connection which was already open
            ' is left open afterwards. Only a connection this method opened is closed again.
            Dim cstate As ConnectionState = m_dssql.Connection.State
            m_dssql.OpenConnection()
            Dim cmdNext90 As System.Data.Common.DbCommand = m_dssql.Connection.CreateCommand()
            Dim sNext90Pnr As String = FMPerson.GetNextFreeExtPNR(cmdNext90)
            cmdNext90.Dispose()
            If cstate = ConnectionState.Closed Then m_dssql.CloseConnection()
            Return CInt(sNext90Pnr) + 1
        Catch ex As Exception
            ' In the error path the connection is closed whatever its earlier state was.
            If Not m_dssql Is Nothing Then
                m_dssql.CloseConnection()
            End If
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Disposes the other editors but reuses an existing m_ucRaum, so clicking again while room
    ''' assignment is open does not rebuild it.
    ''' </summary>
    Private Sub cmdRaumZuw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRaumZuw.Click
        If Not m_ucMit Is Nothing Then
            m_ucMit.Dispose()
            m_ucMit = Nothing
        End If

        If Not m_ucAbtListEdit Is Nothing Then
            m_ucAbtListEdit.Dispose()
            m_ucAbtListEdit = Nothing
        End If

        If Not m_ucGBeleg Is Nothing Then
            m_ucGBeleg.Dispose()
            m_ucGBeleg = Nothing
        End If

        If m_ucRaum Is Nothing Then
            Me.panBeleg.Visible = False
            ' UseRaumZuwML selects ucRaumZuwML, which also receives DVersIDs and m_DVersions and
            ' gets the whole width by collapsing Panel1. Otherwise ucRaumZuw gets
            ' DVersIDObjectDependend.
            If Me.UseRaumZuwML Then
                m_ucRaum = New ucRaumZuwML(m_dssql, AbtIDObjectDependend, DVersIDs, DVersBestand, Me.SelectedObjectIds, CType(Me.cmbAbteilung.DataSource, DataTable), m_DVersions, PlugInManager)
                Me.splMain.Panel1Collapsed = True
            Else
                m_ucRaum = New ucRaumZuw(m_dssql, AbtIDObjectDependend, DVersIDObjectDependend, DVersBestand, Me.SelectedObjectIds, CType(Me.cmbAbteilung.DataSource, DataTable), PlugInManager)
            End If
            m_ucRaum.Dock = DockStyle.Fill
            Me.splMain.Panel2.Controls.Add(m_ucRaum)
            ' Checking chkOnlyZugew raises CheckedChanged when the value changes, which refills
            ' the person tree with only assigned entries.
            Me.chkOnlyZugew.Checked = True
            ' The editor's UpdateList event refreshes the person tree through RaumZuwReqUpdate.
            AddHandler m_ucRaum.UpdateList, AddressOf RaumZuwReqUpdate
        End If

        Me.dgvFilterPersTree.SetFiltertext() = ""
    End Sub

    ''' <summary>
    ''' Clears the tree filter text before refilling, so the reloaded list is not narrowed by an old
    ''' filter.
    ''' </summary>
    Private Sub RaumZuwReqUpdate(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sSelUAbt As String = IIf(cmbUAbt.SelectedValue = AllUAbt, "%", cmbUAbt.SelectedValue)
        Me.dgvFilterPersTree.SetFiltertext() = ""
        Me.FillPersListTree(sSelUAbt, Me.chkOnlyZugew.Checked, Me.chkShowAllPers.Checked)
    End Sub

    Private Sub cmdAbtEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbtEdit.Click
        ' CloseAllEdits shows panBeleg again. Unchecking chkOnlyZugew refills the tree through its
        ' CheckedChanged handler if the box was checked, and FillPersGrid then reloads the grid.
        Me.CloseAllEdits()
        Me.chkOnlyZugew.Checked = False
        Me.FillPersGrid()
    End Sub

    Private Sub dgPersList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgPersList.MouseDown
        Dim lvhi As DataGridView.HitTestInfo = dgPersList.HitTest(e.X, e.Y)
        If lvhi.RowIndex >= 0 Then
            ' Which write right is needed depends on the version kind: m_SecPolicyBest when
            ' DVersBestand is True, m_SecPolicyPlan otherwise. And and Or here evaluate both
            ' sides.
            If ((Me.m_SecPolicyBest.AllowWrite And DVersBestand) Or (Me.m_SecPolicyPlan.AllowWrite And Not DVersBestand)) And Not lvhi.RowIndex < 0 Then
                Me.dgPersList.Rows(lvhi.RowIndex).Selected = True

                ' The row's Tag holds the DataRow it was built from. Only rows with a non-null
                ' ABT_ID can be dragged.
                Dim row As DataRow = CType(dgPersList.Rows(lvhi.RowIndex).Tag, DataRow)
                If Not row Is Nothing AndAlso Not IsDBNull(row("ABT_ID")) Then
                    ' DoDragDrop blocks until the drag ends. The click handler is then called with
                    ' the original mouse arguments, because starting a drag consumes the normal
                    ' click.
                    DoDragDrop(row, DragDropEffects.Link)
                    dgPersList_MouseClick(sender, e)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike cmdRaumZuw_Click, this always disposes every editor, including an existing ucAbtEdit,
    ''' and builds a new one.
    ''' </summary>
    Private Sub cmdAbtList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbtList.Click
        If Not m_ucMit Is Nothing Then
            m_ucMit.Dispose()
            m_ucMit = Nothing
        End If

        If Not m_ucRaum Is Nothing Then
            m_ucRaum.Dispose()
            m_ucRaum = Nothing
        End If

        If Not m_ucAbtListEdit Is Nothing Then
            m_ucAbtListEdit.Dispose()
            m_ucAbtListEdit = Nothing
        End If

        If Not m_ucGBeleg Is Nothing Then
            m_ucGBeleg.Dispose()
            m_ucGBeleg = Nothing
        End If

        Me.panBeleg.Visible = False
        m_ucAbtListEdit = New ucAbtEdit(m_dssql, AbtIDObjectDependend, ObjIdsFromVersionsSqlIn, splMain, m_UID)
        splMain.Panel2.Controls.Add(m_ucAbtListEdit)
        m_ucAbtListEdit.Dock = DockStyle.Fill
        m_ucAbtListEdit.Visible = True
    End Sub

    ''' <summary>
    ''' Reads the BESTAND column of the selected version row. It returns False when nothing is
    ''' selected or the selected value is DBNull, for example while the combo is being rebound.
    ''' </summary>
    Public ReadOnly Property GVersBestand() As Boolean
        Get
            If Not Me.cmbGBelegVersion.SelectedValue Is Nothing Then
                If Not IsDBNull(Me.cmbGBelegVersion.SelectedValue) Then
                    Return CType(CType(Me.cmbGBelegVersion.SelectedItem, DataRowView).Item("BESTAND"), Boolean)
                End If
            End If
            Return False
        End Get
    End Property

    Private Sub cmdGrobBelegung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrobBelegung.Click
        ' The rough-assignment editor opens only when GVersID is positive. Otherwise a message is
        ' shown and nothing is disposed.
        If Me.GVersID > 0 Then
            If Not m_ucMit Is Nothing Then
                m_ucMit.Dispose()
                m_ucMit = Nothing
            End If

            If Not m_ucRaum Is Nothing Then
                m_ucRaum.Dispose()
                m_ucRaum = Nothing
            End If

            If Not m_ucAbtListEdit Is Nothing Then
                m_ucAbtListEdit.Dispose()
                m_ucAbtListEdit = Nothing
            End If

            If Not m_ucGBeleg Is Nothing Then
                ' The handler is removed before disposal so the old editor no longer calls
                ' GBelegVersionInEditControlChanged.
                RemoveHandler m_ucGBeleg.GVersionChanged, AddressOf GBelegVersionInEditControlChanged
                m_ucGBeleg.Dispose()
                m_ucGBeleg = Nothing
            End If

            Me.panBeleg.Visible = False
            ' The selected version id is passed twice, once before and once after the object and
            ' plug-in arguments. The Bestand flag comes from GVersBestand.
            m_ucGBeleg = New ucGBeleg(m_dssql, AbtIDObjectDependend, CType(Me.cmbAbteilung.DataSource, DataTable), _
                                      CInt(Me.cmbGBelegVersion.SelectedValue), Me.GVersBestand, _
                                      ObjIdsFromVersionsSqlIn, Me.SelectedObjectIds, _
                                      Me.splMain, PlugInManager, CInt(Me.cmbGBelegVersion.SelectedValue))

            splMain.Panel2.Controls.Add(m_ucGBeleg)
            m_ucGBeleg.Dock = DockStyle.Fill
            m_ucGBeleg.Visible = True
            AddHandler m_ucGBeleg.GVersionChanged, AddressOf GBelegVersionInEditControlChanged
        Else
            MsgBox("Keine Grobbelegungsversion vorhanden!", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Grobbelegung...")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Loads the rough-assignment versions for m_DrawingLiegId into cmbGBelegVersion and picks a
    ''' starting selection. Without a drawing id, or when there are no versions, the combo gets a
    ''' single disabled placeholder row with ID -1, and cmdGrobBelegung is disabled.
    ''' </summary>
    Private Sub FillGVersCombo()
        Try
            If Me.m_DrawingLiegId <> String.Empty Then
                Dim dtGVers As DataTable = FMVersionLayer.GetVersionsByBerIdAndRKVId(Me.m_dssql, 1, Me.m_DrawingLiegId, False)
                If dtGVers.Rows.Count > 0 Then
                    ' The computed Display column appends " (Bestand)" to NAME for Bestand
                    ' versions; for example, NAME "V2" with Bestand True shows "V2 (Bestand)".
                    dtGVers.Columns.Add("Display", GetType(Global.System.String), "NAME + iif(Bestand,' (Bestand)','')")
                    cmdGrobBelegung.Enabled = Me.m_SecPolicy.AllowRead
                    Me.cmbGBelegVersion.Enabled = Me.m_SecPolicyPlan.AllowRead

                    Me.cmbGBelegVersion.ValueMember = "ID"
                    Me.cmbGBelegVersion.DisplayMember = "Display"
                    ' Binding DataSource selects a first item and raises SelectedValueChanged.
                    ' With m_EnableEvents False, that handler only updates the session and does
                    ' not save settings or publish.
                    Me.m_EnableEvents = False
                    Me.cmbGBelegVersion.DataSource = dtGVers
                    Me.m_EnableEvents = True

                    If Me.m_SecPolicyPlan.AllowRead = True Then
                        Try
                            ' Tries the saved user choice first. If the saved id is not in the
                            ' list or cannot be assigned, the exception is ignored and the
                            ' fallback below runs.
                            Me.cmbGBelegVersion.SelectedValue = My.Settings.GBelegVersion
                        Catch ebv As Exception

                        End Try
                        ' Empty Text means no item was selected, so the first row from
                        ' ExitsBestandversionByRKVID is used instead.
                        If Me.cmbGBelegVersion.Text = String.Empty Then
                            Dim dtVersions As DataTable = FMVersionLayer.ExitsBestandversionByRKVID(Me.m_dssql, 1, Me.m_DrawingLiegId)
                            If dtVersions.Rows.Count > 0 Then
                                Me.cmbGBelegVersion.SelectedValue = dtVersions.Rows(0)("id")
                            End If
                        End If
                    Else
                        ' Without plan read rights, only a Bestand version is selected: the first
                        ' row with BESTAND True.
                        For Each drGVers As DataRow In dtGVers.Rows
                            If drGVers("BESTAND") = True Then
                                Me.cmbGBelegVersion.SelectedValue = drGVers("ID")
                                Exit For
                            End If
                        Next
                    End If
                    ' On the first load only, a Bestand version overrides any earlier choice. The
                    ' flag is cleared once one is found, so later reloads keep the user's
                    ' selection.
                    If m_LoadBestandsVersionFirstLoadGrob Then
                        For Each drGVers As DataRow In dtGVers.Rows
                            If drGVers("BESTAND") = True Then
                                ' These assignments run with m_EnableEvents True, so the change is
                                ' saved to settings and published.
                                Me.cmbGBelegVersion.SelectedValue = drGVers("ID")
                                m_LoadBestandsVersionFirstLoadGrob = False
                                Exit For
                            End If
                        Next
                    End If
                Else
                    dtGVers.Columns.Add("Display", GetType(System.String))
                    Dim drGVers As DataRow = dtGVers.NewRow
                    drGVers.Item("ID") = -1
                    drGVers.Item("Display") = "keine Version vorhanden!"
                    dtGVers.Rows.Add(drGVers)
                    ' DataSource is cleared before ValueMember and DisplayMember are reset, so the
                    ' members are applied to the new table rather than checked against the old
                    ' binding.
                    Me.cmbGBelegVersion.DataSource = Nothing
                    Me.cmbGBelegVersion.ValueMember = "ID"
                    Me.cmbGBelegVersion.DisplayMember = "Display"
                    Me.cmbGBelegVersion.DataSource = dtGVers
                    Me.cmbGBelegVersion.SelectedValue = -1
                    Me.cmbGBelegVersion.Enabled = False
                    cmdGrobBelegung.Enabled = False
                End If
            Else
                Dim dtGVers As New DataTable
                dtGVers.Columns.Add("ID")
                dtGVers.Columns.Add("Display", GetType(System.String))
                Dim drGVers As DataRow = dtGVers.NewRow
                drGVers.Item("ID") = -1
                drGVers.Item("Display") = "keine Version vorhanden!"
                dtGVers.Rows.Add(drGVers)
                Me.cmbGBelegVersion.DataSource = Nothing
                Me.cmbGBelegVersion.ValueMember = "ID"
                Me.cmbGBelegVersion.DisplayMember = "Display"
                Me.cmbGBelegVersion.DataSource = dtGVers
                Me.cmbGBelegVersion.SelectedValue = -1
                Me.cmbGBelegVersion.Enabled = False
                cmdGrobBelegung.Enabled = False
            End If

        Catch exGV As Exception
            LogHandler.ShowError(GetType(BelegMan), "Fehler beim laden der Grobbelegungsversionen." & ControlChars.NewLine & exGV.Message, exGV)
        End Try
    End Sub

    ''' <summary>
    ''' Session values are always updated, even while m_EnableEvents is False. The -1 placeholder or
    ''' no selection clears GVERSID and GVERS. Errors in this part, such as a missing VERSION
    ''' column, are swallowed.
    ''' </summary>
    Private Sub cmbGBelegVersion_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbGBelegVersion.SelectedValueChanged
        Try
            If Not Me.cmbGBelegVersion.SelectedValue Is Nothing AndAlso Me.cmbGBelegVersion.SelectedValue <> -1 Then
                SessionService.Set("GVERSID", Me.cmbGBelegVersion.SelectedValue)
                SessionService.Set("GVERS", CType(Me.cmbGBelegVersion.SelectedItem, DataRowView).Row.Item("VERSION"))
            Else
                SessionService.Set("GVERSID", Nothing)
                SessionService.Set("GVERS", Nothing)
            End If

        Catch ex As Exception
        End Try
        ' Only user-driven changes are saved to My.Settings, published through BELDataProvider,
        ' reflected in the info panel and department combo, and pushed into an open ucGBeleg.
        If Me.m_EnableEvents Then
            My.Settings.GBelegVersion = CInt(Me.cmbGBelegVersion.SelectedValue)
            My.Settings.Save()
            BELDataProvider.Instance.PublishAllIntGrob(CInt(Me.cmbGBelegVersion.SelectedValue), AllowReadD, True, "")
            M_InfoPanel.UpdateInfoPanel(AbtIDObjectDependend, PlugInManager, m_dssql)
            FillAbtCombo(True)
            If Not m_ucGBeleg Is Nothing Then
                m_ucGBeleg.Bestand = GVersBestand
                m_ucGBeleg.GBelegVersion = CInt(Me.cmbGBelegVersion.SelectedValue)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the version chosen inside ucGBeleg in the combo. Events are off so the change is not
    ''' saved, published or written back into m_ucGBeleg, which would send it back to the editor.
    ''' </summary>
    Private Sub GBelegVersionInEditControlChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.m_EnableEvents = False
        Me.cmbGBelegVersion.SelectedValue = CType(Me.m_ucGBeleg.GBelegVersion, Object)
        Me.m_EnableEvents = True
    End Sub

    ''' <summary>
    ''' Disposes whichever editors exist and shows panBeleg. Any exception is swallowed, so callers
    ''' always continue.
    ''' </summary>
    Private Sub CloseAllEdits()
        Try

            If Not Me.m_ucMit Is Nothing Then
                Me.m_ucMit.Dispose()
                Me.m_ucMit = Nothing
            End If

            If Not m_ucRaum Is Nothing Then
                Me.m_ucRaum.Dispose()
                Me.m_ucRaum = Nothing
            End If

            If Not m_ucAbtListEdit Is Nothing Then
                Me.m_ucAbtListEdit.Dispose()
                Me.m_ucAbtListEdit = Nothing
            End If

            If Not m_ucGBeleg Is Nothing Then
                Me.m_ucGBeleg.Dispose()
                Me.m_ucGBeleg = Nothing
            End If

            Me.panBeleg.Visible = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Dispatches a refresh according to which part of the form changed.
    ''' </summary>
    Private Overloads Sub UpdateFormContent(ByVal ev As UpdateEventSourceEnum)
        Select Case ev
            Case UpdateEventSourceEnum.Abteilung
                Me.CloseAllEdits()
                ' With no department (-1) or no selected objects, only the sub-department combo is
                ' cleared. Otherwise the sub-department combo and the person grid are refilled.
                If Me.AbtIDObjectDependend = -1 OrElse SelectedObjectIds = String.Empty Then
                    Me.ClearUAbteilungCombo()
                Else
                    Me.FillUAbteilungCombo()
                    Me.FillPersGrid()
                End If
            Case UpdateEventSourceEnum.DVers
                Me.CloseAllEdits()
                Me.FillObjComboFromSelectedVersion()
            Case UpdateEventSourceEnum.Objekt
                ' Editors are closed only when a department is set. An open ucGBeleg receives the
                ' new object id.
                If Not Me.AbtIDObjectDependend = -1 Then
                    Me.CloseAllEdits()
                End If
                If Not Me.m_ucGBeleg Is Nothing Then
                    Me.m_ucGBeleg.ObjId = Me.cmbObjekt.SelectedValue
                End If
                Me.FillAbtCombo(True)
            Case UpdateEventSourceEnum.UAbteilung
                Me.FillPersGrid()
            Case UpdateEventSourceEnum.Versionsverwaltung
                ' Both version selections are saved before refilling, then restored unless they
                ' were Nothing or DBNull. The restore runs with m_EnableEvents True, so the G
                ' version is saved and published again.
                Dim oldGValue As Object = Me.cmbGBelegVersion.SelectedValue
                Dim oldDValue As Object = Me.cmbDBelegVersion.SelectedValue
                Me.FillDVersCombo()
                Me.FillGVersCombo()
                If Not oldGValue Is Nothing Then
                    If Not IsDBNull(oldGValue) Then
                        Me.cmbGBelegVersion.SelectedValue = oldGValue
                    End If
                End If
                If Not oldDValue Is Nothing Then
                    If Not IsDBNull(oldDValue) Then
                        Me.cmbDBelegVersion.SelectedValue = oldDValue
                    End If
                End If
            ' MitarbeiterEdit and all other sources need no refresh here.
            Case UpdateEventSourceEnum.MitarbeiterEdit
            Case Else
        End Select
    End Sub

    Private Sub cmdUpdateIPA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not Me.cmbDBelegVersion.SelectedItem Is Nothing Then
            Dim rowv As DataRowView = Me.cmbDBelegVersion.SelectedItem
            ' RKV_IDS holds comma-separated ids; for example, "12,15" becomes {"12", "15"} for the
            ' modal update dialog.
            Dim AllRKVIds() As String = rowv("RKV_IDS").ToString().Split(","c)
            Dim fUpdateIPA As New FUpdateIPA(Me.m_dssql, AllRKVIds)
            fUpdateIPA.ShowDialog(Me)
        End If

    End Sub

    ''' <summary>
    ''' The search form is non-modal. The button stays disabled until FindPersFormClosed runs, so
    ''' only one search window exists at a time.
    ''' </summary>
    Private Sub cmdFindPerson_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFindPerson.Click
        m_FindPersForm = New FIPAFindPers(m_dssql)
        cmdFindPerson.Enabled = False
        AddHandler m_FindPersForm.FormClosed, AddressOf FindPersFormClosed
        m_FindPersForm.Show()
    End Sub

    Private Sub FindPersFormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        cmdFindPerson.Enabled = True
        m_FindPersForm = Nothing
    End Sub

    Private Sub Reports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Builds a child report window for "BELEG" from the floor and RKV id lists of the current
        ' selection. It is shown only if the selected G version is still among the versions for
        ' m_DrawingLiegId; otherwise the window is disposed and a message appears.
        Try
            'Raumliste

            'Schnittstelle zum Berichtsgenerator
            Dim arFloors() As String = ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn().Split(","c)
            Dim arRKV() As String = ObjectKeyProvider.GetRKVIds_FromCurrentSel_SQLIn("NETTOFLAECHE").Split(","c)
            m_tRepForm = New TORTERIO.BLL.DRARALIO.FReports(PlugInManager.ReportsPath, "BELEG", arFloors, m_dssql.Connection, arRKV, DRARALIOSecurityProvider.CurrentUser.Name, TORTERIO.BLL.DRARALIO.ReportWindowStyle.Child)
            AddHandler m_tRepForm.FormClosing, AddressOf ReportFormClosing
            AddHandler m_tRepForm.ArrangeReportWindows, AddressOf ArrangeReportWindows
            AddHandler m_tRepForm.MinimizeReportWindows, AddressOf MinimizeWindows
            AddHandler m_tRepForm.RestoreReportWindows, AddressOf RestoreWindows
            AddHandler m_tRepForm.UpdateReportDataSetEvent, AddressOf BelegDetail.UpdateReportDataSet
            AddHandler m_tRepForm.ReportNameChangedEvent, AddressOf SetVersParameter

            Dim GrobVersionTable As DataTable = FMVersionLayer.GetVersionsByBerIdAndRKVId(m_dssql, 1, m_DrawingLiegId, False)
            If GrobVersionTable IsNot Nothing AndAlso GrobVersionTable.Rows.Count > 0 Then
                ' The view keeps only the row whose ID equals GVersID, so an empty view means the
                ' selected version no longer exists.
                Dim GVDV As New DataView(GrobVersionTable, "ID=" & GVersID, "", DataViewRowState.CurrentRows)
                If GVDV.Count > 0 Then
                    Dim dVersSQL As String = SessionService.Get(SessionDVersSQL, "''")
                    If dVersSQL = String.Empty Then
                        'State setzen, wenn selektierter zustand nicht im nutzereinstellungsobjekt vorh.-1= empty

                        dVersSQL = "-1" : End If
                    ' Concatenating with "" turns a Nothing selection into an empty string, which
                    ' is then replaced by "-1", like the D version above.
                    Dim gVersSQL = String.Concat(cmbGBelegVersion.SelectedValue, "")
                    If gVersSQL = String.Empty Then
                        gVersSQL = "-1"
                    End If

                    'koppeldaten 2 delegate schicken
                    Dim sFloorlevelVersionIds As String = FMVersionLayer.GetRelatedVersionsOrActual(m_dssql, dVersSQL, 3, m_DrawingLiegId)
                    ' An empty result becomes "-1", so @flversid is never empty.
                    If sFloorlevelVersionIds = String.Empty Then sFloorlevelVersionIds = "-1"
                    'Parameter bereitstellen
                    m_tRepForm.SQLParameters.Add("@dversid", dVersSQL)
                    ' These named parameters are stored on the report form for its queries. @gvers
                    ' takes the VERSION column of the matched row.
                    m_tRepForm.SQLParameters.Add("@gversid", gVersSQL)
                    m_tRepForm.SQLParameters.Add("@flversid", sFloorlevelVersionIds)
                    m_tRepForm.SQLParameters.Add("@gvers", CStr(GVDV.Item(0).Item("VERSION")))
                    m_tRepForm.SQLParameters.Add("@liegid", m_DrawingLiegId)

                    'delegate aufsetzen
                    Dim deGetRaumliste As DelegateGetRaumliste
                    Dim deGetRaumlisteGruppiert As DelegateGetRaumlisteGruppiert
                    Dim deGetRaumlisteSortiert As DelegateGetRaumlisteSortiert

                    'DB wird in callbackfunktion erstellt immer aktuell
                    deGetRaumliste = AddressOf BLL.FMBelegungLayer.GetRaumliste
                    deGetRaumlisteGruppiert = AddressOf BLL.FMBelegungLayer.GetRaumlisteGruppiert
                    deGetRaumlisteSortiert = AddressOf BLL.FMBelegungLayer.GetRaumlisteSortiert

                    ' The report engine gets delegates instead of data under these names, so it
                    ' fetches the room list through FMBelegungLayer when it needs it.
                    m_tRepForm.ReportControl.UserObjects.Add("getraumliste", deGetRaumliste)
                    m_tRepForm.ReportControl.UserObjects.Add("getraumlistegrouped", deGetRaumlisteGruppiert)
                    m_tRepForm.ReportControl.UserObjects.Add("getraumlistesortet", deGetRaumlisteSortiert)

                    'Werte f Berichtstitel
                    m_Versanzeige = "Grob:" & FMVersionLayer.GetVersionsVersionID(m_dssql, gVersSQL)
                    m_Versanzeige = String.Concat(m_Versanzeige, " Detail:", FMVersionLayer.GetVersionsVersionID(m_dssql, dVersSQL))
                    m_Versanzeige &= " Fl:" & FMVersionLayer.GetVersionsVersionID(m_dssql, sFloorlevelVersionIds)
                    ' If the composed title ends with a comma and a space, those two characters
                    ' are removed; for example, "... Fl:3, " becomes "... Fl:3".
                    If m_Versanzeige.Substring(m_Versanzeige.Length - 2, 2) = ", " Then m_Versanzeige = m_Versanzeige.Substring(0, m_Versanzeige.Length - 2)

                    ' Registering by the form's ID lets the arrange, minimize and restore handlers
                    ' reach every open report window.
                    m_ReportWindows.Add(m_tRepForm.ID, m_tRepForm)
                    m_tRepForm.StartPosition = FormStartPosition.CenterScreen
                    m_tRepForm.Show()
                Else
                    ' Handlers were attached before this check, so the form created above is
                    ' disposed when it is not shown.
                    m_tRepForm.Dispose()
                    MsgBox("Keine Grobbelegungsversion gefunden! Berichte können nicht angezeigt werden!", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Berichte...")
                End If
            Else
                m_tRepForm.Dispose()
                MsgBox("Keine Grobbelegungsversion gefunden! Berichte können nicht angezeigt werden!", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Berichte...")
            End If


        Catch ex As Exception
            ' Any failure while building the window is reported through LogHandler, and the method
            ' returns without a report window.
            LogHandler.ShowError(GetType(BelegMan), "Fehler beim Starten des Berichtsfensters!" & ControlChars.NewLine & ex.Message, ex)
        End Try
    End Sub

#End Region

End Class
