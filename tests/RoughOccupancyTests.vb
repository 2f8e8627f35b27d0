''' <summary>
''' Grobbelegung (ucGBeleg): rooms of the drawing given to departments in the rough version (T_FM_BELEGFLAECHE).
''' The site is TestHost.MakeSite plus rooms with numeric floor keys (floor "001" is the control's floor, "002"
''' another one), the department "Einkauf" (ID 2) and the rough assignments each test needs.
''' </summary>
Public Class RoughOccupancyTests

    ''' <summary>
    ''' The keys differ in the floor segment: RoomA and RoomB lie on floor "001", RoomC on "002".
    ''' From index 11 a key reads "floor-room", e.g. "001-002" for RoomB, and MakeRoughSite stores
    ''' that as TUERSNR.
    ''' </summary>
    Private Const RoomA As String = "900001-001-001-001"
    Private Const RoomB As String = "900001-001-001-002"
    Private Const RoomC As String = "900001-001-002-001"

    ''' <summary>
    ''' Set by OpenGBeleg, or by a test that opens the plug-in itself. SelectRooms needs m_PlugIn to
    ''' be set first, and xUnit gives every test a fresh instance of this class.
    ''' </summary>
    Private m_PlugIn As GarlaRen.BelegMan
    Private m_Uc As GarlaRen.ucGBeleg

    ''' <summary>
    ''' The assignments come in pairs of (room key, department ID). For example,
    ''' MakeRoughSite(RoomA, 1, RoomB, 2) adds RoomA to ID 1 (shown as CO) and RoomB to ID 2 (EK).
    ''' An odd count fails at assignments(i + 1).
    ''' </summary>
    Private Function MakeRoughSite(ByVal ParamArray assignments() As Object) As TORTERIODataSource
        ' Reset gives the data source that MakeSite and every insert below fill, so it must come
        ' first.
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        For Each room As String In {RoomA, RoomB, RoomC}
            TestHost.Insert(ds, "QRR_RAUM", "RKV_ID", room, "TUERSNR", room.Substring(11), "NUTZUNG", "Büro", "FLAECHE", 16)
        Next
        TestHost.Insert(ds, "T_FM_ABTEILUNG", "ID", 2, "NAME", "Einkauf", "NAME_KURZ", "EK", "NAME_LANG", "Einkauf", "KOPF", 2, "RKV_ID", TestHost.ObjId)
        ' The department was inserted with an explicit ID, so the serial sequence did not move.
        ' After setval(…, 2) the next generated ID is 3, so a row the plug-in adds without an ID
        ' does not collide with ID 2.
        ds.RunQuery("SELECT setval(pg_get_serial_sequence('t_fm_abteilung', 'id'), 2)")
        For i As Integer = 0 To assignments.Length - 1 Step 2
            ' Each row goes to BER_ID 1 and VERS_ID 1, the version that Assignments reads back.
            TestHost.Insert(ds, "T_FM_BELEGFLAECHE", "BELEG_ID", assignments(i + 1), "BER_ID", 1, "VERS_ID", 1, "RKV_ID", assignments(i))
        Next
        Return ds
    End Function

    ''' <summary>Shows BelegMan, clicks "Grobbelegung" and chooses the department (-1 = "Alle anzeigen").</summary>
    Private Sub OpenGBeleg(ByVal ds As TORTERIODataSource, ByVal abtId As Integer)
        m_PlugIn = TestHost.ShowPlugIn(ds)
        ' The click creates the ucGBeleg control, so FindControl can only run after it.
        m_PlugIn.cmdGrobBelegung.PerformClick()
        m_Uc = TestHost.FindControl(Of GarlaRen.ucGBeleg)(m_PlugIn, "ucGBeleg")
        ' The value -1 picks "Alle anzeigen". The grids are asserted only after this choice and
        ' the DoEvents that follows.
        m_Uc.cmbAbteilung.SelectedValue = abtId
        Application.DoEvents()
    End Sub

    Private Sub SelectRooms(ByVal ParamArray rooms() As String)
        ' An empty list clears the drawing's selection, which ShowsTheAssignmentOfTheSelectedRooms
        ' relies on.
        DemoHost.SelectRooms(XMLDoc.CurrentXMLDoc, m_PlugIn, rooms)
        Application.DoEvents()
    End Sub

    ''' <summary>The visible rows of a grid as "room key=department short name", in grid order.</summary>
    Private Shared Function Rows(ByVal dg As DataGridView) As String()
        ' Cell 0 holds the room key. The short name is in cell 2 for dgBeleg and in cell 1 for any
        ' other grid, e.g. "900001-001-001-001=CO".
        Return dg.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value) & "=" & CStr(r.Cells(If(dg.Name = "dgBeleg", 2, 1)).Value)).ToArray()
    End Function

    ''' <summary>The rough assignments of the database as "room key=department short name", sorted.</summary>
    Private Shared Function Assignments(ByVal ds As TORTERIODataSource) As String()
        ' The text is built in SQL and sorted by it (ORDER BY 1), so RoomA=CO comes before
        ' RoomA=EK. The inner join drops any assignment whose department row is missing.
        Return ds.RunQuery("SELECT f.RKV_ID || '=' || a.NAME_KURZ FROM T_FM_BELEGFLAECHE f JOIN T_FM_ABTEILUNG a ON a.ID = f.BELEG_ID" &
                           " WHERE f.BER_ID = 1 AND f.VERS_ID = 1 ORDER BY 1").Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToArray()
    End Function

    Private Shared Sub SelectGridRows(ByVal dg As DataGridView, ByVal ParamArray values() As String)
        ' Clearing first leaves selected only the rows named. Values that match no row are
        ' ignored, and no values leaves nothing selected.
        dg.ClearSelection()
        For Each row As DataGridViewRow In dg.Rows
            If values.Contains(Rows(dg)(row.Index)) Then row.Selected = True
        Next
    End Sub

    ''' <summary>The rough data published for the drawing: room key -> properties.</summary>
    Private Shared Function Published() As Dictionary(Of String, Object)
        Dim byPublisher = PlugInManager.Instance.Published("GarlaRen.LROOEDataCollector")
        ' Before anything is published, the empty dictionary lets ContainsKey checks answer False
        ' instead of failing.
        Return If(byPublisher.ContainsKey("BELEGMan"), byPublisher("BELEGMan"), New Dictionary(Of String, Object))
    End Function

    ''' <summary>The department short name published for a room.</summary>
    Private Shared Function PublishedAbt(ByVal room As String) As String
        ' Throws if the room was never published, so call it only after an assignment or change.
        Return CStr(CType(Published()(room), IDictionary(Of String, PropertyValue))("GBELEGAbtKurz").Value)
    End Function

    <Fact>
    Public Sub OpensForTheChosenRoughVersion()
        Dim ds As TORTERIODataSource = MakeRoughSite(RoomA, 1)
        OpenGBeleg(ds, 1)
        Assert.True(m_Uc.Visible)
        Assert.Equal(1, m_Uc.GBelegVersion)
        ' "Alle anzeigen" comes first, then one entry per department of the site.
        Assert.Equal({"Alle anzeigen", "Controlling (CO)", "Einkauf (EK)"},
                     CType(m_Uc.cmbAbteilung.DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Name"))).ToArray())
        ' Only RoomA is assigned to CO, which is department 1.
        Assert.Equal({RoomA & "=CO"}, Rows(m_Uc.dgBeleg))
    End Sub

    <Fact>
    Public Sub WithoutRoughVersionTheButtonGivesOnlyTheMessage()
        Dim ds As TORTERIODataSource = MakeRoughSite()
        ' Without a rough version for BER_ID 1, the button starts disabled.
        ds.ExcecuteNonQuery("DELETE FROM T_FM_VERSION WHERE BER_ID = 1")
        m_PlugIn = TestHost.ShowPlugIn(ds)
        Assert.False(m_PlugIn.cmdGrobBelegung.Enabled)
        ' The button is enabled by hand so the click reaches the handler's own check. That check
        ' gives the message and adds no control.
        m_PlugIn.cmdGrobBelegung.Enabled = True
        m_PlugIn.cmdGrobBelegung.PerformClick()
        Assert.Equal({"Keine Grobbelegungsversion vorhanden!"}, TestHost.Messages)
        Assert.Empty(m_PlugIn.Controls.Find("ucGBeleg", True))
    End Sub

    <Fact>
    Public Sub ListsTheDepartmentsRoomsOfTheFloorOrOfAllFloors()
        Dim ds As TORTERIODataSource = MakeRoughSite(RoomA, 1, RoomB, 2, RoomC, 1)
        OpenGBeleg(ds, 1)
        Assert.Equal({RoomA & "=CO"}, Rows(m_Uc.dgBeleg))
        ' RoomC lies on floor "002", so it is listed only once all floors are shown.
        m_Uc.chkAllZuw.Checked = True
        Assert.Equal({RoomA & "=CO", RoomC & "=CO"}, Rows(m_Uc.dgBeleg))
        m_Uc.cmbAbteilung.SelectedValue = -1
        Assert.Equal({RoomA & "=CO", RoomB & "=EK", RoomC & "=CO"}, Rows(m_Uc.dgBeleg))
        ' The host has closed the drawing: a department is still listed.
        XMLDoc.CurrentXMLDoc = Nothing
        m_Uc.cmbAbteilung.SelectedValue = 2
        Assert.Equal({RoomB & "=EK"}, Rows(m_Uc.dgBeleg))
    End Sub

    <Fact>
    Public Sub ShowsTheAssignmentOfTheSelectedRooms()
        Dim ds As TORTERIODataSource = MakeRoughSite(RoomA, 1, RoomA, 2)
        OpenGBeleg(ds, 1)
        SelectRooms(RoomA, RoomB)
        ' RoomA has two assignments, so it gives one row per department. RoomB has none and shows
        ' "keine Zuweisung!". The rows are sorted here because their grid order is not asserted.
        Assert.Equal({RoomA & "=CO", RoomA & "=EK", RoomB & "=keine Zuweisung!"}, Rows(m_Uc.dgSelected).OrderBy(Function(s) s).ToArray())
        SelectRooms()
        Assert.Empty(Rows(m_Uc.dgSelected))
    End Sub

    <Fact>
    Public Sub AssignsTheSelectedRoomsToTheDepartment()
        Dim ds As TORTERIODataSource = MakeRoughSite(RoomA, 1)
        OpenGBeleg(ds, 1)
        SelectRooms(RoomB)
        m_Uc.cmdZuw.PerformClick()
        Assert.Equal({"Raum erfolgreich zugewiesen!"}, TestHost.Messages)
        Assert.Equal({RoomA & "=CO", RoomB & "=CO"}, Assignments(ds))
        Assert.Equal({RoomA & "=CO", RoomB & "=CO"}, Rows(m_Uc.dgBeleg))
        ' After the assignment, the selection list shows RoomB's new department.
        Assert.Equal({RoomB & "=CO"}, Rows(m_Uc.dgSelected))
        Assert.Equal("CO", PublishedAbt(RoomB))
    End Sub

    <Fact>
    Public Sub AssigningAsksForARoomOfAnotherDepartmentAndSkipsARoomAlreadyAssigned()
        Dim ds As TORTERIODataSource = MakeRoughSite(RoomB, 2)
        OpenGBeleg(ds, 1)
        SelectRooms(RoomB)
        ' The queued No answers the question about the room that already belongs to EK, so nothing
        ' is written.
        TestHost.Answers.Enqueue(DialogResult.No)
        m_Uc.cmdZuw.PerformClick()
        Assert.Equal({"Raum (" & RoomB & ") ist bereits einer Abteilung zugewiesen! Wollen Sie den Raum dennoch zuweisen?" & vbNewLine & "Abteilung: EK" & vbNewLine},
                     TestHost.Messages)
        Assert.Equal({RoomB & "=EK"}, Assignments(ds))

        ' No answer is queued this time, and the row is written, as the next assert shows.
        m_Uc.cmdZuw.PerformClick()
        Assert.Equal({RoomB & "=CO", RoomB & "=EK"}, Assignments(ds))
        Assert.Equal("Raum erfolgreich zugewiesen!", TestHost.Messages.Last())

        ' RoomB now belongs to CO as well, so a third click only reports this and writes nothing.
        m_Uc.cmdZuw.PerformClick()
        Assert.Equal("Raum (" & RoomB & ") ist bereits dieser Abteilung zugewiesen! Raum wird nicht nochmals zugewiesen!", TestHost.Messages.Last())
        Assert.Equal({RoomB & "=CO", RoomB & "=EK"}, Assignments(ds))
    End Sub

    <Fact>
    Public Sub ARoomOfAnotherObjectGoesToTheSameDepartmentThere()
        Dim ds As TORTERIODataSource = MakeRoughSite()
        ' The second key segment "002" puts this room in another object, "900001-002".
        Const otherRoom As String = "900001-002-001-001"
        TestHost.Insert(ds, "QRR_RAUM", "RKV_ID", otherRoom, "TUERSNR", "001-001", "NUTZUNG", "Büro", "FLAECHE", 16)
        OpenGBeleg(ds, 1)
        SelectRooms(otherRoom)
        m_Uc.cmdZuw.PerformClick()
        Assert.Equal({"Raum erfolgreich zugewiesen!"}, TestHost.Messages)
        ' The room goes to the department's copy in the other object, not to the chosen department.
        Dim copyId As Object = TestHost.Scalar(ds, "SELECT ID FROM T_FM_ABTEILUNG WHERE NAME_KURZ = 'CO' AND RKV_ID = @obj", "@obj", "900001-002")
        Assert.Equal(copyId, TestHost.Scalar(ds, "SELECT BELEG_ID FROM T_FM_BELEGFLAECHE WHERE RKV_ID = @rkv", "@rkv", otherRoom))
    End Sub

    <Fact>
    Public Sub DeletesSelectedAndAllAssignmentsAfterTheQuestion()
        ' Every room has both departments, so four rows exist.
        Dim ds As TORTERIODataSource = MakeRoughSite(RoomA, 1, RoomA, 2, RoomB, 1, RoomB, 2)
        OpenGBeleg(ds, 1)
        SelectRooms(RoomA)
        ' "Vorhandene Zuweisung löschen (Auswahl)": the chosen row of the selection list, after the question
        SelectGridRows(m_Uc.dgSelected, RoomA & "=EK")
        TestHost.Answers.Enqueue(DialogResult.No)
        ' The answer No leaves all four rows in place.
        m_Uc.cmdClearSelectedSingle.PerformClick()
        Assert.Equal({"Wollen Sie diese Zuweisunge(n) wirklich löschen?"}, TestHost.Messages)
        Assert.Equal(4, Assignments(ds).Length)
        SelectGridRows(m_Uc.dgSelected, RoomA & "=EK")
        m_Uc.cmdClearSelectedSingle.PerformClick()
        Assert.Equal("Löschen der Zuweisungen war erfolgreich!", TestHost.Messages.Last())
        Assert.Equal({RoomA & "=CO", RoomB & "=CO", RoomB & "=EK"}, Assignments(ds))
        ' Only RoomA's remaining CO row is left in the selection list.
        Assert.Equal({RoomA & "=CO"}, Rows(m_Uc.dgSelected))

        ' context menu "Löschen": only the department of the list row
        SelectGridRows(m_Uc.dgBeleg, RoomB & "=CO")
        ' Only the CO row of RoomB goes; its EK row stays.
        m_Uc.mnuDelete.PerformClick()
        Assert.Equal({RoomA & "=CO", RoomB & "=EK"}, Assignments(ds))

        ' context menu "Alle Zuweisungen löschen": every department of the listed room, and its published data goes
        TestHost.Insert(ds, "T_FM_BELEGFLAECHE", "BELEG_ID", 2, "BER_ID", 1, "VERS_ID", 1, "RKV_ID", RoomA)
        PlugInManager.Instance.PublishInformation("GarlaRen.LROOEDataCollector", "BELEGMan", RoomA, New Object())
        SelectGridRows(m_Uc.dgBeleg, RoomA & "=CO")
        ' RoomA=CO is chosen, yet both of RoomA's rows go. RoomB=EK stays because RoomB was not
        ' chosen.
        m_Uc.mnuDeleteAll.PerformClick()
        Assert.Equal({RoomB & "=EK"}, Assignments(ds))
        Assert.False(Published().ContainsKey(RoomA))
        Assert.Empty(Rows(m_Uc.dgBeleg))
    End Sub

    <Fact>
    Public Sub ClearAllOfTheSelectionDeletesEveryAssignmentOfTheChosenRoom()
        Dim ds As TORTERIODataSource = MakeRoughSite(RoomA, 1, RoomA, 2, RoomB, 1)
        OpenGBeleg(ds, 1)
        SelectRooms(RoomA)
        ' The dgBeleg choice of RoomB=CO must not count. Only the room of the dgSelected row,
        ' RoomA, loses all its assignments.
        SelectGridRows(m_Uc.dgBeleg, RoomB & "=CO")
        SelectGridRows(m_Uc.dgSelected, RoomA & "=EK")
        ' "Alle vorhandene Zuweisungen löschen" is hidden in the designer.
        m_Uc.cmdClearSelectedMultiple.Visible = True
        m_Uc.cmdClearSelectedMultiple.PerformClick()
        Assert.Equal({RoomB & "=CO"}, Assignments(ds))
    End Sub

    <Fact>
    Public Sub ContextMenuWithoutChosenRowsDeletesNothing()
        Dim ds As TORTERIODataSource = MakeRoughSite(RoomA, 1, RoomA, 2)
        OpenGBeleg(ds, 1)
        m_Uc.dgBeleg.ClearSelection()
        m_Uc.mnuDelete.PerformClick()
        m_Uc.mnuDeleteAll.PerformClick()
        ' Each of the two menu items reports the missing choice once.
        Assert.Equal({"Es wurden keine Räume ausgewählt!", "Es wurden keine Räume ausgewählt!"}, TestHost.Messages)
        Assert.Equal(2, Assignments(ds).Length)
    End Sub

    <Fact>
    Public Sub ChangesTheDepartmentOfTheListedRooms()
        ' Room1 (floor E00) and RoomC (floor 002) are not in the list; "Einkauf" is offered as it is in use
        Dim ds As TORTERIODataSource = MakeRoughSite(RoomA, 1, RoomB, 1, TestHost.Room1, 1, RoomC, 2)
        ' With every department listed, the main screen offers the "Einkauf" of the second object (EN, ID 3).
        TestHost.Insert(ds, "T_FM_VERSION", "NAME", "Detail Bestand", "VERSION", 1, "BER_ID", 2, "RKV_ID", "900001-002", "BESTAND", True)
        TestHost.Insert(ds, "T_FM_ABTEILUNG", "ID", 3, "NAME", "Einkauf", "NAME_KURZ", "EN", "NAME_LANG", "Einkauf", "KOPF", 1, "RKV_ID", "900001-002")
        m_PlugIn = TestHost.ShowPlugIn(ds)
        ' Unchecking this lists every department, so the dialog can offer ID 3.
        m_PlugIn.chkAbt.Checked = False
        m_PlugIn.cmdGrobBelegung.PerformClick()
        m_Uc = TestHost.FindControl(Of GarlaRen.ucGBeleg)(m_PlugIn, "ucGBeleg")
        m_Uc.cmbAbteilung.SelectedValue = 1
        ' The dialog is answered with ID 3 (EN) and confirmed.
        TestHost.OnDialog = Sub(f)
                                Dim dlg As GarlaRen.FChangeAbt = CType(f, GarlaRen.FChangeAbt)
                                dlg.cmbAbteilung.SelectedValue = 3
                                dlg.cmdOK.PerformClick()
                            End Sub
        Assert.True(m_Uc.cmdChangeAbt.Enabled)
        m_Uc.cmdChangeAbt.PerformClick()
        ' RoomA and RoomB were the listed rooms, and they now show EK, not the EN that was chosen.
        ' RoomC was already EK, and Room1 keeps CO.
        Assert.Equal({RoomA & "=EK", RoomB & "=EK", RoomC & "=EK", TestHost.Room1 & "=CO"}, Assignments(ds))
        ' The list still filters on department 1, which no listed room belongs to any more.
        Assert.Empty(Rows(m_Uc.dgBeleg))
        Assert.Equal("EK", PublishedAbt(RoomA))
    End Sub

    <Fact>
    Public Sub MarksAndUnmarksTheRentedAreaOfTheChosenRooms()
        Dim ds As TORTERIODataSource = MakeRoughSite(RoomA, 1, RoomB, 1)
        OpenGBeleg(ds, 1)
        SelectGridRows(m_Uc.dgBeleg, RoomA & "=CO", RoomB & "=CO")
        m_Uc.mnuZuwMietfl.PerformClick()
        ' count(*) comes back as a Long, hence 2L.
        Assert.Equal(2L, TestHost.Scalar(ds, "SELECT count(*) FROM T_FM_BELEGFLAECHE WHERE vermietet"))
        Assert.True(m_Uc.dgBeleg.Rows.Cast(Of DataGridViewRow)().All(Function(r) CBool(r.Cells("colVermietet").Value)))
        SelectGridRows(m_Uc.dgBeleg, RoomB & "=CO")
        m_Uc.mnuLoeMietfl.PerformClick()
        Assert.Equal(RoomA, TestHost.Scalar(ds, "SELECT RKV_ID FROM T_FM_BELEGFLAECHE WHERE vermietet"))
        ' Row 1 is RoomB, as rooms are listed in key order.
        Assert.False(CBool(m_Uc.dgBeleg.Rows(1).Cells("colVermietet").Value))
        ' A click on RoomB's check box marks it, as the column would if it were shown.
        Dim cell As DataGridViewCell = m_Uc.dgBeleg.Rows(1).Cells("colVermietet")
        m_Uc.colVermietet.Visible = True
        m_Uc.dgBeleg.CurrentCell = cell
        m_Uc.dgBeleg.BeginEdit(False)
        ' OnCellContentClick is protected, so it is called through reflection to raise the event a
        ' mouse click would raise.
        GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(
            m_Uc.dgBeleg, {New DataGridViewCellEventArgs(cell.ColumnIndex, 1)})
        ' The count is back to two: RoomB was marked again without any message.
        Assert.Equal(2L, TestHost.Scalar(ds, "SELECT count(*) FROM T_FM_BELEGFLAECHE WHERE vermietet"))
        Assert.Empty(TestHost.Messages)
    End Sub

End Class
