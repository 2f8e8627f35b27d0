Imports System.Reflection
Imports GarlaRen
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects

''' <summary>
''' The single-line room assignment (ucRaumZuw) that BelegMan opens with "Räume zuweisen" while
''' RKVView.BelegMan.MultiLineRaumZuw is off. Drops, clicks and context menus reach the control through the grid's own
''' On... methods, as a user's input does; a dragged person is the person list's row, as BelegMan's DoDragDrop sends it.
''' </summary>
Public Class RoomAssignmentTests

    ''' <summary>
    ''' RKV id that ties the drawing's room row to room number 3's occupancy row. Appending "-7"
    ''' gives the id of a desk inside that room in the drawing-link test.
    ''' </summary>
    Private Const Room3 As String = "900001-001-E00-003"
    ''' <summary>KeyState bits of a drag: Shift, Ctrl, Alt.</summary>
    Private Const Shift As Integer = 4, Ctrl As Integer = 8, Alt As Integer = 32

    ''' <summary>
    ''' Open rebuilds this for every test. Value and DesksOf query it after the control has written,
    ''' so assertions read the stored state rather than the grid.
    ''' </summary>
    Private m_Ds As TORTERIODataSource
    ''' <summary>
    ''' The BelegMan shown by Open. Current finds the assignment control in its splMain.Panel2, and
    ''' DropPerson takes dragged rows from its dgPersList.
    ''' </summary>
    Private m_PlugIn As BelegMan
    ''' <summary>
    ''' Forms already passed to a dialog handler. OnDialog clears this set whenever it installs a
    ''' new handler, so each handler starts with no form marked.
    ''' </summary>
    Private ReadOnly m_Handled As New HashSet(Of Form)

#Region "Helpers"

    ''' <summary>
    ''' The test site plus: a second department "Einkauf" (ID 2), the room type "Gruppenbüro" (ID 3, 4 desks, 40 m²),
    ''' Nina (0000003) in the department without a room (0-0), the rough version's VERSION differing from its ID;
    ''' then what prepare adds; BelegMan shown with department 1 and its "Räume zuweisen" clicked.
    ''' </summary>
    Private Function Open(Optional ByVal prepare As Action(Of TORTERIODataSource) = Nothing, Optional ByVal settingsXml As String = Nothing) As ucRaumZuw
        ' settingsXml is passed only to Reset. ContextMenuWithoutWriteRightsOffersNoDeletion uses
        ' it to run with write rights off.
        m_Ds = TestHost.Reset(settingsXml)
        TestHost.MakeSite(m_Ds)
        TestHost.Insert(m_Ds, "T_FM_ABTEILUNG", "NAME", "Einkauf", "NAME_KURZ", "EK", "NAME_LANG", "Einkauf", "KOPF", 2, "RKV_ID", TestHost.ObjId, "FILTER_DSTNRK", "'4711'")
        TestHost.Insert(m_Ds, "T_FM_RAUMTYP", "NAME", "Gruppenbüro", "KOPF", 4, "M2", 40)
        ' Gives the version row with ID 1 a VERSION of 7, so that row's VERSION and ID no longer
        ' coincide. The rough-occupancy test inserts T_FM_BELEGFLAECHE with VERS_ID 1.
        m_Ds.ExcecuteNonQuery("UPDATE T_FM_VERSION SET VERSION = 7 WHERE ID = 1")
        ' Room 0, desk 0 is how an unassigned person is stored, so DesksOf returns "0-0" for
        ' 0000003 until a drop places them.
        AddDesk(m_Ds, 0, 0, "0000003", "Neu, Nina")
        ' prepare runs before the NULL update below and before BelegMan loads, so the rows it
        ' inserts are normalised and shown like the site's own.
        If prepare IsNot Nothing Then prepare(m_Ds)
        ' the person list (LIKE on UABTEILUNG) shows rows with a sub-department text only
        m_Ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET UABTEILUNG = '' WHERE UABTEILUNG IS NULL")
        ' The order matters: the department is chosen before the click, and the click creates the
        ' control that Current then fetches.
        m_PlugIn = TestHost.ShowPlugIn(m_Ds)
        m_PlugIn.cmbAbteilung.SelectedValue = 1
        m_PlugIn.cmdRaumZuw.PerformClick()
        Return Current()
    End Function

    Private Function Current() As ucRaumZuw
        ' Pumps pending messages so that work posted during the click or a list rebuild has run
        ' before the panel is searched.
        Application.DoEvents()
        ' Single throws unless exactly one assignment control sits in the panel.
        Return m_PlugIn.splMain.Panel2.Controls.OfType(Of ucRaumZuw)().Single()
    End Function

    ''' <summary>A row of the detailed version 2 in object 900001-001 (department abt, office code 4711).</summary>
    Private Shared Sub AddDesk(ByVal ds As TORTERIODataSource, ByVal raumnr As Integer, ByVal desk As Integer, ByVal pnr As String, ByVal ident As String,
                               Optional ByVal abt As Integer = 1, Optional ByVal ipaPnr As String = Nothing)
        ' Every row goes into version 2 as an occupied desk (APFREI False) with office codes 4711,
        ' matching Einkauf's FILTER_DSTNRK. IPA_PNR repeats pnr unless ipaPnr is given, e.g.
        ' "0000099".
        TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 2, "ABT_ID", abt, "PNR", pnr, "DVERNR", "1", "IDENT", ident, "APFREI", False,
                        "RAUMNR", raumnr, "DESK", desk, "IPA_PNR", If(ipaPnr, pnr), "IPA_DVERNR", "1", "IPA_DSTNRK", "4711", "IPA_DSTNRZK", "4711",
                        "RKV_ID", TestHost.ObjId, "RKV_LEN", 10)
    End Sub

    ''' <summary>Room 3 (door E.003) in the drawing and, as room number 3 of type Gruppenbüro, in the occupancy.</summary>
    Private Shared Sub AddRoom3(ByVal ds As TORTERIODataSource)
        ' Drawing row and occupancy row share the same RKV_ID. RAUMTYP 3 is the four-desk type
        ' Open inserts, which is why the Shift drop onto room 3 succeeds.
        TestHost.Insert(ds, "QRR_RAUM", "RKV_ID", Room3, "TUERSNR", "E.003", "RAUMBUCHNUMMER", "R-3", "NUTZUNG", "Besprechung", "FLAECHE", 40)
        TestHost.Insert(ds, "T_FM_BELEGPERS_RAUM", "VERSION_ID", 2, "RAUMNR", 3, "RAUMTYP", 3, "RKV_ID", Room3)
    End Sub

    Private Function Value(ByVal sql As String, ByVal ParamArray pairs() As Object) As Object
        Return TestHost.Scalar(m_Ds, sql, pairs)
    End Function

    ''' <summary>Room-desk of a person's row(s) in version 2, e.g. "0-0,2-1".</summary>
    Private Function DesksOf(ByVal pnr As String) As String
        ' Aggregates only occupied rows (APFREI = false) of version 2, ordered by room and then
        ' desk. A person on 2-1 who also has an unassigned row gives "0-0,2-1" whatever the
        ' insertion order.
        Return CStr(Value("SELECT string_agg(RAUMNR || '-' || DESK, ',' ORDER BY RAUMNR, DESK) FROM T_FM_BELEGPERS WHERE VERSION_ID = 2 AND PNR = @p AND APFREI = false", "@p", pnr))
    End Function

    ''' <summary>The list as shown: "desk person" per row.</summary>
    Private Shared Function Shown(ByVal uc As ucRaumZuw) As String()
        ' Reads the displayed cells in grid order, so the result reflects sorting and filtering.
        ' This is why the colour test sorts the strings before comparing.
        Return uc.dgRaum.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(uc.colAPlatz.Name).Value) & " " & CStr(r.Cells(uc.colMit.Name).Value)).ToArray()
    End Function

    ''' <summary>The first list row showing the text (a name, or a desk as "2-1 ").</summary>
    Private Shared Function RowOf(ByVal uc As ucRaumZuw, ByVal text As String) As Integer
        ' Contains matches anywhere in a line, so "2-1 " with its space matches desk 2-1 but not
        ' "2-10". A text found nowhere gives -1, which PointAt and Drop treat as a point below the
        ' rows.
        Return Array.FindIndex(Shown(uc), Function(s) s.Contains(text))
    End Function

    ''' <summary>Calls a protected On... method of a control, as the control does on user input.</summary>
    Private Shared Sub Raise(ByVal ctl As Object, ByVal method As String, ByVal e As EventArgs)
        ' The overload is looked up by the exact runtime type of e, so the args must be of the
        ' very type the On... method declares. DoEvents then lets posted follow-up work finish
        ' before the test asserts.
        ctl.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(ctl, {e})
        Application.DoEvents()
    End Sub

    ''' <summary>Screen point in the person cell of a list row; below the rows for -1.</summary>
    Private Shared Function PointAt(ByVal uc As ucRaumZuw, ByVal row As Integer) As Drawing.Point
        ' Row -1 aims 20 px in from the left and 5 px above the bottom of the client area. That
        ' point lies below the last row as long as the rows do not fill the grid.
        If row < 0 Then Return uc.dgRaum.PointToScreen(New Drawing.Point(20, uc.dgRaum.ClientSize.Height - 5))
        Dim r As Drawing.Rectangle = uc.dgRaum.GetCellDisplayRectangle(uc.colMit.Index, row, False)
        ' Centre of the person cell, converted to screen coordinates because DragEventArgs carries
        ' its X and Y in screen coordinates.
        Return uc.dgRaum.PointToScreen(New Drawing.Point(r.X + r.Width \ 2, r.Y + r.Height \ 2))
    End Function

    ''' <summary>A drag entering the list and dropped on a row (-1: below the rows), with the keys held.</summary>
    Private Shared Sub Drop(ByVal uc As ucRaumZuw, ByVal dragged As DataRow, ByVal row As Integer, ByVal keys As Integer, ByVal effect As DragDropEffects)
        ' Wraps the DataRow itself, so the drop receives the same row object that the person list
        ' or the grid holds.
        Dim data As New DataObject(dragged)
        Dim p As Drawing.Point = PointAt(uc, row)
        ' DragEnter gets the allowed effect with no effect chosen yet; DragDrop gets the same
        ' effect as both allowed and chosen. The tests pass Link for person-list rows and Move for
        ' rows dragged inside the list.
        Raise(uc.dgRaum, "OnDragEnter", New DragEventArgs(data, keys, p.X, p.Y, effect, DragDropEffects.None))
        Raise(uc.dgRaum, "OnDragDrop", New DragEventArgs(data, keys, p.X, p.Y, effect, effect))
    End Sub

    ''' <summary>A person dragged from BelegMan's person list (the row its DoDragDrop sends) onto the list.</summary>
    Private Sub DropPerson(ByVal uc As ucRaumZuw, ByVal pnr As String, ByVal row As Integer, Optional ByVal keys As Integer = 0)
        ' Person-list rows carry their DataRow in Tag. Rows without a Tag or with a NULL ABT_ID
        ' are skipped, and Single fails unless exactly one remaining row has the personnel number.
        Dim person As DataRow = m_PlugIn.dgPersList.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.Tag, DataRow)).
            Single(Function(t) t IsNot Nothing AndAlso Not IsDBNull(t("ABT_ID")) AndAlso t("PNR").ToString() = pnr)
        Drop(uc, person, row, keys, DragDropEffects.Link)
    End Sub

    ''' <summary>The context menu of a list row (right click on the person cell).</summary>
    Private Shared Function ContextMenu(ByVal uc As ucRaumZuw, ByVal row As Integer) As ContextMenuStrip
        ' The grid's handler fills e.ContextMenuStrip for the person column of the row. The result
        ' is whatever it set, or Nothing if it set none.
        Dim e As New DataGridViewCellContextMenuStripNeededEventArgs(uc.colMit.Index, row)
        Raise(uc.dgRaum, "OnCellContextMenuStripNeeded", e)
        Return e.ContextMenuStrip
    End Function

    ''' <summary>Clicks the named item of a list row's context menu.</summary>
    Private Shared Sub ClickMenu(ByVal uc As ucRaumZuw, ByVal row As Integer, ByVal item As String)
        ' The row is selected first so that menu actions working on the selection act on this row.
        uc.dgRaum.Rows(row).Selected = True
        Dim menu As ContextMenuStrip = ContextMenu(uc, row)
        Dim mi As ToolStripItem = Items(menu.Items).Single(Function(i) i.Name = item)
        ' A top-level item is clicked through the strip's ItemClicked, a submenu item through its
        ' parent item's DropDownItemClicked, matching how WinForms reports each.
        If mi.Owner Is menu Then
            Raise(menu, "OnItemClicked", New ToolStripItemClickedEventArgs(mi))
        Else
            Raise(mi.OwnerItem, "OnDropDownItemClicked", New ToolStripItemClickedEventArgs(mi))
        End If
    End Sub

    ''' <summary>The items of a menu with those of its submenus.</summary>
    Private Shared Function Items(ByVal list As ToolStripItemCollection) As IEnumerable(Of ToolStripItem)
        ' Depth first: each item is followed by all items below it. A menu A with sub-items B and
        ' C yields A, B, C.
        Return list.Cast(Of ToolStripItem)().SelectMany(Function(i) {i}.Concat(If(TypeOf i Is ToolStripMenuItem, Items(CType(i, ToolStripMenuItem).DropDownItems), {})))
    End Function

    Private Shared Sub SelectInDrawing(ByVal rkvId As String)
        ' Deselects first so that the given object is the only selection the menu commands see.
        XMLDoc.CurrentXMLDoc.GraphDoc.DeselectObjects()
        CType(XMLDoc.CurrentXMLDoc.GraphDoc.GraphObjects(rkvId), ISHGBase).SelectMe(True)
    End Sub

    ''' <summary>Handles each modal form once (the dialog timer offers it again on every tick).</summary>
    Private Sub OnDialog(ByVal handle As Action(Of Form))
        m_Handled.Clear()
        TestHost.OnDialog = Sub(f)
                                ' Add returns False for a form already marked, so repeated timer
                                ' ticks do not run the handler twice. BeginInvoke posts the
                                ' handler to the form's thread, where the dialog's modal loop
                                ' processes it.
                                If m_Handled.Add(f) Then f.BeginInvoke(Sub() handle(f))
                            End Sub
    End Sub

#End Region

    <Fact>
    Public Sub ListShowsTheDepartmentsRoomsWithColoursAndInfo()
        ' Four rows are added so that each info text and colour asserted below occurs once.
        ' 0000004 belongs to Einkauf but sits on desk 1-2 in department 1's room 1.
        Dim uc As ucRaumZuw = Open(Sub(ds)
                                       ' Fritz of Einkauf sits in room 1; Eva's office code differs from the department's;
                                       ' Anna has left; Otto's personnel number is no longer in the personnel data
                                       AddDesk(ds, 1, 2, "0000004", "Fremd, Fritz", abt:=2)
                                       ' Only 0000002's office code becomes 4712, while the
                                       ' department filter stays 4711, which gives the office-code
                                       ' deviation.
                                       ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET IPA_DSTNRK = '4712' WHERE PNR = '0000002'")
                                       ' A personnel record with an exit date (AUSDAT) for
                                       ' 0000005, the case shown as "Person Ausgetreten".
                                       TestHost.Insert(ds, "T_FMS_PERSON", "PNR", "0000005", "DVERNR", "1", "IDENT", "Alt, Anna", "DSTNRK", "4711", "DSTNRZK", "4711",
                                                       "PersType", 10, "AUSDAT", "01.01.2020", "PENSDT", "")
                                       AddDesk(ds, 2, 3, "0000005", "Alt, Anna")
                                       ' IPA_PNR 0000099 differs from the row's own number
                                       ' 0000006, the case reported as no longer in the personnel
                                       ' data.
                                       AddDesk(ds, 2, 4, "0000006", "Weg, Otto", ipaPnr:="0000099")
                                   End Sub)
        ' Sorted before comparing because row order is not part of this check. The free desk 2-2
        ' comes from the site that MakeSite builds.
        Assert.Equal({"1-1 Muster, Max ()", "1-2 Fremd, Fritz ()", "2-1 Beispiel, Eva ()", "2-2 *** FREIER AP (Neuer, Arbeitsplatz) *** ()", "2-3 Alt, Anna ()", "2-4 Weg, Otto ()"},
                     Shown(uc).OrderBy(Function(s) s).ToArray())
        ' Both lambdas look the row up by name on every call, so they stay valid whatever order
        ' the grid has.
        Dim info = Function(ident As String) CStr(uc.dgRaum.Rows(RowOf(uc, ident)).Cells(uc.colInfo.Name).Value)
        Dim colour = Function(ident As String) uc.dgRaum.Rows(RowOf(uc, ident)).DefaultCellStyle.BackColor
        Assert.Equal("Abweichung der Abteilung", info("Fremd"))
        Assert.Equal(Drawing.Color.LightPink, colour("Fremd"))
        Assert.Equal("Abweichung der Dienststelle zur Personaldatenbank", info("Beispiel"))
        Assert.Equal(Drawing.Color.Khaki, colour("Beispiel"))
        Assert.Equal("freier Arbeitsplatz", info("*** FREIER"))
        Assert.Equal(Drawing.Color.LightSteelBlue, colour("*** FREIER"))
        Assert.Equal("Person Ausgetreten", info("Alt, Anna"))
        Assert.Equal("Mitarbeiter nicht mehr in Personaldatenbank vorhanden", info("Weg, Otto"))
        Assert.Equal(Drawing.Color.LightSalmon, colour("Weg, Otto"))
        Dim first As DataGridViewRow = uc.dgRaum.Rows(RowOf(uc, "Muster"))
        ' The door number as formatted, and the area rounded to whole units, e.g. 12.
        Assert.Equal({"E.001", "12"}, {CStr(first.Cells(uc.colTSNR.Name).FormattedValue), CDec(first.Cells(uc.colArea.Name).Value).ToString("0")})

        ' sorted by Zusatzinformation, "Gruppierte ausblenden" blanks the room cells of each row below a row of the same room
        uc.dgRaum.Sort(uc.colInfo, ComponentModel.ListSortDirection.Descending)
        ' The assertion below checks the state after both clicks: each row whose room repeats the
        ' room of the row above no longer has a text box cell in colRaumNR.
        uc.mnuHideGroup.PerformClick()
        uc.mnuHideGroup.PerformClick()
        ' The room number is the part before the dash, e.g. "2-1 ..." gives "2".
        Dim rooms As String() = Shown(uc).Select(Function(s) s.Split("-"c)(0)).ToArray()
        ' True only from the second row on, when the room equals the row above. Rooms 1, 2, 2 give
        ' False, False, True.
        Assert.Equal(rooms.Select(Function(r, i) i > 0 AndAlso r = rooms(i - 1)),
                     uc.dgRaum.Rows.Cast(Of DataGridViewRow)().Select(Function(r) TypeOf r.Cells(uc.colRaumNR.Name) Is DataGridViewTextBoxCell))
    End Sub

    <Fact>
    Public Sub SubDepartmentFilterAndAnotherDepartmentsView()
        Dim uc As ucRaumZuw = Open(Sub(ds)
                                       AddRoom3(ds)
                                       AddDesk(ds, 3, 1, "0000004", "Fremd, Fritz", abt:=2)
                                       ' 0000001 gets 'Kosten' and every other row gets 'Budget',
                                       ' so the filter list holds exactly these two values, in
                                       ' sorted order.
                                       ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET UABTEILUNG = CASE PNR WHEN '0000001' THEN 'Kosten' ELSE 'Budget' END")
                                   End Sub)
        Assert.Equal({"Budget", "Kosten"}, uc.tscUAbtFilter.Items.Cast(Of String)().ToArray())
        uc.tscUAbtFilter.SelectedItem = "Kosten"
        ' The button is pressed twice. Pressed once, only 0000001's row remains; pressed again,
        ' all three rows of department 1 return.
        uc.tsbEnableFilter.PerformClick()
        Assert.Equal({"1-1 Muster, Max ()"}, Shown(uc))
        uc.tsbEnableFilter.PerformClick()
        Assert.Equal(3, Shown(uc).Length)

        ' Viewing Einkauf instead shows only its room 3, and the sub-department list is rebuilt
        ' from that department's rows alone.
        uc.cmbAbteilungAbw.SelectedValue = 2
        Application.DoEvents()
        Assert.Equal({"3-1 Fremd, Fritz ()"}, Shown(uc))
        Assert.Equal({"Budget"}, uc.tscUAbtFilter.Items.Cast(Of String)().ToArray())
    End Sub

    <Fact>
    Public Sub DraggedPersonReplacesTheDesk()
        Dim uc As ucRaumZuw = Open()
        ' Dropping onto an occupied desk gives the desk to the dropped person, and the former
        ' occupant 0000002 goes back to 0-0.
        DropPerson(uc, "0000003", RowOf(uc, "Beispiel"))
        Assert.Equal("2-1", DesksOf("0000003"))
        Assert.Equal("0-0", DesksOf("0000002"))
        Assert.Contains("2-1 Neu, Nina ()", Shown(uc))

        ' onto a free desk: the free desk goes, the person takes its place; from a room the old desk stays free
        DropPerson(uc, "0000001", RowOf(uc, "*** FREIER"))
        ' 0000001 leaves desk 1-1 behind as a free row. The free desk 2-2 it took no longer exists
        ' as a free row.
        Assert.Equal("2-2", DesksOf("0000001"))
        Assert.Equal(CLng(1), Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 1 AND DESK = 1 AND APFREI = true"))
        Assert.Equal(CLng(0), Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND APFREI = true"))
    End Sub

    <Fact>
    Public Sub DragWithShiftAltCtrlAddsADeskSharesOrMakesANewRoom()
        Dim uc As ucRaumZuw = Open(Sub(ds)
                                       AddRoom3(ds)
                                       AddDesk(ds, 3, 1, "0000004", "Fremd, Fritz")
                                       TestHost.Insert(ds, "T_FMS_PERSON", "PNR", "0000005", "DVERNR", "1", "IDENT", "Alt, Anna", "DSTNRK", "4711", "DSTNRZK", "4711", "PersType", 10)
                                       AddDesk(ds, 0, 0, "0000005", "Alt, Anna")
                                   End Sub)
        ' Shift adds a desk to the room of the target row, so room 3 gets desk 2 for 0000003.
        DropPerson(uc, "0000003", RowOf(uc, "Fremd"), Shift)
        Assert.Equal("3-2", DesksOf("0000003"))

        ' Alt shares the target desk, so both 0000005 and 0000002 end up on 2-1.
        DropPerson(uc, "0000005", RowOf(uc, "Beispiel"), Alt)
        Assert.Equal("2-1", DesksOf("0000005"))
        Assert.Equal("2-1", DesksOf("0000002"))
        ' The shared desk shows one person through the bound row and the other in the DSH0 cell.
        ' Which one appears where is not fixed, so the names are sorted before comparing.
        Dim desk21 As DataGridViewRow = uc.dgRaum.Rows(RowOf(uc, "2-1 "))
        Assert.Equal({"Alt, Anna", "Beispiel, Eva"}, {CStr(CType(desk21.DataBoundItem, DataRowView)("IDENT")), CStr(desk21.Cells("DSH0").Value)}.OrderBy(Function(n) n).ToArray())

        ' Ctrl below the rows opens room 4 with RAUMTYP 1 and leaves 0000001's former desk 1-1
        ' free.
        DropPerson(uc, "0000001", -1, Ctrl)
        Assert.Equal("4-1", DesksOf("0000001"))
        Assert.Equal(CLng(1), Value("SELECT count(*) FROM T_FM_BELEGPERS_RAUM WHERE VERSION_ID = 2 AND RAUMNR = 4 AND RAUMTYP = 1"))
        Assert.Equal(CLng(1), Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 1 AND DESK = 1 AND APFREI = true"))
        Assert.Contains("4-1 Muster, Max ()", Shown(uc))
    End Sub

    <Fact>
    Public Sub DropOnAFullRoomOrOnNoRowIsRefused()
        Dim uc As ucRaumZuw = Open()
        ' Two refusals: Shift onto room 2, which counts as full, then a plain drop below the rows,
        ' where no room is under the mouse. The messages are recorded in that order.
        DropPerson(uc, "0000003", RowOf(uc, "Beispiel"), Shift)
        DropPerson(uc, "0000003", -1)
        Assert.Equal({"Dieser Raum ist bereits völlig belegt!", "Die Maus befand sich über keinen Raum!"}, TestHost.Messages)
        Assert.Equal("0-0", DesksOf("0000003"))
        Assert.Equal("2-1", DesksOf("0000002"))

        ' a list row dropped below the rows with Ctrl held fails, and the user is told
        Drop(uc, CType(uc.dgRaum.Rows(RowOf(uc, "Muster")).DataBoundItem, DataRowView).Row, -1, Ctrl, DragDropEffects.Move)
        Assert.StartsWith("Fehler beim Zuweisen des Arbeitsplatzes!", TestHost.Messages.Last())
        Assert.Equal("1-1", DesksOf("0000001"))
    End Sub

    <Fact>
    Public Sub DesksSwapByDraggingInsideTheListAfterTheQuestion()
        Dim uc As ucRaumZuw = Open()
        Dim max As DataRow = CType(uc.dgRaum.Rows(RowOf(uc, "Muster")).DataBoundItem, DataRowView).Row
        ' The move question is answered No, so the first drop changes nothing.
        TestHost.Answers.Enqueue(DialogResult.No)
        Drop(uc, max, RowOf(uc, "Beispiel"), 0, DragDropEffects.Move)
        Assert.Equal("1-1", DesksOf("0000001"))

        ' The row is fetched again from the current list rather than reusing the earlier row
        ' object.
        max = CType(uc.dgRaum.Rows(RowOf(uc, "Muster")).DataBoundItem, DataRowView).Row
        ' No answer is queued this time. The question is asked again and the swap goes through:
        ' 0000001 to 2-1 and 0000002 to 1-1.
        Drop(uc, max, RowOf(uc, "Beispiel"), 0, DragDropEffects.Move)
        Assert.Equal({"Wollen Sie den Arbeitsplatz wirklich verschieben?", "Wollen Sie den Arbeitsplatz wirklich verschieben?"}, TestHost.Messages)
        Assert.Equal("2-1", DesksOf("0000001"))
        Assert.Equal("1-1", DesksOf("0000002"))
        Assert.Contains("1-1 Beispiel, Eva ()", Shown(uc))
    End Sub

    <Fact>
    Public Sub RoomTypeChangesInTheListUnlessTooFewDesks()
        Dim uc As ucRaumZuw = Open()
        Dim eva As DataRowView = CType(uc.dgRaum.Rows(RowOf(uc, "Beispiel")).DataBoundItem, DataRowView)
        ' The bound row's ID is the room type. Type 1 cannot hold room 2's existing desks, so the
        ' change is refused: the database keeps 2 and the row is reset to 2.
        eva("ID") = 1
        eva.EndEdit()
        Assert.Equal({"Der neue Raumtyp kann die bereits vorhandene Anzahl von Arbeitsplätzen nicht mehr aufnehmen!" & vbCrLf & "Die Änderungen wurden verworfen!"}, TestHost.Messages)
        Assert.Equal(2, CInt(Value("SELECT RAUMTYP FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR = 2")))
        Assert.Equal(2, CInt(eva("ID")))

        ' Type 3 holds four desks, so this change is stored and the room's rows take its 40 m²
        ' area. No further message is added.
        eva("ID") = 3
        eva.EndEdit()
        Assert.Equal(3, CInt(Value("SELECT RAUMTYP FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR = 2")))
        Assert.Equal(40D, CDec(uc.dgRaum.Rows(RowOf(uc, "*** FREIER")).Cells(uc.colArea.Name).Value))
        Assert.Single(TestHost.Messages)
    End Sub

    <Fact>
    Public Sub ContextMenuDeletesADeskSharerAndAnEmployee()
        Dim uc As ucRaumZuw = Open(Sub(ds) AddDesk(ds, 2, 1, "0000004", "Fremd, Fritz"))
        ' desk 2-1 shows one of the two in the row, the other as desk sharer
        Dim sharer As String = CStr(uc.dgRaum.Rows(RowOf(uc, "2-1 ")).Cells("DSH0").Value)
        ' Which occupant appears as sharer in DSH0 is not fixed, so the If expressions below
        ' follow the sharer text read from the grid. Only the sharer goes back to 0-0.
        ClickMenu(uc, RowOf(uc, "2-1 "), "DSH0")
        Assert.Equal("0-0", DesksOf(If(sharer = "Fremd, Fritz", "0000004", "0000002")))
        Assert.Equal("2-1", DesksOf(If(sharer = "Fremd, Fritz", "0000002", "0000004")))

        ' CLEAR_ROOT takes all occupants off desk 2-1, but the desk itself stays as a free row.
        ClickMenu(uc, RowOf(uc, "2-1 "), "CLEAR_ROOT")
        Assert.Equal({"0-0", "0-0"}, {DesksOf("0000002"), DesksOf("0000004")})
        Assert.StartsWith("2-1 *** FREIER AP (", Shown(uc)(RowOf(uc, "2-1 ")))
        ' Exactly two messages are recorded across both deletions.
        Assert.Equal(2, TestHost.Messages.Count)
    End Sub

    <Fact>
    Public Sub ContextMenuDeletesAllOnADeskWithFewerSharersThanAnother()
        Dim uc As ucRaumZuw = Open(Sub(ds)
                                       AddDesk(ds, 1, 1, "0000004", "Fremd, Fritz")
                                       AddDesk(ds, 2, 1, "0000005", "Alt, Anna")
                                       AddDesk(ds, 2, 1, "0000006", "Weg, Otto")
                                   End Sub)
        ' 2-1 has two sharers, so desk 1-1 (one sharer) has an empty second sharer column
        ClickMenu(uc, RowOf(uc, "1-1 "), "CLEAR_ALL")
        ' Both persons of desk 1-1 return to 0-0 with a single message, despite that desk's empty
        ' second sharer cell.
        Assert.Equal({"0-0", "0-0"}, {DesksOf("0000001"), DesksOf("0000004")})
        Assert.Single(TestHost.Messages)
    End Sub

    <Fact>
    Public Sub ContextMenuWithoutWriteRightsOffersNoDeletion()
        ' The right entry sets write="false" for every area ("*").
        Dim uc As ucRaumZuw = Open(settingsXml:="<settings><user id=""1"" name=""test"" mandantId=""1"" />" &
            "<right area=""*"" read=""true"" write=""false"" groupLevel=""100"" />" &
            "<datasource name=""DRARALIO_SQLServer"" default=""true"" connection=""Host=127.0.0.1;Port={PGPORT};Database=garlaren;Username=postgres;Pooling=false"" />" &
            "<property key=""RKVView.BelegMan.MultiLineRaumZuw"" value=""False"" /></settings>")
        Dim menu As ContextMenuStrip = ContextMenu(uc, RowOf(uc, "Beispiel"))
        ' In place of the deletion entries, the first item is a disabled notice.
        Assert.False(menu.Items(0).Enabled)
        Assert.Equal("Keine Rechte zum löschen!", menu.Items(0).Text)
        Assert.DoesNotContain("CLEAR_ROOT", Items(menu.Items).Select(Function(i) i.Name))
    End Sub

    <Fact>
    Public Sub ContextMenuDissolvesADeskAndARoom()
        Dim uc As ucRaumZuw = Open()
        ' CLEAR_AP removes the row of free desk 2-2. CLEAR_ROOM then removes room 1's desk rows
        ' and its room row, leaving only 2-1 in the list.
        ClickMenu(uc, RowOf(uc, "*** FREIER"), "CLEAR_AP")
        Assert.Equal(CLng(0), Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 2"))
        ClickMenu(uc, RowOf(uc, "Muster"), "CLEAR_ROOM")
        Assert.Equal(CLng(0), Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 1"))
        Assert.Equal(CLng(0), Value("SELECT count(*) FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR = 1"))
        Assert.Equal({"2-1 Beispiel, Eva ()"}, Shown(uc))
    End Sub

    <Fact>
    Public Sub ContextMenuLinksAndUnlinksRoomAndDeskOfTheDrawing()
        Dim uc As ucRaumZuw = Open(Sub(ds)
                                       TestHost.Insert(ds, "QRR_RAUM", "RKV_ID", Room3, "TUERSNR", "E.003", "RAUMBUCHNUMMER", "R-3", "NUTZUNG", "Büro", "FLAECHE", 40)
                                       TestHost.Insert(ds, "QRR_ARBEITSPLATZ", "RKV_ID", Room3 & "-7", "ZU_RAUM_ID", Room3, "NUMMER", "007", "RAUMNR_DESK", "3-7")
                                   End Sub)
        ' The command works on the drawing's selection. With Room3 selected, ROOM_ADD stores its
        ' RKV_ID on room 1's occupancy row, and the door column then shows E.003.
        SelectInDrawing(Room3)
        ClickMenu(uc, RowOf(uc, "Muster"), "ROOM_ADD")
        Assert.Equal(Room3, Value("SELECT RKV_ID FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR = 1"))
        Assert.Equal("E.003", CStr(uc.dgRaum.Rows(RowOf(uc, "Muster")).Cells(uc.colTSNR.Name).Value))

        ' With the desk selected, AP_ADD records a link for room '1' and table '7'. The drawing
        ' number 007 becomes desk 7, so 0000001 moves to 1-7.
        SelectInDrawing(Room3 & "-7")
        ClickMenu(uc, RowOf(uc, "Muster"), "AP_ADD")
        Assert.Equal(CLng(1), Value("SELECT count(*) FROM T_FM_BELEGPERS_AP WHERE ap_rkv_id = @r AND raumnummer = '1' AND tischnummer = '7' AND VersionID = 2", "@r", Room3 & "-7"))
        Assert.Equal("1-7", DesksOf("0000001"))

        ' AP_DELETE removes the link row. ROOM_DELETE, with the room selected again, sets room 1's
        ' RKV_ID back to NULL.
        ClickMenu(uc, RowOf(uc, "Muster"), "AP_DELETE")
        Assert.Equal(CLng(0), Value("SELECT count(*) FROM T_FM_BELEGPERS_AP"))
        SelectInDrawing(Room3)
        ClickMenu(uc, RowOf(uc, "Muster"), "ROOM_DELETE")
        Assert.True(IsDBNull(Value("SELECT RKV_ID FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR = 1")))
    End Sub

    <Fact>
    Public Sub ContextMenuDeletesTheRoomsRoughOccupancy()
        ' A rough-occupancy row of version 1 for room 1. ROOM_GBELEG asks first, then deletes it,
        ' and afterwards the item is no longer offered.
        Dim uc As ucRaumZuw = Open(Sub(ds) TestHost.Insert(ds, "T_FM_BELEGFLAECHE", "BELEG_ID", 1, "BER_ID", 1, "VERS_ID", 1, "RKV_ID", TestHost.Room1))
        ClickMenu(uc, RowOf(uc, "Muster"), "ROOM_GBELEG")
        Assert.Equal({"Wollen Sie die Grobbelegung zu diesem Raum wirklich löschen?"}, TestHost.Messages)
        Assert.Equal(CLng(0), Value("SELECT count(*) FROM T_FM_BELEGFLAECHE"))
        Assert.DoesNotContain("ROOM_GBELEG", Items(ContextMenu(uc, RowOf(uc, "Muster")).Items).Select(Function(i) i.Name))
    End Sub

    <Fact>
    Public Sub ContextMenuChangesTheRoomsDepartment()
        Dim uc As ucRaumZuw = Open(Sub(ds)
                                       AddDesk(ds, 0, 0, "0000004", "Fremd, Fritz", abt:=2)
                                       AddRoom3(ds)
                                       AddDesk(ds, 3, 1, "0000005", "Alt, Anna")
                                   End Sub)
        ' The department dialog is shown modally. The handler picks department 2 and confirms.
        OnDialog(Sub(f)
                     Dim dlg As FChangeAbt = CType(f, FChangeAbt)
                     dlg.cmbAbteilung.SelectedValue = 2
                     dlg.cmdOK.PerformClick()
                 End Sub)
        ' The whole of room 2, both desks, moves to department 2 while room 1 keeps department 1,
        ' so room 2 leaves department 1's list.
        ClickMenu(uc, RowOf(uc, "Beispiel"), "CHANGEABT")
        Assert.Equal(CLng(2), Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND ABT_ID = 2"))
        Assert.Equal(1, CInt(Value("SELECT ABT_ID FROM T_FM_BELEGPERS WHERE RAUMNR = 1")))
        Assert.Equal({"1-1 Muster, Max ()", "3-1 Alt, Anna ()"}, Shown(uc))

        ' with rooms ticked in the list, the ticked rooms change, not the one clicked
        uc.dgRaum.Rows(RowOf(uc, "Alt, Anna")).Cells(uc.colSelected.Name).Value = True
        ' The menu is opened on 0000001's row, yet room 3 changes department and room 1 stays.
        ClickMenu(uc, RowOf(uc, "Muster"), "CHANGEABT")
        Assert.Equal(2, CInt(Value("SELECT ABT_ID FROM T_FM_BELEGPERS WHERE RAUMNR = 3")))
        Assert.Equal({"1-1 Muster, Max ()"}, Shown(uc))
    End Sub

    <Fact>
    Public Sub ContextMenuAppendsADeskUnlessTheRoomIsFull()
        ' Room 2 gets type 3 before the list loads, giving it room for desks 3 and 4.
        Dim uc As ucRaumZuw = Open(Sub(ds) ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS_RAUM SET RAUMTYP = 3 WHERE RAUMNR = 2"))
        ' The appended desk is free, belongs to department 1 and takes the next number, 3.
        ClickMenu(uc, RowOf(uc, "Beispiel"), "APPENDDESK")
        Assert.Equal(CLng(1), Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 3 AND APFREI = true AND ABT_ID = 1"))
        Assert.Contains("2-3 *** FREIER AP (Neuer Arbeitsplatz) *** ()", Shown(uc))

        ' Room 1 is full, so no desk is added and the capacity message is the only message.
        ClickMenu(uc, RowOf(uc, "Muster"), "APPENDDESK")
        Assert.Equal({"Die Kapazität von diesem Raum ist leider ausgeschöpft! Der zusätzliche Arbeitsplatz konnte nicht angelegt werden."}, TestHost.Messages)
        Assert.Equal(CLng(1), Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 1"))
    End Sub

    <Fact>
    Public Sub ContextMenuGoesToTheRoomAndSearchesInAColumn()
        Dim uc As ucRaumZuw = Open()
        ' GoToRoom asks the plug-in manager to zoom to room 1's drawing element.
        ClickMenu(uc, RowOf(uc, "Muster"), "GoToRoom")
        Assert.Equal(TestHost.Room1, m_PlugIn.PlugInManager.LastZoomElement)

        Dim menu As ContextMenuStrip = ContextMenu(uc, RowOf(uc, "Muster"))
        ' The search box is an item of the context menu. Typing lower-case "beispiel" and pressing
        ' Enter (char 13) selects the matching row, so the search ignores case.
        Dim box As ToolStripTextBox = CType(menu.Items("SEARCHBOX"), ToolStripTextBox)
        box.Text = "beispiel"
        box.GetType().GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New KeyPressEventArgs(ChrW(13))})
        Assert.True(uc.dgRaum.Rows(RowOf(uc, "Beispiel")).Selected)
    End Sub

    <Fact>
    Public Sub RoomIsCreatedFromARoomTypeAndRoomTypesAreEdited()
        Dim uc As ucRaumZuw = Open()
        ' Type 3 has four desks, so the new room, number 3 after rooms 1 and 2, gets four free
        ' desks of department 1.
        uc.tscRoomTypes.ComboBox.SelectedValue = 3
        uc.tsbCreateRoomFromTemplate.PerformClick()
        Assert.Equal({"Arbeitsplätze wurden erfolgreich angelegt!"}, TestHost.Messages)
        Assert.Equal(CLng(4), Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 3 AND APFREI = true AND ABT_ID = 1"))
        Assert.Equal(3, CInt(Value("SELECT RAUMTYP FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR = 3")))
        Assert.Equal(4, Shown(uc).Count(Function(s) s.StartsWith("3-")))

        OnDialog(Sub(f)
                     Dim dlg As FRoomType = CType(f, FRoomType)
                     ' Column 1 of the dialog grid is the desk count, as the KOPF assertions below
                     ' show. The added row holds a name, a desk count, an empty cell and 100.
                     dlg.dgRaumTyp.Rows.Cast(Of DataGridViewRow)().First(Function(r) "Einzelbüro".Equals(r.Cells(0).Value)).Cells(1).Value = 2
                     dlg.dgRaumTyp.Rows.Add("Großraum", 10, Nothing, 100)
                     dlg.cmdOK.PerformClick()
                 End Sub)
        ' After the dialog closes, the edited types are stored and the toolbar combo lists the new
        ' type.
        uc.tsbEditRoomTemplate.PerformClick()
        Assert.Equal(2, CInt(Value("SELECT KOPF FROM T_FM_RAUMTYP WHERE NAME = 'Einzelbüro'")))
        Assert.Equal(10, CInt(Value("SELECT KOPF FROM T_FM_RAUMTYP WHERE NAME = 'Großraum'")))
        Assert.Contains("Großraum", uc.tscRoomTypes.ComboBox.Items.Cast(Of DataRowView)().Select(Function(r) CStr(r("NAME"))))
    End Sub

    <Fact>
    Public Sub HoveringARowShowsTheRoomInfo()
        Dim uc As ucRaumZuw = Open()
        ' mnuRoomTip is clicked before the mouse moves; with it clicked, hovering a row shows
        ' wbInfo.
        uc.mnuRoomTip.PerformClick()
        Dim r As Drawing.Rectangle = uc.dgRaum.GetCellDisplayRectangle(uc.colMit.Index, RowOf(uc, "Muster"), False)
        ' MouseEventArgs take client coordinates, unlike the screen coordinates of a drag, so the
        ' cell rectangle is used directly.
        Raise(uc.dgRaum, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, r.X + 5, r.Y + 5, 0))
        Assert.True(uc.wbInfo.Visible)
        Assert.Equal("Türschildnummer: E.001 Raumbuchnummer: E.001 Raumnutzung: Büro", uc.wbInfo.Controls(0).Text)
        ' Leaving the grid hides the info box again.
        Raise(uc.dgRaum, "OnMouseLeave", EventArgs.Empty)
        Assert.False(uc.wbInfo.Visible)
    End Sub

End Class
