' Stand-in for the host's business layer (TORTERIO.BLL.FMVersionLayer): the occupancy versions of
' T_FM_VERSION (BER_ID 1 rough, 2 detailed, 3 floor level; RKV_ID is a site or object key).
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL
    Public Class FMVersionLayer

        ''' <summary>
        ''' Versions of one area whose RKV_ID starts with RKVId (a 6-character site key finds the
        ''' versions of all its objects); with ExactMatch only RKV_ID = RKVId. All columns.
        ''' </summary>
        Public Shared Function GetVersionsByBerIdAndRKVId(ByVal ds As TORTERIODataSource, ByVal BerId As Integer, ByVal RKVId As String, ByVal ExactMatch As Boolean) As DataTable
            Dim sql As String = "SELECT * FROM T_FM_VERSION WHERE BER_ID = @ber AND " &
                                If(ExactMatch, "RKV_ID = @rkv", "left(RKV_ID, @len) = @rkv") & " ORDER BY NAME, RKV_ID, ID"
            Return ds.RunQuery(sql, ds.GetNewParameter("@ber", BerId), ds.GetNewParameter("@rkv", RKVId), ds.GetNewParameter("@len", RKVId.Length))
        End Function

        ''' <summary>
        ''' The Bestand versions of one area whose RKV_ID starts with RKVId (columns as T_FM_VERSION).
        ''' </summary>
        Public Shared Function GetVersionBestandByBerIdAndRKVId(ByVal ds As TORTERIODataSource, ByVal BerId As Integer, ByVal RKVId As String) As DataTable
            Return ds.RunQuery("SELECT * FROM T_FM_VERSION WHERE BER_ID = @ber AND left(RKV_ID, @len) = @rkv AND BESTAND = true ORDER BY ID",
                               ds.GetNewParameter("@ber", BerId), ds.GetNewParameter("@rkv", RKVId), ds.GetNewParameter("@len", RKVId.Length))
        End Function

        ''' <summary>
        ''' Same rows as GetVersionBestandByBerIdAndRKVId; the caller reads "id" of the first row.
        ''' </summary>
        Public Shared Function ExitsBestandversionByRKVID(ByVal ds As TORTERIODataSource, ByVal BerId As Integer, ByVal RKVId As String) As DataTable
            Return GetVersionBestandByBerIdAndRKVId(ds, BerId, RKVId)
        End Function

        ''' <summary>
        ''' The versions of a site combined by NAME and BESTAND over its objects: one row per name with
        ''' VERSION_IDS "5,7", RKV_IDS "R1,R2" and VERSION_RKV_IDS "R1__5,R2__7" (same object order).
        ''' </summary>
        Public Shared Function GetCombinedVersionsByLieg(ByVal ds As TORTERIODataSource, ByVal BerId As Integer, ByVal LiegId As String) As DataTable
            Dim sql As String = "SELECT NAME, BESTAND," &
                " string_agg(CAST(ID AS varchar), ',' ORDER BY RKV_ID, ID) AS VERSION_IDS," &
                " string_agg(RKV_ID, ',' ORDER BY RKV_ID, ID) AS RKV_IDS," &
                " string_agg(RKV_ID || '__' || CAST(ID AS varchar), ',' ORDER BY RKV_ID, ID) AS VERSION_RKV_IDS" &
                " FROM T_FM_VERSION WHERE BER_ID = @ber AND left(RKV_ID, @len) = @lieg" &
                " GROUP BY NAME, BESTAND ORDER BY NAME, BESTAND"
            Return ds.RunQuery(sql, ds.GetNewParameter("@ber", BerId), ds.GetNewParameter("@lieg", LiegId), ds.GetNewParameter("@len", LiegId.Length))
        End Function

        ''' <summary>
        ''' The DEST_VERS_ID of the relations from SrcVersions (comma list) into area BerId as a comma
        ''' list; without relations the ids of the Bestand versions of that area whose RKV_ID starts
        ''' with RKVId; "" if neither exists.
        ''' </summary>
        Public Shared Function GetRelatedVersionsOrActual(ByVal ds As TORTERIODataSource, ByVal SrcVersions As String, ByVal BerId As Integer, ByVal RKVId As String) As String
            Dim dt As DataTable = ds.RunQuery("SELECT DISTINCT r.DEST_VERS_ID AS ID FROM T_FM_VERSION_RELATION r" &
                                              " INNER JOIN T_FM_VERSION d ON r.DEST_VERS_ID = d.ID" &
                                              " WHERE r.SRC_VERS_ID = ANY(@src) AND d.BER_ID = @ber ORDER BY 1",
                                              ds.GetNewParameter("@src", SqlLists.Ints(SrcVersions)), ds.GetNewParameter("@ber", BerId))
            If dt.Rows.Count = 0 Then dt = GetVersionBestandByBerIdAndRKVId(ds, BerId, RKVId)
            Return String.Join(",", dt.Rows.Cast(Of DataRow).Select(Function(r) r("ID").ToString))
        End Function

        ''' <summary>
        ''' The VERSION values of the versions in VersionIds (comma list) for a report title, each
        ''' followed by ", " (e.g. "3, 4, "); "" when none is found.
        ''' </summary>
        Public Shared Function GetVersionsVersionID(ByVal ds As TORTERIODataSource, ByVal VersionIds As String) As String
            Dim dt As DataTable = ds.RunQuery("SELECT VERSION FROM T_FM_VERSION WHERE ID = ANY(@ids) ORDER BY ID",
                                              ds.GetNewParameter("@ids", SqlLists.Ints(VersionIds)))
            Return String.Concat(dt.Rows.Cast(Of DataRow).Select(Function(r) r("VERSION").ToString & ", "))
        End Function

        ''' <summary>
        ''' True when the version is marked Bestand; False for an unknown id.
        ''' </summary>
        Public Shared Function IsVersionBestand(ByVal VersionId As Integer, ByVal ds As TORTERIODataSource) As Boolean
            Dim value As Object = ds.GetValue("SELECT BESTAND FROM T_FM_VERSION WHERE ID = @id", ds.GetNewParameter("@id", VersionId))
            Return value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso CBool(value)
        End Function

    End Class
End Namespace
