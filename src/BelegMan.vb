' A plug-in user control that checks the active project and drawing, loads security policies for
' the drawing's site, and fills the version, department and object selectors. On load, the layout
' is set up first, then FillInitData runs; the reload button runs FillInitData again.
' CheckDataSources and CheckDrawingKeys each call ShowScreen, so the last failing check decides
' which message label is shown. CheckDrawingKeys must run before CheckRights, because CheckRights
' branches on the site ID it stores. The four policy fields that CheckRights sets are shared with
' ApplyRights and the enable logic in FillInitData.
Imports TORTERIO.XMLStructure
Imports TORTERIO.SessionService
Imports TORTERIO.PropertyService
Imports TORTERIO.BLL

Imports TORTERIO.BLL.Common
Imports TORTERIO.BLL.Planung
Imports TORTERIO.PlugInLib
Imports TORTERIO.XMLStructure.Connection
Imports TORTERIO.Utility
Imports TORTERIO.BLL.UI.Common
Imports TORTERIO.BLL.TORTERIOTextHelper
<TORTERIO.PlugInLib.PlugInInfoAttribute("Belegungsmanagement", False, "Belegungsmanagement")>
<TORTERIO.PlugInLib.SecurityInfoAttribute(New String() {"Belegungsmanagement"})>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class BelegMan
    Inherits TORTERIO.PlugInLib.AbstractPlugInUC

#Region "Member"

    ''' <summary>
    ''' Key that CheckDataSources uses to look up the data source in the active project; the result
    ''' is cached in m_dssql.
    ''' </summary>
    Private Const SQL_DS_Name As String = "DRARALIO_SQLServer"
    Private m_dssql As TORTERIODataSource

    ''' <summary>
    ''' First site ID taken from the drawing's rooms, or empty when there is none; CheckRights uses
    ''' it to choose between site-dependent and global policies.
    ''' </summary>
    Private m_DrawingLiegId As String
    ''' <summary>
    ''' CheckDrawingKeys refills the object IDs on every check, once as an array and once as a
    ''' ready-made SQL IN list.
    ''' </summary>
    Private m_DrawingObjIds() As String
    Private m_DrawingObjIdsSQL As String

    Private m_AbtsTable As DataTable

    Private m_ucMit As ucMit
    Private m_ucRaum As IucRaumZuw
    Private m_ucAbtListEdit As ucAbtEdit
    Private m_ucGBeleg As ucGBeleg
    Private m_FindPersForm As TORTERIO.BLL.Forms.FIPAFindPers
    Private m_Header As ucHeader

    Private m_Log As log4net.ILog

    Private Const AllUAbt As String = "Alle Unterabteilungen..."
    Private Const ZustMit As String = "Zusätzlicher Mitarbeiter..."
    Private Const ZustAus As String = "Zusätzlicher Ausbildungsplatz..."

    ''' <summary>
    ''' These four policies are filled by CheckRights from ProvidedName, ProvNameBestand,
    ''' ProvNamePlanung and ProvNameVersVW, in that order.
    ''' </summary>
    Private m_SecPolicy As Secure.Interface.ISecurityPolicy
    Private m_SecPolicyBest As Secure.Interface.ISecurityPolicy
    Private m_SecPolicyPlan As Secure.Interface.ISecurityPolicy
    Private m_SecPolicyVers As Secure.Interface.ISecurityPolicy

    ''' <summary>
    ''' Updated only when the security provider reports a current user, so otherwise it keeps its
    ''' earlier value.
    ''' </summary>
    Private m_UID As Integer

#End Region

    ''' <summary>
    ''' Provider names used as keys when requesting security policies; ProvidedName also names the
    ''' logger.
    ''' </summary>
    Public Const ProvidedName As String = "Belegungsmanagement"
    Public Const ProvNameVersVW As String = "Belegungsmanagement_Versionsverwaltung"
    Public Const ProvNameBestand As String = "Belegungsmanagement_Bestand"
    Public Const ProvNamePlanung As String = "Belegungsmanagement_Planung"

#Region "Versionsdaten"

    ''' <summary>
    ''' FillInitData resets these session entries to Nothing so that version data is rebuilt on
    ''' reload.
    ''' </summary>
    Public Const SessionDVersList As String = "DVersions"

    Public Const SessionDVersSQL As String = "DVersionsSQL"

#End Region

#Region "Eigenschaften für Berichte"

    Private m_tRepForm As TORTERIO.BLL.DRARALIO.FReports

#End Region

    Private components As System.ComponentModel.IContainer

    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUAbt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMitarbeiter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFunktion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colBemerkung As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDSTNRZK As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDSTNRZK_IPA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAusgetreten As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFill As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents hlp As TORTERIO.BLL.TORTERIOHelpProvider

    ''' <summary>
    ''' Looked up again on each access from the plug-in manager singleton, not cached.
    ''' </summary>
    Private ReadOnly Property SecProvider() As Secure.Interface.ISecurityProvider
        Get
            Return PlugInManager.Instance.SecurityProvider
        End Get
    End Property

    ''' <summary>
    ''' Read from the property service with a default of False; when it is True, FillInitData
    ''' preselects the first department and object and opens the room assignment.
    ''' </summary>
    Private ReadOnly Property UseRaumZuwML() As Boolean
        Get
            Return TORTERIO.PropertyService.Get(Of Boolean)("RKVView.BelegMan.MultiLineRaumZuw", False)
        End Get
    End Property

    Private Sub BelegMan_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The logger is created first because CheckRights, which FillInitData reaches, writes
        ' debug output through m_Log.
        m_Log = log4net.LogManager.GetLogger(ProvidedName)
        InitializeControlState()
        FillInitData()
        hlp.InitializeHelpNamespaceFromType(GetType(BelegMan))
        LoadHeader()
        RegisterSearchProvider()
        ' The version comparison button is shown and enabled only when the customer property
        ' equals this exact string.
        If TORTERIO.PropertyService.Get(Of String)("RKVView.Costumer", "") = "TalneTro" Then
            cmdVersionsvergleich.Visible = True
            cmdVersionsvergleich.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The container's minimum size is the control's minimum plus 10 by 30; for example, 400x300
    ''' becomes 410x330.
    ''' </summary>
    Private Sub InitializeControlState()
        MyBase.SuspendLayout()
        Me.BackColor = System.Drawing.Color.White
        ContainerFormMenu.Visible = False
        ContainerForm.MinimumSize = New System.Drawing.Size(Me.MinimumSize.Width + 10, Me.MinimumSize.Height + 30)
        ContainerForm.Icon = System.Drawing.Icon.FromHandle(My.Resources.PlugInIcon.GetHicon())
        panMain.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ShowScreen(ErrScreenEnum.NoError)
        dgBeleg.AutoGenerateColumns = False
        dgPersList.AutoGenerateColumns = False
        MyBase.ResumeLayout(True)
        ' Calling the resize handler directly centres the message labels before the first real
        ' resize happens.
        BelegMan_Resize(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' Also runs on the reload button, so all cached version lists and session entries are cleared
    ''' first.
    ''' </summary>
    Private Sub FillInitData() Handles cmdReloadDataSources.Click
        m_DVersions.Clear()
        m_SelectedDVersions.Clear()
        TORTERIO.SessionService.Set(SessionDVersList, Nothing)
        TORTERIO.SessionService.Set(SessionDVersSQL, Nothing)
        m_EnableEvents = True
        ' AndAlso makes CheckDrawingKeys run only when the data source exists, so a missing source
        ' leaves m_DrawingLiegId from the previous run.
        If CheckDataSources() AndAlso CheckDrawingKeys() Then
            RegisterDataProvider()
            CheckRights()
            FillGVersCombo()
            FillDVersCombo()
            UpdateVersionData()
            ClearUAbteilungCombo()
            FillObjComboFromSelectedVersion()
            If SelectedObjectIds <> String.Empty Then
                ApplyRights()
                ' An AbtIDObjectDependend of -1 means there is no department for the object: the
                ' grid and editing controls are disabled and lblNoAbt is shown.
                dgPersList.Visible = Not (AbtIDObjectDependend = -1)
                lblNoAbt.Visible = AbtIDObjectDependend = -1
                chkOnlyZugew.Enabled = Not (AbtIDObjectDependend = -1)
                chkShowAllPers.Enabled = Not (AbtIDObjectDependend = -1)
                panBeleg.Visible = Not (AbtIDObjectDependend = -1)
                cmbUAbt.Enabled = Not (AbtIDObjectDependend = -1)
                ' Both operands are evaluated here, so the button needs a department and read
                ' rights at the same time.
                cmdAbtEdit.Enabled = Not (AbtIDObjectDependend = -1) And m_SecPolicy.AllowRead
                Belegungsmanagement.BELDataProvider.Instance.PublishAllInt(DVersIDs, CInt(cmbGBelegVersion.SelectedValue), AllowReadD, m_SecPolicy.GroupLevel, True, "")
                ' The null-conditional call notifies the script handler only when one is
                ' registered.
                BelMan_Service.Beleg_AP_ScriptHandler?.OnXmlDocChanged(XMLDocument.XMLDoc.CurrentXMLDoc, m_dssql, AllowWriteD, DVersIDs)
            Else
                cmbAbteilung.DataSource = Nothing
                cmbAbteilung.ValueMember = String.Empty
                cmbAbteilung.DisplayMember = String.Empty
                cmbAbteilung.Text = "keine Datenquelle oder keine Objekte in der Zeichung!"
                CloseAllEdits()
                CheckRights()
                ApplyRights()
            End If
        Else
            cmbAbteilung.DataSource = Nothing
            cmbAbteilung.ValueMember = String.Empty
            cmbAbteilung.DisplayMember = String.Empty
            cmbAbteilung.Text = "keine Datenquelle oder keine Objekte in der Zeichung!"
            CloseAllEdits()
            CheckRights()
            ApplyRights()
        End If
        m_EnableEvents = True
        ' The auto-open happens only when both combos have items, which guards the Items(0)
        ' access.
        If UseRaumZuwML AndAlso cmbAbteilung.Items.Count > 0 AndAlso cmbObjekt.Items.Count > 0 Then
            cmbAbteilung.SelectedItem = cmbAbteilung.Items?(0)
            cmbObjekt.SelectedItem = cmbObjekt.Items?(0)
            cmdRaumZuw_Click(cmdRaumZuw, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Every label and panel is hidden first, then the one matching Err is shown, so exactly one
    ''' state is visible at a time.
    ''' </summary>
    Private Sub ShowScreen(ByVal Err As ErrScreenEnum)
        MyBase.SuspendLayout()
        lblNoDataSource.Visible = False
        lblNoDrawing.Visible = False
        lblNoKeyData.Visible = False
        panMain.Visible = False
        cmdReloadDataSources.Visible = False
        Try
            Select Case Err
                Case ErrScreenEnum.NoError
                    panMain.Visible = True
                    ' For example, with a Height of 600 and a top panel 40 high, panMain gets Top
                    ' 42 and Height 558.
                    panMain.Top = panTop.Height + 2
                    panMain.Width = MyBase.Width
                    panMain.Height = MyBase.Height - panTop.Height - 2
                Case ErrScreenEnum.NoDataSource
                    lblNoDataSource.Visible = True
                    ' Only the missing-data-source screen offers the reload button, because the
                    ' other states come from the drawing.
                    cmdReloadDataSources.Visible = True
                Case ErrScreenEnum.NoDrawing
                    lblNoDrawing.Visible = True
                Case ErrScreenEnum.NoKeys
                    lblNoKeyData.Visible = True
            End Select
        Catch ex As Exception
            MyBase.ResumeLayout()
        End Try
        MyBase.ResumeLayout()
    End Sub

    Private Sub BelegMan_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Each label is centred horizontally with its top at half height; for example, a width of
        ' 800 and a label width of 200 give x = 300.
        lblNoDataSource.Location = New System.Drawing.Point(CInt(MyBase.Width / 2 - lblNoDataSource.Width / 2), CInt(MyBase.Height / 2))
        lblNoDrawing.Location = New System.Drawing.Point(CInt(MyBase.Width / 2 - lblNoDrawing.Width / 2), CInt(MyBase.Height / 2))
        lblNoKeyData.Location = New System.Drawing.Point(CInt(MyBase.Width / 2 - lblNoKeyData.Width / 2), CInt(MyBase.Height / 2))
    End Sub

    ''' <summary>
    ''' Any exception returns False without calling ShowScreen, so the screen keeps its previous
    ''' state.
    ''' </summary>
    Private Function CheckDataSources() As Boolean
        Try
            If XMLProject.ActiveProject.GetDataSource(SQL_DS_Name) IsNot Nothing Then
                m_dssql = XMLProject.ActiveProject.GetDataSource(SQL_DS_Name)
                ShowScreen(ErrScreenEnum.NoError)
                Return True
            End If
            ShowScreen(ErrScreenEnum.NoDataSource)
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Success depends only on the SQL IN list of object IDs being non-empty. Only the first site
    ''' ID is used, and if none is found m_DrawingLiegId is empty.
    ''' </summary>
    Private Function CheckDrawingKeys() As Boolean
        Try
            ' The SQL IN list and the array come from separate calls, so only the IN list decides
            ' the result.
            Dim objIdsSQL As String = ObjectKeyProvider.GetObjIds_FromROOMs_SQLIn()
            Dim liegIds() As String = ObjectKeyProvider.GetLiegIds_FromROOMs_Arr()
            m_DrawingLiegId = String.Empty
            If liegIds IsNot Nothing AndAlso liegIds.Length > 0 Then
                m_DrawingLiegId = liegIds(0)
            End If
            m_DrawingObjIds = ObjectKeyProvider.GetObjIds_FromROOMs_Arr()
            m_DrawingObjIdsSQL = objIdsSQL
            If objIdsSQL <> String.Empty Then
                ShowScreen(ErrScreenEnum.NoError)
                Return True
            End If
            ShowScreen(ErrScreenEnum.NoKeys)
            Return False
        Catch ex As Exception
            ShowScreen(ErrScreenEnum.NoKeys)
            Return False
        End Try
    End Function

    Private Sub CheckRights()
        ' VB compares Nothing equal to String.Empty, so an unset site ID also takes the global
        ' branch.
        If m_DrawingLiegId <> String.Empty Then
            m_SecPolicy = SecProvider.GetInheritedSecPolicyProjectDependend(ProvidedName, m_DrawingLiegId)
            m_SecPolicyBest = SecProvider.GetInheritedSecPolicyProjectDependend(ProvNameBestand, m_DrawingLiegId)
            m_SecPolicyPlan = SecProvider.GetInheritedSecPolicyProjectDependend(ProvNamePlanung, m_DrawingLiegId)
            m_SecPolicyVers = SecProvider.GetInheritedSecPolicyProjectDependend(ProvNameVersVW, m_DrawingLiegId)
            m_Log.Debug("SecPolicy: " & m_SecPolicy.ToString())
            m_Log.Debug("SecPolicyBest: " & m_SecPolicyBest.ToString())
            m_Log.Debug("SecPolicyPlan: " & m_SecPolicyPlan.ToString())
            m_Log.Debug("SecPolicyVers: " & m_SecPolicyVers.ToString())
            If Belegungsmanagement.BELDataProvider.Instance IsNot Nothing Then
                ' The data provider singleton gets the general policy only when it already exists.
                Belegungsmanagement.BELDataProvider.Instance.SecPol = m_SecPolicy
            End If
            cmbAbteilung.Enabled = m_SecPolicy.AllowRead
            ' The department list button is enabled for GroupLevel 100 or lower; for example, 100
            ' enables it and 101 disables it.
            cmdAbtList.Enabled = m_SecPolicy.GroupLevel <= 100
            cmdGrobBelegung.Enabled = m_SecPolicy.AllowRead
            cmbGBelegVersion.Enabled = m_SecPolicyPlan.AllowRead
            cmbDBelegVersion.Enabled = m_SecPolicyPlan.AllowRead
            ' Version management opens with write rights on either planning or version management.
            cmdVersion.Enabled = m_SecPolicyPlan.AllowWrite Or m_SecPolicyVers.AllowWrite
        Else
            ' Without a site, the general policy is requested without a project and the others
            ' with an empty project ID; all selection controls are disabled.
            m_SecPolicy = SecProvider.GetInheritedSecPolicy(ProvidedName)
            m_SecPolicyBest = SecProvider.GetInheritedSecPolicyProjectDependend(ProvNameBestand, "")
            m_SecPolicyPlan = SecProvider.GetInheritedSecPolicyProjectDependend(ProvNamePlanung, "")
            m_SecPolicyVers = SecProvider.GetInheritedSecPolicyProjectDependend(ProvNameVersVW, "")
            cmbAbteilung.Enabled = False
            cmdAbtEdit.Enabled = False
            cmdRaumZuw.Enabled = False
            cmdAbtList.Enabled = False
            cmdGrobBelegung.Enabled = False
            cmbGBelegVersion.Enabled = False
            cmbDBelegVersion.Enabled = False
            cmdVersion.Enabled = False
            chkAbt.Enabled = False
            cmbObjekt.Enabled = False
        End If
        If SecProvider.CurrentUser IsNot Nothing Then
            m_UID = SecProvider.CurrentUser.ID
        End If
    End Sub

End Class
