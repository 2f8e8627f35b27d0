Imports GarlaRen.Belegung

''' <summary>
''' The shared occupancy routines (Belegung.M_Shared) as the controls call them, on the test site in the private
''' PostgreSQL; their T-SQL runs through the stand-in data source. Rows of MakeSite: ROW_ID 1 = room 1 desk 1
''' (0000001), 2 = room 2 desk 1 (0000002), 3 = room 2 desk 2 (free); detail version 2, rough version 1.
''' </summary>
Public Class SharedDbTests

    ' ---------- jobs ----------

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
    Public Sub PnrUsedOtherRkvIdsText()
        Dim ds As TORTERIODataSource = NewSite()
        ' Seen from another object, person 0000001 is placed in object 900001-001.
        Assert.Equal("PNR: 0000001, NAME: Muster, Max, Liegenschaft: Test, Objekt: Testhaus, RAUMNUMMER: E.001, RAUMNR-DESK: 1-1" & vbNewLine,
                     M_Shared.APIsPNRUsedOtherRkvIds(ds, "0000001", "1", "900001-002"))
        Assert.Equal("", M_Shared.APIsPNRUsedOtherRkvIds(ds, "0000001", "1", TestHost.ObjId))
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
        Assert.True(M_Shared.APDeleteComplete(ds, BelegRow(ds, 3, pos)))
        Assert.Empty(Pers(ds, "RAUMNR=2 AND DESK=2"))
        Assert.Equal(0L, TestHost.Scalar(ds, "SELECT count(*) FROM T_FM_BELEGPERS_AP_POSITION"))
        Assert.Equal(2L, TestHost.Scalar(ds, "SELECT count(*) FROM T_FM_BELEGPERS_RAUM"))
        ' The last desk of room 1 takes the room with it.
        Assert.True(M_Shared.APDeleteComplete(ds, BelegRow(ds, 1)))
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

    <Fact>
    Public Sub RowOverloadsReportSuccess()
        Dim ds As TORTERIODataSource = NewSite()
        Assert.True(M_Shared.APMakeFree(ds, BelegRow(ds, 2)))
        Assert.True(M_Shared.APDelete(ds, BelegRow(ds, 3)))
        ' The short overload appends desk 2 to room 2 again.
        Assert.True(M_Shared.APAppendEmptyDesks(ds, 2, 1, TestHost.ObjId, 2, 1))
        Assert.Single(Pers(ds, "RAUMNR=2 AND DESK=2"))
        Assert.True(M_Shared.RoomDeleteComplete(ds, BelegRow(ds, 2)))
    End Sub

    <Fact>
    Public Sub NewRoomNumbersFollowRoomsWithoutDesks()
        Dim ds As TORTERIODataSource = NewSite()
        Assert.Equal(3, M_Shared.APGetNextRaumNr(ds))
        ' A new room has no desks yet; the next one still gets a number of its own.
        Assert.Equal(3, M_Shared.APCreateNewRoom(ds, 2))
        Assert.Equal(4, M_Shared.APGetNextRaumNr(ds))
        Assert.Equal(4, M_Shared.APCreateNewRoom(ds, 2))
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
