Imports GarlaRen.Belegung

''' <summary>
''' The shared occupancy routines (Belegung.M_Shared) as the controls call them, on the test site in the private
''' PostgreSQL; their T-SQL runs through the stand-in data source. Rows of MakeSite: ROW_ID 1 = room 1 desk 1
''' (0000001), 2 = room 2 desk 1 (0000002), 3 = room 2 desk 2 (free); detail version 2, rough version 1.
''' </summary>
Public Class SharedDbTests

    ' ---------- jobs ----------

    <Fact>
    Public Sub FreeDeskKeepsPersonAndClearsFunction()
        Dim ds As TORTERIODataSource = NewSite()
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET FUNKTION='Leitung', BEMERKUNG='Fenster' WHERE ROW_ID=1")
        M_Shared.APMakeFree(ds, BelegRow(ds, 1))
        Dim r As DataRow = Pers(ds, "ROW_ID=1")(0)
        Assert.True(CBool(r("APFREI")))
        Assert.True(IsDBNull(r("FUNKTION")) AndAlso IsDBNull(r("BEMERKUNG")))
        Assert.Equal("0000001", r("PNR"))
        Assert.Equal(1, r("CHUID"))
        Assert.Equal(ConnectionState.Closed, ds.Connection.State)
    End Sub

    <Fact>
    Public Sub DeleteDeskRemovesOnlyThatRow()
        Dim ds As TORTERIODataSource = NewSite()
        Assert.True(M_Shared.APDelete(ds, 3))
        Assert.Equal({1, 2}, Pers(ds, "true").Select(Function(r) CInt(r("ROW_ID"))))
        Assert.Equal(2L, TestHost.Scalar(ds, "SELECT count(*) FROM T_FM_BELEGPERS_RAUM"))
    End Sub

    <Fact>
    Public Sub CopyAndMoveDeskToAnotherRoom()
        Dim ds As TORTERIODataSource = NewSite()
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET FUNKTION='Leitung' WHERE ROW_ID=1")
        ' Drop of an occupied desk on another room: copy there, the old desk stays free.
        Assert.True(M_Shared.APCopy2Room(ds, 1, 2, 3))
        M_Shared.APMakeFree(ds, BelegRow(ds, 1))
        Dim copy As DataRow = Pers(ds, "RAUMNR=2 AND DESK=3").Single()
        Assert.Equal("0000001", copy("PNR"))
        Assert.Equal("Leitung", copy("FUNKTION"))
        Assert.False(CBool(copy("APFREI")))
        Assert.Equal(1, copy("CRUID"))
        Assert.True(CBool(Pers(ds, "ROW_ID=1")(0)("APFREI")))
        ' Moving keeps the row.
        Assert.True(M_Shared.APMove2Room(ds, 2, 1, 2))
        Dim moved As DataRow = Pers(ds, "ROW_ID=2")(0)
        Assert.Equal({1, 2}, {CInt(moved("RAUMNR")), CInt(moved("DESK"))})
    End Sub

    <Fact>
    Public Sub CreateRoomWithItsEmptyDesks()
        Dim ds As TORTERIODataSource = NewSite()
        ' As "Raum aus Vorlage anlegen": room type Doppelbüro (KOPF 2).
        Dim roomNr As Integer = M_Shared.APCreateNewRoom(ds, 2, 2, "")
        Assert.Equal(3, roomNr)
        Dim room As DataRow = ds.RunQuery("SELECT * FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR=3").Rows(0)
        Assert.Equal({2, 2, 1}, {CInt(room("VERSION_ID")), CInt(room("RAUMTYP")), CInt(room("CRUID"))})
        Assert.True(IsDBNull(room("RKV_ID")))
        Assert.True(M_Shared.APCreateEmptyDesks(ds, roomNr, 1, TestHost.ObjId, 2, 2, 1))
        Dim desks As DataRow() = Pers(ds, "RAUMNR=3")
        Assert.Equal({1, 2}, desks.Select(Function(r) CInt(r("DESK"))))
        For Each d As DataRow In desks
            Assert.True(CBool(d("APFREI")))
            Assert.Equal({"0000000", "Neuer Arbeitsplatz", "1", TestHost.ObjId}, {CStr(d("PNR")), CStr(d("IDENT")), CStr(d("DVERNR")), CStr(d("RKV_ID"))})
            Assert.Equal({1, 2, 10}, {CInt(d("ABT_ID")), CInt(d("VERSION_ID")), CInt(d("RKV_LEN"))})
        Next
    End Sub

    <Fact>
    Public Sub AppendDeskToRoomWithRoomLeft()
        Dim ds As TORTERIODataSource = NewSite()
        TestHost.Insert(ds, "T_FM_RAUMTYP", "ID", 3, "NAME", "Gruppenbüro", "KOPF", 4, "M2", 40)
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS_RAUM SET RAUMTYP=3 WHERE RAUMNR=2")
        Dim data As M_Shared.FM_BelegRow = BelegRow(ds, 3)
        ' As the menu item "APPENDDESK": only when the room is not full.
        Assert.True(M_Shared.APCheckRoomNOTIsFull(ds, data.RaumNr, data.VersionId))
        M_Shared.APAppendEmptyDesks(ds, 2, data.AbtId, data.RKV_ID, data.VersionId, 1)
        Dim desk As DataRow = Pers(ds, "RAUMNR=2 AND DESK=3").Single()
        Assert.True(CBool(desk("APFREI")))
        Assert.Equal({"0000000", "Neuer Arbeitsplatz"}, {CStr(desk("PNR")), CStr(desk("IDENT"))})
        Assert.Equal(10, desk("RKV_LEN"))
    End Sub

    <Fact>
    Public Sub DeskSharingCheck()
        Dim ds As TORTERIODataSource = NewSite()
        Assert.False(M_Shared.APCheckRoomIsDeskSharing(ds, 2, 1, 2))
        Assert.False(M_Shared.APCheckRoomIsDeskSharing(ds, 2))
        ' "APPENDDESKSHARING": a second row on room 2 desk 1.
        M_Shared.APAppendEmptyDesks(ds, 2, 1, 1, TestHost.ObjId, 2, 1)
        Assert.True(M_Shared.APCheckRoomIsDeskSharing(ds, 2, 1, 2))
        Assert.True(M_Shared.APCheckRoomIsDeskSharing(ds, 2))
        ' Another version or desk is not shared; an unknown row is not either.
        Assert.False(M_Shared.APCheckRoomIsDeskSharing(ds, 2, 1, 1))
        Assert.False(M_Shared.APCheckRoomIsDeskSharing(ds, 2, 2, 2))
        Assert.False(M_Shared.APCheckRoomIsDeskSharing(ds, 99))
    End Sub

    <Fact>
    Public Sub ChangeRoomDepartment()
        Dim ds As TORTERIODataSource = NewSite()
        TestHost.Insert(ds, "T_FM_ABTEILUNG", "ID", 2, "NAME", "Einkauf", "NAME_KURZ", "EK", "NAME_LANG", "Einkauf", "KOPF", 2, "RKV_ID", TestHost.ObjId)
        ' As ucRaumZuw.ChangeAbt: the chosen department's name, its id in the object, then the room.
        Dim name As String = M_Shared.APGetAbtName(ds, 2)
        Assert.Equal("Einkauf", name)
        Dim abtId As Integer = M_Shared.APGetAbtIDByRKVIdAndName(ds, name, TestHost.ObjId)
        Assert.Equal(2, abtId)
        M_Shared.APChangeAbt(ds, 2, abtId, 2)
        Assert.Equal({1, 2, 2}, Pers(ds, "true").Select(Function(r) CInt(r("ABT_ID"))))
        ' Not found in another object ("Zu dieser Abteilung konnte keine Id gefunden werden!").
        Assert.Equal(0, M_Shared.APGetAbtIDByRKVIdAndName(ds, name, "900001-002"))
    End Sub

    <Fact>
    Public Sub RowsByPnrAreTheOccupiedOnesOfTheVersions()
        Dim ds As TORTERIODataSource = NewSite()
        TestHost.Insert(ds, "T_FM_VERSION", "ID", 3, "NAME", "Detail Plan", "VERSION", 2, "BER_ID", 2, "RKV_ID", TestHost.ObjId, "BESTAND", False)
        M_Shared.APCopy2Room(ds, 1, 2, 3)
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET VERSION_ID=3 WHERE ROW_ID=4")
        M_Shared.APCopy2Room(ds, 1, 2, 4)
        M_Shared.APMakeFree(ds, 5)
        Dim rows As DataTable = M_Shared.APGetRowsByPNR(ds, "0000001", "1", "2, 3")
        Assert.Equal({1, 4}, rows.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("ROW_ID"))).OrderBy(Function(i) i))
        Assert.Single(M_Shared.APGetRowsByPNR(ds, "0000001", "1", "2").Rows)
        Assert.Empty(M_Shared.APGetRowsByPNR(ds, "0000001", "2", "2, 3").Rows)
        ' A version list that is not a list of numbers gives Nothing.
        Assert.Null(M_Shared.APGetRowsByPNR(ds, "0000001", "1", "2;3"))
    End Sub

    <Fact>
    Public Sub PnrUsedOtherRkvIdsText()
        Dim ds As TORTERIODataSource = NewSite()
        ' Seen from another object, person 0000001 is placed in object 900001-001.
        Assert.Equal("PNR: 0000001, NAME: Muster, Max, Liegenschaft: Test, Objekt: Testhaus, RAUMNUMMER: E.001, RAUMNR-DESK: 1-1" & vbNewLine,
                     M_Shared.APIsPNRUsedOtherRkvIds(ds, "0000001", "1", "900001-002"))
        Assert.Equal("", M_Shared.APIsPNRUsedOtherRkvIds(ds, "0000001", "1", TestHost.ObjId))
    End Sub

    <Fact>
    Public Sub DeleteRoughOccupancyOfRoom()
        Dim ds As TORTERIODataSource = NewSite()
        For Each room As String In {TestHost.Room1, TestHost.Room2}
            TestHost.Insert(ds, "T_FM_BELEGFLAECHE", "BELEG_ID", 1, "BER_ID", 1, "VERS_ID", 1, "RKV_ID", room)
        Next
        Assert.True(M_Shared.GBCheckZuw(ds, TestHost.Room1, 1))
        ' As the menu item "ROOM_GBELEG" ("Grobbelegung zu diesem Raum löschen").
        Assert.True(M_Shared.GBDeleteZuw(ds, TestHost.Room1, 1))
        Assert.False(M_Shared.GBCheckZuw(ds, TestHost.Room1, 1))
        Assert.Equal(TestHost.Room2, TestHost.Scalar(ds, "SELECT string_agg(RKV_ID, ',') FROM T_FM_BELEGFLAECHE"))
    End Sub

    ' ---------- rules the jobs rest on ----------

    <Fact>
    Public Sub HighLevelDeleteLeavesEmptyDeskOrTakesSharedRowOut()
        Dim ds As TORTERIODataSource = NewSite()
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET FUNKTION='Leitung' WHERE ROW_ID=1")
        ' Unshared desk: the desk stays as a free one, the person goes to the department (room 0, desk 0).
        M_Shared.APDeleteHighLevel(ds, BelegRow(ds, 1))
        Assert.True(CBool(Pers(ds, "ROW_ID=1")(0)("APFREI")))
        Dim person As DataRow = Pers(ds, "RAUMNR=0").Single()
        Assert.Equal({"0000001", "Leitung", "False", "0"}, {CStr(person("PNR")), CStr(person("FUNKTION")), person("APFREI").ToString(), person("DESK").ToString()})
        ' Shared desk: this row itself goes to room 0, no free desk is left behind.
        M_Shared.APAppendEmptyDesks(ds, 2, 1, 1, TestHost.ObjId, 2, 1)
        M_Shared.APDeleteHighLevel(ds, BelegRow(ds, 2))
        Assert.Equal({0, 0}, {CInt(Pers(ds, "ROW_ID=2")(0)("RAUMNR")), CInt(Pers(ds, "ROW_ID=2")(0)("DESK"))})
        Assert.Single(Pers(ds, "RAUMNR=2 AND DESK=1"))
        ' A person in room 0 is deleted.
        M_Shared.APDeleteHighLevel(ds, BelegRow(ds, 2))
        Assert.Empty(Pers(ds, "ROW_ID=2"))
    End Sub

    <Fact>
    Public Sub DeleteCompleteRemovesDeskPositionAndEmptiedRoom()
        Dim ds As TORTERIODataSource = NewSite()
        Dim pos As Guid = Guid.NewGuid()
        TestHost.Insert(ds, "T_FM_BELEGPERS_AP_POSITION", "POS_UID", pos, "versionid", 2, "RAUMNUMMER", "2", "TISCHNUMMER", "2")
        ' "Arbeitsplatz auflösen": the free desk 2 of room 2 with its symbol; room 2 keeps desk 1.
        M_Shared.APDeleteComplete(ds, BelegRow(ds, 3, pos))
        Assert.Empty(Pers(ds, "RAUMNR=2 AND DESK=2"))
        Assert.Equal(0L, TestHost.Scalar(ds, "SELECT count(*) FROM T_FM_BELEGPERS_AP_POSITION"))
        Assert.Equal(2L, TestHost.Scalar(ds, "SELECT count(*) FROM T_FM_BELEGPERS_RAUM"))
        ' The last desk of room 1 takes the room with it.
        M_Shared.APDeleteComplete(ds, BelegRow(ds, 1))
        Assert.Equal("2", TestHost.Scalar(ds, "SELECT string_agg(RAUMNR::text, ',') FROM T_FM_BELEGPERS_RAUM").ToString())
    End Sub

    <Fact>
    Public Sub RoomIsFullByDistinctDesksAndRoomTypeKopf()
        Dim ds As TORTERIODataSource = NewSite()
        ' Room 2 (Doppelbüro, KOPF 2) with desks 1 and 2, room 1 (Einzelbüro, KOPF 1) with desk 1.
        Assert.False(M_Shared.APCheckRoomNOTIsFull(ds, 2, 2))
        Assert.False(M_Shared.APCheckRoomNOTIsFull(ds, 1, 2))
        M_Shared.APDelete(ds, 3)
        Assert.True(M_Shared.APCheckRoomNOTIsFull(ds, 2, 2))
        ' A shared desk counts once.
        M_Shared.APAppendEmptyDesks(ds, 2, 1, 1, TestHost.ObjId, 2, 1)
        Assert.True(M_Shared.APCheckRoomNOTIsFull(ds, 2, 2))
        ' A room without a room row is full.
        Assert.False(M_Shared.APCheckRoomNOTIsFull(ds, 7, 2))
        ' The next desk number goes after the highest one.
        Assert.Equal(1, M_Shared.APGetRoomUsedDeskCount(ds, 2, 2))
        Assert.Equal(2, M_Shared.APGetRoomMaxDeskCount(ds, 2, 2))
    End Sub

    <Fact>
    Public Sub PnrUsedOtherRkvIdsListsOnlyPlacedRowsOfBestandVersions()
        Dim ds As TORTERIODataSource = NewSite()
        ' The room label falls back from TUERSNR to RAUMBUCHNUMMER to the room key.
        ds.ExcecuteNonQuery("UPDATE QRR_RAUM SET TUERSNR=NULL, RAUMBUCHNUMMER='RB 1' WHERE RKV_ID='" & TestHost.Room1 & "'")
        Assert.Contains("RAUMNUMMER: RB 1,", M_Shared.APIsPNRUsedOtherRkvIds(ds, "0000001", "1", "900001-002"))
        ds.ExcecuteNonQuery("UPDATE QRR_RAUM SET RAUMBUCHNUMMER=NULL WHERE RKV_ID='" & TestHost.Room1 & "'")
        Assert.Contains("RAUMNUMMER: " & TestHost.Room1 & ",", M_Shared.APIsPNRUsedOtherRkvIds(ds, "0000001", "1", "900001-002"))
        ' Free desks, room 0 and versions that are not Bestand are left out.
        M_Shared.APMakeFree(ds, 2)
        Assert.Equal("", M_Shared.APIsPNRUsedOtherRkvIds(ds, "0000002", "1", "900001-002"))
        M_Shared.APMove2Room(ds, 1, 0, 0)
        Assert.Equal("", M_Shared.APIsPNRUsedOtherRkvIds(ds, "0000001", "1", "900001-002"))
        M_Shared.APMove2Room(ds, 1, 1, 1)
        ds.ExcecuteNonQuery("UPDATE T_FM_VERSION SET BESTAND=false WHERE ID=2")
        Assert.Equal("", M_Shared.APIsPNRUsedOtherRkvIds(ds, "0000001", "1", "900001-002"))
    End Sub

    ' ---------- helpers ----------

    Private Shared Function NewSite() As TORTERIODataSource
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Return ds
    End Function

    ''' <summary>The rows of T_FM_BELEGPERS matching a condition, by ROW_ID.</summary>
    Private Shared Function Pers(ByVal ds As TORTERIODataSource, ByVal where As String) As DataRow()
        Return ds.RunQuery("SELECT * FROM T_FM_BELEGPERS WHERE " & where & " ORDER BY ROW_ID").Rows.Cast(Of DataRow)().ToArray()
    End Function

    ''' <summary>A row as the room lists hand it to M_Shared: the T_FM_BELEGPERS columns and the desk symbol's Pos_uid.</summary>
    Private Shared Function BelegRow(ByVal ds As TORTERIODataSource, ByVal rowId As Integer, Optional ByVal posUid As Guid? = Nothing) As M_Shared.FM_BelegRow
        Dim dt As DataTable = ds.RunQuery("SELECT * FROM T_FM_BELEGPERS WHERE ROW_ID=@row", ds.GetNewParameter("@row", rowId))
        dt.Columns.Add("Pos_uid", GetType(Guid))
        If posUid.HasValue Then dt.Rows(0)("Pos_uid") = posUid.Value
        Return New M_Shared.FM_BelegRow(dt.Rows(0))
    End Function

End Class
