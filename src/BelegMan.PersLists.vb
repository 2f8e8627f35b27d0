Partial Public Class BelegMan
    Inherits TORTERIO.PlugInLib.AbstractPlugInUC

#Region "Fields"

#End Region

    ''' <summary>
    ''' Runs only when events are enabled and a real department value is selected. It refreshes the
    ''' form and then shows or enables the person list, the assignment panel and the related
    ''' controls, depending on whether AbtIDObjectDependend resolved to a department (anything other
    ''' than -1).
    ''' </summary>
    Private Sub cmbAbteilung_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbAbteilung.SelectedValueChanged
        Try
            If (m_EnableEvents) AndAlso (cmbAbteilung.SelectedValue IsNot Nothing) AndAlso Not (IsDBNull(cmbAbteilung.SelectedValue)) Then
                UpdateFormContent(BelegMan.UpdateEventSourceEnum.Abteilung)

                dgPersList.Visible = (AbtIDObjectDependend <> -1)
                lblNoAbt.Visible = (AbtIDObjectDependend = -1)

                chkOnlyZugew.Enabled = (AbtIDObjectDependend <> -1)
                chkShowAllPers.Enabled = (AbtIDObjectDependend <> -1)
                panBeleg.Visible = (AbtIDObjectDependend <> -1)
                cmbUAbt.Enabled = (AbtIDObjectDependend <> -1)
                ' The edit button additionally needs read permission from m_SecPolicy. The
                ' room-assignment button simply mirrors whether the department combo itself is
                ' enabled.
                cmdAbtEdit.Enabled = (AbtIDObjectDependend <> -1) And m_SecPolicy.AllowRead
                cmdRaumZuw.Enabled = cmbAbteilung.Enabled

                ' AndAlso binds tighter than OrElse, so the left panel collapses when (no
                ' department and UseRaumZuwML) holds, or whenever a multi-object selection is
                ' active.
                splMain.Panel1Collapsed = AbtIDObjectDependend = -1 AndAlso UseRaumZuwML OrElse SelectedObjectIdsIsMultiobject

            End If
            ' Sits outside the If, so the info panel is refreshed even when events are disabled or
            ' the selected value is empty.
            Call M_InfoPanel.UpdateInfoPanel(Me.AbtIDObjectDependend, Me.PlugInManager, m_dssql)
        Catch ex As Exception
            MsgBox("Fehler beim Wechseln der Abteilung!" & vbNewLine & ex.Message(), MsgBoxStyle.Critical, "Abteilung wechseln...")
        End Try
    End Sub

    Private Sub cmbObjekt_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbObjekt.SelectedValueChanged
        ' Nothing is refreshed until at least one version id is known, because the later queries
        ' insert DVersIDs into an IN list.
        If DVersIDs <> String.Empty Then
            If m_EnableEvents Then
                UpdateFormContent(BelegMan.UpdateEventSourceEnum.Objekt)

                UpdateVersionData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the form update is triggered here. Unlike an object change, a sub-department change
    ''' does not reload version data.
    ''' </summary>
    Private Sub cmbUAbt_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbUAbt.SelectedValueChanged
        If m_EnableEvents Then
            UpdateFormContent(BelegMan.UpdateEventSourceEnum.UAbteilung)
        End If
    End Sub

    Private Sub cmdRefreshAbtList_Click(sender As Object, e As EventArgs) Handles cmdRefreshAbtList.Click
        ' The rights are reapplied after refilling, since refilling the combo can leave control
        ' states out of step with the current permissions.
        FillAbtCombo()
        ApplyRights()
    End Sub

    Private Sub CorrectDetailTable()
        ' Expects dgBeleg to be bound to a DataTable, as FillPersGrid does. Only DSTNRZK_BE is
        ' checked, so both helper columns are added together on the first call only.
        Dim dt As DataTable = CType(dgBeleg.DataSource, DataTable)

        If Not dt.Columns.Contains("DSTNRZK_BE") Then
            dt.Columns.Add("DSTNRZK_BE", GetType(String))
            dt.Columns.Add("DSTNRZK_IPA", GetType(String))
        End If

        ' aktUA holds the previous row's UABTEILUNG so that repeated sub-department names can be
        ' hidden. Its starting value only makes the first row count as a new group.
        Dim aktUA As String = "asasasasa"

        For Each dgrow As DataGridViewRow In dgBeleg.Rows
            Dim dr As DataRow = CType(dgrow.DataBoundItem, DataRowView).Row

            ' A row is marked when the workplace is not free, PNR does not start with "90", and
            ' the quoted, trimmed IPA_DSTNRK is absent from the BEL_DSTNRK list. For example, with
            ' the list 'A1','B2' and an IPA_DSTNRK of "C3 ", the code searches for 'C3', finds
            ' nothing and marks the row.
            If dr.Item("APFREI") = False AndAlso Not dr.Item("PNR").ToString().Substring(0, 2) = "90" AndAlso InStr(CStr(dr.Item("BEL_DSTNRK")), "'" & dr.Item("IPA_DSTNRK").ToString().Trim() & "'") = 0 Then
                Dim BelDstnrk As String = CStr(dr.Item("BEL_DSTNRK"))

                If BelDstnrk <> String.Empty Then
                    ' Only the first comma-separated filter entry is shown, so 'A1','B2' becomes
                    ' 'A1' with its quotes kept.
                    BelDstnrk = BelDstnrk.Split(","c)(0)
                End If

                Dim BelDstnrzk As String = dr.Item("BEL_DSTNRZK").ToString()

                If BelDstnrzk <> String.Empty Then
                    BelDstnrzk = BelDstnrzk.Split(","c)(0)
                End If

                ' The two display columns put the department filter codes next to the person's own
                ' FMS codes as "code / subcode", so a mismatch can be seen in the grid.
                dr.Item("DSTNRZK_BE") = BelDstnrk.Trim & " / " & BelDstnrzk.Trim

                dr.Item("DSTNRZK_IPA") = dr.Item("FMS_DSTNRK") & " / " & dr.Item("FMS_DSTNRZK")

                dgrow.DefaultCellStyle.BackColor = Drawing.Color.Khaki
            End If

            ' These colour assignments overwrite each other in order. Khaki comes first, then the
            ' normal colour for "90" or free rows, then salmon, and salmon wins when PNR differs
            ' from IPA_PNR.
            If dr.Item("PNR").ToString().Substring(0, 2) = "90" OrElse dr.Item("APFREI") = True Then
                dgrow.DefaultCellStyle.BackColor = TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.PersNormalColor
            End If

            If dr.Item("APFREI") = False AndAlso Not dr.Item("PNR").ToString().Substring(0, 2) = "90" AndAlso dr.Item("PNR") <> dr.Item("IPA_PNR").ToString() Then
                dgrow.DefaultCellStyle.BackColor = Drawing.Color.LightSalmon
            End If

            ' A sub-department name repeated from the previous row is drawn in the background
            ' colour, making it invisible. This relies on the rows being ordered by UABTEILUNG, as
            ' the FillPersGrid query does.
            If dr.Item("UABTEILUNG").ToString() = aktUA Then
                dgrow.Cells(colUAbt.Name).Style.ForeColor = dgrow.Cells(colUAbt.Name).InheritedStyle.BackColor
                dgrow.Cells(colUAbt.Name).Style.SelectionForeColor = dgrow.Cells(colUAbt.Name).InheritedStyle.BackColor
            Else
                aktUA = dr.Item("UABTEILUNG").ToString()
            End If

            ' Wen es sich um einen Freien Arbeitsplatz handelt: Name anpassen...
            If dr.Item("APFREI") = True Then
                If dr.Item("NAME").ToString() = String.Empty Then
                    dr.Item("NAME") = "*** FREIE ARBEITSPLATZ vormals(N.N.) ***"
                Else
                    ' The "***" check stops a name from being wrapped a second time when this
                    ' method runs again over rows it has already renamed.
                    If Not dr.Item("NAME").ToString().Contains("***") Then
                        dr.Item("NAME") = "*** FREIE ARBEITSPLATZ vormals(" & dr.Item("NAME") & ") ***"
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub FillUAbteilungCombo()
        Try
            m_dssql.OpenConnection()
            cmbUAbt.ValueMember = "UABTEILUNG"
            cmbUAbt.DisplayMember = "UABTEILUNG"

            ' Lists the distinct sub-departments for the current department, the selected objects
            ' and the versions. The AllUAbt entry is then inserted at position 0 so that it is the
            ' first choice.
            Dim dt As DataTable = m_dssql.RunQuery("SELECT DISTINCT UABTEILUNG FROM T_FM_BELEGPERS WHERE ABT_ID=" & AbtIDObjectDependend & " AND RKV_ID in (" & SelectedObjectIdsSqlIn & ") AND VERSION_ID in (" & DVersIDs & ")")
            Dim dr As DataRow = dt.NewRow()
            dr.Item("UAbteilung") = AllUAbt
            dt.Rows.InsertAt(dr, 0)

            cmbUAbt.DataSource = dt

            m_dssql.CloseConnection()
        Catch ex As Exception
            ' Errors are swallowed after closing the connection, so the combo keeps its previous
            ' data source.
            If Not (m_dssql Is Nothing) Then m_dssql.CloseConnection()
        End Try
    End Sub

    Private Sub ClearUAbteilungCombo()
        cmbUAbt.DataSource = Nothing
        ' With no data source, the combo shows a fixed hint text and stays disabled until
        ' FillUAbteilungCombo rebinds it.
        cmbUAbt.Text = "keine Abteilung gewählt!"
        cmbUAbt.Enabled = False
    End Sub

    Private Sub FillPersListTree(ByVal UAbt As String, ByVal OnlyZugew As Boolean, ByVal showAll As Boolean)
        Try
            ' Multi-object or multi-department selections produce no person list, and the grid
            ' keeps its previous content.
            If SelectedObjectIdsIsMultiobject OrElse AbtIdIsMultiAbt Then
                Return
            End If

            Dim dt As DataTable
            Dim c_dstnrzk As String
            Dim c_dstnrk As String
            Dim c_2dstnrzk As String = "''"

            Dim dr As DataRow = CType(cmbAbteilung.SelectedItem, DataRowView).Row

            ' The department is looked up by the selected combo row's name within the selected
            ' objects, with single quotes doubled for the SQL literal. If no match is found, the
            ' filter codes come from the combo row itself.
            Dim tablef As DataTable = m_dssql.RunQuery("SELECT * FROM T_FM_ABTEILUNG WHERE NAME='" & dr("NAME").ToString().Replace("'", "''") & "' AND RKV_ID in (" & SelectedObjectIdsSqlIn & ")")

            If (tablef Is Nothing) OrElse (tablef.Rows.Count = 0) Then
                MsgBox("Für dieses Objekt wurde noch keine Abteilung definiert! Es wird das Standardobjekt für den Personalfilter verwendet.", MsgBoxStyle.Information, "Personal...")

                c_dstnrk = dr.Item("FILTER_DSTNRK").ToString()
                c_dstnrzk = dr.Item("FILTER_DSTNRZK").ToString()
            Else
                Dim rowf As DataRow = tablef.Rows(0)

                c_dstnrk = rowf.Item("FILTER_DSTNRK").ToString()
                c_dstnrzk = rowf.Item("FILTER_DSTNRZK").ToString()
            End If

            ' An empty filter is replaced by the SQL literal '' so that the placeholders below
            ' still produce a valid IN list or comparison.
            If c_dstnrk = String.Empty Then
                c_dstnrk = "''"
            End If
            If c_dstnrzk = String.Empty Then
                c_dstnrzk = "''"
            End If

            If showAll Then
                ' When all persons are requested, '*' is substituted for @2dstnrzk instead of the
                ' empty literal.
                c_2dstnrzk = "'*'"
            End If

            Dim query As String = GetSqlFMPersList()

            query = query.Replace("@onlyzugew", IIf(OnlyZugew, " AND T_FM_BELEGPERS.ABT_ID is not null", ""))
            query = query.Replace("@abtid", AbtIDObjectDependend)
            query = query.Replace("@dvers", DVersIDObjectDependend)
            query = query.Replace("@rkvids", SelectedObjectIdsSqlIn)
            query = query.Replace("@dstnrzk", c_dstnrzk)
            query = query.Replace("@dstnrk", c_dstnrk)
            query = query.Replace("@2dstnrzk", c_2dstnrzk)
            query = query.Replace("@uabt", UAbt.Replace("'", "''"))

            ' The cutoff is 180 days before now, written as day.month.year with two-digit day and
            ' month, and substituted for @ausdt.
            Dim von As Date = Now - TimeSpan.FromDays(180)
            query = query.Replace("@ausdt", von.ToString("dd.MM.yyyy"))

            dt = m_dssql.RunQuery(query)

            If showAll Then
                ' IDENT is renamed and then rebuilt as an expression column. For example,
                ' IDENT_ORIG "Maier " with DSTNRZK "12" becomes "Maier (12)".
                dt.Columns("IDENT").ColumnName = "IDENT_ORIG"
                dt.Columns.Add("IDENT", GetType(String), "TRIM(IDENT_ORIG) + ' (' + TRIM(DSTNRZK) + ')'")
            End If

            ' Copies the current rows into a fresh table before the MNAME expression column is
            ' added.
            dt = (New DataView(dt, "", "", DataViewRowState.CurrentRows)).ToTable()
            ' MNAME prefixes "POOL: " when a person's DSTNRK differs from their DSTNRZK, and
            ' otherwise shows the trimmed IDENT.
            dt.Columns.Add("MNAME", GetType(String), "iif(DSTNRK<>DSTNRZK,'POOL: ' + Trim(IDENT),Trim(IDENT))")

            dgPersList.DataSource = dt

            ' Write access depends on the kind of version. The Best policy applies when
            ' DVersBestand is true, and the Plan policy applies otherwise.
            Dim bAllowWrite As Boolean = (m_SecPolicyBest.AllowWrite And DVersBestand) Or (m_SecPolicyPlan.AllowWrite And Not DVersBestand)

            Dim dr2 As DataRow = dt.NewRow()

            ' Each insert goes to position 0, so the final order is the count row, then ZustAus,
            ' then ZustMit, then the persons.
            If bAllowWrite Then
                dr2.Item("IDENT") = ZustMit
                dt.Rows.InsertAt(dr2, 0)

                dr2 = dt.NewRow()
                dr2.Item("IDENT") = ZustAus

                dt.Rows.InsertAt(dr2, 0)

                dr2 = dt.NewRow()
            End If

            ' The count excludes the two placeholder rows. For example, 25 persons plus the two
            ' extra rows give 27 rows, and the text reads "Anz. Mitarbeiter: 25".
            dr2.Item("IDENT") = "Anz. Mitarbeiter: " & (dt.Rows.Count - If(bAllowWrite, 2, 0))

            dt.Rows.InsertAt(dr2, 0)

            ' The prefix ORs the placeholder rows and the count row into every filter, so they
            ' stay visible whatever the user filters by.
            dgvFilterPersTree.FilterPrefix = "IDENT='Zusätzlicher Mitarbeiter...' OR IDENT='Zusätzlicher Ausbildungsplatz...' OR IDENT='" & dr2("ident") & "'"
            dgvFilterPersTree.FilterPrefixOr = True

            ' The rows are styled and bolded only after the placeholder rows exist, because the
            ' bolding is based on row position.
            CorrectPersTree(True)
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(BelegMan), "Fehler beim laden der Personalliste." & vbNewLine & ex.Message(), ex)
        End Try
    End Sub


    Private Sub CorrectPersTree(ByVal ShowBold As Boolean)
        Dim bAllowWrite As Boolean = (m_SecPolicyBest.AllowWrite And DVersBestand) Or (m_SecPolicyPlan.AllowWrite And Not DVersBestand)

        For Each row As DataGridViewRow In dgPersList.Rows
            Dim dr As DataRow = CType(row.DataBoundItem, DataRowView).Row

            If ShowBold Then
                ' The top three rows (count plus the two add rows) are bolded when writing is
                ' allowed; otherwise only the count row is bolded.
                If bAllowWrite AndAlso row.Index < 3 Then
                    row.DefaultCellStyle.Font = New Font(row.InheritedStyle.Font, FontStyle.Bold)
                ElseIf Not bAllowWrite AndAlso row.Index = 0 Then
                    row.DefaultCellStyle.Font = New Font(row.InheritedStyle.Font, FontStyle.Bold)
                End If
            End If

            row.DefaultCellStyle.BackColor = Color.FromArgb(253, 255, 223)   'LightYellow

            ' Placeholder rows and persons without a department keep the light-yellow background.
            ' Assigned persons turn PeachPuff when RaumNr is 0 and get a tooltip with their
            ' assignment details.
            If Not IsDBNull(dr("ABT_ID")) Then
                row.DefaultCellStyle.BackColor = IIf(dr("RaumNr") = 0, Color.PeachPuff, TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.PersNormalColor)
                row.Cells(colName.Name).ToolTipText = "Abteilung: " & dr("NAME_LANG") & vbNewLine
                row.Cells(colName.Name).ToolTipText &= "Unterabteilung: " & dr("UABTEILUNG") & vbNewLine
                row.Cells(colName.Name).ToolTipText &= "Funktion: " & dr("FUNKTION") & vbNewLine
                row.Cells(colName.Name).ToolTipText &= "Bemerkung: " & dr("BEMERKUNG") & vbNewLine
                row.Cells(colName.Name).ToolTipText &= "Arbeitsplatz: " & dr("RAUMNR") & "-" & dr("DESK")
            End If

            ' The bound DataRow is kept in Tag so that later handlers can reach the person's data
            ' directly from the grid row.
            row.Tag = dr
        Next
    End Sub

    Private Sub dgvFilterPersTree_FilterCompleted(sender As Object, e As EventArgs) Handles dgvFilterPersTree.FilterCompleted
        If dgBeleg.DataSource IsNot Nothing Then
            ' Filtering rebuilds the grid rows and drops their styles, so colours and tooltips are
            ' reapplied here without bolding. This happens only once dgBeleg has a data source.
            CorrectPersTree(False)
        End If
    End Sub

    Private Sub FillPersGrid()
        Try
            If (cmbAbteilung.DataSource IsNot Nothing) AndAlso (cmbUAbt.DataSource IsNot Nothing) AndAlso (AbtIDObjectDependend <> "-1") Then
                Dim c_uabt As String
                Dim SQL As String
                Dim dt As DataTable

                m_dssql.OpenConnection()

                ' The AllUAbt entry is turned into "%" before being passed on, while any other
                ' choice is passed as the literal sub-department name.
                c_uabt = CStr(IIf(cmbUAbt.SelectedValue = AllUAbt, "%", cmbUAbt.SelectedValue))

                ' The person list on the left is refreshed first, using the same sub-department
                ' and checkbox state as the detail grid.
                FillPersListTree(c_uabt, chkOnlyZugew.Checked, chkShowAllPers.Checked)

                SQL = "SELECT T_FM_BELEGPERS.ABT_ID,T_FM_ABTEILUNG.NAME_KURZ,T_FM_ABTEILUNG.NAME_LANG,T_FM_BELEGPERS.IDENT AS NAME,T_FM_BELEGPERS.FNAM,T_FM_BELEGPERS.VNAM," & vbNewLine
                SQL &= "T_FM_BELEGPERS.UABTEILUNG,T_FM_BELEGPERS.DVERNR,T_FM_BELEGPERS.PNR,T_FM_BELEGPERS.IPA_PNR,T_FM_BELEGPERS.FUNKTION,T_FM_BELEGPERS.BEMERKUNG, " & vbNewLine
                SQL &= "T_FM_BELEGPERS.IPA_DSTNRK,T_FM_BELEGPERS.IPA_DSTNRZK,T_FMS_Person.FNAM,T_FMS_Person.DSTNRK AS FMS_DSTNRK,T_FMS_Person.DSTNRZK AS FMS_DSTNRZK, " & vbNewLine
                SQL &= "T_FM_ABTEILUNG.FILTER_DSTNRK AS BEL_DSTNRK,T_FM_ABTEILUNG.FILTER_DSTNRZK AS BEL_DSTNRZK,T_FM_BELEGPERS.ROW_ID,T_FM_BELEGPERS.APFREI,T_FM_BELEGPERS.ROW_ID, " & vbNewLine
                SQL &= "T_FMS_Person.AUSDAT, T_FMS_Person.PENSDT " & vbNewLine
                SQL &= "FROM (T_FM_BELEGPERS LEFT JOIN T_FMS_Person ON (T_FM_BELEGPERS.PNR = T_FMS_Person.PNR) AND (T_FM_BELEGPERS.DVERNR = T_FMS_Person.DVERNR)) " & vbNewLine
                SQL &= "LEFT JOIN T_FM_ABTEILUNG ON T_FM_BELEGPERS.ABT_ID = T_FM_ABTEILUNG.ID " & vbNewLine
                ' Only rows that are not free workplaces (APFREI=0) are loaded for the detail
                ' grid.
                SQL &= "WHERE T_FM_BELEGPERS.RKV_ID in (@rkvids) AND T_FM_ABTEILUNG.ID = @abtid AND T_FM_BELEGPERS.VERSION_ID in (@dvers) AND T_FM_BELEGPERS.APFREI=0 " & vbNewLine
                SQL &= "ORDER BY T_FM_BELEGPERS.UABTEILUNG,T_FM_BELEGPERS.IDENT;"

                SQL = SQL.Replace("@abtid", AbtIDObjectDependend)
                SQL = SQL.Replace("@rkvids", SelectedObjectIdsSqlIn)
                SQL = SQL.Replace("@dvers", DVersIDObjectDependend)

                m_Log.DebugFormat("FillPersGrid - AbtId: {0}, RKVId: {1}, VersId: {2}", AbtIDObjectDependend, SelectedObjectIds, DVersIDObjectDependend)
                m_Log.Debug("FillPersGrid - SQL" & vbNewLine & SQL)

                dt = m_dssql.RunQuery(SQL)

                ' Must run before binding, because it needs the AUSDAT and PENSDT columns selected
                ' above.
                AddAusgetretenColumn(dt)

                For Each dr As DataRow In dt.Rows
                    ' Wen es sich um einen Freien Arbeitsplatz handelt: Name anpassen...
                    If dr.Item("APFREI") = True Then
                        dr.Item("NAME") = "*** Freier Arbeitsplatz (vormals " & dr.Item("name").ToString & ")"
                    End If

                    ' NAME_LANG is overwritten with a formatted department string built from the
                    ' long name, short name and ABT_ID.
                    dr.Item("NAME_LANG") = TORTERIO.BLL.FMBelegungLayer.GetFormattedAbteilungsString(dr, "NAME_LANG", "NAME_KURZ", "ABT_ID")
                Next

                dgBeleg.DataSource = dt
                ' Accepting changes after the preparation loop keeps those edits from counting as
                ' pending row changes.
                dt.AcceptChanges()

                ' Zellen anpassen
                CorrectDetailTable()

                ' The RowChanged handler is attached only after CorrectDetailTable has edited the
                ' rows, so its renames and helper values do not fire PersGridRowChanged. Each
                ' reload attaches the handler to a new table.
                AddHandler dt.RowChanged, AddressOf PersGridRowChanged

                m_dssql.CloseConnection()

                FillTextMenus()
            End If
        Catch ex As Exception
            If (Not (m_dssql Is Nothing)) Then m_dssql.CloseConnection()
            MsgBox("Fehler beim Laden der Personendaten!" & vbNewLine & ex.Message(), MsgBoxStyle.Critical, "Fehler...")
        End Try
    End Sub

    Public Shared Sub AddAusgetretenColumn(ByRef Table As DataTable)
        ' The column is added without a type and therefore holds strings. Each row gets the status
        ' text computed from its two dates.
        Table.Columns.Add("IsAusgetreten")

        For Each dr As DataRow In Table.Rows
            dr.Item("IsAusgetreten") = ParseAusgetretenStatus(dr.Item("AUSDAT"), dr.Item("PENSDT"))
        Next
    End Sub

    ''' <summary>
    ''' Returns "" when both values are empty. DBNull converts to an empty string, so it counts as
    ''' empty too. A pension date that parses and lies in the past gives "In Pension", and a past
    ''' exit date overrides this with "Ausgetreten". Future or unparsable dates leave the result "".
    ''' </summary>
    Public Shared Function ParseAusgetretenStatus(ByVal AusDat As Object, ByVal Pensdat As Object) As String
        Dim Result As String = ""

        Dim Ausdatstr = If(AusDat Is Nothing, "", AusDat.ToString().Trim())
        Dim Pensdatstr = If(Pensdat Is Nothing, "", Pensdat.ToString().Trim())

        If Ausdatstr <> String.Empty OrElse Pensdatstr <> String.Empty Then
            Dim AusgetretenStatus As String = ""
            Dim dtAus As Date = Nothing
            Dim dtPens As Date = Nothing

            ' Date.TryParse uses the current culture, so the date strings must be in a format that
            ' culture accepts.
            If Date.TryParse(Pensdatstr, dtPens) AndAlso dtPens < Now Then
                AusgetretenStatus = "In Pension"
            End If

            If Date.TryParse(Ausdatstr, dtAus) AndAlso dtAus < Now Then
                AusgetretenStatus = "Ausgetreten"
            End If

            Result = AusgetretenStatus
        End If

        Return Result
    End Function

End Class
