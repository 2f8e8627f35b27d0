''' <summary>
''' The host's window: the plug-in on the left; on the right the drawing's rooms (checked rooms become the drawing's
''' selection), the host's info panel and the data the plug-in published to the host.
''' </summary>
Public Class MainForm
    Inherits Form

    Private ReadOnly m_Doc As XMLDoc
    Private ReadOnly m_PlugIn As GarlaRen.BelegMan
    Private ReadOnly m_Rooms As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private ReadOnly m_Published As New TreeView With {.Dock = DockStyle.Fill}
    Private ReadOnly m_RefreshPublished As New Timer With {.Interval = 500}

    Public Sub New(ByVal doc As XMLDoc, ByVal title As String)
        m_Doc = doc
        Text = "GarlaRen Beispiel-Host - " & title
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
        Controls.Add(right)

        For Each obj As ISHGBase In doc.GraphDoc.GraphObjects
            If obj.GewerkID = 49 Then m_Rooms.Items.Add(obj.RKVId)
        Next
        AddHandler m_Rooms.ItemCheck, AddressOf RoomChecked
        AddHandler PlugInManager.Instance.InformationPublished, Sub() m_RefreshPublished.Start()
        AddHandler m_RefreshPublished.Tick, AddressOf ShowPublished
    End Sub

    Private Sub RoomChecked(ByVal sender As Object, ByVal e As ItemCheckEventArgs)
        Dim rooms As New List(Of String)(m_Rooms.CheckedItems.Cast(Of String)())
        Dim room As String = CStr(m_Rooms.Items(e.Index))
        If e.NewValue = CheckState.Checked Then rooms.Add(room) Else rooms.Remove(room)
        DemoHost.SelectRooms(m_Doc, m_PlugIn, rooms)
    End Sub

    ''' <summary>A search link selects the room (or the desk's room) in the drawing, as the host navigates to it.</summary>
    Private Sub SelectElement(ByVal rkvId As String)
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
