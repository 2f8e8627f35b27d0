' Stand-in for the host's business layer (TORTERIO.BLL.FMBelegungLayer): departments, persons and the
' detailed occupancy (T_FM_ABTEILUNG, T_FM_BELEGPERS, T_FMS_PERSON, T_FM_BELEGFLAECHE, QRR_ARBEITSPLATZ).
' Desk positions are in FMBelegungLayer.Positions.vb, the report room lists in FMBelegungLayer.Raumliste.vb.
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL
    Partial Public Class FMBelegungLayer

#Region "Departments"

        ''' <summary>
        ''' All departments (all columns of T_FM_ABTEILUNG) of the objects in RKVIds, a comma list
        ''' with or without quotes ("'A','B'", "A,B" or one key).
        ''' </summary>
        Public Shared Function GetAbteilungenByRKVIds(ByVal ds As TORTERIODataSource, ByVal RKVIds As String) As DataTable
            Return ds.RunQuery("SELECT * FROM T_FM_ABTEILUNG WHERE RKV_ID = ANY(@rkv) ORDER BY NAME_LANG, RKV_ID, ID",
                               ds.GetNewParameter("@rkv", SqlLists.Texts(RKVIds)))
        End Function

        ''' <summary>
        ''' The departments of one object (or of a comma list of objects), as GetAbteilungenByRKVIds.
        ''' </summary>
        Public Shared Function GetAbteilungenByRKVId(ByVal ds As TORTERIODataSource, ByVal RKVId As String) As DataTable
            Return GetAbteilungenByRKVIds(ds, RKVId)
        End Function

        ''' <summary>
        ''' The department row with this ID (all columns); no row for an unknown id.
        ''' </summary>
        Public Shared Function GetAbteilungByID(ByVal ds As TORTERIODataSource, ByVal Id As Integer) As DataTable
            Return ds.RunQuery("SELECT * FROM T_FM_ABTEILUNG WHERE ID = @id", ds.GetNewParameter("@id", Id))
        End Function

        ''' <summary>
        ''' The departments of the objects in RKVIds that are in use: they have rows in one of the
        ''' detailed versions DVersIds (comma list) or rooms in the rough version GVersId.
        ''' </summary>
        Public Shared Function GetOnlyUsedAbteilungenBelegungByRKVIds(ByVal ds As TORTERIODataSource, ByVal RKVIds As String, ByVal DVersIds As String, ByVal GVersId As Integer) As DataTable
            Dim sql As String = "SELECT * FROM T_FM_ABTEILUNG a WHERE a.RKV_ID = ANY(@rkv) AND (" &
                " EXISTS (SELECT 1 FROM T_FM_BELEGPERS p WHERE p.ABT_ID = a.ID AND p.VERSION_ID = ANY(@dvers))" &
                " OR EXISTS (SELECT 1 FROM T_FM_BELEGFLAECHE f WHERE f.BELEG_ID = a.ID AND f.BER_ID = 1 AND f.VERS_ID = @gvers))" &
                " ORDER BY a.NAME_LANG, a.RKV_ID, a.ID"
            Return ds.RunQuery(sql, ds.GetNewParameter("@rkv", SqlLists.Texts(RKVIds)), ds.GetNewParameter("@dvers", SqlLists.Ints(DVersIds)),
                               ds.GetNewParameter("@gvers", GVersId))
        End Function

        ''' <summary>
        ''' Display text of a department row: the long name without "&lt;BR&gt;" and the short name in
        ''' brackets, e.g. "Finanzen (FI)". A row without a department id keeps its long name.
        ''' </summary>
        Public Shared Function GetFormattedAbteilungsString(ByVal row As DataRow, ByVal LangColumn As String, ByVal KurzColumn As String, ByVal IdColumn As String) As String
            If IsDBNull(row(IdColumn)) Then Return row(LangColumn).ToString
            Dim lang As String = row(LangColumn).ToString.Replace("<BR>", " ").Trim
            Dim kurz As String = row(KurzColumn).ToString.Trim
            If kurz = String.Empty Then Return lang
            Return (lang & " (" & kurz & ")").Trim
        End Function

        ''' <summary>
        ''' Comma list of the department ids whose rows in the versions DVersIds (comma list) the user
        ''' created or last changed; "" when there are none (the callers then do not filter).
        ''' </summary>
        Public Shared Function GetAbtFromUIDByVersion(ByVal ds As TORTERIODataSource, ByVal UID As Integer, ByVal DVersIds As String) As String
            Dim dt As DataTable = ds.RunQuery("SELECT DISTINCT ABT_ID FROM T_FM_BELEGPERS WHERE VERSION_ID = ANY(@vers) AND (CRUID = @uid OR CHUID = @uid)" &
                                              " AND ABT_ID IS NOT NULL ORDER BY ABT_ID",
                                              ds.GetNewParameter("@vers", SqlLists.Ints(DVersIds)), ds.GetNewParameter("@uid", UID))
            Return String.Join(",", dt.Rows.Cast(Of DataRow).Select(Function(r) r("ABT_ID").ToString))
        End Function

        ''' <summary>
        ''' The persons (IDENT, PNR, DVERNR) of department AbtId in version SrcVersId who already have
        ''' a row in version DestVersId. Free desks do not count.
        ''' </summary>
        Public Shared Function GetPersIntersections(ByVal ds As TORTERIODataSource, ByVal SrcVersId As Integer, ByVal AbtId As Integer, ByVal DestVersId As Integer) As DataTable
            Dim sql As String = "SELECT DISTINCT s.IDENT, s.PNR, s.DVERNR FROM T_FM_BELEGPERS s" &
                " WHERE s.VERSION_ID = @src AND s.ABT_ID = @abt AND s.APFREI = false" &
                " AND EXISTS (SELECT 1 FROM T_FM_BELEGPERS d WHERE d.VERSION_ID = @dest AND d.PNR = s.PNR AND d.DVERNR = s.DVERNR AND d.APFREI = false)" &
                " ORDER BY s.IDENT"
            Return ds.RunQuery(sql, ds.GetNewParameter("@src", SrcVersId), ds.GetNewParameter("@abt", AbtId), ds.GetNewParameter("@dest", DestVersId))
        End Function

        ''' <summary>
        ''' Copies department AbtId with its persons from version SrcVersId into version DestVersId of
        ''' object DestRKVId. The department is taken over by a department of the same NAME there, or
        ''' copied; each person (free desks left out) gets one row in the department without room
        ''' (RAUMNR 0, DESK 0), since rooms belong to the source object.
        ''' </summary>
        Public Shared Sub CopyAbteilung(ByVal ds As TORTERIODataSource, ByVal SrcVersId As Integer, ByVal AbtId As Integer, ByVal DestVersId As Integer, ByVal DestRKVId As String)
            Dim uid As Integer = SqlLists.CurrentUid
            Dim destAbt As Integer = FMGBelegLayer.CheckAbteilung(ds, DestRKVId, Nothing, Nothing, AbtId, uid)
            ds.ExcecuteNonQuery("INSERT INTO T_FM_BELEGPERS (VERSION_ID, ABT_ID, PNR, DVERNR, IDENT, FNAM, VNAM, APFREI, UABTEILUNG, FUNKTION, BEMERKUNG, RAUMNR, DESK," &
                                " IPA_PNR, IPA_DVERNR, IPA_DSTNRK, IPA_DSTNRZK, RKV_ID, RKV_LEN, CRUID, CRDAT, CHUID, CHDAT)" &
                                " SELECT DISTINCT ON (PNR, DVERNR) @dest, @destabt, PNR, DVERNR, IDENT, FNAM, VNAM, false, UABTEILUNG, FUNKTION, BEMERKUNG, 0, 0," &
                                " IPA_PNR, IPA_DVERNR, IPA_DSTNRK, IPA_DSTNRZK, @rkv, @len, @uid, localtimestamp, @uid, localtimestamp" &
                                " FROM T_FM_BELEGPERS WHERE VERSION_ID = @src AND ABT_ID = @abt AND APFREI = false ORDER BY PNR, DVERNR, ROW_ID",
                                ds.GetNewParameter("@dest", DestVersId), ds.GetNewParameter("@destabt", destAbt), ds.GetNewParameter("@rkv", DestRKVId),
                                ds.GetNewParameter("@len", DestRKVId.Length), ds.GetNewParameter("@uid", uid), ds.GetNewParameter("@src", SrcVersId),
                                ds.GetNewParameter("@abt", AbtId))
        End Sub

#End Region

#Region "Rough occupancy"

        ''' <summary>
        ''' Moves the rough assignment of room RoomRKVId in version GVersId from department OldAbtId to
        ''' NewAbtId.
        ''' </summary>
        Public Shared Sub ChangeAbtGBeleg(ByVal ds As TORTERIODataSource, ByVal OldAbtId As Integer, ByVal NewAbtId As Integer, ByVal GVersId As Integer, ByVal RoomRKVId As String)
            ds.ExcecuteNonQuery("UPDATE T_FM_BELEGFLAECHE SET BELEG_ID = @new, CHUID = @uid, CHDAT = localtimestamp" &
                                " WHERE BELEG_ID = @old AND BER_ID = 1 AND VERS_ID = @vers AND RKV_ID = @rkv",
                                ds.GetNewParameter("@new", NewAbtId), ds.GetNewParameter("@uid", SqlLists.CurrentUid), ds.GetNewParameter("@old", OldAbtId),
                                ds.GetNewParameter("@vers", GVersId), ds.GetNewParameter("@rkv", RoomRKVId))
        End Sub

#End Region

#Region "Desks of the drawing"

        ''' <summary>
        ''' Desks of the drawing per room (ZU_RAUM_ID, AP_CNT) for the rooms whose key starts with one
        ''' of the ids in GesIds (a quoted comma list of floor or object keys).
        ''' </summary>
        Public Shared Function SelectCadAPCount(ByVal ds As TORTERIODataSource, ByVal GesIds As String) As DataTable
            Return ds.RunQuery("SELECT ap.ZU_RAUM_ID, CAST(count(*) AS integer) AS AP_CNT FROM QRR_ARBEITSPLATZ ap" &
                               " WHERE EXISTS (SELECT 1 FROM unnest(@ges) AS g(id) WHERE left(ap.ZU_RAUM_ID, length(g.id)) = g.id)" &
                               " GROUP BY ap.ZU_RAUM_ID ORDER BY ap.ZU_RAUM_ID",
                               ds.GetNewParameter("@ges", SqlLists.Texts(GesIds)))
        End Function

#End Region

#Region "Personnel data (IPA)"

        ''' <summary>
        ''' Adds a person to the personnel data T_FMS_PERSON (an extra employee or training place),
        ''' through the caller's command on the open connection. The FeldNN arguments are fields of the
        ''' personnel system the plug-in passes blank; the stand-in's table has no columns for them.
        ''' </summary>
        Public Shared Sub InsertIntoIPA(ByVal ds As TORTERIODataSource, ByVal cmd As IDbCommand, ByVal PNR As String, ByVal DVERNR As String, ByVal Feld05 As Object,
                                        ByVal IDENT As Object, ByVal FNAM As Object, ByVal VNAM As Object, ByVal Feld09 As Object, ByVal Feld10 As Object,
                                        ByVal Feld11 As Object, ByVal Feld12 As Object, ByVal Feld13 As Object, ByVal Feld14 As Object, ByVal Feld15 As Object,
                                        ByVal Feld16 As Object, ByVal Feld17 As Object, ByVal Feld18 As Object, ByVal DSTNRK As Object, ByVal Feld20 As Object,
                                        ByVal Feld21 As Object, ByVal Feld22 As Object, ByVal Feld23 As Object, ByVal Feld24 As Object, ByVal DSTNRZK As Object,
                                        ByVal Feld26 As Object, ByVal Feld27 As Object, ByVal Feld28 As Object, ByVal Feld29 As Object, ByVal Feld30 As Object,
                                        ByVal Feld31 As Object, ByVal Feld32 As Object, ByVal Feld33 As Object, ByVal Feld34 As Object, ByVal Feld35 As Object,
                                        ByVal Feld36 As Object, ByVal Feld37 As Object, ByVal Feld38 As Object, ByVal Feld39 As Object, ByVal Feld40 As Object,
                                        ByVal Feld41 As Object, ByVal Feld42 As Object, ByVal Feld43 As Object, ByVal Feld44 As Object, ByVal Feld45 As Object,
                                        ByVal Feld46 As Object, ByVal Feld47 As Object, ByVal Feld48 As Object, ByVal PersType As Object, ByVal MandantId As Object)
            cmd.CommandText = "INSERT INTO T_FMS_PERSON (PNR, DVERNR, IDENT, FNAM, VNAM, DSTNRK, DSTNRZK, PersType, MandantId)" &
                              " VALUES (@pnr, @dvernr, @ident, @fnam, @vnam, @dstnrk, @dstnrzk, @perstype, @mandant)"
            RunPersonCommand(ds, cmd, PNR, DVERNR, IDENT, FNAM, VNAM, DSTNRK, DSTNRZK, PersType, MandantId)
        End Sub

        ''' <summary>
        ''' Writes names, office codes and type of a person into T_FMS_PERSON (PNR, DVERNR), through the
        ''' caller's command. The FeldNN arguments are as in InsertIntoIPA.
        ''' </summary>
        Public Shared Sub UpdateFromIPA(ByVal ds As TORTERIODataSource, ByVal cmd As IDbCommand, ByVal PNR As String, ByVal DVERNR As String, ByVal Feld05 As Object,
                                        ByVal IDENT As Object, ByVal FNAM As Object, ByVal VNAM As Object, ByVal Feld09 As Object, ByVal Feld10 As Object,
                                        ByVal Feld11 As Object, ByVal Feld12 As Object, ByVal Feld13 As Object, ByVal Feld14 As Object, ByVal Feld15 As Object,
                                        ByVal Feld16 As Object, ByVal Feld17 As Object, ByVal Feld18 As Object, ByVal DSTNRK As Object, ByVal Feld20 As Object,
                                        ByVal Feld21 As Object, ByVal Feld22 As Object, ByVal Feld23 As Object, ByVal Feld24 As Object, ByVal DSTNRZK As Object,
                                        ByVal Feld26 As Object, ByVal Feld27 As Object, ByVal Feld28 As Object, ByVal Feld29 As Object, ByVal Feld30 As Object,
                                        ByVal Feld31 As Object, ByVal Feld32 As Object, ByVal Feld33 As Object, ByVal Feld34 As Object, ByVal Feld35 As Object,
                                        ByVal Feld36 As Object, ByVal Feld37 As Object, ByVal Feld38 As Object, ByVal Feld39 As Object, ByVal Feld40 As Object,
                                        ByVal Feld41 As Object, ByVal Feld42 As Object, ByVal Feld43 As Object, ByVal Feld44 As Object, ByVal Feld45 As Object,
                                        ByVal Feld46 As Object, ByVal Feld47 As Object, ByVal Feld48 As Object, ByVal PersType As Object)
            cmd.CommandText = "UPDATE T_FMS_PERSON SET IDENT = @ident, FNAM = @fnam, VNAM = @vnam, DSTNRK = @dstnrk, DSTNRZK = @dstnrzk, PersType = @perstype" &
                              " WHERE PNR = @pnr AND DVERNR = @dvernr"
            RunPersonCommand(ds, cmd, PNR, DVERNR, IDENT, FNAM, VNAM, DSTNRK, DSTNRZK, PersType, Nothing)
        End Sub

        Private Shared Sub RunPersonCommand(ByVal ds As TORTERIODataSource, ByVal cmd As IDbCommand, ByVal PNR As String, ByVal DVERNR As String, ByVal IDENT As Object,
                                            ByVal FNAM As Object, ByVal VNAM As Object, ByVal DSTNRK As Object, ByVal DSTNRZK As Object, ByVal PersType As Object,
                                            ByVal MandantId As Object)
            cmd.Parameters.Clear()
            cmd.Parameters.Add(ds.GetNewParameter("@pnr", PNR))
            cmd.Parameters.Add(ds.GetNewParameter("@dvernr", DVERNR))
            cmd.Parameters.Add(ds.GetNewParameter("@ident", DbValue(IDENT)))
            cmd.Parameters.Add(ds.GetNewParameter("@fnam", DbValue(FNAM)))
            cmd.Parameters.Add(ds.GetNewParameter("@vnam", DbValue(VNAM)))
            cmd.Parameters.Add(ds.GetNewParameter("@dstnrk", DbValue(DSTNRK)))
            cmd.Parameters.Add(ds.GetNewParameter("@dstnrzk", DbValue(DSTNRZK)))
            cmd.Parameters.Add(ds.GetNewParameter("@perstype", CInt(PersType)))
            If MandantId IsNot Nothing Then cmd.Parameters.Add(ds.GetNewParameter("@mandant", CInt(MandantId)))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
        End Sub

        Private Shared Function DbValue(ByVal value As Object) As Object
            Return If(value Is Nothing, DBNull.Value, value)
        End Function

#End Region

    End Class
End Namespace
