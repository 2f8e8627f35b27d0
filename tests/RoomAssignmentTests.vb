Imports System.Reflection
Imports GarlaRen
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects

''' <summary>
''' The single-line room assignment (ucRaumZuw) that BelegMan opens with "Räume zuweisen" while
''' RKVView.BelegMan.MultiLineRaumZuw is off. Drops, clicks and context menus reach the control through the grid's own
''' On... methods, as a user's input does; a dragged person is the person list's row, as BelegMan's DoDragDrop sends it.
''' </summary>
Public Class RoomAssignmentTests

    Private Const Room3 As String = "900001-001-E00-003"
    ''' <summary>KeyState bits of a drag: Shift, Ctrl, Alt.</summary>
    Private Const Shift As Integer = 4, Ctrl As Integer = 8, Alt As Integer = 32

    Private m_Ds As TORTERIODataSource
    Private m_PlugIn As BelegMan
    Private ReadOnly m_Handled As New HashSet(Of Form)

#Region "Helpers"

    ''' <summary>
    ''' The test site plus: a second department "Einkauf" (ID 2), the room type "Gruppenbüro" (ID 3, 4 desks, 40 m²),
    ''' Nina (0000003) in the department without a room (0-0), the rough version's VERSION differing from its ID;
    ''' then what prepare adds; BelegMan shown with department 1 and its "Räume zuweisen" clicked.
    ''' </summary>
    Private Function Open(Optional ByVal prepare As Action(Of TORTERIODataSource) = Nothing, Optional ByVal settingsXml As String = Nothing) As ucRaumZuw
        m_Ds = TestHost.Reset(settingsXml)
        TestHost.MakeSite(m_Ds)
        TestHost.Insert(m_Ds, "T_FM_ABTEILUNG", "ID", 2, "NAME", "Einkauf", "NAME_KURZ", "EK", "NAME_LANG", "Einkauf", "KOPF", 2, "RKV_ID", TestHost.ObjId, "FILTER_DSTNRK", "'4711'")
        TestHost.Insert(m_Ds, "T_FM_RAUMTYP", "ID", 3, "NAME", "Gruppenbüro", "KOPF", 4, "M2", 40)
        m_Ds.ExcecuteNonQuery("SELECT setval(pg_get_serial_sequence('dbo.t_fm_raumtyp', 'id'), 3)")
        m_Ds.ExcecuteNonQuery("UPDATE T_FM_VERSION SET VERSION = 7 WHERE ID = 1")
        AddDesk(m_Ds, 0, 0, "0000003", "Neu, Nina")
        If prepare IsNot Nothing Then prepare(m_Ds)
        m_PlugIn = TestHost.ShowPlugIn(m_Ds)
        m_PlugIn.cmbAbteilung.SelectedValue = 1
        m_PlugIn.cmdRaumZuw.PerformClick()
        Return Current()
    End Function

    Private Function Current() As ucRaumZuw
        Application.DoEvents()
        Return m_PlugIn.splMain.Panel2.Controls.OfType(Of ucRaumZuw)().Single()
    End Function

    ''' <summary>A row of the detailed version 2 in object 900001-001 (department abt, office code 4711).</summary>
    Private Shared Sub AddDesk(ByVal ds As TORTERIODataSource, ByVal raumnr As Integer, ByVal desk As Integer, ByVal pnr As String, ByVal ident As String,
                               Optional ByVal abt As Integer = 1, Optional ByVal ipaPnr As String = Nothing)
        TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 2, "ABT_ID", abt, "PNR", pnr, "DVERNR", "1", "IDENT", ident, "APFREI", False,
                        "RAUMNR", raumnr, "DESK", desk, "IPA_PNR", If(ipaPnr, pnr), "IPA_DVERNR", "1", "IPA_DSTNRK", "4711", "IPA_DSTNRZK", "4711",
                        "RKV_ID", TestHost.ObjId, "RKV_LEN", 10)
    End Sub

    ''' <summary>Room 3 (door E.003) in the drawing and, as room number 3 of type Gruppenbüro, in the occupancy.</summary>
    Private Shared Sub AddRoom3(ByVal ds As TORTERIODataSource)
        TestHost.Insert(ds, "QRR_RAUM", "RKV_ID", Room3, "TUERSNR", "E.003", "RAUMBUCHNUMMER", "R-3", "NUTZUNG", "Besprechung", "FLAECHE", 40)
        TestHost.Insert(ds, "T_FM_BELEGPERS_RAUM", "VERSION_ID", 2, "RAUMNR", 3, "RAUMTYP", 3, "RKV_ID", Room3)
    End Sub

    Private Function Value(ByVal sql As String, ByVal ParamArray pairs() As Object) As Object
        Return TestHost.Scalar(m_Ds, sql, pairs)
    End Function

    ''' <summary>Room-desk of a person's row(s) in version 2, e.g. "0-0,2-1".</summary>
    Private Function DesksOf(ByVal pnr As String) As String
        Return CStr(Value("SELECT string_agg(RAUMNR || '-' || DESK, ',' ORDER BY RAUMNR, DESK) FROM T_FM_BELEGPERS WHERE VERSION_ID = 2 AND PNR = @p AND APFREI = false", "@p", pnr))
    End Function

    ''' <summary>The list as shown: "desk person" per row.</summary>
    Private Shared Function Shown(ByVal uc As ucRaumZuw) As String()
        Return uc.dgRaum.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(uc.colAPlatz.Name).Value) & " " & CStr(r.Cells(uc.colMit.Name).Value)).ToArray()
    End Function

    Private Shared Function RowOf(ByVal uc As ucRaumZuw, ByVal ident As String) As Integer
        Return Array.FindIndex(Shown(uc), Function(s) s.Contains(" " & ident))
    End Function

    ''' <summary>Calls a protected On... method of a control, as the control does on user input.</summary>
    Private Shared Sub Raise(ByVal ctl As Object, ByVal method As String, ByVal e As EventArgs)
        ctl.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(ctl, {e})
        Application.DoEvents()
    End Sub

    ''' <summary>Screen point in the person cell of a list row; below the rows for -1.</summary>
    Private Shared Function PointAt(ByVal uc As ucRaumZuw, ByVal row As Integer) As Drawing.Point
        If row < 0 Then Return uc.dgRaum.PointToScreen(New Drawing.Point(20, uc.dgRaum.ClientSize.Height - 5))
        Dim r As Drawing.Rectangle = uc.dgRaum.GetCellDisplayRectangle(uc.colMit.Index, row, False)
        Return uc.dgRaum.PointToScreen(New Drawing.Point(r.X + r.Width \ 2, r.Y + r.Height \ 2))
    End Function

    ''' <summary>A drag entering the list and dropped on a row (-1: below the rows), with the keys held.</summary>
    Private Shared Sub Drop(ByVal uc As ucRaumZuw, ByVal dragged As DataRow, ByVal row As Integer, ByVal keys As Integer, ByVal effect As DragDropEffects)
        Dim data As New DataObject(dragged)
        Dim p As Drawing.Point = PointAt(uc, row)
        Raise(uc.dgRaum, "OnDragEnter", New DragEventArgs(data, keys, p.X, p.Y, effect, DragDropEffects.None))
        Raise(uc.dgRaum, "OnDragDrop", New DragEventArgs(data, keys, p.X, p.Y, effect, effect))
    End Sub

    ''' <summary>A person dragged from BelegMan's person list (the row its DoDragDrop sends) onto the list.</summary>
    Private Sub DropPerson(ByVal uc As ucRaumZuw, ByVal pnr As String, ByVal row As Integer, Optional ByVal keys As Integer = 0)
        Dim person As DataRow = m_PlugIn.dgPersList.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.Tag, DataRow)).
            Single(Function(t) t IsNot Nothing AndAlso Not IsDBNull(t("ABT_ID")) AndAlso t("PNR").ToString() = pnr)
        Drop(uc, person, row, keys, DragDropEffects.Link)
    End Sub

    ''' <summary>The context menu of a list row (right click on the person cell).</summary>
    Private Shared Function ContextMenu(ByVal uc As ucRaumZuw, ByVal row As Integer) As ContextMenuStrip
        Dim e As New DataGridViewCellContextMenuStripNeededEventArgs(uc.colMit.Index, row)
        Raise(uc.dgRaum, "OnCellContextMenuStripNeeded", e)
        Return e.ContextMenuStrip
    End Function

    ''' <summary>Clicks the named item of a list row's context menu.</summary>
    Private Shared Sub ClickMenu(ByVal uc As ucRaumZuw, ByVal row As Integer, ByVal item As String)
        uc.dgRaum.Rows(row).Selected = True
        Dim menu As ContextMenuStrip = ContextMenu(uc, row)
        Dim mi As ToolStripItem = menu.Items.Find(item, True).Single()
        If mi.Owner Is menu Then
            Raise(menu, "OnItemClicked", New ToolStripItemClickedEventArgs(mi))
        Else
            Raise(mi.OwnerItem, "OnDropDownItemClicked", New ToolStripItemClickedEventArgs(mi))
        End If
    End Sub

    Private Shared Sub SelectInDrawing(ByVal rkvId As String)
        XMLDoc.CurrentXMLDoc.GraphDoc.DeselectObjects()
        CType(XMLDoc.CurrentXMLDoc.GraphDoc.GraphObjects(rkvId), ISHGBase).SelectMe(True)
    End Sub

    ''' <summary>Handles each modal form once (the dialog timer offers it again on every tick).</summary>
    Private Sub OnDialog(ByVal handle As Action(Of Form))
        m_Handled.Clear()
        TestHost.OnDialog = Sub(f)
                                If m_Handled.Add(f) Then f.BeginInvoke(Sub() handle(f))
                            End Sub
    End Sub

#End Region

    <Fact>
    Public Sub Explore()
        Dim uc As ucRaumZuw = Open()
        Console.WriteLine(String.Join(vbLf, Shown(uc)))
        Console.WriteLine("pers " & m_PlugIn.dgPersList.Rows.Count & " " & LogHandler.LastError)
    End Sub

End Class
