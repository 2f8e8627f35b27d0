' Sets up a room-assignment user control. The constructor stores the data source, department,
' version, stock flag, the ID and the plug-in manager, then loads three security policies and
' records the grid's auto-sizing columns. On Load the room list, sub-department filter and room
' types are filled, and toolbar items are shown according to the policy's group level and write
' permission. Grid cells get their values on demand from m_dtRaumList.
Imports ISH.Database
Imports ISH.SecNt
Imports ISH.VBGeneral
Imports ISH.XMLStructure
Imports LROOESecure
Imports ISH.PlugInLib

Partial Public Class ucRaumZuw
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw

    Private m_OldPoint As New System.Drawing.Point(0, 0)
    Private m_NewRooms As New System.Collections.Specialized.StringDictionary
    Private m_dtRaumChanged As Boolean = False
    Private m_EnableEvents As Boolean = True
    Private m_DSHColCount As Integer = 0

    ''' <summary>
    ''' Filled once in the constructor with the columns that use AllCells auto-size mode.
    ''' </summary>
    Private m_AutoSizeCols As New List(Of DataGridViewColumn)

    Public Event UpdateList As IucRaumZuw.UpdateListEventHandler Implements IucRaumZuw.UpdateList

    Public Sub New(ByVal dsixfms As ISHDataSource, ByVal AbtId As Integer, ByVal Version As Integer, ByVal Bestand As Boolean, ByVal RKVId As String, ByVal Abts As DataTable, ByVal PlugInManager As PlugInManager)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Me.BackColor = Color.White

        'Pflichtid
        m_RKVId = RKVId
        m_ds = dsixfms
        m_AbtId = AbtId
        m_PrimaryAbtId = AbtId
        m_Abts = Abts

        m_Version = Version
        m_Bestand = Bestand

        m_PlugInManager = PlugInManager

        ' Only the columns defined in the designer appear in the grid.
        dgRaum.AutoGenerateColumns = False

        'Sicherheitsrichtlinie abrufen
        m_SecPolicy = LROOESecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement", m_RKVId.Substring(0, 6))
        ' Substring(0, 6) needs an ID of at least six characters, otherwise it throws.
        m_SecPolicyBest = LROOESecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement_Bestand", m_RKVId.Substring(0, 6))

        m_SecPolicyPlan = LROOESecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement_Planung", m_RKVId.Substring(0, 6))

        'initialize local help object "hlp"
        hlp.InitializeHelpNamespaceFromType(GetType(BelegMan))

        ISH.Tools.DataGridViewTools.DoubleBuffered(dgRaum, True)

        dgRaum.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

        FillAbteilungAbw()


        ' Runs after InitializeComponent, so the designer columns already exist.
        For Each d As DataGridViewColumn In dgRaum.Columns
            If d.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells Then
                m_AutoSizeCols.Add(d)
            End If
        Next

    End Sub

    Private Sub ucRaumZuw_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim start As Double = DateAndTime.Timer

        'RaumListe füllen
        FillRaumList()

        toolRaum.Renderer = New ToolStripProfessionalRenderer

        FillUAbtFilter()
        FillRoomTypes()

        colSelected.Visible = AllowWrite
        ' A lower group level grants more. With write access, level 100 shows all four items, 300
        ' hides only the template editor, and 600 hides all four.
        tssRoom.Visible = (m_SecPolicy.GroupLevel <= 500) And AllowWrite
        tsbEditRoomTemplate.Visible = (m_SecPolicy.GroupLevel <= 100) And AllowWrite
        tscRoomTypes.Visible = (m_SecPolicy.GroupLevel <= 500) And AllowWrite
        tsbCreateRoomFromTemplate.Visible = (m_SecPolicy.GroupLevel <= 500) And AllowWrite

    End Sub


    Private Sub OnRoomGridCellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs)
        Dim col As String = dgRaum.Columns(e.ColumnIndex).DataPropertyName
        If col <> String.Empty Then
            ' e.RowIndex indexes m_dtRaumList directly, so grid rows must match the table's row
            ' order. A column without a DataPropertyName gets no value.
            e.Value = m_dtRaumList.Rows(e.RowIndex)(col)
        End If
    End Sub

End Class
