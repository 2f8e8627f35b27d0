' A user control that shows which rooms of one object are assigned to departments for one version,
' and lets the user assign, unassign and re-department them. The constructor reads a floor id from
' the graph document, loads three security policies and fills the department combo. It then
' mirrors the current graph selection into dgSelected. FillBelegListGrid fills dgBeleg from a
' resource SQL template and republishes data through BELDataProvider. Each write action works on
' rows of dgSelected or dgBeleg, calls the FMGBelegLayer or FMBelegungLayer methods and then
' refreshes both grids. Which actions are offered depends on AllowWrite, which is reevaluated on
' every read.
Imports TORTERIO.XMLStructure
Imports TORTERIO.TORTERIOCollections, TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects
Imports TORTERIO.PlugInLib
Imports GarlaRen.Belegungsmanagement

Public Class ucGBeleg
    Private m_ds As TORTERIODataSource
    Private m_AbtId As Integer
    Private m_Abts As DataTable
    Private m_RKVId As String
    Private m_LiegId As String
    ''' <summary>
    ''' Floor id taken from the first graph object whose id matches the pattern checked in the
    ''' constructor. It stays empty when none matches, and then the floor-filtered query in
    ''' FillBelegListGrid searches for the object id followed only by "-".
    ''' </summary>
    Private m_StockId As String = String.Empty
    Private m_GVersion As Integer
    Private m_Bestand As Boolean
    Private m_ParentSplitter As SplitContainer
    ''' <summary>
    ''' Comma-separated list of the selected graph ids, each in single quotes with inner quotes
    ''' doubled. It is set by SelectedGraphElementsChanged and emptied when nothing is selected.
    ''' </summary>
    Private m_SqlRKVID As String = String.Empty
    ''' <summary>
    ''' m_SecPolicy supplies the group level, which gates writes at 500 or less and narrows the
    ''' department combo at 600 or more. m_SecPolicyBest and m_SecPolicyPlan supply the read and
    ''' write rights, picked by m_Bestand.
    ''' </summary>
    Dim m_SecPolicy, m_SecPolicyBest, m_SecPolicyPlan As DRARALIOSecurityPolicy
    Dim m_PlugInManager As PlugInManager

    Public Sub New(ByVal dsixfms As TORTERIODataSource, _
                    ByVal AbtId As Integer, _
                    ByVal Abts As DataTable, _
                    ByVal GVersId As Integer, _
                    ByVal Bestand As Boolean, _
                    ByVal RKVIds As String, _
                    ByVal ObjId As String, _
                    ByVal ParentSplit As SplitContainer, _
                    ByVal PlugInManager As PlugInManager, _
                    ByVal Version As Integer)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Stockwerk ermitteln
        If Not XMLDocument.XMLDoc.CurrentXMLDoc Is Nothing Then
            If Not XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc Is Nothing Then
                ' Only the first matching object sets the floor. Example: "123456-001-002X" fits
                ' "######-###-###*", and Substring(11, 3) gives "002".
                For Each [object] As ISHGBase In XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.GraphObjects
                    If Not [object].RKVId = String.Empty Then
                        ' Substring(11, 3) needs at least 14 characters, so shorter ids are
                        ' skipped before the pattern test.
                        If [object].RKVId.Length >= 14 Then
                            If [object].RKVId Like "######-###-###*" OrElse [object].RKVId Like "P#####-###-###*" Then
                                m_StockId = [object].RKVId.Substring(11, 3)
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        End If
        Dim strliegId As String = ""
        ' The project id is characters 1 to 6 of RKVIds, skipping the first one. Example:
        ' "X123456-9" gives "123456". A shorter value only shows the warning, and construction
        ' continues with an empty id.
        If RKVIds.Length >= 7 Then
            strliegId = RKVIds.Substring(1, 6)
        Else
            MessageBox.Show("Es besteht keine Detailbelegung. Zum anlegen/bearbeiten einer Grobbelegung bitte zuerst eine Detailbelegung anlegen.", "Fehler",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        ' The policies must be loaded before AllowWrite is first read below, because AllowWrite
        ' dereferences all three.
        m_SecPolicy = DRARALIOSecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement", strliegId)
        m_SecPolicyBest = DRARALIOSecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement_Bestand", strliegId)
        m_SecPolicyPlan = DRARALIOSecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement_Planung", strliegId)

        m_PlugInManager = PlugInManager

        m_ds = dsixfms
        m_AbtId = AbtId
        m_Abts = Abts
        m_GVersion = GVersId
        m_Bestand = Bestand
        m_LiegId = strliegId
        'WICHTIG Achtung Objekt kann nur geöffnet werden wenn BelegVersion vorhanden ist!!
        m_RKVId = ObjId

        ' Only the designer columns are shown. Extra query columns, such as RKV_ID added in
        ' FillBelegListGrid, stay readable through the bound rows.
        dgBeleg.AutoGenerateColumns = False
        dgSelected.AutoGenerateColumns = False
        ' m_RKVId must already be set here, because FillAbtCombo exits without doing anything when
        ' it is Nothing.
        FillAbtCombo()

        cmbVersion.SelectedValue = Version
        m_ParentSplitter = ParentSplit
        ' The parent splitter's first panel is hidden for as long as this control is shown.
        m_ParentSplitter.Panel1Collapsed = True
        If Not XMLDocument.XMLDoc.CurrentXMLDoc Is Nothing Then
            If Not XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc Is Nothing Then
                ' Brings dgSelected and the selection buttons into line with whatever is already
                ' selected in the graphic.
                SelectedGraphElementsChanged(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects)
            End If
        End If
        If Not AllowWrite Then
            colVermietet.ContextMenuStrip = Nothing
        End If
        ' The rented-area checkbox column is editable only with write rights, and otherwise it
        ' becomes read-only.
        colVermietet.ReadOnly = Not (AllowWrite And m_SecPolicy.GroupLevel <= 500)
        ' The delete menus, the rented-area menus and the change-department button all follow the
        ' same rule as the column.
        If Not m_SecPolicy Is Nothing Then
            mnuDelete.Enabled = AllowWrite And m_SecPolicy.GroupLevel <= 500
            mnuDeleteAll.Enabled = AllowWrite And m_SecPolicy.GroupLevel <= 500
            mnuLoeMietfl.Enabled = AllowWrite And m_SecPolicy.GroupLevel <= 500
            mnuZuwMietfl.Enabled = AllowWrite And m_SecPolicy.GroupLevel <= 500
            cmdChangeAbt.Visible = AllowWrite And m_SecPolicy.GroupLevel <= 500
        End If
    End Sub

    Event GVersionChanged(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Setting the version reevaluates the write-dependent menus and column and resyncs the
    ''' selection grid. It then reloads dgBeleg for the new version. cmdChangeAbt is not touched
    ''' here.
    ''' </summary>
    Public Property GBelegVersion() As Integer
        Get
            Return m_GVersion
        End Get
        Set(ByVal value As Integer)
            m_GVersion = value
            If Not AllowWrite Then
                colVermietet.ContextMenuStrip = Nothing
            End If
            colVermietet.ReadOnly = Not AllowWrite
            mnuDelete.Enabled = AllowWrite
            mnuDeleteAll.Enabled = AllowWrite
            mnuLoeMietfl.Enabled = AllowWrite
            mnuZuwMietfl.Enabled = AllowWrite
            If Not XMLDocument.XMLDoc.CurrentXMLDoc Is Nothing Then
                If Not XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc Is Nothing Then
                    SelectedGraphElementsChanged(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects)
                End If
            End If
            FillBelegListGrid()
        End Set
    End Property
    ''' <summary>
    ''' Only stores the flag. AllowWrite reads it on each call, but control states are refreshed
    ''' only when GBelegVersion is set or the selection or combo changes.
    ''' </summary>
    Public Property Bestand() As Boolean
        Get
            Return m_Bestand
        End Get
        Set(ByVal value As Boolean)
            m_Bestand = value
        End Set
    End Property
    Public ReadOnly Property AllowWrite() As Boolean
        Get
            ' The write policy is chosen by m_Bestand and must also pass the group level. Example:
            ' Bestand True, existing-stock policy allows writing, level 400 gives True, while
            ' level 600 gives False. The non-short-circuit And and Or evaluate all three policies.
            Return ((m_SecPolicyBest.AllowWrite And Me.Bestand) Or (m_SecPolicyPlan.AllowWrite And Not Me.Bestand)) And m_SecPolicy.GroupLevel <= 500
        End Get
    End Property

    Public Property ObjId() As String
        Get
            Return m_RKVId
        End Get
        Set(ByVal value As String)
            ' A new object reloads its departments first, so that the list query below uses the
            ' new combo content.
            m_RKVId = value
            FillAbtCombo()
            FillBelegListGrid()
        End Set
    End Property
    Public Property AbtId() As Integer
        Get
            Return m_AbtId
        End Get
        Set(ByVal value As Integer)
            m_AbtId = value
        End Set
    End Property
    Private Sub FillAbtCombo()
        Try
            ' Without an object id the combo keeps its previous content.
            If m_RKVId Is Nothing Then Exit Sub
            m_ds.OpenConnection()
            Dim Tabelle As DataTable
            ' Picks departments whose RKV_ID is a prefix of the object id, by cutting the object
            ' id to each department id's length. Underscores become dashes and quotes are doubled
            ' before the id is embedded. Example: object "123456-001" matches a department with
            ' RKV_ID "123456".
            Tabelle = m_ds.RunQuery("SELECT NAME_LANG AS Name,NAME_KURZ,FILTER_DSTNRK AS DSTNRK,FILTER_DSTNRZK AS DSTNRZK, ID, KOPF FROM T_FM_ABTEILUNG WHERE RKV_ID=LEFT('" _
                                    + m_RKVId.Replace("_", "-").Replace("'", "''") _
                                    + "',Len(RKV_ID)) ORDER BY NAME_LANG")
            ' A synthetic first row with ID -1 stands for "all departments" and means no
            ' department filter downstream.
            Dim dr1 As DataRow = Tabelle.NewRow
            dr1("Name") = "Alle anzeigen" 'NOTRANS
            dr1("ID") = "-1"
            Tabelle.Rows.InsertAt(dr1, 0)
            ' The display name drops "<BR>" and appends the short name. Example: "Sales<BR>" with
            ' short name "VK" becomes "Sales (VK)".
            For Each row As DataRow In Tabelle.Rows
                If row("ID") <> "-1" Then
                    row("Name") = row("NAME").ToString.Replace("<BR>", "") & " (" & row("NAME_KURZ") & ")"
                End If
            Next

            ' From group level 600 upward, only departments whose ids come back from
            ' GetAbtFromUIDByVersion for the current user are kept. strSQL is placed inside an IN
            ' list of a DataView filter, so it has to be a list of ids.
            If Not m_SecPolicy Is Nothing AndAlso m_SecPolicy.GroupLevel >= 600 Then
                Dim strSQL As String = TORTERIO.BLL.FMBelegungLayer.GetAbtFromUIDByVersion(m_ds, DRARALIOSecurityProvider.CurrentUser.ID, TORTERIO.SessionService.Get("DVersionsSQL") & "")
                If Tabelle.Rows.Count > 0 Then
                    'Daten einschränken
                    Tabelle = New DataView(Tabelle, "(ID) IN (" & strSQL & ") OR ID=-1", "", DataViewRowState.CurrentRows).ToTable
                    ' With no sort order the view keeps the table order, so row 0 is still the -1
                    ' row. Its name is set again and copied to the short name.
                    Tabelle.Rows(0).Item("name") = "Alle anzeigen" 'NOTRANS
                    Tabelle.Rows(0).Item("name_kurz") = Tabelle.Rows(0).Item("name")
                End If
            End If

            ' Members are set before DataSource, so the combo binds to "ID" and shows "Name" as
            ' soon as the data arrives.
            cmbAbteilung.ValueMember = "ID"
            cmbAbteilung.DisplayMember = "Name"
            cmbAbteilung.DataSource = Tabelle
            m_ds.CloseConnection()
        Catch ex As Exception
            ' On any error the connection is closed and the combo keeps what it had.
            If Not m_ds Is Nothing Then m_ds.CloseConnection()
        End Try
    End Sub

    Private Sub cmbAbteilung_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAbteilung.SelectedValueChanged
        ' The list reloads first. After that the buttons follow the department choice and whether
        ' the graphic has a selection.
        FillBelegListGrid()
        If cmbAbteilung.SelectedValue = "-1" Then 'NOTRANS
            ' "All departments" cannot take an assignment, a single-department delete or a
            ' department move.
            cmdZuw.Enabled = False
            cmdClearSelectedSingle.Enabled = False
            cmdChangeAbt.Enabled = False
        Else
            If XMLDocument.XMLDoc.CurrentXMLDoc IsNot Nothing AndAlso XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc IsNot Nothing AndAlso
               XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects.Count > 0 Then
                cmdZuw.Enabled = AllowWrite
                cmdClearSelectedSingle.Enabled = AllowWrite
            Else
                ' The department move is enabled only when nothing is selected in the graphic. In
                ' the other branch cmdChangeAbt keeps its previous state.
                cmdChangeAbt.Enabled = AllowWrite
            End If
        End If
    End Sub
    Private Sub chkAllZuw_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAllZuw.CheckedChanged
        ' The checkbox switches between the whole object and the current floor, and the combo
        ' handler does the reload.
        cmbAbteilung_SelectedValueChanged(Me, Nothing)
    End Sub


    Private Sub FillBelegListGrid()
        'Grobbelegung  anzeigen, außer eine gewisse Abteilung ist ausgewählt
        Try
            m_ds.OpenConnection()
            'Beim Ändern der Version oder der Abteilung - Grobbelegung ändern
            If Me.m_GVersion > -1 AndAlso Not Me.cmbAbteilung.SelectedValue Is Nothing Then
                Dim strsql As String = My.Resources.sqlGBelegList
                ' When checked, the placeholders get the object id and its length. Otherwise they
                ' get the object id plus "-" plus the floor. Example: "123456-001" and floor "002"
                ' give "123456-001-002" and length 14.
                If chkAllZuw.Checked Then
                    strsql = strsql.Replace("@rkvid", Replace(Me.m_RKVId, "'", "''"))
                    strsql = strsql.Replace("@rkvlen", CStr(Me.m_RKVId.Length))
                    strsql = strsql.Replace("@vers", CStr(Me.m_GVersion))
                Else
                    Dim strRKV As String = Me.m_RKVId & "-" & m_StockId
                    strsql = My.Resources.sqlGBelegList
                    strsql = strsql.Replace("@rkvid", Replace(strRKV, "'", "''"))
                    strsql = strsql.Replace("@rkvlen", CStr(strRKV.Length))
                    strsql = strsql.Replace("@vers", CStr(Me.m_GVersion))
                End If
                ' Appending "" turns a Nothing value into an empty string. The -1 entry removes
                ' the filter, and any other id restricts the rows to BELEG_ID equal to that id.
                Dim strAbtId As String = CStr(Me.cmbAbteilung.SelectedValue & "")
                If strAbtId = "-1" Then 'NOTRANS
                    strsql = strsql.Replace("@abtfilter", "")
                Else
                    strsql = strsql.Replace("@abtfilter", " AND T_FM_BELEGFLAECHE.BELEG_ID = " & strAbtId)
                End If
                Dim table As DataTable
                table = m_ds.RunQuery(strsql)
                ' The computed RKV_ID mirrors RKV_KEY, so delete code can read "RKV_ID" from rows
                ' of either grid.
                table.Columns.Add("RKV_ID", GetType(String), "RKV_KEY") 'NOTRANS
                dgBeleg.DataSource = table
            End If
            m_ds.CloseConnection()
            'Grobbelegung informieren -> FM_GROBBELEGUNG_V_"Version"
            Dim Versionssuchstring As String = CStr(TORTERIO.SessionService.Get("DVersionsSQL"))
            ' The read right comes from the existing-stock policy when m_Bestand is set, and from
            ' the planning policy otherwise. It is published together with the session version
            ' string, the version and the group level.
            Dim AllowRead As Boolean = ((m_Bestand AndAlso m_SecPolicyBest.AllowRead) OrElse (Not m_Bestand AndAlso m_SecPolicyPlan.AllowRead))
            BELDataProvider.Instance.PublishAllInt(Versionssuchstring, Me.m_GVersion, AllowRead, m_SecPolicy.GroupLevel, True, "")
        Catch ex As Exception
            If Not m_ds Is Nothing Then m_ds.CloseConnection()
        End Try

    End Sub

    Public Sub SelectedGraphElementsChanged(ByVal Elements As TORTERIOHashArrayList)
        Try
            If Not Elements Is Nothing AndAlso Elements.Count > 0 Then
                Dim strtext As String = String.Empty
                ' Example: ids A and O'B give "'A','O''B'" once the trailing comma is cut off
                ' below.
                For Each objects As ISHGBase In Elements
                    strtext &= "'" & Replace(objects.RKVId, "'", "''") & "',"
                Next
                strtext = strtext.Substring(0, strtext.Length - 1)
                m_SqlRKVID = strtext
                ' Assigning needs a real department, a version above 0 and write rights.
                cmdZuw.Enabled = cmbAbteilung.SelectedValue <> "-1" AndAlso GBelegVersion > 0 AndAlso AllowWrite
                '01.10.2012 BEL3-758 Umstellung auf Berechtigung
                cmdClearSelectedSingle.Enabled = AllowWrite
                cmdClearSelectedMultiple.Enabled = AllowWrite
                FillSelectionGrid(strtext)
            Else
                ' An empty selection clears the id list, disables the selection buttons and
                ' empties dgSelected.
                m_SqlRKVID = String.Empty
                cmdZuw.Enabled = False
                cmdClearSelectedSingle.Enabled = False
                cmdClearSelectedMultiple.Enabled = False
                dgSelected.DataSource = New DataTable
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub FillSelectionGrid(ByVal RKVIds As String)
        Try
            m_ds.OpenConnection()
            'HINWEIS Aufgrund von RKV03 müssen wir die RKVIds aufsplitten
            'Zudem rufen wir neu eine Prozedur auf, welche die entsprechen RKVId sucht
            ' und nur die RKVID*'-'&"+AbtId+" wobei * Alle Stockwerke entspricht
            Dim rkvIdArray() As String = RKVIds.Replace("'", "").Split(","c)
            Dim table As DataTable = TORTERIO.BLL.FMGBelegLayer.SelectBelegInfos(m_ds, RKVIds, GBelegVersion)
            'Wenn es Räume ohne Zuweisung gibt, diese hinzufügen'
            For Each RKVId As String In rkvIdArray
                ' Any selected room without an assignment row gets a placeholder row, so every
                ' selected room is listed in dgSelected.
                Dim dv As New DataView(table, "RKV_ID='" & RKVId & "'", "", DataViewRowState.CurrentRows)
                If dv Is Nothing OrElse dv.Count = 0 Then
                    Dim row As DataRow = table.NewRow
                    row("RKV_ID") = RKVId
                    row("NAME") = ""
                    row("NAME_KURZ") = "keine Zuweisung!"
                    table.Rows.Add(row)
                End If
            Next

            dgSelected.DataSource = table
            ' The rows are ordered by the second designer column.
            dgSelected.Sort(dgSelected.Columns(1), System.ComponentModel.ListSortDirection.Ascending)
            m_ds.CloseConnection()
        Catch ex As Exception
            If Not m_ds Is Nothing Then m_ds.CloseConnection()
        End Try
    End Sub

    Private Sub cmdZuw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZuw.Click
        Try
            ' With no current user the assignments are written with user id 0.
            Dim uid As Integer = 0
            If Not DRARALIOSecurityProvider.CurrentUser Is Nothing Then
                uid = DRARALIOSecurityProvider.CurrentUser.ID
            End If

            Dim bAbtRoomAttached As Boolean = False

            'Hashtable mit allen verschiedenen RKV_IDs anlegen
            Dim htAbt As New Dictionary(Of String, Integer)
            htAbt.Add(m_RKVId, CType(cmbAbteilung.SelectedValue, Integer))
            'Liste aller aktuellen Zuweisungen des aktuellen Stockwerks und RaumID erstellen
            Dim aRoomAttached As New HashSet(Of String)

            Dim table As DataTable = CType(dgSelected.DataSource, DataTable)
            For Each row As DataRow In table.Rows
                Dim sRoomID As String = row("RKV_ID").ToString
                If Not aRoomAttached.Contains(sRoomID) Then
                    aRoomAttached.Add(sRoomID)
                    Dim doAbtAttached As Integer = 1
                    ' Example: room "123456-001-002-05" belongs to object "123456-001". A room id
                    ' shorter than 10 characters throws and ends the loop in the catch.
                    Dim sObjId As String = sRoomID.Substring(0, 10)
                    If sObjId <> m_RKVId Then
                        'Abteilung zuweisen, damit sie im Belegungsplan erscheint
                        Dim AbtId As Integer = TORTERIO.BLL.FMGBelegLayer.CheckAbteilung(m_ds, sObjId, m_RKVId, CStr(row("NAME")), CInt(cmbAbteilung.SelectedValue), uid)
                        If AbtId <> -1 AndAlso Not htAbt.ContainsKey(sObjId) Then htAbt.Add(sObjId, AbtId)
                    End If
                    'Raum zuweisen, wenn noch nicht zugewiesen'
                    If doAbtAttached Then
                        ' The overload with a department returns -1 when the room is not yet
                        ' attached to that department. The overload without one returns a value
                        ' above 0 when the room is attached to any department.
                        If TORTERIO.BLL.FMGBelegLayer.IsRoomAttached(m_ds, sRoomID, CInt(cmbAbteilung.SelectedValue), GBelegVersion) = -1 Then
                            Dim AllowAttach As Boolean = True
                            If TORTERIO.BLL.FMGBelegLayer.IsRoomAttached(m_ds, sRoomID, GBelegVersion) > 0 Then
                                'Informationen über diesen Raum zuweisung -> bereits einer Abteilung zugewiesen!
                                Dim sMsg As String = "Raum (" + sRoomID + ") ist bereits einer Abteilung zugewiesen! Wollen Sie den Raum dennoch zuweisen?" & vbNewLine
                                ' The question lists the short names of the departments that
                                ' already hold the room. Answering No skips only this room.
                                Dim dtInfo As DataTable = TORTERIO.BLL.FMGBelegLayer.GetAbtInfos(m_ds, sRoomID, GBelegVersion)
                                For Each row2 As DataRow In dtInfo.Rows
                                    sMsg &= "Abteilung: " & row2("NAME_KURZ") & vbNewLine
                                Next
                                If MsgBox(sMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.Critical) = MsgBoxResult.No Then
                                    AllowAttach = False
                                End If
                            End If
                            If AllowAttach Then
                                TORTERIO.BLL.FMGBelegLayer.AttachRoom(m_ds, sRoomID, htAbt(sObjId), GBelegVersion, uid)
                                bAbtRoomAttached = True
                            End If
                        Else
                            MsgBox("Raum (" + sRoomID + ") ist bereits dieser Abteilung zugewiesen! Raum wird nicht nochmals zugewiesen!", MsgBoxStyle.Exclamation)
                        End If
                    End If
                End If
            Next
            '26.09.2012 BEL3-758 Umstellung der Selection
            If bAbtRoomAttached Then
                MsgBox("Raum erfolgreich zugewiesen!", MsgBoxStyle.Information, "Zuweisen...")
                FillBelegListGrid()
                SelectedGraphElementsChanged(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects)
            End If

        Catch ex As Exception
            ' An exception stops the loop. Rooms attached before it stay attached, and the grids
            ' are not refreshed.
            MsgBox("Fehler beim Zuweisen des Raumes!" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Fehler...")
        End Try

    End Sub

    ''' <summary>
    ''' Removes only the assignment of each selected row's own department.
    ''' </summary>
    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        If dgBeleg.SelectedRows.Count > 0 Then
            ClearAttachedRooms(False, dgBeleg)
        Else
            MsgBox("Es wurden keine Räume ausgewählt!", MsgBoxStyle.Exclamation, "Löschen...")
        End If
    End Sub

    ''' <summary>
    ''' Removes every assignment of each selected room in this version.
    ''' </summary>
    Private Sub mnuDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteAll.Click
        If dgBeleg.SelectedRows.Count > 0 Then
            ClearAttachedRooms(True, dgBeleg)
        Else
            MsgBox("Es wurden keine Räume ausgewählt!", MsgBoxStyle.Exclamation, "Löschen...")
        End If
    End Sub

    ''' <summary>
    ''' Removes, for each selected row in dgSelected, only the assignment of that row's department.
    ''' </summary>
    Private Sub cmdClearSelectedSingle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearSelectedSingle.Click
        Try
            ClearAttachedRooms(False, dgSelected)
        Catch ex As Exception
            MsgBox("Fehler beim Löschen der Zuweisungen!", MsgBoxStyle.Critical, "")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every assignment of the rooms chosen in the selection list, not only those of the
    ''' current department.
    ''' </summary>
    Private Sub cmdClearSelectedMultiple_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearSelectedMultiple.Click
        Try
            ClearAttachedRooms(True, dgSelected)
        Catch ex As Exception
            MsgBox("Fehler beim Löschen der Zuweisungen!", MsgBoxStyle.Critical, "")
        End Try
    End Sub

    Private Function RKVIdsFromSelection(ByVal dg As DataGridView) As List(Of String)
        Dim result As New List(Of String)
        ' Reads RKV_ID through each selected row's bound DataRowView, so it works only on grids
        ' bound to a DataTable.
        For Each row As DataGridViewRow In dg.SelectedRows
            result.Add(CStr(CType(row.DataBoundItem, DataRowView).Row("RKV_ID")))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns True only when the user confirms and every deletion succeeds. An error returns False
    ''' without a message, and deletions done before it remain.
    ''' </summary>
    Private Function ClearAttachedRooms(ByVal ClearAll As Boolean, ByVal dg As DataGridView) As Boolean
        If dg.SelectedRows.Count = 0 Then
            MsgBox("Es wurde keine Auswahl getroffen!", MsgBoxStyle.Exclamation, "Löschen...")
            Return False
        End If

        If MsgBox("Wollen Sie diese Zuweisunge(n) wirklich löschen?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Löschen...") = MsgBoxResult.Yes Then
            Try
                For Each row As DataGridViewRow In dg.SelectedRows
                    Dim RKVId As String = CStr(CType(row.DataBoundItem, DataRowView)("RKV_ID"))
                    Dim BelegId As String = CStr(CType(row.DataBoundItem, DataRowView)("BELEG_ID"))
                    If ClearAll Then
                        ' ClearAll uses the overload without a department, while the other path
                        ' deletes only the row's BELEG_ID assignment.
                        TORTERIO.BLL.FMGBelegLayer.DeleteRoom(m_ds, RKVId, CStr(GBelegVersion))
                    Else
                        TORTERIO.BLL.FMGBelegLayer.DeleteRoom(m_ds, RKVId, CInt(BelegId), CStr(GBelegVersion))
                    End If
                    ' Each deleted room is also removed from the published data of the
                    ' BELDataProvider for this publisher kind.
                    BELDataProvider.Instance.RemoveInfo(m_PlugInManager, RKVId, BELDataProvider.InfoPublisherEnum.Grobbelegung)
                Next
                MsgBox("Löschen der Zuweisungen war erfolgreich!", MsgBoxStyle.Information, "Löschen...")
                FillBelegListGrid()
                '26.09.2012 BEL3-758 Umstellung der Selection
                SelectedGraphElementsChanged(XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects)
                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    Private Sub dgBeleg_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgBeleg.CellContentClick
        ' Only clicks on the rentable-area checkbox count, and only with write rights. The click's
        ' new state is not committed to Value yet, so it is read from the edited value.
        If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 AndAlso dgBeleg.Columns(e.ColumnIndex).Name = colVermietet.Name AndAlso AllowWrite Then
            ZuwMietflaeche(CBool(dgBeleg.Rows(e.RowIndex).Cells(e.ColumnIndex).EditedFormattedValue))
        End If
    End Sub

    Private Sub ZuwMietflaeche(ByVal Zuweisen As Boolean)
        Try
            'Collect selected rooms RKVId
            Dim selectedRKVIds(dgBeleg.SelectedRows.Count - 1) As String
            For i As Integer = 0 To dgBeleg.SelectedRows.Count - 1
                selectedRKVIds(i) = CType(dgBeleg.SelectedRows(i).Cells(colMit.Name).Value, String)
                'Activate Single as the cell click event is not triggered for multiple selected mit
                dgBeleg.SelectedRows(i).Cells(colVermietet.Name).Value = Zuweisen
            Next i

            TORTERIO.BLL.FMCommon.RaumZuweisenMietflaeche(m_ds, selectedRKVIds, DRARALIOSecurityProvider.CurrentUser.ID, Zuweisen)
        Catch ex As Exception
            MsgBox("Fehler beim Zuweisen oder Löschen der Mietfläche!", MsgBoxStyle.Critical, "Fehler...")
        End Try
    End Sub

    Private Sub mnuZuwMietfl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZuwMietfl.Click
        ' Marks every selected row in dgBeleg as rented area.
        ZuwMietflaeche(True)
    End Sub

    Private Sub mnuLoeMietfl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLoeMietfl.Click
        ' Clears the rented-area mark on every selected row in dgBeleg.
        ZuwMietflaeche(False)
    End Sub

    ''' <summary>
    ''' Moves every row of dgBeleg, not only the selected ones, from the combo department to the
    ''' current object's department with the name chosen in the dialog. This happens only if that
    ''' name resolves to an id above 0 for the current object. Errors are swallowed.
    ''' </summary>
    Private Sub cmdChangeAbt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChangeAbt.Click
        Try
            ' The dialog gets the full department table and the stored department id as its
            ' starting choice.
            Dim frmAbt As New FChangeAbt(m_Abts, m_AbtId)
            '03.10.2012 BEL3-758 Umstellung der Selection
            If frmAbt.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim Abteilung As String = Belegung.M_Shared.APGetAbtName(m_ds, frmAbt.SelectedAbt)
                If Abteilung <> String.Empty Then
                    Dim AbtId As Integer = Belegung.M_Shared.APGetAbtIDByRKVIdAndName(m_ds, Abteilung, m_RKVId)
                    If AbtId > 0 Then
                        'Abteilung in Datenbank wechseln
                        For Each row As DataGridViewRow In dgBeleg.Rows
                            Dim RKVID As String = CStr(row.Cells(colMit.Name).Value)
                            ' The source department is the combo value and the target is the id
                            ' resolved from the dialog name. Each row is changed with its own
                            ' database call for the current version.
                            TORTERIO.BLL.FMBelegungLayer.ChangeAbtGBeleg(m_ds, CInt(cmbAbteilung.SelectedValue), AbtId, GBelegVersion, RKVID)
                        Next
                        'Informationen aktualisieren'
                        FillBelegListGrid()
                    Else
                        MsgBox("Abteilung konnte in diesem Kontext nicht zugewiesen werden!" & vbNewLine & "Bitte prüfen Sie das Objekt und die Abteilungsdaten.", MsgBoxStyle.Exclamation, "") 'NOTRANS
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
