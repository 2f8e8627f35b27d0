' Stand-in for the host's business layer (TORTERIO.BLL.FMGBelegLayer): the rough occupancy, rooms of
' the drawing (RKV_ID) given to departments in a rough version (T_FM_BELEGFLAECHE with BER_ID 1,
' VERS_ID = the version's ID, BELEG_ID = T_FM_ABTEILUNG.ID).
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL
    Public Class FMGBelegLayer

        ''' <summary>
        ''' The departments holding the rooms RKVIds (quoted comma list) in version GVersId: RKV_ID,
        ''' NAME_KURZ, NAME, BELEG_ID. A room without assignment has no row.
        ''' </summary>
        Public Shared Function SelectBelegInfos(ByVal ds As TORTERIODataSource, ByVal RKVIds As String, ByVal GVersId As Integer) As DataTable
            Return ds.RunQuery("SELECT f.RKV_ID, a.NAME_KURZ, a.NAME, f.BELEG_ID FROM T_FM_BELEGFLAECHE f INNER JOIN T_FM_ABTEILUNG a ON a.ID = f.BELEG_ID" &
                               " WHERE f.BER_ID = 1 AND f.VERS_ID = @vers AND f.RKV_ID = ANY(@rkv) ORDER BY f.RKV_ID, a.NAME_KURZ",
                               ds.GetNewParameter("@vers", GVersId), ds.GetNewParameter("@rkv", SqlLists.Texts(RKVIds)))
        End Function

        ''' <summary>
        ''' The ID of the department in object DestRKVId that stands for department AbtId (same NAME);
        ''' when there is none it is copied there from AbtId with user UID. -1 when AbtId is unknown.
        ''' SrcRKVId and Name (the caller passes the room's current department) are not needed for that.
        ''' </summary>
        Public Shared Function CheckAbteilung(ByVal ds As TORTERIODataSource, ByVal DestRKVId As String, ByVal SrcRKVId As String, ByVal Name As String, ByVal AbtId As Integer, ByVal UID As Integer) As Integer
            Dim id As Object = ds.GetValue("SELECT min(d.ID) FROM T_FM_ABTEILUNG d INNER JOIN T_FM_ABTEILUNG s ON d.NAME = s.NAME WHERE s.ID = @abt AND d.RKV_ID = @rkv",
                                           ds.GetNewParameter("@abt", AbtId), ds.GetNewParameter("@rkv", DestRKVId))
            If id Is Nothing OrElse IsDBNull(id) Then
                id = ds.GetValue("INSERT INTO T_FM_ABTEILUNG (NAME, NAME_KURZ, NAME_LANG, KOPF, Direktion, RKV_ID, FILTER_DSTNRK, FILTER_DSTNRZK, CRUID, CRDAT, CHUID, CHDAT)" &
                                 " SELECT NAME, NAME_KURZ, NAME_LANG, KOPF, Direktion, @rkv, FILTER_DSTNRK, FILTER_DSTNRZK, @uid, localtimestamp, @uid, localtimestamp" &
                                 " FROM T_FM_ABTEILUNG WHERE ID = @abt RETURNING ID",
                                 ds.GetNewParameter("@abt", AbtId), ds.GetNewParameter("@rkv", DestRKVId), ds.GetNewParameter("@uid", UID))
            End If
            Return If(id Is Nothing OrElse IsDBNull(id), -1, CInt(id))
        End Function

        ''' <summary>
        ''' The number of assignments of room RKVId to department AbtId in version GVersId; -1 for none.
        ''' </summary>
        Public Shared Function IsRoomAttached(ByVal ds As TORTERIODataSource, ByVal RKVId As String, ByVal AbtId As Integer, ByVal GVersId As Integer) As Integer
            Return CountOrMinusOne(ds.GetValue("SELECT CAST(count(*) AS integer) FROM T_FM_BELEGFLAECHE WHERE BER_ID = 1 AND VERS_ID = @vers AND RKV_ID = @rkv AND BELEG_ID = @abt",
                                               ds.GetNewParameter("@vers", GVersId), ds.GetNewParameter("@rkv", RKVId), ds.GetNewParameter("@abt", AbtId)))
        End Function

        ''' <summary>
        ''' The number of departments room RKVId is assigned to in version GVersId; -1 for none.
        ''' </summary>
        Public Shared Function IsRoomAttached(ByVal ds As TORTERIODataSource, ByVal RKVId As String, ByVal GVersId As Integer) As Integer
            Return CountOrMinusOne(ds.GetValue("SELECT CAST(count(*) AS integer) FROM T_FM_BELEGFLAECHE WHERE BER_ID = 1 AND VERS_ID = @vers AND RKV_ID = @rkv",
                                               ds.GetNewParameter("@vers", GVersId), ds.GetNewParameter("@rkv", RKVId)))
        End Function

        Private Shared Function CountOrMinusOne(ByVal count As Object) As Integer
            Return If(CInt(count) > 0, CInt(count), -1)
        End Function

        ''' <summary>
        ''' The departments (ID, NAME, NAME_KURZ) room RKVId is assigned to in version GVersId.
        ''' </summary>
        Public Shared Function GetAbtInfos(ByVal ds As TORTERIODataSource, ByVal RKVId As String, ByVal GVersId As Integer) As DataTable
            Return ds.RunQuery("SELECT a.ID, a.NAME, a.NAME_KURZ FROM T_FM_BELEGFLAECHE f INNER JOIN T_FM_ABTEILUNG a ON a.ID = f.BELEG_ID" &
                               " WHERE f.BER_ID = 1 AND f.VERS_ID = @vers AND f.RKV_ID = @rkv ORDER BY a.NAME_KURZ",
                               ds.GetNewParameter("@vers", GVersId), ds.GetNewParameter("@rkv", RKVId))
        End Function

        ''' <summary>
        ''' Assigns room RKVId to department AbtId in version GVersId (other departments keep theirs).
        ''' </summary>
        Public Shared Sub AttachRoom(ByVal ds As TORTERIODataSource, ByVal RKVId As String, ByVal AbtId As Integer, ByVal GVersId As Integer, ByVal UID As Integer)
            ds.ExcecuteNonQuery("INSERT INTO T_FM_BELEGFLAECHE (BELEG_ID, BER_ID, VERS_ID, RKV_ID, CRUID, CRDAT, CHUID, CHDAT)" &
                                " VALUES (@abt, 1, @vers, @rkv, @uid, localtimestamp, @uid, localtimestamp)",
                                ds.GetNewParameter("@abt", AbtId), ds.GetNewParameter("@vers", GVersId), ds.GetNewParameter("@rkv", RKVId),
                                ds.GetNewParameter("@uid", UID))
        End Sub

        ''' <summary>
        ''' Removes every assignment of room RKVId in version GVersId.
        ''' </summary>
        Public Shared Sub DeleteRoom(ByVal ds As TORTERIODataSource, ByVal RKVId As String, ByVal GVersId As String)
            ds.ExcecuteNonQuery("DELETE FROM T_FM_BELEGFLAECHE WHERE BER_ID = 1 AND VERS_ID = @vers AND RKV_ID = @rkv",
                                ds.GetNewParameter("@vers", CInt(GVersId)), ds.GetNewParameter("@rkv", RKVId))
        End Sub

        ''' <summary>
        ''' Removes the assignment of room RKVId to department BelegId in version GVersId.
        ''' </summary>
        Public Shared Sub DeleteRoom(ByVal ds As TORTERIODataSource, ByVal RKVId As String, ByVal BelegId As Integer, ByVal GVersId As String)
            ds.ExcecuteNonQuery("DELETE FROM T_FM_BELEGFLAECHE WHERE BER_ID = 1 AND VERS_ID = @vers AND RKV_ID = @rkv AND BELEG_ID = @abt",
                                ds.GetNewParameter("@vers", CInt(GVersId)), ds.GetNewParameter("@rkv", RKVId), ds.GetNewParameter("@abt", BelegId))
        End Sub

    End Class
End Namespace
