Imports ISH.PlugInLib
Imports ISH.BLL
Imports System.Linq
Imports System.Windows.Forms


Partial Public Class ucRaumZuw
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw

    ''' <summary>
    ''' Loads and displays the room and workplace occupancy list for the current RKV IDs, department
    ''' and versions, and colours each row by its status. FillRaumList queries the rows, copies in
    ''' room data, folds rows that share a workplace number into extra DSH columns, and sets the
    ''' status text in ZUST_INFO. It then binds the grid and hands the detail data to
    ''' BELDataProvider. OnFormatDatagridViewRow applies the same status rules while painting, and
    ''' GroupUngroupGrid hides repeated room values. Setting RKVID or Versions reloads the list.
    ''' WM_SETREDRAW is the window message FillRaumList sends to stop and resume grid painting while
    ''' it rebuilds.
    ''' </summary>
    Private Const WM_SETREDRAW As Integer = 11

    ''' <summary>
    ''' Handles cell formatting: it sets the row colour and rewrites ZUST_INFO in the bound DataRow
    ''' each time a cell is formatted. m_EnableEvents is cleared for the duration and then restored
    ''' to whatever value it had before, not forced to True.
    ''' </summary>
    Private Sub OnFormatDatagridViewRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
        Dim blnWasEnabled As Boolean = m_EnableEvents
        m_EnableEvents = False
        Dim gridRow As DataGridViewRow = dgRaum.Rows(e.RowIndex)
        Dim dRow As DataRow = CType(gridRow.DataBoundItem, DataRowView).Row

        ' A free workplace skips every other check, so it never gets a deviation colour.
        If dRow("APFREI") Then
            gridRow.DefaultCellStyle.BackColor = Color.LightSteelBlue

            dRow("ZUST_INFO") = "freier Arbeitsplatz"
        Else

            ' The booked unit codes are wrapped in quotes and searched for the trimmed
            ' personnel-database code. With BEL_DSTNRK = "A1','B2", the text "'A1','B2'" contains
            ' "B2", so that counts as a match. An empty IPA_DSTNRK makes InStr return 1, which
            ' also counts as a match.
            If dRow("PNR").ToString.Substring(0, 2) <> "90" _
            AndAlso InStr("'" & dRow("BEL_DSTNRK") & "'", dRow("IPA_DSTNRK").ToString.Trim) = 0 Then
                gridRow.DefaultCellStyle.BackColor = Color.Khaki
                dRow("ZUST_INFO") = "Abweichung der Dienststelle zur Personaldatenbank"
            End If

            ' A PNR starting with "90" marks an additional employee and overrides the
            ' unit-deviation colour set just above.
            If dRow("PNR").ToString.Substring(0, 2) = "90" OrElse dRow("APFREI") = True Then

                gridRow.DefaultCellStyle.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.PersNormalColor
                dRow("ZUST_INFO") = "zusätzlicher Mitarbeiter"

            End If


            ' The rules run in order and each later match overwrites the colour and text, so a
            ' department mismatch (next block) wins over all of them.
            If dRow("APFREI") = False AndAlso dRow("PNR").ToString.Substring(0, 2) <> "90" AndAlso dRow("PNR") <> dRow("IPA_PNR").ToString Then
                gridRow.DefaultCellStyle.BackColor = Color.LightSalmon
                dRow("ZUST_INFO") = "Mitarbeiter nicht mehr in Personaldatenbank vorhanden"
            End If

            If dRow("ABT_ID") <> m_AbtId Then
                gridRow.DefaultCellStyle.BackColor = Color.LightPink
                dRow("ZUST_INFO") = "Abweichung der Abteilung"
            End If


            ' Because formatting fires again and again for the same row, the EndsWith check stops
            ' the exit status from being appended a second time. For example, "Abweichung der
            ' Abteilung" becomes "Abweichung der Abteilung, Person X" once and stays that way.
            Dim strAUSDAT As String = BelegMan.ParseAusgetretenStatus(dRow("AUSDAT"), dRow("PENSDT"))

            If strAUSDAT <> String.Empty AndAlso Not dRow("ZUST_INFO").ToString.EndsWith("Person " & strAUSDAT) Then
                If Not IsDBNull(dRow("ZUST_INFO")) AndAlso Not dRow("ZUST_INFO") Is Nothing AndAlso dRow("ZUST_INFO") <> String.Empty Then
                    dRow("ZUST_INFO") = dRow("ZUST_INFO") & ", "
                End If
                ' Unlike FillRaumList, a DBNull status stays DBNull here, and nothing is appended.
                If Not IsDBNull(dRow("ZUST_INFO")) AndAlso Not dRow("ZUST_INFO") Is Nothing Then
                    dRow("ZUST_INFO") = dRow("ZUST_INFO") & "Person " & strAUSDAT
                End If
            End If

        End If
        m_EnableEvents = blnWasEnabled
    End Sub
    Private ReadOnly Property AllowRead()
        Get
            ' In stock mode (Bestand) the general policy decides; otherwise the planning policy
            ' decides. The property is untyped, so it returns Object.
            Return (m_SecPolicy.AllowRead And Bestand) Or (m_SecPolicyPlan.AllowRead And (Bestand = False))
        End Get
    End Property
    Private ReadOnly Property AllowWrite()
        Get
            ' In stock mode the stock policy's write right applies; otherwise the planning
            ' policy's write right applies. FillRaumList repeats this expression to make the
            ' room-type column read-only.
            Return (m_SecPolicyBest.AllowWrite And Bestand) Or (m_SecPolicyPlan.AllowWrite And (Bestand = False))
        End Get
    End Property
    Public Property RKVID As String Implements IucRaumZuw.RKVID
        Get
            Return m_RKVId
        End Get
        Set(ByVal value As String)
            ' Every assignment reloads the whole list using the current version, so setting RKVID
            ' and then Versions reloads twice.
            m_RKVId = value
            Me.FillRaumList()
        End Set
    End Property
    Public Property Versions As String Implements IucRaumZuw.Versions
        Get
            Return m_Version
        End Get
        Set(ByVal value As String)

            m_Version = value
            Me.FillRaumList()
        End Set
    End Property
    Public Property Bestand As Boolean Implements IucRaumZuw.Bestand
        Get
            Return m_Bestand
        End Get
        Set(ByVal value As Boolean)
            ' Does not reload; the new mode takes effect on the next FillRaumList, for example for
            ' the room-type column's read-only state.
            m_Bestand = value

        End Set
    End Property

    Private Sub FillAbteilungAbw()
        ' Every row except the placeholder with ID "-1" gets "<BR>" removed and its short name
        ' appended, e.g. "Bau<BR>amt" with "BA" becomes "Bauamt (BA)".
        Dim dt As DataTable = FMBelegungLayer.GetAbteilungenByRKVId(m_ds, m_RKVId)
        For Each dr As DataRow In dt.Rows
            If dr("ID").ToString <> "-1" Then
                dr("NAME_LANG") = dr("NAME_LANG").ToString.Replace("<BR>", "") & " (" & dr("NAME_KURZ") & ")"
            End If
        Next
        ' Assigning DataSource and SelectedValue raises the combo box's selection events; while
        ' that happens, those handlers see Tag = "REJECT".
        cmbAbteilungAbw.Tag = "REJECT"
        cmbAbteilungAbw.DataSource = dt
        cmbAbteilungAbw.DisplayMember = "NAME_LANG"
        cmbAbteilungAbw.ValueMember = "ID"
        cmbAbteilungAbw.SelectedValue = m_AbtId

        cmbAbteilungAbw.Tag = Nothing
    End Sub
    Private Sub FillUAbtFilter()

        Try
            m_ds.OpenConnection()
            ' A comma-separated m_RKVId such as "A,B" becomes the quoted list 'A','B' after single
            ' quotes are doubled. m_AbtId and m_Version go in unquoted.
            Dim dt As DataTable = m_ds.RunQuery("SELECT DISTINCT UABTEILUNG FROM T_FM_BELEGPERS WHERE RKV_ID in ('" & m_RKVId.Replace("'", "''").Replace(",", "','") & "') AND ABT_ID=" & m_AbtId & " AND VERSION_ID in (" & m_Version & ") ORDER BY UABTEILUNG")
            m_ds.CloseConnection()


            ' The list is cleared first so no stale sub-departments survive a reload. The first
            ' entry is preselected only when the query returned rows.
            tscUAbtFilter.Items.Clear()
            For Each dr As DataRow In dt.Rows
                tscUAbtFilter.Items.Add(dr(0).ToString())
            Next
            If tscUAbtFilter.Items.Count > 0 Then
                tscUAbtFilter.SelectedIndex = 0
            End If
        Catch ex As Exception
            ' On failure the connection is closed before the message box, so a failed load does
            ' not leave it open.
            If Not m_ds Is Nothing Then
                m_ds.CloseConnection()
            End If
            MsgBox("Fehler beim Laden der Unterabteilungen!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Unterabteilungen laden...")
        End Try

    End Sub

    Private Sub FillRaumList()


        Try
            ' Painting is switched off with wParam 0 and switched back on after the Try block, so
            ' the grid repaints again even when loading fails.
            SendMessage(dgRaum.Handle, WM_SETREDRAW, 0, 0)
            Dim t1 As Double = Microsoft.VisualBasic.DateAndTime.Timer()

            ' The scroll position and selected index are kept so they can be restored after
            ' rebinding. -100 means no selection and never passes the later > 0 check.
            Dim iVisibleRow As Integer = dgRaum.FirstDisplayedScrollingRowIndex
            Dim iSelectedRow As Integer = -100
            If dgRaum.SelectedRows.Count > 0 Then
                iSelectedRow = dgRaum.SelectedRows(0).Index
            End If
            Dim sql As String

            ' Unbinding before the table is rebuilt keeps the grid from reacting to the columns
            ' and rows added below.
            dgRaum.DataSource = Nothing
            colRaumNR.ReadOnly = Not ((m_SecPolicyBest.AllowWrite And Bestand) Or (m_SecPolicyPlan.AllowWrite And (Bestand = False)))
            ' The room-type lookup table is queried only once and cached in m_dtRaumTyp. Later
            ' loads just rebind it to the combo column.
            If m_dtRaumTyp Is Nothing Then
                colRaumNR.DisplayMember = "NAME"
                colRaumNR.ValueMember = "ID"
                m_dtRaumTyp = m_ds.RunQuery("SELECT ID,NAME FROM T_FM_RAUMTYP ORDER BY NAME")


                colRaumNR.DataSource = m_dtRaumTyp

            Else
                colRaumNR.DataSource = m_dtRaumTyp
            End If

            sql = GetSQL_RaumListItemArea()

            ' Fills the placeholders in the SQL text. @rkvid becomes the same quoted list as in
            ' FillUAbtFilter, and @UABTFILTER becomes a sub-department condition only while the
            ' filter button is checked.
            sql = sql.Replace("@abtid", m_AbtId)
            sql = sql.Replace("@dvers", m_Version)
            sql = sql.Replace("@rkvid", "'" & m_RKVId.Replace("'", "''").Replace(",", "','") & "'")
            If tsbEnableFilter.Checked Then
                sql = sql.Replace("@UABTFILTER", " AND T_FM_BELEGPERS.UABTEILUNG='" & tscUAbtFilter.Text.Replace("'", "''") & "' ")
            Else
                sql = sql.Replace("@UABTFILTER", "")
            End If
            m_dtRaumList = m_ds.RunQuery(sql)

            ' Selects the rooms whose RKV_ID starts with m_RKVId, compared over its full length.
            ' Only the first row for each RKV_ID is kept in the dictionary.
            Dim dtRaum As DataTable = m_ds.RunQuery("SELECT * FROM QRR_RAUM WHERE Left(RKV_ID," & Len(m_RKVId) & ") ='" & m_RKVId.Replace("'", "''") & "'")
            Dim dRaum As New Dictionary(Of String, DataRow)
            For Each dr As DataRow In dtRaum.Rows
                If Not dRaum.ContainsKey(dr("RKV_ID").ToString) Then
                    dRaum.Add(dr("RKV_ID").ToString, dr)
                End If
            Next

            ' Loads all workplaces, unfiltered, each joined to its room through ZU_RAUM_ID. Again
            ' only the first row per RKV_ID is indexed.
            Dim sqlAP As String = "select ap.*,raum.TUERSNR,raum.flaeche,raum.tuersnr,raum.RAUMBUCHNUMMER,raum.NUTZUNG from qrr_arbeitsplatz ap" & vbCrLf
            sqlAP &= "Left join qrr_raum raum on raum.rkv_id = ap.ZU_RAUM_ID"

            Dim dtAP As DataTable = m_ds.RunQuery(sqlAP)

            Dim dAP As New Dictionary(Of String, DataRow)
            For Each drAP As DataRow In dtAP.Rows
                If Not dAP.ContainsKey(drAP("RKV_ID").ToString) Then
                    dAP.Add(drAP("RKV_ID").ToString, drAP)
                End If
            Next

            m_dtRaumList.Columns.Add("Mit", GetType(String))
            ' ApNr is an expression column such as "12-A". DataTable column names resolve
            ' case-insensitively, so the later ApNr, APNR and apnr lookups all reach it, provided
            ' no other column name differs from it only in case.
            m_dtRaumList.Columns.Add("ApNr", GetType(String), "RAUMNR + '-' + DESK")
            ' ShortRKVID is empty for a null or empty RAUM_ID. Otherwise it is RAUM_ID from the
            ' 12th character on, because SUBSTRING in a column expression counts from 1.
            m_dtRaumList.Columns.Add("ShortRKVID", GetType(String), "IIF(RAUM_ID is NULL OR RAUM_ID = '','',SUBSTRING(RAUM_ID,12,LEN(RAUM_ID)-10))")
            m_dtRaumList.Columns.Add("RaumLFNR", GetType(Integer))
            m_dtRaumList.Columns.Add("ZUST_INFO", GetType(String))

            Dim lastRaumIdent As Integer = -1
            Dim lastApNr As String = String.Empty
            Dim allApNr As New Hashtable
            Dim lstRowsFromMultipleDS As New ArrayList
            Dim rowFirstApNr As DataRow = Nothing
            Dim iCountDSHOfAP As Integer = 0
            m_DSHColCount = 0
            Dim iRaumLFNR As Integer = 0

            For Each row As DataRow In m_dtRaumList.Rows
                If dRaum.ContainsKey(row.Item("RAUM_ID").ToString) Then
                    Dim rRAume As DataRow = dRaum(row.Item("RAUM_ID").ToString)
                    row.Item("AREA") = rRAume.Item("FLAECHE")
                    row.Item("TUERSNR") = rRAume.Item("TUERSNR")
                    row.Item("RAUMBUCHNUMMER") = rRAume.Item("RAUMBUCHNUMMER")
                    row.Item("NUTZUNG") = rRAume.Item("NUTZUNG")
                End If

                ' When RAUM_ID matches a workplace, that workplace's joined room data overwrites
                ' what the room lookup just wrote.
                If dAP IsNot Nothing AndAlso dAP.ContainsKey(row.Item("RAUM_ID").ToString) Then
                    Dim drAP As DataRow = dAP(row.Item("RAUM_ID").ToString)
                    row.Item("AREA") = drAP.Item("FLAECHE")
                    row.Item("TUERSNR") = drAP.Item("TUERSNR")
                    row.Item("RAUMBUCHNUMMER") = drAP.Item("RAUMBUCHNUMMER")
                    row.Item("NUTZUNG") = drAP.Item("NUTZUNG")
                End If

                row.Item("Mit") = row.Item("IDENT").ToString & " (" & row.Item("Funktion") & ")"
                ' The running room number only increases when RAUMNR differs from the previous
                ' row, so RAUMNR 5,5,7,5 gives 1,1,2,3. It relies on the query returning each
                ' room's rows together.
                If row.Item("RAUMNR") <> lastRaumIdent Then
                    iRaumLFNR += 1
                End If

                row.Item("RaumLFNR") = iRaumLFNR
                If row.Item("APNR") <> lastApNr Then
                    iCountDSHOfAP = 0
                End If
                ' A repeated ApNr is queued for removal, and its IDENT and ROW_ID move into the
                ' next free DSH/DSHI pair of the row that first had that ApNr. Example: three rows
                ' for "12-A" leave one row with DSH0 and DSH1 filled, and m_DSHColCount becomes 2.
                ' Since rowFirstApNr is the most recent new ApNr, duplicates must be adjacent.
                If allApNr.ContainsKey(row.Item("apNr")) Then
                    lstRowsFromMultipleDS.Add(row)
                    If iCountDSHOfAP >= m_DSHColCount Then
                        m_dtRaumList.Columns.Add("DSH" & m_DSHColCount, GetType(String))
                        m_dtRaumList.Columns.Add("DSHI" & m_DSHColCount, GetType(String))
                        m_DSHColCount += 1

                    End If
                    rowFirstApNr("DSH" & iCountDSHOfAP) = row.Item("IDENT")
                    rowFirstApNr("DSHI" & iCountDSHOfAP) = row.Item("ROW_ID")

                    iCountDSHOfAP += 1

                Else
                    allApNr.Add(row.Item("apnr"), String.Empty)
                    rowFirstApNr = row
                End If
                lastApNr = row.Item("APNR")
                lastRaumIdent = row.Item("RAUMNR")
                ' Same status rules as OnFormatDatagridViewRow but without colours. Later matches
                ' overwrite earlier ones, and the department check wins.
                If row.Item("APFREI") Then
                    row.Item("ZUST_INFO") = "freier Arbeitsplatz"
                Else
                    If row.Item("PNR").ToString.Substring(0, 2) <> "90" _
                    AndAlso InStr("'" & row.Item("BEL_DSTNRK") & "'", row.Item("IPA_DSTNRK").ToString.Trim) = 0 Then

                        row.Item("ZUST_INFO") = ("Abweichung der Dienststelle zur Personaldatenbank")
                    End If

                    If row.Item("PNR").ToString.Substring(0, 2) = "90" OrElse row.Item("APFREI") = True Then

                        row.Item("ZUST_INFO") = "zusätzlicher Mitarbeiter"

                    End If


                    If row.Item("APFREI") = False AndAlso row.Item("PNR").ToString.Substring(0, 2) <> "90" AndAlso row.Item("PNR") <> row.Item("IPA_PNR").ToString Then
                        row.Item("ZUST_INFO") = "Mitarbeiter nicht mehr in Personaldatenbank vorhanden"
                    End If

                    If row.Item("ABT_ID") <> m_AbtId Then
                        row.Item("ZUST_INFO") = "Abweichung der Abteilung"
                    End If


                    Dim strAUSDAT As String = BelegMan.ParseAusgetretenStatus(row("AUSDAT"), row("PENSDT"))

                    ' Here a DBNull status is replaced by the exit text alone, e.g. "Person X".
                    If strAUSDAT <> String.Empty Then
                        If Not IsDBNull(row.Item("ZUST_INFO")) AndAlso Not row.Item("ZUST_INFO") Is Nothing AndAlso row.Item("ZUST_INFO") <> String.Empty Then
                            row.Item("ZUST_INFO") = row.Item("ZUST_INFO") & ", "
                        End If
                        Dim sAction As String = "Person " & strAUSDAT
                        If Not IsDBNull(row.Item("ZUST_INFO")) AndAlso Not row.Item("ZUST_INFO") Is Nothing Then
                            row.Item("ZUST_INFO") = row.Item("ZUST_INFO") & sAction
                        Else
                            row.Item("ZUST_INFO") = sAction
                        End If
                    End If


                End If
            Next
            ' Rows are removed only after the loop, because removing them while enumerating Rows
            ' would break the For Each.
            For Each row As DataRow In lstRowsFromMultipleDS

                m_dtRaumList.Rows.Remove(row)
            Next

            ' Keeps grid columns DSH0 to DSH40 in step with m_DSHColCount: missing ones are
            ' inserted, surplus ones removed. Each is inserted directly after colMit, so columns
            ' added in the same pass appear in reverse order. DSH columns above 40 never get a
            ' grid column.
            For iColDSH As Integer = 0 To 40
                If iColDSH <= m_DSHColCount - 1 Then
                    If Not dgRaum.Columns.Contains("DSH" & iColDSH) Then
                        Dim dgddTextBoxColumn3 As New DataGridViewTextBoxColumn
                        dgddTextBoxColumn3.Name = "DSH" & iColDSH
                        dgddTextBoxColumn3.DataPropertyName = "DSH" & iColDSH
                        dgddTextBoxColumn3.HeaderText = ""
                        dgddTextBoxColumn3.Width = colMit.Width
                        dgddTextBoxColumn3.ReadOnly = True


                        dgRaum.Columns.Insert(colMit.Index + 1, dgddTextBoxColumn3)
                    End If
                ElseIf dgRaum.Columns.Contains("DSH" & iColDSH) Then
                    dgRaum.Columns.Remove("DSH" & iColDSH)
                End If
            Next

            ' Accepting changes makes the computed values the baseline, so the load itself does
            ' not count as a user edit. dtRaumChanged is reset to match.
            m_dtRaumList.AcceptChanges()
            dtRaumChanged = False

            Dim dvRaumList As DataView = m_dtRaumList.DefaultView
            dvRaumList.Sort = "tuersnr"
            ' ToTable returns a new, sorted table. From here on m_dtRaumList is that copy, not the
            ' table filled above.
            m_dtRaumList = dvRaumList.ToTable

            EnableDisableAutoSizeCols(False)

            t1 = Microsoft.VisualBasic.DateAndTime.Timer()
            dgRaum.DataSource = m_dtRaumList


            m_dtRaumList.AcceptChanges()
            CorrectDetailTable()
            ' Rebinding recreates the grid cells, so the hidden-group display has to be applied
            ' again.
            If Me.chkHideGroup.Checked = True Then
                Call GroupUngroupGrid()
            End If


            EnableDisableAutoSizeCols(True)
            ' The RowChanged handler is attached only after binding and AcceptChanges, so the fill
            ' does not trigger it. Each load attaches it to the fresh table.
            AddHandler m_dtRaumList.RowChanged, AddressOf dtRaumRowChanging

            'Auslesen der Data-Objekte um sie an den BelegungPublisher zu übergeben

            ' suche die richtige rkvid
            Dim gesId As String = String.Empty

            ' The building key is the first 14 characters of the first graph object whose RKVId
            ' has at least 14 characters. It stays empty if no object qualifies.
            For Each grpOb As TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase In ISH.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.GraphObjects
                If grpOb.RKVId.Length >= 14 Then
                    gesId = grpOb.RKVId.Substring(0, 14)
                    Exit For
                End If
            Next

            ' The detail query uses the version list stored in the session, not m_Version.
            Dim version As String = ISH.SessionService.Get("DVersionsSQL")

            ' DAL-Aufruf Detail-Gebäudestruktur
            Dim tblDetailBeleg As DataTable = m_ds.RunQuery(My.Resources.sqlDetailBelegInfoPublish.Replace("@gesid", "'" & gesId.Replace("'", "''") & "'").Replace("@dvers", version))


            ' Ermittlung der Anzahl der Arbeitsplätze für die Ebene Abteilung, Unterabteilung und Mitarbeiter
            Dim arbpCnt As DataTable = FMBelegungLayer.SelectCadAPCount(m_ds, "'" & gesId.Replace("'", "''") & "'")

            ' Passes the detail occupancy and workplace counts on to the provider, together with
            ' the security group level.
            Belegungsmanagement.BELDataProvider.Instance.PublishInfoDetailBeleg(tblDetailBeleg, arbpCnt, m_SecPolicy.GroupLevel, m_PlugInManager, "Default")

            m_ds.CloseConnection()

            ' #7680
            If dgRaum.Rows.Count > iVisibleRow AndAlso iVisibleRow > 0 Then
                dgRaum.FirstDisplayedScrollingRowIndex = iVisibleRow
            End If

            If dgRaum.Rows.Count > iSelectedRow AndAlso iSelectedRow > 0 Then
                dgRaum.Rows(iSelectedRow).Selected = True
            End If
        Catch ex As Exception
            If Not m_ds Is Nothing Then
                m_ds.CloseConnection()
            End If
            MsgBox("Fehler beim Laden der Raumliste!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Raumliste laden...")
        End Try

        SendMessage(dgRaum.Handle, WM_SETREDRAW, -1, 0)
    End Sub

    ''' <summary>
    ''' Works through the grid rows in display order. With grouping on, each row after the first of
    ''' a run with the same RAUMNR gets a plain text cell instead of the room-type combo. Its room,
    ''' sub-department, area, number and TSNR text is hidden by setting the fore colour to the back
    ''' colour, in normal and selected state. With grouping off, the combo cell is rebuilt from the
    ''' column template and the text is reset to black.
    ''' </summary>
    Private Sub GroupUngroupGrid()
        Dim lastRaumNR As Integer = -1
        For Each rw_grid As DataGridViewRow In dgRaum.Rows
            Dim rw As DataRow = CType(rw_grid.DataBoundItem, DataRowView).Row
            If Me.chkHideGroup.Checked Then
                If rw("RAUMNR") = lastRaumNR Then
                    rw_grid.Cells.Item("colRaumNr") = New DataGridViewTextBoxCell
                    rw_grid.Cells(colRaumNR.Name).Style.ForeColor = rw_grid.Cells(colRaumNR.Name).InheritedStyle.BackColor
                    rw_grid.Cells(colUAbt.Name).Style.ForeColor = rw_grid.Cells(colUAbt.Name).InheritedStyle.BackColor
                    rw_grid.Cells(colArea.Name).Style.ForeColor = rw_grid.Cells(colArea.Name).InheritedStyle.BackColor
                    rw_grid.Cells(colLFNR.Name).Style.ForeColor = rw_grid.Cells(colLFNR.Name).InheritedStyle.BackColor
                    rw_grid.Cells(colTSNR.Name).Style.ForeColor = rw_grid.Cells(colTSNR.Name).InheritedStyle.BackColor

                    rw_grid.Cells(colRaumNR.Name).Style.SelectionForeColor = rw_grid.Cells(colRaumNR.Name).InheritedStyle.SelectionBackColor
                    rw_grid.Cells(colUAbt.Name).Style.SelectionForeColor = rw_grid.Cells(colUAbt.Name).InheritedStyle.SelectionBackColor
                    rw_grid.Cells(colArea.Name).Style.SelectionForeColor = rw_grid.Cells(colArea.Name).InheritedStyle.SelectionBackColor
                    rw_grid.Cells(colLFNR.Name).Style.SelectionForeColor = rw_grid.Cells(colLFNR.Name).InheritedStyle.SelectionBackColor
                    rw_grid.Cells(colTSNR.Name).Style.SelectionForeColor = rw_grid.Cells(colTSNR.Name).InheritedStyle.SelectionBackColor
                End If
                lastRaumNR = rw("RAUMNR")
            Else

                rw_grid.Cells.Item(colRaumNR.Name) = CType(colRaumNR.CellTemplate.Clone, DataGridViewCell)
                rw_grid.Cells(colRaumNR.Name).Style.ForeColor = Color.Black
                rw_grid.Cells(colUAbt.Name).Style.ForeColor = Color.Black
                rw_grid.Cells(colArea.Name).Style.ForeColor = Color.Black
                rw_grid.Cells(colLFNR.Name).Style.ForeColor = Color.Black
                rw_grid.Cells(colTSNR.Name).Style.ForeColor = Color.Black

                rw_grid.Cells(colRaumNR.Name).Style.SelectionForeColor = Color.Black
                rw_grid.Cells(colUAbt.Name).Style.SelectionForeColor = Color.Black
                rw_grid.Cells(colArea.Name).Style.SelectionForeColor = Color.Black
                rw_grid.Cells(colLFNR.Name).Style.SelectionForeColor = Color.Black
                rw_grid.Cells(colTSNR.Name).Style.SelectionForeColor = Color.Black

            End If
        Next

    End Sub

End Class
