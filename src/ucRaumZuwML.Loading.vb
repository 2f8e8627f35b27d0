' Loads and shows the room assignment view: a grid of workplace rows for the chosen RKV ids,
' departments and versions, plus a second grid of the current user's container rows. The
' constructor stores its arguments and resolves three security policies, and the Load handler then
' fills both grids, the sub-department filter and the toolbar state. FillRaumList builds the room
' query from placeholders and enriches the rows from the workplace table. It adds computed
' columns, binds a sorted view and then publishes detail data through BELDataProvider. Setting
' RKVID or Versions reloads the list, and the cell formatting handler colours rows by assignment
' state.
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Drawing

Imports ISH.BLL
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports ISH.ISH2DEngine
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISH_UserControl
Imports ISH.ISH_Theming
Imports ISH.RKVView.CommonUIControls
Imports ISH.PlugInLib
Imports ISH.PlugInLib.Infrastructure
Imports ISH.PlugInLib.Infrastructure.DragDrop
Imports ISH.Tools
Imports ISH.RKVView.BLL

Partial Public Class ucRaumZuwML
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw

    Private m_OldPoint As New Point(0, 0)
    Private m_NewRooms As New StringDictionary

    Private m_dtRaumChanged As Boolean = False

    ''' <summary>
    ''' Stores the arguments in the fields that every later fill reads; AbtIds goes into both
    ''' m_AbtId and m_PrimaryAbtId. Only the department combo is filled here, while the grids wait
    ''' for the Load event.
    ''' </summary>
    Public Sub New(ByVal dsixfms As ISHDataSource, ByVal AbtIds As String, ByVal Versions As String, ByVal Bestand As Boolean, ByVal RKVId As String, ByVal Abts As DataTable, ByVal versionsRkvIds As Dictionary(Of String, Integer), ByVal PlugInManager As PlugInManager)

        ' Dieser Aufruf is für den Windows Form-Designer erforderlich.
        InitializeComponent()

        Me.BackColor = Color.White

        m_RKVIds = RKVId
        m_dsixfms = dsixfms
        m_AbtId = AbtIds
        m_PrimaryAbtId = AbtIds
        m_Abts = Abts
        m_Versions = Versions
        m_VersionsRkvIds = versionsRkvIds
        m_Bestand = Bestand
        m_PlugInManager = PlugInManager

        dgRaum.AutoGenerateColumns = False
        dgRaumContainer.AutoGenerateColumns = False

        ' Policies are looked up by at most the first six characters of the RKV id; Math.Min keeps
        ' Substring from throwing on shorter ids, so "AB12" is used whole.
        Dim gesRkvId As String = m_RKVIds.Substring(0, Math.Min(m_RKVIds.Length, 6))
        ' Of these three policies, AllowRead combines the base and Planung ones and AllowWrite
        ' combines the Bestand and Planung ones.
        m_SecPolicy = DRARALIOSecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement", gesRkvId)
        m_SecPolicyBest = DRARALIOSecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement_Bestand", gesRkvId)
        m_SecPolicyPlan = DRARALIOSecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement_Planung", gesRkvId)

        hlp.InitializeHelpNamespaceFromType(GetType(BelegMan))

        ' The grid must be registered before DataGridViewServiceProvider.Fill binds it in
        ' FillRaumList.
        Tools.DataGridViewServiceProvider.Register(dgRaum)
        ISH.Tools.DataGridViewTools.DoubleBuffered(dgRaum, True)

        FillAbteilungAbw()
    End Sub

    ''' <summary>
    ''' Runs after the constructor has set every field that the fill methods read; the grids are
    ''' filled before the toolbar visibility is set.
    ''' </summary>
    Private Sub ucRaumZuwML_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillRaumList()
        FillRaumContainerList()

        toolRaum.Renderer = New ToolStripProfessionalRenderer()
        FillUAbtFilter()
        FillRoomTypes()

        ' AllowWrite is declared without a type and returns Object, hence the CBool conversions.
        colSelected.Visible = CBool(Me.AllowWrite)
        tsbPosAP.Visible = CBool(Me.AllowWrite)
        tsbPosAPDelete.Visible = CBool(Me.AllowWrite)
        tscbSymbol.Visible = CBool(Me.AllowWrite)

        ' With the alternative style configured, the door-number based workplace column replaces
        ' the plain one.
        If ISH.PropertyService.Get(Configs.RKVView_BelegMan_AlternativeAPColumnStyle, False) Then
            colAPlatz.Visible = False
            colAPlatzTSNR.Visible = True
        End If

        ' Lower GroupLevel values grant more: the room tools need 500 or less, template editing
        ' needs 100 or less, so level 300 sees tssRoom but not tsbEditRoomTemplate.
        tssRoom.Visible = CBool((m_SecPolicy.GroupLevel <= 500) And Me.AllowWrite)
        tsbEditRoomTemplate.Visible = CBool((m_SecPolicy.GroupLevel <= 100) And Me.AllowWrite)
        tscRoomTypes.Visible = CBool((m_SecPolicy.GroupLevel <= 500) And Me.AllowWrite)
        tsbCreateRoomFromTemplate.Visible = CBool((m_SecPolicy.GroupLevel <= 500) And Me.AllowWrite)
        'Drag And Drop setzen
        dgRaum.AllowDrop = True
        dgRaumContainer.AllowDrop = True

        Dim palettes As List(Of String) = Symbolpalettes
        tscbSymbol.Items.Clear()
        ' When the property returns Nothing, palettes?.Count is Nothing, the comparison yields
        ' Nothing and the If treats it as False, so the combo stays empty.
        If palettes?.Count > 0 Then
            tscbSymbol.Items.AddRange(Symbolpalettes.ToArray())
            If tscbSymbol.Items.Count > 0 Then
                tscbSymbol.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' In Bestand mode read access comes from the base policy, otherwise from the Planung policy.
    ''' </summary>
    Private ReadOnly Property AllowRead()
        Get
            Return (m_SecPolicy.AllowRead And Bestand) Or (m_SecPolicyPlan.AllowRead And Not Bestand)
        End Get
    End Property
    ''' <summary>
    ''' In Bestand mode write access comes from the Bestand policy, otherwise from the Planung
    ''' policy.
    ''' </summary>
    Private ReadOnly Property AllowWrite()
        Get
            Return (m_SecPolicyBest.AllowWrite And Bestand) Or (m_SecPolicyPlan.AllowWrite And Not Bestand)
        End Get
    End Property
    Public Property RKVID() As String Implements IucRaumZuw.RKVID
        Get
            Return m_RKVIds
        End Get
        Set(ByVal Value As String)
            ' The new id takes effect at once because FillRaumList reads m_RKVIds.
            m_RKVIds = Value
            FillRaumList()
        End Set
    End Property
    Public Property Versions() As String Implements IucRaumZuw.Versions
        Get
            Return m_Versions
        End Get
        Set(ByVal Value As String)
            ' Versions is inserted unquoted into the room query's @dvers placeholder, so it must
            ' already be a valid SQL list.
            m_Versions = Value
            FillRaumList()
        End Set
    End Property
    Public Property Bestand() As Boolean Implements IucRaumZuw.Bestand
        Get
            Return m_Bestand
        End Get
        Set(ByVal Value As Boolean)
            ' No reload happens here; the new mode changes AllowRead, AllowWrite and the colRaumNR
            ' read-only state on the next FillRaumList.
            m_Bestand = Value
        End Set
    End Property

    ''' <summary>
    ''' Rewrites each department's long name for display, dropping "&lt;BR&gt;" and appending the
    ''' short name, e.g. "Finance&lt;BR&gt;" with short name "FI" becomes "Finance (FI)"; the row
    ''' with ID "-1" keeps its name.
    ''' </summary>
    Private Sub FillAbteilungAbw()


        Dim dt As DataTable = FMBelegungLayer.GetAbteilungenByRKVId(m_dsixfms, m_RKVIds)
        'Strings in NAME_LANG entfernen <BR> anfügen NAME_KURZ
        For Each row As DataRow In dt.Rows
            If row("ID").ToString <> "-1" Then

                row("NAME_LANG") = row("NAME_LANG").ToString.Replace("<BR>", "") & " (" & row("NAME_KURZ") & ")"
            End If
        Next
        ' The combo's Tag is "REJECT" only while its data source and selected value are assigned,
        ' and it is cleared afterwards.
        cmbAbteilungAbw.Tag = "REJECT"
        cmbAbteilungAbw.DataSource = dt
        cmbAbteilungAbw.DisplayMember = "NAME_LANG"
        cmbAbteilungAbw.ValueMember = "ID"
        cmbAbteilungAbw.SelectedValue = m_AbtId
        cmbAbteilungAbw.Tag = Nothing

    End Sub

    ''' <summary>
    ''' Adds the distinct sub-departments for the current RKV ids, departments and versions to the
    ''' filter and selects the first one; items are appended without clearing.
    ''' </summary>
    Private Sub FillUAbtFilter()
        Try
            Dim dt As DataTable
            m_dsixfms.OpenConnection()
            ' A comma-separated RKV list becomes a quoted SQL list, e.g. "A,B" turns into
            ' ('A','B'), and embedded quotes are doubled.
            dt = m_dsixfms.RunQuery("SELECT DISTINCT UABTEILUNG FROM T_FM_BELEGPERS WHERE RKV_ID in ('" & m_RKVIds.Replace("'", "''").Replace(",", "','") & "') AND ABT_ID in (" & m_AbtId & ") AND VERSION_ID in (" & m_Versions & ") ORDER BY UABTEILUNG")
            m_dsixfms.CloseConnection()

            For Each row As DataRow In dt.Rows
                tscUAbtFilter.Items.Add(row(0).ToString)
            Next
            If tscUAbtFilter.Items.Count > 0 Then
                tscUAbtFilter.SelectedIndex = 0
            End If
        Catch ex As Exception
            ' Errors are swallowed after closing the connection, leaving the filter with whatever
            ' was added so far.
            If Not m_dsixfms Is Nothing Then m_dsixfms.CloseConnection()
        End Try
    End Sub

    Private Sub FillRaumContainerList()
        Try
            m_dsixfms.OpenConnection()
            ' Only rows without DELETED_DATE that belong to the current user are loaded; Ident is
            ' the name list computed from SRC_PNR.
            Dim SQL As String = "select dbo.PnrsToNames(SRC_PNR,';',',','') as Ident, * from t_fm_belegpers_umzc where DELETED_DATE is NULL and CHUID = " & ISH.PlugInLib.PlugInManager.Instance.SecurityProvider.CurrentUser.ID.ToString()
            m_dtRaumContainerList = m_dsixfms.RunQuery(SQL)
            ' AcceptChanges marks the loaded rows unchanged, so only later edits count as changes.
            m_dtRaumContainerList.AcceptChanges()

            'Neues View Erzeugen
            Dim dv As DataView = m_dtRaumContainerList.DefaultView
            'Sortierung setzen
            dv.Sort = "SRC_RAUMNR,Ident"

            Tools.DataGridViewServiceProvider.Fill(dgRaumContainer, dv)
            m_dsixfms.CloseConnection()
        Catch ex As Exception
            If Not m_dsixfms Is Nothing Then m_dsixfms.CloseConnection()
        End Try
    End Sub
    Private Sub FillRaumList()
        Try
            'Zugriff steuern 
            colRaumNR.ReadOnly = Not ((m_SecPolicyBest.AllowWrite And Bestand) Or (m_SecPolicyPlan.AllowWrite And Not Bestand))

            m_dsixfms.OpenConnection()

            'Raumtyp setzen
            If m_dtRaumTyp Is Nothing Then
                colRaumNR.DisplayMember = "NAME"
                colRaumNR.ValueMember = "ID"
                m_dtRaumTyp = m_dsixfms.RunQuery("Select ID,NAME FROM T_FM_RAUMTYP")
                colRaumNR.DataSource = m_dtRaumTyp
            Else
                colRaumNR.DataSource = m_dtRaumTyp
            End If

            'Raumliste anhand der RKVID, Version u. der ausgewählten Abteilung füllen
            Dim strSql As String = GetSQL_RaumListItemArea()
            strSql = strSql.Replace("@abtid", m_AbtId)
            strSql = strSql.Replace("@dvers", m_Versions)
            strSql = strSql.Replace("@rkvid", "'" & m_RKVIds.Replace("'", "''").Replace(",", "','") & "'")
            If tsbEnableFilter.Checked Then
                strSql = strSql.Replace("@UABTFILTER", " AND db.UABTEILUNG='" & tscUAbtFilter.Text.Replace("'", "''") & "' ")
            Else
                strSql = strSql.Replace("@UABTFILTER", "")
            End If
            m_dtRaumList = m_dsixfms.RunQuery(strSql)

            Dim sqlArbeitsplaetze As String = "select ap.*,raum.TUERSNR,raum.flaeche,raum.tuersnr,raum.RAUMBUCHNUMMER,raum.NUTZUNG from qrr_arbeitsplatz ap" & vbCrLf
            sqlArbeitsplaetze &= "Left join qrr_raum raum on raum.rkv_id = ap.ZU_RAUM_ID"

            Dim dtArbeitsplaetze As DataTable = m_dsixfms.RunQuery(sqlArbeitsplaetze)
            Dim dtHashArbeitsplaetze As Dictionary(Of String, DataRow) = New Dictionary(Of String, DataRow)
            For Each dataRow As DataRow In dtArbeitsplaetze.Rows
                ' Only the first workplace row per RKV_ID is kept and duplicates are ignored.
                If Not dtHashArbeitsplaetze.ContainsKey(dataRow("RKV_ID").ToString) Then
                    dtHashArbeitsplaetze.Add(dataRow("RKV_ID").ToString, dataRow)
                End If
            Next

            m_dtRaumList.Columns.Add("Mit", GetType(String))
            m_dtRaumList.Columns.Add("ApNr", GetType(String), "RAUMNR + '-' + DESK")
            m_dtRaumList.Columns.Add("ApNr_TSNR", GetType(String))
            ' Yields an empty string for a null RAUM_ID, otherwise the RAUM_ID text starting at
            ' its twelfth character.
            m_dtRaumList.Columns.Add("ShortRKVID", GetType(String), "IIF(RAUM_ID is NULL,'',SUBSTRING(RAUM_ID,12,LEN(RAUM_ID)-10))")
            m_dtRaumList.Columns.Add("RaumLFNR", GetType(Integer))
            ' Starting at -1 makes the first row open room sequence number 1.
            Dim intOldRaumNr As Integer = -1
            Dim strOldTsnr As String = String.Empty
            Dim Zuordnungen As New Hashtable
            Dim PersWithApID As New ArrayList
            m_DSHColCount = 0
            Dim RaumLfNr As Integer = 0

            For Each dataRow As DataRow In m_dtRaumList.Rows
                ' Rows whose RAUM_ID matches a workplace take area, door number, room book number
                ' and usage from that workplace row.
                If Not dtHashArbeitsplaetze Is Nothing AndAlso Not dataRow("RAUM_ID").ToString = String.Empty AndAlso dtHashArbeitsplaetze.ContainsKey(dataRow("RAUM_ID").ToString) Then
                    With dtHashArbeitsplaetze(dataRow("RAUM_ID").ToString)
                        dataRow("AREA") = .Item("FLAECHE")
                        dataRow("TUERSNR") = .Item("TUERSNR")
                        dataRow("RAUMBUCHNUMMER") = .Item("RAUMBUCHNUMMER")
                        dataRow("NUTZUNG") = .Item("NUTZUNG")
                    End With
                End If

                ' Produces the IDENT text with the function in parentheses when one is set, e.g.
                ' "Miller (Lead)".
                dataRow("Mit") = dataRow("IDENT").ToString & If(dataRow("Funktion").ToString = String.Empty, "", " (" & dataRow("Funktion") & ")")
                ' Counts changes against the previous row only, so RAUMNR values 5, 5, 7, 5 in
                ' query order get 1, 1, 2, 3.
                If dataRow("RAUMNR") <> intOldRaumNr Then
                    RaumLfNr = RaumLfNr + 1
                    intOldRaumNr = dataRow("RAUMNR")
                End If
                dataRow("RaumLFNR") = RaumLfNr

                ' Builds the door number plus a dash, then the desk padded to two digits: TUERSNR
                ' "A12" with DESK 3 gives "A12-03", no door with DESK "7" gives "07", and DESK
                ' "123" stays "123".
                dataRow("ApNr_TSNR") = If(dataRow("TUERSNR").ToString <> String.Empty, dataRow("TUERSNR") + "-", "")

                dataRow("ApNr_TSNR") &= If(dataRow("DESK").ToString.Length > 2, dataRow("DESK").ToString(), Strings.Right("00" & dataRow("DESK").ToString(), 2))
            Next

            ' Accepting here keeps the enrichment writes from counting as edits, and the
            ' RowChanged handler is only attached afterwards.
            m_dtRaumList.AcceptChanges()
            Me.dtRaumChanged = False
            CorrectDetailTable(m_dtRaumList)
            'Neues View Erzeugen
            Dim dv As DataView = m_dtRaumList.DefaultView
            'Sortierung setzen
            ' The sort order is configurable and defaults to object name, then door number.
            dv.Sort = ISH.PropertyService.Get(Of String)("RKVView.BelegMan.RaumListSort", "objekt_name,tuersnr_sort")

            Tools.DataGridViewServiceProvider.Fill(dgRaum, dv)
            ' Grouping is reapplied after each rebind, because the grid was just refilled.
            If chkHideGroup.Checked Then
                GroupUngroupGrid()
            End If


            ' Each reload creates a new table, so the handler is attached to that new instance.
            AddHandler m_dtRaumList.RowChanged, AddressOf dtRaumRowChanging

            Dim gesID As String = String.Empty
            ' gesID is the first 14 characters of the first graph object whose RKV id has at least
            ' that length; it stays empty when no such object exists.
            For Each tmpISHGBase As ISHGBase In XMLDoc.CurrentXMLDoc.GraphDoc.GraphObjects
                If tmpISHGBase.RKVId.Length >= 14 Then
                    gesID = tmpISHGBase.RKVId.Substring(0, 14)
                    Exit For
                End If
            Next

            Dim dversSQL As String = CType(ISH.SessionService.Get("DVersionsSQL"), String)
            Dim tempData As DataTable = m_dsixfms.RunQuery(My.Resources.sqlDetailBelegInfoPublish.Replace("@gesid", "'" & gesID & "'").Replace("@dvers", dversSQL))
            Dim tempCadApCount As DataTable = ISH.BLL.FMBelegungLayer.SelectCadAPCount(m_dsixfms, "'" & gesID & "'")

            Belegungsmanagement.BELDataProvider.Instance.PublishInfoDetailBeleg(tempData, tempCadApCount, m_SecPolicy.GroupLevel, m_PlugInManager, "Default")

            ' CInt(m_AbtId) needs a single integer department id; any conversion or query
            ' exception falls into the Catch, which closes the connection and skips the remaining
            ' steps.
            Belegungsmanagement.BELDataProvider.Instance.PublishAllIntAP(dversSQL, CBool(Me.AllowRead), CInt(m_AbtId), True, gesID)
            m_dsixfms.CloseConnection()
        Catch ex As Exception
            If Not m_dsixfms Is Nothing Then m_dsixfms.CloseConnection()
        End Try


    End Sub

    Private Sub dgRaum_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgRaum.CellFormatting
        dgRaum_CellFormatting_Internal(sender, e)
    End Sub
    Private Sub dgRaum_CellFormatting_Internal(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
        ' Header cells have row index -1 and are left unformatted.
        If e.RowIndex < 0 Then Return
        Dim drv As DataRowView = dgRaum.Rows(e.RowIndex).DataBoundItem
        ' Free workplaces are always LightSteelBlue; otherwise later checks overwrite earlier
        ' ones, so a foreign department (LightPink) wins over a missing FMS_PNR (LightSalmon),
        ' which wins over the theme and Khaki colours.
        If CBool(drv("APFREI")) Then
            e.CellStyle.BackColor = Color.LightSteelBlue
        Else

            If drv("PersType").ToString = "10" Then
                ' InStr returns 0 only when the trimmed IPA_DSTNRK is not found in the quoted
                ' BEL_DSTNRK; an empty IPA_DSTNRK returns 1 and never turns the row Khaki.
                If InStr("'" & drv("BEL_DSTNRK") & "'", drv("IPA_DSTNRK").ToString.Trim) = 0 Then
                    e.CellStyle.BackColor = Color.Khaki
                End If
            End If

            If drv("PersType").ToString <> "10" Then
                e.CellStyle.BackColor = Theming.CurrentTheme.PersNormalColor
            End If

            If drv("FMS_PNR").ToString = String.Empty Then
                e.CellStyle.BackColor = Color.LightSalmon
            End If


            ' With m_AbtId "-1" the department check is skipped entirely.
            If m_AbtId <> "-1" Then
                If drv("ABT_ID") <> m_AbtId Then
                    e.CellStyle.BackColor = Color.LightPink
                End If
            End If
        End If

        ' Compares with the previous grid row, so repeated room values are hidden only when rows
        ' of one room are adjacent; the text colour is set to the background colour to make them
        ' invisible.
        If e.RowIndex > 0 AndAlso chkHideGroup.Checked Then
            Dim drv_Last As DataRowView = dgRaum.Rows(e.RowIndex - 1).DataBoundItem
            If drv("RAUMNR") = drv_Last("RAUMNR") Then
                Select Case e.ColumnIndex
                    Case colRaumNR.Index, colUAbt.Index, colArea.Index, colLFNR.Index, colTSNR.Index _
                         , colAreaItem.Index, colOBJNAME.Index

                        e.CellStyle.ForeColor = e.CellStyle.BackColor
                        e.CellStyle.SelectionForeColor = e.CellStyle.SelectionBackColor
                End Select
            End If
        End If
    End Sub



End Class
