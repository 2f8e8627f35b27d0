''' <summary>
''' The host's window: the plug-in on the left; on the right the site field with "Zeichnung laden", the drawing's
''' rooms (checked rooms become the drawing's selection), the host's info panel and the data the plug-in published to
''' the host. The status line shows the help topic and the person the plug-in asks the host to show.
''' </summary>
Public Class MainForm
    Inherits Form

    Private m_Doc As XMLDoc
    Private ReadOnly m_PlugIn As GarlaRen.BelegMan
    Private ReadOnly m_Rooms As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private ReadOnly m_Published As New TreeView With {.Dock = DockStyle.Fill}
    Private ReadOnly m_RefreshPublished As New Timer With {.Interval = 500}
    Private ReadOnly m_Site As New TextBox With {.Width = 80}
    Private ReadOnly m_Title As String
    Private ReadOnly m_Status As New ToolStripStatusLabel()

    Public Sub New(ByVal doc As XMLDoc, ByVal title As String, ByVal liegId As String)
        m_Doc = doc
        m_Title = title
        m_Site.Text = liegId
        ShowTitle()
        Size = New Size(1550, 950)
        m_PlugIn = DemoHost.StartPlugIn(Me, doc)
        Controls.Add(m_PlugIn)
        m_PlugIn.BringToFront()

        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        tabs.TabPages.Add("rooms", "Räume der Zeichnung")
        tabs.TabPages("rooms").Controls.Add(m_Rooms)
        tabs.TabPages.Add("published", "Veröffentlichte Daten")
        tabs.TabPages("published").Controls.Add(m_Published)
        Dim search As New SearchPanel With {.Dock = DockStyle.Fill}
        tabs.TabPages.Add("search", "Suche")
        tabs.TabPages("search").Controls.Add(search)
        AddHandler search.LinkChosen, AddressOf SelectElement
        tabs.TabPages.Add("drawing", "Zeichnung")
        tabs.TabPages("drawing").Controls.Add(New DrawingView With {.Dock = DockStyle.Fill})
        Dim info As TabControl = PlugInManager.Instance.InfoPanel
        info.Dock = DockStyle.Bottom
        info.Height = 330
        Dim right As New Panel With {.Dock = DockStyle.Right, .Width = 520}
        right.Controls.Add(tabs)
        right.Controls.Add(info)
        Dim load As New Button With {.Text = "Zeichnung laden", .AutoSize = True}
        AddHandler load.Click, AddressOf LoadDrawing
        Dim siteBar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        siteBar.Controls.AddRange({New Label With {.Text = "Liegenschaft:", .AutoSize = True, .Anchor = AnchorStyles.Left}, m_Site, load})
        right.Controls.Add(siteBar)
        Controls.Add(right)
        Dim status As New StatusStrip()
        status.Items.Add(m_Status)
        Controls.Add(status)

        FillRooms()
        AddHandler m_Rooms.ItemCheck, AddressOf RoomChecked
        AddHandler PlugInManager.Instance.ZoomRequested, AddressOf SelectElement
        AddHandler PlugInManager.Instance.HelpRequested, Sub(topic) m_Status.Text = "Hilfe: " & topic
        AddHandler PlugInManager.PluginSwitch.PersonRequested, Sub(pnr, dvernr, ausgetreten) m_Status.Text = "Personaldatenverwaltung: PNR " & pnr & ", DVERNR " & dvernr
        AddHandler PlugInManager.Instance.InformationPublished, Sub() m_RefreshPublished.Start()
        AddHandler m_RefreshPublished.Tick, AddressOf ShowPublished
    End Sub

    Private Sub FillRooms()
        m_Rooms.Items.Clear()
        For Each obj As ISHGBase In m_Doc.GraphDoc.GraphObjects
            If obj.GewerkID = 49 Then m_Rooms.Items.Add(obj.RKVId)
        Next
    End Sub

    ''' <summary>
    ''' "Zeichnung laden": the host opens the drawing of the site in the field, asks the registered element data
    ''' providers to publish for it and tells the plug-in that the drawing changed. What was published for the previous
    ''' drawing is dropped first.
    ''' </summary>
    Private Sub LoadDrawing(ByVal sender As Object, ByVal e As EventArgs)
        m_Doc = DemoHost.BuildDrawing(DemoHost.OpenDataSource(), m_Site.Text.Trim())
        FillRooms()
        PlugInManager.Instance.Published("GarlaRen.LROOEDataCollector").Clear()
        m_RefreshPublished.Start()
        For Each provider As IElementsDataProvider In PlugInManager.Instance.ElementsDataProviders.Values
            If provider.SupportsPulishAll Then provider.PublishAll(m_Doc)
        Next
        m_PlugIn.XMLDocChanged(m_Doc)
        ShowTitle()
    End Sub

    Private Sub ShowTitle()
        Text = "GarlaRen Beispiel-Host - " & m_Title & " - Liegenschaft " & m_Site.Text.Trim()
    End Sub

    Private Sub RoomChecked(ByVal sender As Object, ByVal e As ItemCheckEventArgs)
        Dim rooms As New List(Of String)(m_Rooms.CheckedItems.Cast(Of String)())
        Dim room As String = CStr(m_Rooms.Items(e.Index))
        If e.NewValue = CheckState.Checked Then rooms.Add(room) Else rooms.Remove(room)
        DemoHost.SelectRooms(m_Doc, m_PlugIn, rooms)
    End Sub

    ''' <summary>
    ''' A search link or the plug-in's "Gehe zu Raum" selects the room (or the desk's room) in the drawing, as the host
    ''' navigates to it. A key that is no room of the drawing (a desk position's id) changes nothing.
    ''' </summary>
    Private Sub SelectElement(ByVal rkvId As String)
        If Not m_Rooms.Items.Cast(Of String)().Any(Function(room) rkvId.StartsWith(room)) Then Return
        For i As Integer = 0 To m_Rooms.Items.Count - 1
            m_Rooms.SetItemChecked(i, rkvId.StartsWith(CStr(m_Rooms.Items(i))))
        Next
    End Sub

    Private Sub ShowPublished(ByVal sender As Object, ByVal e As EventArgs)
        m_RefreshPublished.Stop()
        m_Published.BeginUpdate()
        m_Published.Nodes.Clear()
        For Each receiver As String In New String() {"GarlaRen.LROOEDataCollector"}
            For Each publisher In PlugInManager.Instance.Published(receiver)
                Dim pubNode As TreeNode = m_Published.Nodes.Add(publisher.Key & " (" & publisher.Value.Count & ")")
                For Each entry In publisher.Value
                    Dim keyNode As TreeNode = pubNode.Nodes.Add(entry.Key)
                    Dim values = TryCast(entry.Value, IDictionary(Of String, PropertyValue))
                    If values Is Nothing Then Continue For
                    For Each prop In values
                        keyNode.Nodes.Add(prop.Key & " = " & Convert.ToString(prop.Value.Value))
                    Next
                Next
            Next
        Next
        m_Published.EndUpdate()
    End Sub

End Class
