' Stand-in for the host's business layer (TORTERIO.BLL.FMBelegungLayer): desk symbols placed in the
' drawing (T_FM_BELEGPERS_AP_POSITION), desk numbers and rooms of the detailed occupancy.
Imports System.IO
Imports TORTERIO.XMLStructure
Imports TORTERIO.XMLStructure.XMLDocument

Namespace TORTERIO.BLL
    Partial Public Class FMBelegungLayer

#Region "Desk positions"

        ''' <summary>
        ''' The desk symbols of drawing file FileName (e.g. "Plan.dwf", compared without case) in the
        ''' versions Versions (comma list): all columns of T_FM_BELEGPERS_AP_POSITION.
        ''' </summary>
        Public Shared Function GetApPositions(ByVal ds As TORTERIODataSource, ByVal FileName As String, ByVal Versions As String) As DataTable
            Return ds.RunQuery("SELECT * FROM T_FM_BELEGPERS_AP_POSITION WHERE lower(FILENAME) = lower(@file) AND versionid = ANY(@vers)" &
                               " ORDER BY RAUMNUMMER, TISCHNUMMER",
                               ds.GetNewParameter("@file", FileName), ds.GetNewParameter("@vers", SqlLists.Ints(Versions)))
        End Function

        ''' <summary>
        ''' Stores a desk symbol placed in the drawing doc: position, room and desk number, version,
        ''' rotation (degrees), scale, symbol, room key and the new POS_UID. The drawing file is named
        ''' from doc.XMLPath as the icon handler reads it back ("Plan.dwf.ish.xml" -> "Plan.dwf").
        ''' GewerkId (the room's trade, 49) is not stored.
        ''' </summary>
        Public Shared Sub InsertAPPosition(ByVal ds As TORTERIODataSource, ByVal doc As XMLDoc, ByVal X As Double, ByVal Y As Double, ByVal RaumNr As String,
                                           ByVal Desk As String, ByVal VersionId As Integer, ByVal Rotation As Double, ByVal Scale As Double,
                                           ByVal SymbolName As String, ByVal RKVIdRaum As String, ByVal PosUid As Guid, ByVal GewerkId As Integer)
            Dim fileName As String = Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(doc.XMLPath))) & ".dwf"
            Dim uid As Integer = SqlLists.CurrentUid
            ds.ExcecuteNonQuery("INSERT INTO T_FM_BELEGPERS_AP_POSITION (POS_UID, versionid, RAUMNUMMER, TISCHNUMMER, X, Y, ROTATION, SCALE," &
                                " SYMBOL_NAME, RKVIDRAUM, FILENAME, CRUID, CRDAT, CHUID, CHDAT)" &
                                " VALUES (@uid, @vers, @raum, @desk, @x, @y, @rot, @scale, @symbol, @rkvraum, @file, @user, localtimestamp, @user, localtimestamp)",
                                ds.GetNewParameter("@uid", PosUid), ds.GetNewParameter("@vers", VersionId), ds.GetNewParameter("@raum", RaumNr),
                                ds.GetNewParameter("@desk", Desk), ds.GetNewParameter("@x", X), ds.GetNewParameter("@y", Y),
                                ds.GetNewParameter("@rot", Rotation), ds.GetNewParameter("@scale", Scale), ds.GetNewParameter("@symbol", SymbolName),
                                ds.GetNewParameter("@rkvraum", RKVIdRaum), ds.GetNewParameter("@file", fileName), ds.GetNewParameter("@user", uid))
        End Sub

        ''' <summary>
        ''' Moves a desk symbol to X/Y.
        ''' </summary>
        Public Shared Sub UpdateAPPosition(ByVal ds As TORTERIODataSource, ByVal PosUid As Guid, ByVal X As Double, ByVal Y As Double)
            ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS_AP_POSITION SET X = @x, Y = @y, CHUID = @user, CHDAT = localtimestamp WHERE POS_UID = @uid",
                                ds.GetNewParameter("@x", X), ds.GetNewParameter("@y", Y), ds.GetNewParameter("@user", SqlLists.CurrentUid),
                                ds.GetNewParameter("@uid", PosUid))
        End Sub

        ''' <summary>
        ''' Stores the rotation of a desk symbol in degrees.
        ''' </summary>
        Public Shared Sub UpdateAPPositionRot(ByVal ds As TORTERIODataSource, ByVal PosUid As Guid, ByVal Rotation As Double)
            ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS_AP_POSITION SET ROTATION = @rot, CHUID = @user, CHDAT = localtimestamp WHERE POS_UID = @uid",
                                ds.GetNewParameter("@rot", Rotation), ds.GetNewParameter("@user", SqlLists.CurrentUid), ds.GetNewParameter("@uid", PosUid))
        End Sub

        ''' <summary>
        ''' Gives a desk symbol a new desk number.
        ''' </summary>
        Public Shared Sub UpdateAPDesk(ByVal ds As TORTERIODataSource, ByVal PosUid As Guid, ByVal Desk As String)
            ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS_AP_POSITION SET TISCHNUMMER = @desk, CHUID = @user, CHDAT = localtimestamp WHERE POS_UID = @uid",
                                ds.GetNewParameter("@desk", Desk), ds.GetNewParameter("@user", SqlLists.CurrentUid), ds.GetNewParameter("@uid", PosUid))
        End Sub

        ''' <summary>
        ''' Removes a desk symbol; Nothing (a desk without symbol) does nothing.
        ''' </summary>
        Public Shared Sub DeleteAPPosition(ByVal ds As TORTERIODataSource, ByVal PosUid As Guid?)
            If Not PosUid.HasValue Then Return
            ds.ExcecuteNonQuery("DELETE FROM T_FM_BELEGPERS_AP_POSITION WHERE POS_UID = @uid", ds.GetNewParameter("@uid", PosUid.Value))
        End Sub

#End Region

#Region "Desk numbers and rooms"

        ''' <summary>
        ''' True when the room of row RowId (same version and RAUMNR) already has a desk numbered Desk.
        ''' </summary>
        Public Shared Function ExistsDeskNumber(ByVal ds As TORTERIODataSource, ByVal RowId As Integer, ByVal Desk As Integer) As Boolean
            Return CInt(ds.GetValue("SELECT CAST(count(*) AS integer) FROM T_FM_BELEGPERS p INNER JOIN T_FM_BELEGPERS r" &
                                    " ON p.VERSION_ID = r.VERSION_ID AND p.RAUMNR = r.RAUMNR WHERE r.ROW_ID = @row AND p.DESK = @desk",
                                    ds.GetNewParameter("@row", RowId), ds.GetNewParameter("@desk", Desk))) > 0
        End Function

        ''' <summary>
        ''' Renumbers the desk of row RowId: every row on that desk (desk sharing included) and the
        ''' drawing desk linked to it in T_FM_BELEGPERS_AP get the new number.
        ''' </summary>
        Public Shared Sub ChangeDeskNumber(ByVal ds As TORTERIODataSource, ByVal RowId As Integer, ByVal Desk As Integer)
            ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS_AP ap SET tischnummer = CAST(@desk AS varchar), CHUID = @user, CHDAT = localtimestamp FROM T_FM_BELEGPERS r" &
                                " WHERE r.ROW_ID = @row AND ap.VersionID = r.VERSION_ID AND ap.raumnummer = CAST(r.RAUMNR AS varchar) AND ap.tischnummer = CAST(r.DESK AS varchar)",
                                ds.GetNewParameter("@desk", Desk), ds.GetNewParameter("@user", SqlLists.CurrentUid), ds.GetNewParameter("@row", RowId))
            ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS p SET DESK = @desk, CHUID = @user, CHDAT = localtimestamp FROM T_FM_BELEGPERS r" &
                                " WHERE r.ROW_ID = @row AND p.VERSION_ID = r.VERSION_ID AND p.RAUMNR = r.RAUMNR AND p.DESK = r.DESK",
                                ds.GetNewParameter("@desk", Desk), ds.GetNewParameter("@user", SqlLists.CurrentUid), ds.GetNewParameter("@row", RowId))
        End Sub

        ''' <summary>
        ''' True when version VersionId already has a room linked to the drawing room RKVId.
        ''' </summary>
        Public Shared Function ExistRoomRkvId(ByVal ds As TORTERIODataSource, ByVal RKVId As String, ByVal VersionId As Integer) As Boolean
            Return CInt(ds.GetValue("SELECT CAST(count(*) AS integer) FROM T_FM_BELEGPERS_RAUM WHERE RKV_ID = @rkv AND VERSION_ID = @vers",
                                    ds.GetNewParameter("@rkv", RKVId), ds.GetNewParameter("@vers", VersionId))) > 0
        End Function

#End Region

    End Class
End Namespace
