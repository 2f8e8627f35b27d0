Imports System.Drawing
Imports TORTERIO.TORTERIOGeometrics
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects

''' <summary>
''' The desk symbols in the drawing (Beleg_AP_ScriptIconHandler): shown for the plan and versions, drawn, selected,
''' moved and turned, as the host's drawing calls the handler. Room 1 of the test site lies at x, y 0..4.47, room 2
''' at x 5.47..10.95 (DemoHost.BuildDrawing).
''' </summary>
Public Class ScriptIconTests

    Private Shared ReadOnly Pin As New Guid("00000000-0000-0000-0000-000000000001")
    Private Shared ReadOnly Desk As New Guid("00000000-0000-0000-0000-000000000002")

    ''' <summary>A desk symbol of plan "Plan.dwf" in the detail version 2 of the test site.</summary>
    Private Shared Sub InsertPosition(ByVal ds As TORTERIODataSource, ByVal uid As Guid, ByVal room As Integer, ByVal x As Double, ByVal y As Double,
                                      Optional ByVal symbol As String = "", Optional ByVal version As Integer = 2, Optional ByVal file As String = "Plan.dwf")
        TestHost.Insert(ds, "T_FM_BELEGPERS_AP_POSITION", "POS_UID", uid, "versionid", version, "RAUMNUMMER", room.ToString(), "TISCHNUMMER", "1",
                        "X", x, "Y", y, "ROTATION", 10.0, "SCALE", 1.5, "SYMBOL_NAME", symbol, "RKVIDRAUM", If(room = 1, TestHost.Room1, TestHost.Room2), "FILENAME", file)
    End Sub

    ''' <summary>
    ''' The test site with a pin in room 1 and a desk in room 2 (the symbol "Schreibtisch" of the host's palette when
    ''' withPalette, else a pin too), shown in the plug-in; 20 px per metre.
    ''' </summary>
    Private Shared Function ShowSite(ByRef ds As TORTERIODataSource, Optional ByVal withPalette As Boolean = False) As XMLDoc
        Markup.Core.Markup.Instance.Paletts.PalettsItems = Nothing
        If withPalette Then LoadPalette()
        ds = TestHost.Reset()
        TestHost.MakeSite(ds)
        InsertPosition(ds, Pin, 1, 2, 2)
        InsertPosition(ds, Desk, 2, 8, 2, If(withPalette, "Schreibtisch", ""))
        TestHost.ShowPlugIn(ds)
        Dim doc As XMLDoc = XMLDoc.CurrentXMLDoc
        doc.GraphDoc.Scale = 20
        doc.GraphDoc.OffsetY = 200
        Return doc
    End Function

    ''' <summary>The host's palette: the block "Schreibtisch" 1 x 0.5 m, scaled 2 by its palette item.</summary>
    Private Shared Sub LoadPalette()
        Dim paletteDoc As New XMLDoc("Palette.dwf.ish.xml")
        paletteDoc.GraphDoc.GeomGroupDefinitions.Add(New ISHGGroupDefinition("Schreibtisch", New RectangleF(-0.5F, -0.25F, 1, 0.5F)), "Schreibtisch")
        Dim item As New Markup.Core.PaletteItem With {.Item = New ISHGGroupInstance("Schreibtisch", "Schreibtisch", Nothing) With {.ScaleX = 2, .ScaleY = 2}, .XMLDoc = paletteDoc}
        Markup.Core.Markup.Instance.Paletts.PalettsItems = New Dictionary(Of String, List(Of Markup.Core.PaletteItem)) From {{"Büro", New List(Of Markup.Core.PaletteItem) From {item}}}
    End Sub

    Private Shared Function Icon(ByVal doc As XMLDoc, ByVal uid As Guid) As ISHGScriptIcon
        Return CType(doc.GraphDoc.GraphObjects(uid.ToString()), ISHGScriptIcon)
    End Function

    ''' <summary>The site with the palette, drawn, and its palette symbol selected.</summary>
    Private Shared Function SelectedPaletteSymbol(ByRef ds As TORTERIODataSource, ByRef doc As XMLDoc) As ISHGScriptIcon
        doc = ShowSite(ds, True)
        Dim deskIcon As ISHGScriptIcon = Icon(doc, Desk)
        Paint(doc)
        deskIcon.SelectMe()
        Return deskIcon
    End Function

    Private Shared Function Icons(ByVal doc As XMLDoc) As List(Of ISHGScriptIcon)
        Return doc.GraphDoc.GraphObjects.OfType(Of ISHGScriptIcon)().ToList()
    End Function

    ''' <summary>The host paints every script icon through its handler.</summary>
    Private Shared Function Paint(ByVal doc As XMLDoc) As Bitmap
        Dim bmp As New Bitmap(300, 250)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            doc.GraphDoc.Graph = g
            For Each i As ISHGScriptIcon In Icons(doc)
                i.ScriptHandler.Draw(g, i)
            Next
        End Using
        Return bmp
    End Function

    Private Shared Function Position(ByVal ds As TORTERIODataSource, ByVal uid As Guid) As String
        Return TestHost.Scalar(ds, "SELECT X || '/' || Y || '/' || ROTATION FROM T_FM_BELEGPERS_AP_POSITION WHERE POS_UID = @uid", "@uid", uid).ToString()
    End Function

    <Fact>
    Public Sub ShowsTheIconsOfThePlanAndVersionReplacingEarlierOnes()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        InsertPosition(ds, Pin, 1, 2, 3)
        InsertPosition(ds, Desk, 2, 8, 2)
        InsertPosition(ds, Guid.NewGuid(), 1, 1, 1, version:=7)
        InsertPosition(ds, Guid.NewGuid(), 1, 1, 1, file:="Anderer.dwf")
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        Dim doc As XMLDoc = XMLDoc.CurrentXMLDoc

        Assert.Equal({Pin.ToString(), Desk.ToString()}, Icons(doc).Select(Function(i) i.Name).OrderBy(Function(n) n).ToArray())
        Dim pinIcon As ISHGScriptIcon = Icon(doc, Pin)
        Assert.IsType(Of GarlaRen.Beleg_AP_ScriptIconHandler)(pinIcon.ScriptHandler)
        Assert.Equal("1-1", pinIcon.RKVId)
        Assert.Equal({2.0, 3.0, 10.0, 1.5}, {pinIcon.X, pinIcon.Y, pinIcon.Rotation, pinIcon.ScaleX})
        Assert.Equal(GarlaRen.Beleg_AP_ScriptIconHandler.HandlerName, pinIcon.LayerName)

        ' After the desk symbol in room 2 was removed and the pin moved, a refresh shows what is stored now.
        ds.ExcecuteNonQuery("DELETE FROM T_FM_BELEGPERS_AP_POSITION WHERE POS_UID = @uid", ds.GetNewParameter("@uid", Desk))
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS_AP_POSITION SET X = 4 WHERE POS_UID = @uid", ds.GetNewParameter("@uid", Pin))
        GarlaRen.BelMan_Service.Beleg_AP_ScriptHandler.OnXmlDocChanged(doc, ds, True, plugIn.DVersIDs)
        Assert.Equal(Pin.ToString(), Assert.Single(Icons(doc)).Name)
        Assert.Equal(4.0, Icon(doc, Pin).X)
    End Sub

    <Fact>
    Public Sub WithoutVersionNoIconsAreShown()
        Dim ds As TORTERIODataSource = Nothing
        Dim doc As XMLDoc = ShowSite(ds)
        Assert.Equal(2, Icons(doc).Count)

        GarlaRen.BelMan_Service.Beleg_AP_ScriptHandler.OnXmlDocChanged(doc, ds, True, String.Empty)

        Assert.Empty(Icons(doc))
        Assert.Equal(2, doc.GraphDoc.GraphObjects.OfType(Of ISHGPolyLine)().Count(Function(p) p.GewerkID = 49))
        Assert.Null(LogHandler.LastError)
    End Sub

    ''' <summary>A stored position without a scale: the error is reported and the drawing takes its updates again.</summary>
    <Fact>
    Public Sub ARowThatFailsLeavesTheDrawingResumed()
        Dim ds As TORTERIODataSource = Nothing
        Dim doc As XMLDoc = ShowSite(ds)
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS_AP_POSITION SET SCALE = NULL WHERE POS_UID = @uid", ds.GetNewParameter("@uid", Desk))

        GarlaRen.BelMan_Service.Beleg_AP_ScriptHandler.OnXmlDocChanged(doc, ds, True, "2")

        Assert.NotNull(LogHandler.LastError)
        Assert.False(doc.IsAESuspended)
        Assert.False(doc.GraphDoc.IsAESuspended)
    End Sub

    <Fact>
    Public Sub DrawsPinAndPaletteSymbolAndSelectsWithGrip()
        Try
            Dim ds As TORTERIODataSource = Nothing
            Dim doc As XMLDoc = ShowSite(ds, True)
            Dim pinIcon As ISHGScriptIcon = Icon(doc, Pin)
            Dim deskIcon As ISHGScriptIcon = Icon(doc, Desk)
            Paint(doc)

            ' The pin is 1 m * SCALE 1.5 = 30 px wide, centred on the point.
            Dim pinBounds As RectangleF = CType(pinIcon.Tag, GarlaRen.Beleg_AP_ScriptIconHandler.TagDataGenericScript).Bounds
            Assert.Equal({25.0F, 30.0F}, {pinBounds.X, pinBounds.Width})
            ' The palette symbol: its block scaled 2 (palette) * 1.5 (row), painted around the point.
            Dim inst As ISHGGroupInstance = CType(CType(deskIcon.Tag, GarlaRen.Beleg_AP_ScriptIconHandler.TagDataGenericScript).PaletteItemInstance, ISHGGroupInstance)
            Assert.Equal({"Schreibtisch", "3", "10"}, {inst.BlockName, inst.ScaleX.ToString(), inst.Rotation.ToString()})

            ' A click on the pin (at 40, 140, 20 px above its point on the screen) finds it; selecting shows its grip at
            ' the point and paints it red.
            Dim hit As ArrayList = doc.GraphDoc.GetGraphElementsByPoint(New PointF(40, 140))
            Assert.Contains(pinIcon, hit.Cast(Of Object)())
            pinIcon.SelectMe()
            Dim grip As ISHGGripPoint = CType(doc.GraphDoc.GripPoints(Pin.ToString() & "ICO_0"), ISHGGripPoint)
            Assert.True(pinIcon.Selected)
            Assert.Equal({2.0, 2.0}, {grip.X, grip.Y})
            Dim red As Color = Paint(doc).GetPixel(40, 140)
            Assert.True(red.R - red.G > 60, red.ToString())

            ' Selecting the desk deselects the pin and drops its grip.
            deskIcon.SelectMe()
            Assert.False(pinIcon.Selected)
            Assert.Null(doc.GraphDoc.GripPoints(Pin.ToString() & "ICO_0"))
            Assert.NotNull(doc.GraphDoc.GripPoints(Desk.ToString() & "ICO_0"))
            Assert.Same(deskIcon, Assert.Single(doc.GraphDoc.SelectedObjects.Cast(Of Object)()))

            ' Without write rights an icon is selected but gets no grip.
            deskIcon.DeselectMe()
            GarlaRen.BelMan_Service.Beleg_AP_ScriptHandler.OnXmlDocChanged(doc, ds, False, "2")
            Icon(doc, Pin).SelectMe()
            Assert.True(Icon(doc, Pin).Selected)
            Assert.Null(doc.GraphDoc.GripPoints(Pin.ToString() & "ICO_0"))
        Finally
            Markup.Core.Markup.Instance.Paletts.PalettsItems = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub MovingAnIconInsideItsRoomSavesThePosition()
        Dim ds As TORTERIODataSource = Nothing
        Dim doc As XMLDoc = ShowSite(ds)
        Dim pinIcon As ISHGScriptIcon = Icon(doc, Pin)
        Paint(doc)
        pinIcon.SelectMe()
        Dim grip As ISHGGripPoint = CType(doc.GraphDoc.GripPoints(Pin.ToString() & "ICO_0"), ISHGGripPoint)

        pinIcon.ScriptHandler.MoveGripPoint(grip, New TORTERIOPoint(3, 1.5), pinIcon)
        Assert.Equal({3.0, 1.5}, {pinIcon.X, pinIcon.Y})
        pinIcon.ScriptHandler.MoveGripPointEnd(grip, New TORTERIOPoint(3.5, 1.25), pinIcon)

        Assert.Equal("3.5/1.25/10", Position(ds, Pin))
        Assert.Equal({3.5, 1.25}, {pinIcon.X, pinIcon.Y})
        Assert.Empty(TestHost.Messages)
    End Sub

    <Fact>
    Public Sub MovingAnIconOutOfItsRoomPutsItBackAndNamesTheRoom()
        Dim ds As TORTERIODataSource = Nothing
        Dim doc As XMLDoc = ShowSite(ds)
        Dim pinIcon As ISHGScriptIcon = Icon(doc, Pin)
        Paint(doc)
        pinIcon.SelectMe()
        Dim grip As ISHGGripPoint = CType(doc.GraphDoc.GripPoints(Pin.ToString() & "ICO_0"), ISHGGripPoint)

        ' Into room 2, then outside every room: both go back to where the drag started.
        For Each target As TORTERIOPoint In {New TORTERIOPoint(7, 2), New TORTERIOPoint(30, 30)}
            pinIcon.ScriptHandler.MoveGripPoint(grip, target, pinIcon)
            pinIcon.ScriptHandler.MoveGripPointEnd(grip, target, pinIcon)
            Assert.Equal({2.0, 2.0}, {pinIcon.X, pinIcon.Y})
        Next

        Assert.Equal("2/2/10", Position(ds, Pin))
        Assert.Equal(2, TestHost.Messages.Count)
        Assert.All(TestHost.Messages, Sub(m) Assert.Equal("Der Arbeitsplatz kann in diesem Raum nicht positioniert werden! " & vbNewLine &
                                                          " Er darf nur im Raum """ & TestHost.Room1 & """ positioniert werden.", m))
    End Sub

    ''' <summary>Snapping a selected palette symbol: its edge turns parallel to the target edge; a symbol without a screen
    ''' outline yet finds no target.</summary>
    <Fact>
    Public Sub SnappingAPaletteSymbol()
        Try
            Dim ds As TORTERIODataSource = Nothing
            Dim doc As XMLDoc = Nothing
            Dim deskIcon As ISHGScriptIcon = SelectedPaletteSymbol(ds, doc)
            Dim handler As GarlaRen.Beleg_AP_ScriptIconHandler = CType(deskIcon.ScriptHandler, GarlaRen.Beleg_AP_ScriptIconHandler)
            Assert.Null(handler.GetSnapObjects(doc.GraphDoc.Graph, deskIcon, New ISHGGroupInstance("Schreibtisch", "Schreibtisch", Nothing)))

            ' An edge tilted up or down against a level target edge: turned by the angle it lies parallel to it.
            For Each source As PointF() In {({New PointF(0, 5), New PointF(10, 15)}), ({New PointF(0, 5), New PointF(10, -5)})}
                Dim snap As New GarlaRen.Beleg_AP_ScriptIconHandler.SnapResult With {
                    .TargetExtends = {New PointF(0, 0), New PointF(20, 0)}, .TargetP2Index = 1, .SourceExtends = source, .SourceP2Index = 1}
                Assert.Equal(0.0, System.Math.Sin(snap.SourceAngle + snap.TargetDiffAngle - snap.TargetAngle), 6)
            Next
        Finally
            Markup.Core.Markup.Instance.Paletts.PalettsItems = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub RotatingAPaletteSymbolSavesTheRotation()
        Try
            Dim ds As TORTERIODataSource = Nothing
            Dim deskIcon As ISHGScriptIcon = SelectedPaletteSymbol(ds, Nothing)

            deskIcon.RotateDelta(20)
            deskIcon.RotateDelta(15)
            deskIcon.RotateEnd(False)
            Assert.Equal("8/2/45", Position(ds, Desk))

            ' An aborted turn stores nothing and turns the symbol back.
            deskIcon.RotateDelta(30)
            deskIcon.RotateEnd(True)
            Assert.Equal("8/2/45", Position(ds, Desk))
            Assert.Equal(45.0, CType(deskIcon.Tag, GarlaRen.Beleg_AP_ScriptIconHandler.TagDataGenericScript).PaletteItemInstance.Rotation)
        Finally
            Markup.Core.Markup.Instance.Paletts.PalettsItems = Nothing
        End Try
    End Sub

End Class
