' Drives the plug-in's cascading selection of detail-occupancy version, object and department, and
' applies the user's rights to the grid columns and menus. FillDVersCombo binds the versions for
' the drawing's property ID. A change of version runs UpdateVersionData, which stores a per-object
' version map and the version ID list in the session, and then refreshes the form.
' FillObjComboFromSelectedVersion and FillAbtCombo load the objects and departments for that
' version, and ApplyRights later narrows the department list using the session's version list. The
' members share m_EnableEvents, m_DVersions, m_AbtsTable and the -1 placeholder rows that the
' read-only properties test for.
Imports ISH.BLL
Imports System.Xml
Imports ISH.XMLWrapper
Imports System.Text.RegularExpressions
Imports ISH.PlugInLib
Imports ISH.LogHandler
Imports Secure.Interface
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports System.ComponentModel
Imports GarlaRen.Belegungsmanagement

Partial Public Class BelegMan
    Inherits ISH.PlugInLib.AbstractPlugInUC


#Region "May be diffrent through versions of plugin. . ."

#End Region
#Region "verwendete Lokationen"
#End Region

    ''' <summary>
    ''' Works out whether the occupancy grid is editable, mirrors that to the dependent columns and
    ''' menus, filters the department combo for higher group levels and moves the person-list
    ''' controls when the show-all checkbox is hidden.
    ''' </summary>
    Private Sub ApplyRights()
        If Not m_SecPolicyPlan Is Nothing AndAlso Not m_SecPolicyBest Is Nothing Then
            ' The grid is writable only when the write right matches the kind of version: the
            ' Bestand policy for a Bestand version, the plan policy otherwise. Without both
            ' policies the columns stay read-only.
            colFunktion.ReadOnly = Not (((m_SecPolicyBest.AllowWrite = True) And DVersBestand = True) Or ((m_SecPolicyPlan.AllowWrite = True) And DVersBestand = False))
            ' A group level of 700 or more forces read-only, whatever the version rights.
            colFunktion.ReadOnly = (colFunktion.ReadOnly Or (m_SecPolicy.GroupLevel >= 700))
        Else
            colFunktion.ReadOnly = True
        End If
        colUAbt.ReadOnly = colFunktion.ReadOnly
        colBemerkung.ReadOnly = colFunktion.ReadOnly
        mnuEditMit.Enabled = Not colFunktion.ReadOnly
        mnuTextUAbt.Enabled = Not colFunktion.ReadOnly
        mnuTextFunktion.Enabled = Not colFunktion.ReadOnly
        mnuTextBemerkung.Enabled = Not colFunktion.ReadOnly

        'Filter die Abteilungen
        If Not m_SecPolicy Is Nothing AndAlso m_SecPolicy.GroupLevel >= 600 Then
            If TypeOf cmbAbteilung.DataSource Is DataTable Then
                ' The version list is read from the session key that UpdateVersionData fills, so
                ' this filter depends on a version having been selected first. Appending an empty
                ' string turns a missing session value into an empty string rather than Nothing.
                Dim IDs As String = ISH.BLL.FMBelegungLayer.GetAbtFromUIDByVersion(Me.m_dssql, Secure.DRARALIOSecurity.DRARALIOSecurityProvider.CurrentUser.ID, CStr(ISH.SessionService.Get(SessionDVersSQL) & ""))
                Dim tbl As DataTable = CType(cmbAbteilung.DataSource, DataTable)

                If tbl.Rows.Count > 0 AndAlso IDs <> String.Empty Then
                    ' The filter keeps the allowed IDs plus the -1 placeholder row that
                    ' FillAbtCombo inserts at index 0. For example, with IDs "3,5" and rows -1, 3,
                    ' 5, 8, three rows remain and row 0 is still the placeholder.
                    Dim V As New DataView(tbl, "(ID) IN (" & IDs & ") OR ID=-1", "", DataViewRowState.CurrentRows)
                    tbl = V.ToTable()
                    ' The count excludes the placeholder itself, so the example above shows "Bitte
                    ' wählen...(2)".
                    tbl.Rows(0)("name") = "Bitte wählen...(" & CStr(tbl.Rows.Count - 1) & ")"
                    tbl.Rows(0)("name_lang") = tbl.Rows(0)("name")
                    cmbAbteilung.DataSource = tbl
                End If
            End If
        End If

        If m_SecPolicy.GroupLevel > 300 Then
            Me.chkShowAllPers.Visible = False
            ' The controls move up by 25 pixels into the space the hidden checkbox leaves, and the
            ' list grows by the same amount. Clearing m_ChangeLocation keeps repeated ApplyRights
            ' calls from shifting them again.
            If m_ChangeLocation Then
                Dim DeltaY As Integer = 25
                Me.cmbUAbt.Location = New Point(Me.cmbUAbt.Location.X, Me.cmbUAbt.Location.Y - DeltaY)
                Me.dgvFilterPersTree.Location = New Point(Me.dgvFilterPersTree.Location.X, Me.dgvFilterPersTree.Location.Y - DeltaY)
                Me.dgPersList.Location = New Point(Me.dgPersList.Location.X, Me.dgPersList.Location.Y - DeltaY)
                With dgPersList
                    Me.dgPersList.Height = .Height + DeltaY
                End With

                m_ChangeLocation = False
            End If
        End If

    End Sub


    ''' <summary>
    ''' Builds the header control and repurposes its reserve button as the "Update IPA" command,
    ''' routing its help, report and reserve clicks to this class's handlers.
    ''' </summary>
    Private Sub LoadHeader()
        m_Header = New ucHeader
        panTop.Controls.Add(m_Header)
        m_Header.Title = ProvidedName
        m_Header.ShowReserve = True
        m_Header.CMDReserve.Text = "Update IPA"
        AddHandler m_Header.HelpClicked, AddressOf cmdHelp_Click
        AddHandler m_Header.ReportClicked, AddressOf Reports_Click
        AddHandler m_Header.ReserveClicked, AddressOf cmdUpdateIPA_Click
        m_Header.Dock = DockStyle.Fill
    End Sub

    'Events of Framework
    Public Overrides Sub XMLDocChanged(ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc)
        ' Open grid edits are closed before FillInitData reloads the data for the new document.
        CloseAllEdits()
        FillInitData()

    End Sub

    Public Overrides Sub GraphDocChanged(ByVal GraphDoc As TORTERIO.TORTERIO2DEngine.TORTERIODocuments.ISHGDocument)
    End Sub

    ''' <summary>
    ''' Passes the graphic selection on to the occupancy and room sub-controls, when they exist, and
    ''' then shows or removes the info panel depending on whether a real department is chosen.
    ''' </summary>
    Public Overrides Sub SelectedGraphElementsChanged(ByVal Elements As TORTERIO.TORTERIOCollections.TORTERIOHashArrayList)
        If Not m_ucGBeleg Is Nothing Then
            m_ucGBeleg.SelectedGraphElementsChanged(Elements)
        End If
        If Not m_ucRaum Is Nothing Then
            m_ucRaum.SelectedGraphElementsChanged(Elements)
        End If
        ' -1 is the value of the placeholder department row, so any other value means a concrete
        ' department is selected.
        If Me.cmbAbteilung.SelectedValue <> "-1" Then
            M_InfoPanel.UpdateInfoPanel(Me.AbtIDObjectDependend, Me.PlugInManager, Me.m_dssql)
        Else
            'remove
            M_InfoPanel.RemoveInfoPanel(Me.PlugInManager)
        End If
    End Sub

    '==============================================================================================================
    'Property 'Selected
    '==============================================================================================================
    ''' <summary>
    ''' ID aller ausgewählten Belegungsversionen
    ''' </summary>
    Public ReadOnly Property DVersIDs() As String
        Get
            If Me.cmbDBelegVersion.SelectedItem Is Nothing Then
                Return String.Empty
            Else
                ' VERSION_IDS is the combo's value column and holds the ID string of the selected
                ' version row.
                Return CStr(Me.cmbDBelegVersion.SelectedItem("VERSION_IDS"))
            End If
        End Get
    End Property

    ''' <summary>
    ''' abhängig von der Auswahl des Raumplans und einer Version, die einem Raumplan in mehreren Versionen 
    ''' mit oder ohne Bestauns-Flag existieren kann, wird ein DversID bereit gestellt
    ''' </summary>
    Public ReadOnly Property DVersIDObjectDependend() As Integer
        Get
            ' The keys come from UpdateVersionData, which splits on commas, so none of them
            ' contains a comma. A multi-object selection such as "A,B" therefore finds no entry
            ' and returns -1.
            If Not m_DVersions Is Nothing AndAlso m_DVersions.ContainsKey(SelectedObjectIds) Then
                Return m_DVersions.Item(SelectedObjectIds)
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' ID der aktuell ausgewählten Grundrissversion, falls eine Ausgewählt ist
    ''' </summary>
    Public ReadOnly Property GVersID() As Integer
        Get
            ' Both DBNull and Nothing count as "no ground-plan version" and give -1.
            If Not IsDBNull(Me.cmbGBelegVersion.SelectedValue) AndAlso Not Me.cmbGBelegVersion.SelectedValue Is Nothing Then
                Return CInt(Me.cmbGBelegVersion.SelectedValue)
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' true wenn die aktuell ausgewählte Detailbelegungsversion die Bestandsversion ist
    ''' </summary>
    Public ReadOnly Property DVersBestand() As Boolean
        Get
            If Not Me.cmbDBelegVersion.SelectedItem Is Nothing Then
                Dim dr As DataRowView = CType(Me.cmbDBelegVersion.SelectedItem, DataRowView)
                ' When the Bestand column is DBNull, the getter falls through and returns the
                ' default value False.
                If Not IsDBNull(dr("Bestand")) Then
                    Return CBool(dr("BESTAND"))
                End If
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property ObjIdsFromVersions() As String
        Get
            If Not Me.cmbDBelegVersion.SelectedItem Is Nothing Then
                ' RKV_IDS holds the comma-separated object IDs covered by the selected version.
                Return Me.cmbDBelegVersion.SelectedItem("RKV_IDS").ToString

            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property ObjIdsFromVersionsSqlIn() As String
        Get
            If ObjIdsFromVersions IsNot Nothing Then

                ' This turns the list into quoted SQL IN items: "A,B" becomes "'A','B'". An empty
                ' list gives "''".
                Return "'" + ObjIdsFromVersions.Replace(",", "','") + "'"
            Else
                Return String.Empty

            End If
        End Get

    End Property


    Public ReadOnly Property SelectedObjectIds() As String
        Get
            ' The object combo's value is either one RKV_ID or, for the "Alle Objekte" row, the
            ' whole comma list from ObjIdsFromVersions.
            If Me.cmbObjekt.SelectedValue <> String.Empty Then
                Return CStr(Me.cmbObjekt.SelectedValue)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedObjectIdsSqlIn() As String
        Get

            If Me.cmbObjekt.SelectedValue <> String.Empty Then
                ' This uses the same quoting as ObjIdsFromVersionsSqlIn, so a single ID X becomes
                ' "'X'".
                Return "'" + SelectedObjectIds.Replace(",", "','") + "'"
            Else
                Return String.Empty

            End If
        End Get
    End Property

    Public ReadOnly Property SelectedObjectIdsIsMultiobject() As Boolean
        Get
            ' A comma appears only when the "Alle Objekte" row, whose value is the full ID list,
            ' is selected.
            Return SelectedObjectIds.Contains(",")
        End Get
    End Property

    Public ReadOnly Property AllowReadD() As Boolean
        Get
            ' Reads are checked against the Bestand policy for a Bestand version and against the
            ' plan policy otherwise. The debug line records all three inputs to that decision.
            m_Log.DebugFormat("DVers Bestand: {0}, BestRead: {1}, PlanRead: {2}", Me.DVersBestand, m_SecPolicyBest.AllowRead, m_SecPolicyPlan.AllowRead)
            Return (Me.DVersBestand AndAlso m_SecPolicyBest.AllowRead) OrElse (Not Me.DVersBestand AndAlso m_SecPolicyPlan.AllowRead)
        End Get
    End Property

    Public ReadOnly Property AllowWriteD() As Boolean
        Get
            ' Uses the same Bestand-or-plan choice as AllowReadD, but applied to the write rights.
            Return (Me.DVersBestand AndAlso m_SecPolicyBest.AllowWrite) OrElse (Not Me.DVersBestand AndAlso m_SecPolicyPlan.AllowWrite)
        End Get
    End Property

    ''' <summary>
    ''' Binds the version combo for the drawing's property ID and chooses the initial version.
    ''' Without a property ID, or when no versions are found, it binds a single "-1" placeholder row
    ''' and disables the dependent controls.
    ''' </summary>
    Private Sub FillDVersCombo()
        Try
            ' The value 2 passed here matches the BER_ID=2 filter in
            ' FillObjComboFromSelectedVersion's query.
            If Me.m_DrawingLiegId <> String.Empty Then
                'Get all versions concerning the drawing's liegId
                'Keine Objektabhängigkeit bei FM-Versionen
                Dim dt As DataTable = FMVersionLayer.GetCombinedVersionsByLieg(Me.m_dssql, 2, Me.m_DrawingLiegId)

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' This is a computed column: a row named "V1" with Bestand true displays as
                    ' "V1 (Bestand)".
                    dt.Columns.Add("Display", GetType(String), "NAME + iif(Bestand,' (Bestand)','')")

                    Me.cmbAbteilung.Enabled = Me.m_SecPolicy.AllowRead
                    Me.cmbDBelegVersion.Enabled = Me.m_SecPolicyPlan.AllowRead

                    Dim b As Boolean = m_EnableEvents
                    ' Events stay off only while the data source is rebound, so binding does not
                    ' trigger the change handler. The explicit selections that follow run with the
                    ' previous setting restored and do fire it.
                    m_EnableEvents = False
                    Me.cmbDBelegVersion.ValueMember = "VERSION_IDS"
                    Me.cmbDBelegVersion.DisplayMember = "Display"
                    Me.cmbDBelegVersion.DataSource = dt
                    m_EnableEvents = b

                    If m_SecPolicyPlan.AllowRead Then
                        'Selektiere die zuletzt gewählte Version
                        Try
                            ' A stored value that no longer exists is ignored here. The empty Text
                            ' test below then detects that nothing was selected.
                            Me.cmbDBelegVersion.SelectedValue = My.Settings.DBelegVersion
                        Catch ex As Exception
                        End Try
                        'Wenn keine Version selektierbar ist, die als Bestand markierte Version selektieren
                        If Me.cmbDBelegVersion.Text = String.Empty Then
                            ' The fallback order is the saved version, then the first Bestand row,
                            ' then the first row.
                            For Each dr As DataRow In dt.Rows
                                If dr("BESTAND") = True Then
                                    Me.cmbDBelegVersion.SelectedValue = dr("VERSION_IDS")
                                    Exit For
                                End If
                            Next
                        End If
                        If Me.cmbDBelegVersion.Text = String.Empty Then
                            Me.cmbDBelegVersion.SelectedValue = dt.Rows(0).Item("VERSION_IDS")
                        End If

                    Else
                        'Nur Bestandsversion(-en) laden.
                        For Each dr As DataRow In dt.Rows
                            If dr("BESTAND") = True Then
                                Me.cmbDBelegVersion.SelectedValue = dr("VERSION_IDS")
                                Exit For
                            End If
                        Next
                    End If

                    ' On the first load, a Bestand version overrides the choice made above. The
                    ' flag is cleared only when such a row exists, so the override is retried on
                    ' later loads otherwise.
                    If m_LoadBestandsVersionFirstLoad Then
                        'Bestandsversion pflichtmäßig beim ersten Laden yükleniyor
                        For Each dr As DataRow In dt.Rows
                            If dr("BESTAND") = True Then
                                Me.cmbDBelegVersion.SelectedValue = dr("VERSION_IDS")
                                Me.m_LoadBestandsVersionFirstLoad = False
                                Exit For
                            End If
                        Next
                    End If


                    ' The final selection is saved so that the next fill can restore it.
                    My.Settings.DBelegVersion = Me.cmbDBelegVersion.SelectedValue


                Else
                    ' A query result of Nothing gets a fresh table. An empty result keeps its
                    ' columns and only needs the DISPLAY column that the success path would have
                    ' added as "Display".
                    If dt Is Nothing Then
                        dt = New DataTable
                        dt.Columns.Add("VERSION_IDS")
                    End If
                    If Not dt.Columns.Contains("DISPLAY") Then
                        dt.Columns.Add("DISPLAY")
                    End If
                    Dim newRow As DataRow = dt.NewRow
                    newRow.Item("VERSION_IDS") = "-1"
                    newRow.Item("DISPLAY") = "keine Version vorhanden!"
                    dt.Rows.Add(newRow)

                    ' The data source is cleared before the members are set, so the rebinding does
                    ' not use the old table's columns.
                    Me.cmbDBelegVersion.DataSource = Nothing
                    Me.cmbDBelegVersion.ValueMember = "VERSION_IDS"
                    Me.cmbDBelegVersion.DisplayMember = "DISPLAY"
                    Me.cmbDBelegVersion.DataSource = dt
                    Me.cmbDBelegVersion.Enabled = False
                    Me.cmbAbteilung.Enabled = False
                    Me.cmbObjekt.Enabled = False
                    Me.cmdRefreshAbtList.Enabled = False
                    chkAbt.Enabled = False
                End If
            Else
                Dim dt As New DataTable
                dt.Columns.Add("VERSION_IDS")
                dt.Columns.Add("DISPLAY")
                Dim newRow As DataRow = dt.NewRow
                newRow.Item("VERSION_IDS") = "-1"
                newRow.Item("DISPLAY") = "keine Version vorhanden!"
                dt.Rows.Add(newRow)

                Me.cmbDBelegVersion.DataSource = Nothing
                Me.cmbDBelegVersion.ValueMember = "VERSION_IDS"
                Me.cmbDBelegVersion.DisplayMember = "DISPLAY"
                Me.cmbDBelegVersion.DataSource = dt
                Me.cmbDBelegVersion.Enabled = False
                Me.cmbAbteilung.Enabled = False
            End If
        Catch ex As Exception
            ShowError(GetType(BelegMan), "Fehler beim befüllen der Detailbelegungsversionen." & vbNewLine & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' The order matters here: UpdateVersionData must write the version map and ID list to the
    ''' session before UpdateFormContent and the publish calls read the new version.
    ''' </summary>
    Private Sub cmbDBelegVersion_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDBelegVersion.SelectedValueChanged
        If m_EnableEvents Then
            My.Settings.DBelegVersion = Me.cmbDBelegVersion.SelectedValue
            UpdateVersionData()
            UpdateFormContent(UpdateEventSourceEnum.DVers)
            ' The script handler is optional, and the null-conditional call skips it when none is
            ' registered.
            BelMan_Service.Beleg_AP_ScriptHandler?.OnXmlDocChanged(XMLDoc.CurrentXMLDoc, m_dssql, Me.AllowWriteD, DVersIDs)
            BELDataProvider.Instance.PublishAllIntDetail(DVersIDs, Me.AllowReadD, Me.m_SecPolicy.GroupLevel, True, "")
            M_InfoPanel.UpdateInfoPanel(Me.AbtIDObjectDependend, Me.PlugInManager, Me.m_dssql)

            If Not m_ucRaum Is Nothing Then
                m_ucRaum.Bestand = DVersBestand
                m_ucRaum.Versions = DVersIDs
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parses VERSION_RKV_IDS, a comma list of "objectId__versionId" pairs, into m_DVersions and
    ''' m_SelectedDVersions. It then publishes the map and the version ID string to the session.
    ''' </summary>
    Private Sub UpdateVersionData()
        If Not Me.cmbDBelegVersion.SelectedItem Is Nothing Then

            Dim VERSION_RKV_IDS As String = CType(Me.cmbDBelegVersion.SelectedItem, DataRowView).Item("VERSION_RKV_IDS").ToString
            Dim rkvs As String() = VERSION_RKV_IDS.Split(","c)

            If VERSION_RKV_IDS <> String.Empty Then
                For Each rkv As String In rkvs
                    ' Splitting on the underscore characters while removing empty entries turns
                    ' "123456001__7" into {"123456001", "7"}, which maps object 123456001 to
                    ' version 7.
                    Dim s As String() = rkv.Split("__".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    Dim rkvId As String = s(0)
                    Dim versionId As Integer = CInt(s(1))
                    ' An existing key is overwritten, so the newest version wins for each object.
                    ' This method never removes entries.
                    If Not m_DVersions.ContainsKey(rkvId) Then m_DVersions.Add(rkvId, versionId)
                    m_DVersions.Item(rkvId) = versionId
                    If Not m_SelectedDVersions.ContainsKey(rkvId) Then m_SelectedDVersions.Add(rkvId, versionId)
                    m_SelectedDVersions.Item(rkvId) = versionId
                Next
            End If
        End If
        ISH.SessionService.Set(SessionDVersList, m_DVersions)
        ISH.SessionService.Set(SessionDVersSQL, DVersIDs)

    End Sub

    ''' <summary>
    ''' Resets the object, department and checkbox controls, then reloads the objects covered by the
    ''' selected version. The controls are re-enabled only when a version row is selected.
    ''' </summary>
    Private Sub FillObjComboFromSelectedVersion()
        Me.cmbObjekt.DataSource = Nothing
        Me.cmbObjekt.Enabled = False
        Me.cmbAbteilung.Enabled = False
        chkAbt.Enabled = False

        If Not Me.cmbDBelegVersion.SelectedItem Is Nothing Then

            Dim rkv_ids As String = CType(Me.cmbDBelegVersion.SelectedItem, DataRowView).Item("RKV_IDS").ToString

            ' The display name is the object's BEZ, or the project name when BEZ is empty,
            ' followed by the RKV_ID in parentheses. The GROUP BY collapses repeated version rows
            ' into one row per object.
            Dim sql As String = "SELECT T_FM_VERSION.RKV_ID," & _
                    "CASE WHEN Len(isnull(OBJ.BEZ,''))=0 THEN fms.NAME ELSE OBJ.BEZ END + ' (' + T_FM_VERSION.RKV_ID + ')' as Name" & ControlChars.CrLf


            sql += "FROM T_FM_VERSION" & ControlChars.CrLf
            ' The join splits an RKV_ID into its first 6 characters (LIEGID) and last 3 characters
            ' (OBJID).
            sql += "LEFT JOIN T_OBJEKT AS OBJ ON Left(T_FM_VERSION.RKV_ID,6) = OBJ.LIEGID AND Right(T_FM_VERSION.RKV_ID,3)=OBJ.OBJID" & ControlChars.CrLf
            sql += "LEFT JOIN fmsProject as FMS ON T_FM_VERSION.RKV_ID=fms.rkv_key" & ControlChars.CrLf
            ' Single quotes are doubled before the comma list becomes quoted IN items.
            sql += "WHERE t_fm_version.RKV_ID in ('" & rkv_ids.Replace("'", "''").Replace(",", "','") & "') AND t_fm_version.BER_ID=2" & ControlChars.CrLf

            sql += "GROUP BY T_FM_VERSION.RKV_ID,OBJ.BEZ,fms.Name" & ControlChars.CrLf
            sql += "ORDER BY T_FM_VERSION.RKV_ID"

            Dim dt As DataTable = Me.m_dssql.RunQuery(sql)

            'Reserve um in späterer Version als Alternative zur Multi-Selektion Weg zu kappen
            If UseRaumZuwML AndAlso Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim dr As DataRow = dt.NewRow()
                dr("NAME") = "Alle Objekte"
                ' The "Alle Objekte" row carries the whole comma list as its value, which is what
                ' makes SelectedObjectIdsIsMultiobject true.
                dr("RKV_ID") = Me.ObjIdsFromVersions()
                dt.Rows.InsertAt(dr, 0)
            End If

            Me.cmbObjekt.Enabled = True
            Me.cmbAbteilung.Enabled = True
            chkAbt.Enabled = True

            If dt.Rows.Count > 0 Then
                Me.cmbObjekt.DataSource = dt
                Me.cmbObjekt.DisplayMember = "NAME"
                Me.cmbObjekt.ValueMember = "RKV_ID"
                ' Selects the first row by default, which is "Alle Objekte" when that row was
                ' inserted.
                Me.cmbObjekt.SelectedValue = dt.Rows(0).Item("RKV_ID")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the version administration dialog for the selected object(s), or else for the
    ''' drawing's property ID, and refreshes the form once the dialog closes.
    ''' </summary>
    Private Sub cmdVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVersion.Click
        Dim drawingObjId As String = Me.m_DrawingLiegId
        If SelectedObjectIds <> String.Empty Then
            drawingObjId = SelectedObjectIds
        End If
        If drawingObjId <> String.Empty Then
            Dim vAdmin As New FVersionAdmin(Me.m_dssql, 2, drawingObjId, Secure.DRARALIOSecurity.DRARALIOSecurityProvider.CurrentUser.ID, _
                New Integer() {1, 2})
            With vAdmin.VersionAdmin
                ' New, delete, copy and edit require either plan write or version write rights.
                ' Setting the Bestand flag requires version write rights alone.
                .AllowNew = m_SecPolicyPlan.AllowWrite Or m_SecPolicyVers.AllowWrite
                .AllowDelete = m_SecPolicyPlan.AllowWrite Or m_SecPolicyVers.AllowWrite
                .AllowCopy = m_SecPolicyPlan.AllowWrite Or m_SecPolicyVers.AllowWrite
                .AllowBestand = m_SecPolicyVers.AllowWrite
                .AllowEdit = m_SecPolicyPlan.AllowWrite Or m_SecPolicyVers.AllowWrite
                .BerIdSelectable = True
                .RKVIdSelectable = True
            End With

            vAdmin.ShowDialog(Me)
            UpdateFormContent(UpdateEventSourceEnum.Versionsverwaltung)
        Else
            MsgBox("Noch keine Liegenschafts oder Objekt-Id vorhanden!", MsgBoxStyle.Exclamation, "")
        End If
    End Sub

    Public ReadOnly Property AbtIdIsMultiAbt() As Boolean
        Get
            ' True when the -1 placeholder row is selected, that is, when no single department is
            ' chosen.
            Return Me.cmbAbteilung.SelectedValue = -1
        End Get
    End Property

    ''' <summary>
    ''' Because FillAbtCombo keeps only one row per department name, the combo's ID may belong to
    ''' another object. This property looks up the ID for the same name and short name under the
    ''' selected object.
    ''' </summary>
    Public ReadOnly Property AbtIDObjectDependend() As Integer
        Get
            If Me.cmbAbteilung.ValueMember <> String.Empty AndAlso Me.cmbAbteilung.SelectedValue IsNot Nothing AndAlso Not IsDBNull(Me.cmbAbteilung.SelectedValue) Then
                If Me.cmbAbteilung.SelectedValue = -1 Then
                    Return CInt(Me.cmbAbteilung.SelectedValue)
                ElseIf Not Me.m_AbtsTable Is Nothing Then
                    Dim abtId As Integer = CInt(Me.cmbAbteilung.SelectedValue)
                    Dim val As String = Me.cmbAbteilung.SelectedItem("name").ToString
                    Dim val2 As String = Me.cmbAbteilung.SelectedItem("name_kurz").ToString
                    For Each dr As DataRow In m_AbtsTable.Rows
                        ' Only the rows in m_AbtsTable, which are not deduplicated, carry the
                        ' per-object rkv_id. When no row matches, the combo's own ID is returned.
                        If val = dr("name") AndAlso val2 = dr("name_kurz") And dr("rkv_id") = Me.SelectedObjectIds Then
                            abtId = CInt(dr("id"))
                            Exit For
                        End If
                    Next
                    Return abtId
                Else
                    Return CInt(Me.cmbAbteilung.SelectedValue)
                End If

            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Loads the departments for the current version and objects into the combo, one row per name,
    ''' sorted and headed by a -1 placeholder. It also refreshes m_AbtsTable, the full list that
    ''' AbtIDObjectDependend searches.
    ''' </summary>
    Private Sub FillAbtCombo(ByVal PreserveAbtID As Boolean)

        'Laden der Abteilungen ist unabhängig von einer ausgewählten DetailbelegungsVersion 
        'Es muss m_DversionIDs angepasst werden
        Try
            Dim dt As New DataTable

            ' When chkAbt is checked, only departments already used in occupancies are listed. A
            ' multi-object selection uses all of the version's objects and the version ID list,
            ' while a single object uses its own version from m_DVersions. With no object
            ' selected, the table stays empty.
            If Me.chkAbt.Checked Then
                'Die Abteilung ist unabhängig von einer DBVersion
                If Me.SelectedObjectIdsIsMultiobject Then
                    dt = FMBelegungLayer.GetOnlyUsedAbteilungenBelegungByRKVIds(Me.m_dssql, Me.ObjIdsFromVersionsSqlIn, Me.DVersIDs, Me.GVersID)
                    'Wenn das selektierte Objekt nicht leer ist fülle die Abteilungscombobox nur mit Abteilungen des selektierte Objekts
                ElseIf Me.SelectedObjectIdsSqlIn <> String.Empty Then
                    dt = FMBelegungLayer.GetOnlyUsedAbteilungenBelegungByRKVIds(Me.m_dssql, Me.SelectedObjectIdsSqlIn, Me.DVersIDObjectDependend, Me.GVersID)
                End If
                'Sonst alle Abteilungen
            Else

                ' alle importiere werde auch angezeigt auch wenn noch nicht verwendet.

                dt = FMBelegungLayer.GetAbteilungenByRKVIds(Me.m_dssql, Me.ObjIdsFromVersionsSqlIn)
            End If

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                ' Eine Abteilung wird nur einmal geladen und der Schalter "Multiple" als True markiert

                dt.Columns.Add("Multiple", GetType(Boolean), "")
                dt.Columns.Item("Multiple").ReadOnly = False
                Dim drAbt As DataRow
                Dim dictAbt As New Dictionary(Of String, DataRow)
                ' The loop runs backwards so that removing a row does not shift rows it has yet to
                ' visit. The last occurrence of each name is kept: for rows A(3), B, A(7), A(7)
                ' survives with Multiple = True and A(3) is removed.
                For i As Integer = dt.Rows.Count - 1 To 0 Step -1
                    drAbt = dt.Rows(i)
                    drAbt.Item("Multiple") = False
                    If dictAbt.ContainsKey(CStr(drAbt.Item("NAME"))) Then
                        dictAbt(CStr(drAbt.Item("NAME"))).Item("Multiple") = True
                        dt.Rows.Remove(drAbt)
                    Else
                        dictAbt.Add(CStr(drAbt.Item("NAME")), drAbt)
                        'Wenn kein Platzhalter
                        If drAbt.Item("ID").ToString <> "-1" Then
                            drAbt.Item("NAME_LANG") = FMBelegungLayer.GetFormattedAbteilungsString(drAbt, "NAME_LANG", "NAME_KURZ", "ID")
                        End If
                    End If
                Next

                dt.DefaultView.Sort = "NAME_LANG ASC"
                ' ToTable materialises the sorted view, so InsertAt(0) places the placeholder
                ' above the sorted rows. Its count excludes the placeholder.
                dt = dt.DefaultView.ToTable()

                Dim NewRow As DataRow = dt.NewRow

                If Me.UseRaumZuwML Then
                    NewRow.Item("NAME_LANG") = "Alle Abteilungen (" & CStr(dt.Rows.Count) & ")"
                    NewRow.Item("NAME") = "Alle Abteilungen (" & CStr(dt.Rows.Count) & ")"
                Else
                    NewRow.Item("NAME_LANG") = "Bitte wählen... (" & CStr(dt.Rows.Count) & ")"
                    NewRow.Item("NAME") = "Bitte wählen... (" & CStr(dt.Rows.Count) & ")"
                End If
                NewRow.Item("ID") = -1
                dt.Rows.InsertAt(NewRow, 0)

                ' The old selection is captured before rebinding, because changing the data source
                ' resets it.
                Dim abtId As Integer = Me.cmbAbteilung.SelectedValue

                cmbAbteilung.ValueMember = "ID"
                cmbAbteilung.DisplayMember = "NAME_LANG"
                cmbAbteilung.DataSource = dt

                If PreserveAbtID Then
                    Me.cmbAbteilung.SelectedValue = abtId
                End If

                ' When nothing is selected, for example because the preserved ID is not in the new
                ' list, the placeholder is selected.
                If Me.cmbAbteilung.SelectedValue = Nothing Then
                    Me.cmbAbteilung.SelectedValue = -1
                End If
                Me.m_AbtsTable = ISH.BLL.FMBelegungLayer.GetAbteilungenByRKVIds(Me.m_dssql, Me.ObjIdsFromVersionsSqlIn)

            Else
                ' With no departments, the bindings are cleared and m_AbtsTable is reset, so
                ' AbtIDObjectDependend falls back to the combo's value.
                cmbAbteilung.DisplayMember = Nothing
                cmbAbteilung.ValueMember = Nothing
                cmbAbteilung.DataSource = Nothing
                Me.m_AbtsTable = Nothing
            End If
        Catch ex As Exception
            ISH.LogHandler.ShowError(GetType(BelegMan), "Fehler beim Befüllen der Abteilungsliste! " & " RKVIDs: " & ObjIdsFromVersionsSqlIn & " Fehlertext: " & ex.ToString, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the departments without restoring the previous selection.
    ''' </summary>
    Private Sub FillAbtCombo()
        FillAbtCombo(False)
    End Sub

End Class
