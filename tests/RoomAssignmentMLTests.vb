Imports System.Reflection
Imports GarlaRen
Imports TORTERIO.TORTERIOGeometrics
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects

''' <summary>
''' The multi-line room assignment (ucRaumZuwML) that BelegMan opens at once while RKVView.BelegMan.MultiLineRaumZuw is
''' on. Clicks, drops and context menus reach the control through the grid's own On... methods, as a user's input does.
''' </summary>
Public Class RoomAssignmentMLTests

    Private Const Settings As String = "<settings><user id=""1"" name=""test"" mandantId=""1"" />" &
        "<right area=""*"" read=""true"" write=""true"" groupLevel=""100"" />" &
        "<datasource name=""DRARALIO_SQLServer"" default=""true"" connection=""Host=127.0.0.1;Port={PGPORT};Database=garlaren;Username=postgres;Pooling=false"" />" &
        "<property key=""RKVView.BelegMan.MultiLineRaumZuw"" value=""True"" /></settings>"
    Private Const Room3 As String = "900001-001-E00-003"

    Private m_Ds As TORTERIODataSource
    Private m_PlugIn As BelegMan
    Private ReadOnly m_Handled As New HashSet(Of Form)

#Region "Helpers"

    ''' <summary>The test site (plus what prepare adds), BelegMan shown and the room assignment it opened at load.</summary>
    Private Function Open(Optional ByVal prepare As Action(Of TORTERIODataSource) = Nothing) As ucRaumZuwML
        m_Ds = TestHost.Reset(Settings)
        TestHost.MakeSite(m_Ds)
        If prepare IsNot Nothing Then prepare(m_Ds)
        m_PlugIn = TestHost.ShowPlugIn(m_Ds)
        Return Current()
    End Function

    Private Function Current() As ucRaumZuwML
        Application.DoEvents()
        Return m_PlugIn.splMain.Panel2.Controls.OfType(Of ucRaumZuwML)().Single()
    End Function

    ''' <summary>A third room in the drawing, not yet in the occupancy.</summary>
    Private Shared Sub AddDrawingRoom(ByVal ds As TORTERIODataSource)
        TestHost.Insert(ds, "QRR_RAUM", "RKV_ID", Room3, "TUERSNR", "E.9", "RAUMBUCHNUMMER", "E.9", "NUTZUNG", "Büro", "FLAECHE", 16)
    End Sub

    ''' <summary>
    ''' Handles each modal form once (the dialog timer offers it again on every tick), from the form's own message loop;
    ''' a failed handler closes the form and is reported by Done.
    ''' </summary>
    Private Sub OnDialog(ByVal handle As Action(Of Form))
        m_Handled.Clear()
        TestHost.OnDialog = Sub(f)
                                If m_Handled.Add(f) Then f.BeginInvoke(Sub()
                                                                           Try
                                                                               handle(f)
                                                                           Catch ex As Exception
                                                                               TestHost.Errors.Add(ex)
                                                                               f.Close()
                                                                           End Try
                                                                       End Sub)
                            End Sub
    End Sub

    ''' <summary>No handler or dialog failed.</summary>
    Private Shared Sub Done()
        If TestHost.Errors.Count > 0 Then Throw New Exception("Fehler im Ablauf", TestHost.Errors(0))
        Assert.Null(LogHandler.LastError)
    End Sub

    Private Shared Function Rows(ByVal uc As ucRaumZuwML) As List(Of DataRowView)
        Return uc.dgRaum.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.DataBoundItem, DataRowView)).ToList()
    End Function

    Private Shared Function RowOf(ByVal uc As ucRaumZuwML, ByVal raumnr As Integer, ByVal desk As Integer) As Integer
        Return Rows(uc).FindIndex(Function(r) CInt(r("RAUMNR")) = raumnr AndAlso CInt(r("DESK")) = desk)
    End Function

    Private Function Value(ByVal sql As String, ByVal ParamArray pairs() As Object) As Object
        Return TestHost.Scalar(m_Ds, sql, pairs)
    End Function

    ''' <summary>Calls a protected On... method of a control, as the control does on user input.</summary>
    Private Shared Sub Raise(ByVal ctl As Object, ByVal method As String, ByVal e As EventArgs)
        ctl.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(ctl, {e})
        Application.DoEvents()
    End Sub

    ''' <summary>A left mouse press in the middle of a cell.</summary>
    Private Shared Sub PressCell(ByVal grid As DataGridView, ByVal column As DataGridViewColumn, ByVal row As Integer)
        Dim p As Drawing.Point = CellCentre(grid, column, row)
        Raise(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
    End Sub

    Private Shared Function CellCentre(ByVal grid As DataGridView, ByVal column As DataGridViewColumn, ByVal row As Integer) As Drawing.Point
        Dim r As Drawing.Rectangle = grid.GetCellDisplayRectangle(column.Index, row, False)
        Return New Drawing.Point(r.X + r.Width \ 2, r.Y + r.Height \ 2)
    End Function

    ''' <summary>
    ''' The start of a drag: the row the control's MouseDown keeps in field before it calls DoDragDrop (which, under
    ''' Xvfb, waits for a real mouse button and is therefore left out).
    ''' </summary>
    Private Shared Function StartDrag(ByVal uc As ucRaumZuwML, ByVal field As String, ByVal grid As DataGridView, ByVal row As Integer) As DataRow
        Dim dr As DataRow = CType(grid.Rows(row).DataBoundItem, DataRowView).Row
        GetType(ucRaumZuwML).GetField(field, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(uc, dr)
        Return dr
    End Function

    ''' <summary>A drop of data at a point of the grid (sent in screen coordinates, as the drag source does).</summary>
    Private Shared Sub DropOn(ByVal grid As DataGridView, ByVal point As Drawing.Point, ByVal data As Object)
        Dim p As Drawing.Point = grid.PointToScreen(point)
        Raise(grid, "OnDragDrop", New DragEventArgs(New DataObject(data), 0, p.X, p.Y, DragDropEffects.Move, DragDropEffects.Move))
    End Sub

    Private Shared Sub ClickCell(ByVal uc As ucRaumZuwML, ByVal column As DataGridViewColumn, ByVal row As Integer)
        Raise(uc.dgRaum, "OnCellContentClick", New DataGridViewCellEventArgs(column.Index, row))
    End Sub

    ''' <summary>The context menu of a list row (right click); Nothing when the list offers none.</summary>
    Private Shared Function ContextMenu(ByVal uc As ucRaumZuwML, ByVal row As Integer) As ContextMenuStrip
        Dim e As New DataGridViewCellContextMenuStripNeededEventArgs(uc.colTSNR.Index, row)
        Raise(uc.dgRaum, "OnCellContextMenuStripNeeded", e)
        Return e.ContextMenuStrip
    End Function

    ''' <summary>A left click on a list row: it becomes the current and only selected row.</summary>
    Private Shared Sub SelectRow(ByVal uc As ucRaumZuwML, ByVal row As Integer)
        uc.dgRaum.CurrentCell = uc.dgRaum.Rows(row).Cells(uc.colTSNR.Index)
    End Sub

    ''' <summary>Clicks the named item of a list row's context menu (after a left click on the row).</summary>
    Private Shared Sub ClickMenu(ByVal uc As ucRaumZuwML, ByVal row As Integer, ByVal item As String)
        SelectRow(uc, row)
        Dim menu As ContextMenuStrip = ContextMenu(uc, row)
        Dim mi As ToolStripItem = menu.Items.Find(item, True).Single()
        If mi.Owner Is menu Then
            Raise(menu, "OnItemClicked", New ToolStripItemClickedEventArgs(mi))
        Else
            Raise(mi.OwnerItem, "OnDropDownItemClicked", New ToolStripItemClickedEventArgs(mi))
        End If
    End Sub

    Private Shared Sub SelectInDrawing(ParamArray rkvIds() As String)
        Dim doc As XMLDoc = XMLDoc.CurrentXMLDoc
        doc.GraphDoc.DeselectObjects()
        For Each rkvId As String In rkvIds
            CType(doc.GraphDoc.GraphObjects(rkvId), ISHGBase).SelectMe(True)
        Next
    End Sub

#End Region

    <Fact>
    Public Sub ListShowsTheSiteSortedFilteredAndFollowsTheDrawing()
        Dim uc As ucRaumZuwML = Open(Sub(ds)
                                         AddDrawingRoom(ds)
                                         ' a second department in room 3 (door E.9), sub-departments for the filter
                                         TestHost.Insert(ds, "T_FM_ABTEILUNG", "ID", 2, "NAME", "Einkauf", "NAME_KURZ", "EK", "NAME_LANG", "Einkauf", "KOPF", 1, "RKV_ID", TestHost.ObjId)
                                         TestHost.Insert(ds, "T_FM_BELEGPERS_RAUM", "VERSION_ID", 2, "RAUMNR", 3, "RAUMTYP", 1, "RKV_ID", Room3)
                                         TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 2, "ABT_ID", 2, "PNR", "0000003", "DVERNR", "1", "IDENT", "Neu, Nina",
                                                         "APFREI", False, "RAUMNR", 3, "DESK", 1, "RKV_ID", TestHost.ObjId, "RKV_LEN", 10)
                                         ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET UABTEILUNG = 'CO-' || RAUMNR WHERE ABT_ID = 1")
                                     End Sub)
        ' all departments; sorted by object and door number padded (E.9 before E.001), not as the query orders
        Assert.Equal({"3-1", "1-1", "2-1", "2-2"}, Rows(uc).Select(Function(r) r("ApNr").ToString()).ToArray())
        Assert.Equal({"Neu, Nina", "Muster, Max"}, Rows(uc).Take(2).Select(Function(r) r("IDENT").ToString()).ToArray())
        Assert.Equal("freier Arbeitsplatz", Rows(uc)(3)("ZUST_INFO").ToString())
        ' the running room number (counted in the query's order E.001, E.002, E.9) goes up once per room
        Assert.Equal({3, 1, 2, 2}, Rows(uc).Select(Function(r) CInt(r("RaumLFNR"))).ToArray())

        ' a room selected in the drawing brings its first desk into view
        Assert.False(uc.dgRaum.Rows(RowOf(uc, 2, 1)).Selected)
        DemoHost.SelectRooms(XMLDoc.CurrentXMLDoc, m_PlugIn, {TestHost.Room2})
        Assert.True(uc.dgRaum.Rows(RowOf(uc, 2, 1)).Selected)

        ' one department, filtered by its sub-department
        m_PlugIn.cmbAbteilung.SelectedValue = 1
        m_PlugIn.cmdRaumZuw.PerformClick()
        uc = Current()
        Assert.Equal({"CO-1", "CO-2"}, uc.tscUAbtFilter.Items.Cast(Of String)().ToArray())
        uc.tscUAbtFilter.SelectedItem = "CO-2"
        uc.tsbEnableFilter.PerformClick()
        Assert.Equal({"2-1", "2-2"}, Rows(uc).Select(Function(r) r("ApNr").ToString()).ToArray())
        uc.tsbEnableFilter.PerformClick()
        Assert.Equal(3, Rows(uc).Count)
        Done()
    End Sub

    <Fact>
    Public Sub PutPersonOnDeskThroughMitarbeiterauswahl()
        Dim uc As ucRaumZuwML = Open()
        OnDialog(Sub(f)
                     If TypeOf f Is FAddChangeMit Then
                         Dim dlg As FAddChangeMit = CType(f, FAddChangeMit)
                         dlg.cmdMit.PerformClick()
                         Assert.Equal("Muster, Max", dlg.txtMitarbeiter.Text)
                         dlg.cmdSave.PerformClick()
                     ElseIf f.Text = "Mitarbeiterauswahl" Then
                         Dim grid As DataGridView = TestHost.FindControl(Of DataGridView)(f, "dgPersons")
                         grid.ClearSelection()
                         grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CType(r.DataBoundItem, DataRowView)("PNR").ToString() = "0000001").Selected = True
                         TestHost.FindControl(Of Button)(f, "cmdOK").PerformClick()
                     End If
                 End Sub)
        ' Max sits in room 1: asked, then freed there and put on the free desk 2-2
        ClickCell(uc, uc.colAddChangeMA, RowOf(uc, 2, 2))
        Assert.Contains(TestHost.Messages, Function(m) m.StartsWith("Mitarbeiter ist bereits innerhalb der Liegenschaft / Objekt zugewiesen."))
        Assert.Equal("0000001", Value("SELECT PNR FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 2 AND NOT APFREI"))
        Assert.Equal(True, Value("SELECT APFREI FROM T_FM_BELEGPERS WHERE RAUMNR = 1 AND DESK = 1"))
        Assert.StartsWith("Muster, Max", Rows(uc)(RowOf(uc, 2, 2))("Mit").ToString())
        Done()
    End Sub

    <Fact>
    Public Sub MovingContainerParksPlacesAndDeletes()
        Dim uc As ucRaumZuwML = Open()
        ' park Eva (2-1): dragged from the list, dropped on the container
        DropOn(uc.dgRaumContainer, Drawing.Point.Empty, StartDrag(uc, "m_doDragDrop", uc.dgRaum, RowOf(uc, 2, 1)))
        Assert.Equal("0000002", Value("SELECT SRC_PNR FROM T_FM_BELEGPERS_UMZC WHERE DELETED_DATE IS NULL"))
        Assert.Equal(True, Value("SELECT APFREI FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 1"))
        Assert.Equal(1, uc.dgRaumContainer.Rows.Count)
        Assert.Equal("Beispiel, Eva", uc.dgRaumContainer.Rows(0).Cells(uc.colIdent.Index).Value.ToString())

        ' place her from the container on the free desk 2-2
        DropOn(uc.dgRaum, CellCentre(uc.dgRaum, uc.colTSNR, RowOf(uc, 2, 2)), StartDrag(uc, "m_doDragDropContainer", uc.dgRaumContainer, 0))
        Assert.Equal("0000002", Value("SELECT PNR FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 2 AND NOT APFREI"))
        Assert.Equal(2L, Value("SELECT DEST_DESK FROM T_FM_BELEGPERS_UMZC WHERE DELETED_DATE IS NOT NULL"))
        Assert.Equal(0, uc.dgRaumContainer.Rows.Count)

        ' park Max, then delete the entry
        DropOn(uc.dgRaumContainer, Drawing.Point.Empty, StartDrag(uc, "m_doDragDrop", uc.dgRaum, RowOf(uc, 1, 1)))
        Assert.Equal(1, uc.dgRaumContainer.Rows.Count)
        PressCell(uc.dgRaumContainer, uc.colDelete, 0)
        Assert.Contains("Möchten Sie die gewählte Person löschen?", TestHost.Messages)
        Assert.Equal(0L, Value("SELECT count(*) FROM T_FM_BELEGPERS_UMZC WHERE DELETED_DATE IS NULL"))
        Assert.Equal(0, uc.dgRaumContainer.Rows.Count)
        Done()
    End Sub

    <Fact>
    Public Sub SplitRoomAcrossCostCentres()
        Dim uc As ucRaumZuwML = Open()
        OnDialog(Sub(f)
                     Dim dlg As FProzentAufteilung = CType(f, FProzentAufteilung)
                     Assert.Equal(2, dlg.dgAP.Rows.Count)
                     For Each entry In {Tuple.Create(0, dlg.colKosten, "KST-1"), Tuple.Create(0, dlg.colProzent, "60"),
                                        Tuple.Create(1, dlg.colKosten, "KST-2"), Tuple.Create(1, dlg.colProzent, "40")}
                         dlg.dgAP.CurrentCell = dlg.dgAP.Rows(entry.Item1).Cells(entry.Item2.Index)
                         dlg.dgAP.BeginEdit(True)
                         dlg.dgAP.EditingControl.Text = entry.Item3
                     Next
                     dlg.cmdOK.PerformClick()
                 End Sub)
        ClickCell(uc, uc.colZuw, RowOf(uc, 2, 1))
        Assert.Equal("KST-1", Value("SELECT KOSTEN_ID FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 1"))
        Assert.Equal(40D, CDec(Value("SELECT AP_BEL_PROZ FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 2")))
        Dim row As DataRowView = Rows(uc)(RowOf(uc, 2, 1))
        Assert.Equal("KST-1", row("KOSTEN_ID").ToString())
        Assert.Equal("60,00", row("AP_BEL_PROZ").ToString())
        Done()
    End Sub

    <Fact>
    Public Sub CreateRoomsFromTheDrawing()
        Dim uc As ucRaumZuwML = Open(AddressOf AddDrawingRoom)
        uc.tscRoomTypes.ComboBox.SelectedValue = 2
        SelectInDrawing()
        uc.tsbCreateRoomFromPlan.PerformClick()
        Assert.Equal({"Bitte wählen Sie zuerst einen Raum im Plan aus."}, TestHost.Messages)

        SelectInDrawing(Room3)
        uc.tsbCreateRoomFromPlan.PerformClick()
        Assert.Equal("Arbeitsplätze wurden erfolgreich angelegt!", TestHost.Messages.Last())
        Assert.Equal(2, Value("SELECT RAUMTYP FROM T_FM_BELEGPERS_RAUM WHERE RKV_ID = @r AND VERSION_ID = 2", "@r", Room3))
        Assert.Equal(2L, Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 3 AND APFREI AND VERSION_ID = 2"))
        Assert.Equal(2, Rows(uc).Where(Function(r) r("RKVIDRAUM").ToString() = Room3).Count())

        SelectInDrawing(TestHost.Room1)
        uc.tsbCreateRoomFromPlan.PerformClick()
        Assert.Equal("Ein gewählter Raum ist bereits zugewiesen.", TestHost.Messages.Last())
        Assert.Equal(1L, Value("SELECT count(*) FROM T_FM_BELEGPERS_RAUM WHERE RKV_ID = @r", "@r", TestHost.Room1))
        Done()
    End Sub

    <Fact>
    Public Sub ChangeDeskNumber()
        Dim pos As Guid = Guid.NewGuid()
        Dim uc As ucRaumZuwML = Open(Sub(ds) TestHost.Insert(ds, "T_FM_BELEGPERS_AP_POSITION", "POS_UID", pos, "versionid", 2, "RAUMNUMMER", "2", "TISCHNUMMER", "2",
                                                             "X", 1.0, "Y", 1.0, "ROTATION", 0.0, "SCALE", 1.0, "RKVIDRAUM", TestHost.Room2, "FILENAME", "Plan.dwf"))
        Dim answer As String = Nothing
        OnDialog(Sub(f)
                     f.Controls.OfType(Of TextBox)().Single().Text = answer
                     CType(f.AcceptButton, Button).PerformClick()
                 End Sub)
        For Each input As String In {"abc", "0", "1"}
            answer = input
            ClickMenu(uc, RowOf(uc, 2, 2), "CHANGEDDESK")
        Next
        Assert.Equal({"Keine gültige Desk Nummer.", "Keine gültige Desk Nummer.", "Diese Desknummer ist bereits vorhanden."}, TestHost.Messages)
        answer = "5"
        ClickMenu(uc, RowOf(uc, 2, 2), "CHANGEDDESK")
        Assert.Equal(1L, Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 5 AND APFREI"))
        Assert.Equal("5", Value("SELECT TISCHNUMMER FROM T_FM_BELEGPERS_AP_POSITION WHERE POS_UID = @p", "@p", pos))
        Assert.NotEqual(-1, RowOf(uc, 2, 5))
        Done()
    End Sub

    <Fact>
    Public Sub PlaceAndDeleteDeskSymbol()
        Dim palette As New XMLDoc("Palette.dwf.ish.xml")
        palette.GraphDoc.GeomGroupDefinitions.Add(New ISHGGroupDefinition("AP_Tisch", New Drawing.RectangleF(-0.5F, -0.5F, 1, 1)), "AP_Tisch")
        Markup.Core.Markup.Instance.Paletts.PalettsItems = New Dictionary(Of String, List(Of Markup.Core.PaletteItem)) From {
            {"Belegung", New List(Of Markup.Core.PaletteItem) From {New Markup.Core.PaletteItem With {.Item = New ISHGGroupInstance("AP", "AP_Tisch", Nothing), .XMLDoc = palette}}}}
        Try
            Dim uc As ucRaumZuwML = Open()
            Dim doc As XMLDoc = XMLDoc.CurrentXMLDoc
            Assert.Equal("AP_Tisch", uc.tscbSymbol.Text)
            Dim row As Integer = RowOf(uc, 1, 1)
            SelectRow(uc, row)

            ' an aborted point command releases the drawing
            uc.tsbPosAP.PerformClick()
            doc.GraphDoc.ExcecuteCmd(TORTERIO2DEngine.TORTERIODocuments.ISHGDocument.DrawCommands.Abort)
            Assert.False(doc.GraphDoc.IsAESuspended)

            ' a point outside the desk's room is refused
            uc.tsbPosAP.PerformClick()
            Assert.True(doc.GraphDoc.CMDActive)
            doc.GraphDoc.CommitPointCommand(New TORTERIOPoint(50, 50))
            Assert.StartsWith("Der Arbeitsplatz kann in diesem Raum nicht positioniert werden!", TestHost.Messages.Last())
            Assert.Equal(0L, Value("SELECT count(*) FROM T_FM_BELEGPERS_AP_POSITION"))

            ' the centre of room 1 (a 20 m² square from 0,0)
            uc.tsbPosAP.PerformClick()
            doc.GraphDoc.CommitPointCommand(New TORTERIOPoint(2, 2))
            Dim pos As Guid = CType(Value("SELECT POS_UID FROM T_FM_BELEGPERS_AP_POSITION WHERE versionid = 2 AND RAUMNUMMER = '1' AND TISCHNUMMER = '1' AND SYMBOL_NAME = 'AP_Tisch' AND X = 2 AND Y = 2"), Guid)
            Assert.Equal(pos, Rows(uc)(row)("POS_UID"))
            Assert.True(doc.GraphDoc.GraphObjects.ContainsKey(pos.ToString()))
            Assert.False(doc.GraphDoc.IsAESuspended)

            SelectRow(uc, row)
            uc.tsbPosAPDelete.PerformClick()
            Assert.Equal("Die Positionen wurden erflogreich gelöscht.", TestHost.Messages.Last())
            Assert.Equal(0L, Value("SELECT count(*) FROM T_FM_BELEGPERS_AP_POSITION"))
            Assert.False(doc.GraphDoc.GraphObjects.ContainsKey(pos.ToString()))

            ' again in the room assignment opened anew (another department chosen): desk 2-1 in the centre of room 2
            m_PlugIn.cmbAbteilung.SelectedValue = 1
            m_PlugIn.cmdRaumZuw.PerformClick()
            uc = Current()
            SelectRow(uc, RowOf(uc, 2, 1))
            uc.tsbPosAP.PerformClick()
            doc.GraphDoc.CommitPointCommand(New TORTERIOPoint(8.2, 2.7))
            Assert.Equal(1L, Value("SELECT count(*) FROM T_FM_BELEGPERS_AP_POSITION WHERE RAUMNUMMER = '2' AND TISCHNUMMER = '1'"))
            Assert.False(doc.GraphDoc.IsAESuspended)
            Done()
        Finally
            Markup.Core.Markup.Instance.Paletts.PalettsItems = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub RoomTypeAndBemerkungEditsAreSaved()
        Dim uc As ucRaumZuwML = Open()
        ' room 1 (one desk) becomes a Doppelbüro
        Dim drv As DataRowView = Rows(uc)(RowOf(uc, 1, 1))
        drv("ID") = 2
        drv.EndEdit()
        Assert.Equal(2, Value("SELECT RAUMTYP FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR = 1"))
        Assert.Equal(2, CInt(Rows(uc)(RowOf(uc, 1, 1))("ID")))

        ' room 2 has two desks: an Einzelbüro is refused
        drv = Rows(uc)(RowOf(uc, 2, 1))
        drv("ID") = 1
        drv.EndEdit()
        Assert.StartsWith("Der neue Raumtyp kann die bereits vorhandene Anzahl von Arbeitsplätzen nicht mehr aufnehmen!", TestHost.Messages.Single())
        Assert.Equal(2, Value("SELECT RAUMTYP FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR = 2"))

        drv = Rows(uc)(RowOf(uc, 2, 1))
        drv("BEMERKUNG") = "Fensterplatz"
        drv.EndEdit()
        Assert.Equal("Fensterplatz", Value("SELECT BEMERKUNG FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 1"))
        ' and cleared again (as the grid clears a cell)
        drv("BEMERKUNG") = DBNull.Value
        drv.EndEdit()
        Assert.Equal(DBNull.Value, Value("SELECT BEMERKUNG FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 1"))
        Done()
    End Sub

    <Fact>
    Public Sub ContextMenuDeletesDissolvesAndAppendsDesks()
        Dim uc As ucRaumZuwML = Open(Sub(ds) TestHost.Insert(ds, "T_FM_BELEGFLAECHE", "BELEG_ID", 1, "BER_ID", 1, "VERS_ID", 1, "RKV_ID", TestHost.Room1))
        OnDialog(Sub(f) f.Close())   ' the cost-centre split that follows each of these
        ' the rough occupancy of room 1 in the chosen rough version
        ClickMenu(uc, RowOf(uc, 1, 1), "ROOM_GBELEG")
        Assert.Equal(0L, Value("SELECT count(*) FROM T_FM_BELEGFLAECHE"))
        ' a desk share on 1-1
        ClickMenu(uc, RowOf(uc, 1, 1), "APPENDDESKSHARING")
        Assert.Equal(2L, Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 1 AND DESK = 1"))
        ' room 2 is full
        ClickMenu(uc, RowOf(uc, 2, 1), "APPENDDESK")
        Assert.StartsWith("Die Kapazität von diesem Raum ist leider ausgeschöpft!", TestHost.Messages.Last())
        ' Eva leaves her desk 2-1: it stays as a free desk, she stays in the department without a room
        ClickMenu(uc, RowOf(uc, 2, 1), "CLEAR_ROOT")
        Assert.Equal(True, Value("SELECT APFREI FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 1"))
        Assert.Equal(0, Value("SELECT RAUMNR FROM T_FM_BELEGPERS WHERE PNR = '0000002' AND NOT APFREI"))
        ' dissolve desk 2-2, then room 1
        ClickMenu(uc, RowOf(uc, 2, 2), "CLEAR_AP")
        Assert.Equal(0L, Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 2"))
        ClickMenu(uc, RowOf(uc, 1, 1), "CLEAR_ROOM")
        Assert.Equal(0L, Value("SELECT count(*) FROM T_FM_BELEGPERS WHERE RAUMNR = 1"))
        Assert.Equal(0L, Value("SELECT count(*) FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR = 1"))
        Assert.Equal({"2-1"}, Rows(uc).Select(Function(r) r("ApNr").ToString()).ToArray())
        Done()
    End Sub

    <Fact>
    Public Sub ContextMenuLinksAndUnlinksDrawingRoomsAndDesks()
        Dim uc As ucRaumZuwML = Open(Sub(ds)
                                         AddDrawingRoom(ds)
                                         ' rooms 3 and 4 both linked to it (as a desk link leaves them)
                                         For Each raumnr In {3, 4}
                                             TestHost.Insert(ds, "T_FM_BELEGPERS_RAUM", "VERSION_ID", 2, "RAUMNR", raumnr, "RAUMTYP", 1, "RKV_ID", Room3)
                                         Next
                                     End Sub)
        ' room 1 moves to the drawing room 3, which rooms 3 and 4 lose
        SelectInDrawing(Room3)
        ClickMenu(uc, RowOf(uc, 1, 1), "ROOM_ADD")
        Assert.Equal(Room3, Value("SELECT RKV_ID FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR = 1"))
        Assert.Equal(1L, Value("SELECT count(*) FROM T_FM_BELEGPERS_RAUM WHERE RKV_ID = @r", "@r", Room3))
        Assert.Equal(Room3, Rows(uc)(RowOf(uc, 1, 1))("RKVIDRAUM"))
        ClickMenu(uc, RowOf(uc, 1, 1), "ROOM_DELETE")
        Assert.Equal(DBNull.Value, Value("SELECT RKV_ID FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR = 1"))

        ' the drawing desk 2-1 linked to list desk 2-1, then unlinked (the desk becomes free)
        SelectInDrawing(TestHost.Room2 & "-1")
        ClickMenu(uc, RowOf(uc, 2, 1), "AP_ADD")
        Assert.Equal("1", Value("SELECT tischnummer FROM T_FM_BELEGPERS_AP WHERE ap_rkv_id = @d AND raumnummer = '2' AND VersionID = 2", "@d", TestHost.Room2 & "-1"))
        ClickMenu(uc, RowOf(uc, 2, 1), "AP_DELETE")
        Assert.Equal(0L, Value("SELECT count(*) FROM T_FM_BELEGPERS_AP"))
        Assert.Equal(True, Value("SELECT APFREI FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 1"))
        Done()
    End Sub

    <Fact>
    Public Sub ContextMenuChangesDepartment()
        ' a second department of the object, in use (Nina, without a room)
        Dim uc As ucRaumZuwML = Open(Sub(ds)
                                         TestHost.Insert(ds, "T_FM_ABTEILUNG", "ID", 2, "NAME", "Einkauf", "NAME_KURZ", "EK", "NAME_LANG", "Einkauf", "KOPF", 1, "RKV_ID", TestHost.ObjId)
                                         TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 2, "ABT_ID", 2, "PNR", "0000003", "DVERNR", "1", "IDENT", "Neu, Nina",
                                                         "APFREI", False, "RAUMNR", 0, "DESK", 0, "RKV_ID", TestHost.ObjId, "RKV_LEN", 10)
                                     End Sub)
        OnDialog(Sub(f)
                     Dim dlg As FChangeAbt = CType(f, FChangeAbt)
                     dlg.cmbAbteilung.SelectedValue = 2
                     dlg.cmdOK.PerformClick()
                 End Sub)
        ClickMenu(uc, RowOf(uc, 2, 1), "CHANGEABT")
        Assert.Equal(2, Value("SELECT ABT_ID FROM T_FM_BELEGPERS WHERE RAUMNR = 2 AND DESK = 1"))
        Assert.Equal(1, Value("SELECT ABT_ID FROM T_FM_BELEGPERS WHERE RAUMNR = 1 AND DESK = 1"))
        Assert.StartsWith("Einkauf", Rows(uc)(RowOf(uc, 2, 1))("ABT_NAME_LANG").ToString())
        Done()
    End Sub

End Class
