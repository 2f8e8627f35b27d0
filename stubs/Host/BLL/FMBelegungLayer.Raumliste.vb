' Stand-in for the host's business layer (TORTERIO.BLL.FMBelegungLayer): the room lists the report
' window fetches through the delegates the plug-in registers ("getraumliste", "getraumlistegrouped",
' "getraumlistesortet").
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL
    Partial Public Class FMBelegungLayer

        ''' <summary>
        ''' One row per room and department: SOURCE "DETAIL" for the detailed versions dversid (rooms of
        ''' T_FM_BELEGPERS_RAUM with their persons), "GROB" for the rough versions gversid and "FL" for the
        ''' floor-level versions flversid (rooms of T_FM_BELEGFLAECHE). All ids are comma lists; rkvids
        ''' (quoted or not; room, floor or object keys, matched as prefixes) limits the rooms, an empty list keeps all. Columns: SOURCE, VERSION_ID,
        ''' RKV_ID, RAUMNR, TUERSNR, NUTZUNG, FLAECHE, RAUMTYP, KOPF, ABT_ID, ABTEILUNG, ABTEILUNG_KURZ,
        ''' ABTEILUNG_LANG, DIREKTION, PERSONEN, ARBEITSPLAETZE, FREIE_AP.
        ''' </summary>
        Public Shared Function GetRaumliste(ByVal ds As TORTERIODataSource, ByVal dversid As String, ByVal gversid As String, ByVal flversid As String, ByVal rkvids As String) As DataTable
            Dim sql As String =
                "SELECT 'DETAIL' AS SOURCE, r.VERSION_ID, r.RKV_ID, r.RAUMNR, q.TUERSNR, q.NUTZUNG, q.FLAECHE, t.NAME AS RAUMTYP, t.KOPF," &
                " a.ID AS ABT_ID, a.NAME AS ABTEILUNG, a.NAME_KURZ AS ABTEILUNG_KURZ, a.NAME_LANG AS ABTEILUNG_LANG, a.Direktion AS DIREKTION," &
                " CAST(count(*) FILTER (WHERE NOT p.APFREI) AS integer) AS PERSONEN, CAST(count(DISTINCT p.DESK) AS integer) AS ARBEITSPLAETZE," &
                " CAST(count(*) FILTER (WHERE p.APFREI) AS integer) AS FREIE_AP" &
                " FROM T_FM_BELEGPERS_RAUM r INNER JOIN T_FM_BELEGPERS p ON p.VERSION_ID = r.VERSION_ID AND p.RAUMNR = r.RAUMNR" &
                " LEFT JOIN T_FM_ABTEILUNG a ON a.ID = p.ABT_ID LEFT JOIN T_FM_RAUMTYP t ON t.ID = r.RAUMTYP LEFT JOIN QRR_RAUM q ON q.RKV_ID = r.RKV_ID" &
                " WHERE r.VERSION_ID = ANY(@dvers) AND (cardinality(@rkv) = 0 OR r.RKV_ID LIKE ANY(@rkv))" &
                " GROUP BY r.VERSION_ID, r.RKV_ID, r.RAUMNR, q.TUERSNR, q.NUTZUNG, q.FLAECHE, t.NAME, t.KOPF, a.ID, a.NAME, a.NAME_KURZ, a.NAME_LANG, a.Direktion" &
                " UNION ALL" &
                " SELECT CASE f.BER_ID WHEN 1 THEN 'GROB' ELSE 'FL' END, f.VERS_ID, f.RKV_ID, NULL, q.TUERSNR, q.NUTZUNG, q.FLAECHE, NULL, NULL," &
                " a.ID, a.NAME, a.NAME_KURZ, a.NAME_LANG, a.Direktion, NULL, NULL, NULL" &
                " FROM T_FM_BELEGFLAECHE f LEFT JOIN T_FM_ABTEILUNG a ON a.ID = f.BELEG_ID LEFT JOIN QRR_RAUM q ON q.RKV_ID = f.RKV_ID" &
                " WHERE ((f.BER_ID = 1 AND f.VERS_ID = ANY(@gvers)) OR (f.BER_ID = 3 AND f.VERS_ID = ANY(@flvers)))" &
                " AND (cardinality(@rkv) = 0 OR f.RKV_ID LIKE ANY(@rkv))" &
                " ORDER BY 1, 5, 3, 11"
            Return ds.RunQuery(sql, ds.GetNewParameter("@dvers", SqlLists.Ints(dversid)), ds.GetNewParameter("@gvers", SqlLists.Ints(gversid)),
                               ds.GetNewParameter("@flvers", SqlLists.Ints(flversid)), ds.GetNewParameter("@rkv", SqlLists.Texts(rkvids).Select(Function(k) k & "%").ToArray()))
        End Function

        ''' <summary>
        ''' The rows of a GetRaumliste table summed per department (per DIREKTION for a Direktion
        ''' report): GRUPPE, RAEUME, FLAECHE, PERSONEN, ARBEITSPLAETZE, FREIE_AP. tAbteilungen gets each
        ''' group's area (created when Nothing). reportName is not used by the stand-in.
        ''' </summary>
        Public Shared Function GetRaumlisteGruppiert(ByVal dt As DataTable, ByRef tAbteilungen As Dictionary(Of String, Object), ByVal reportName As String, ByVal isDirektionReport As Boolean) As DataTable
            If tAbteilungen Is Nothing Then tAbteilungen = New Dictionary(Of String, Object)
            Dim result As New DataTable("Raumliste")
            result.Columns.Add("GRUPPE", GetType(String))
            result.Columns.Add("RAEUME", GetType(Integer))
            For Each name As String In {"FLAECHE", "PERSONEN", "ARBEITSPLAETZE", "FREIE_AP"}
                result.Columns.Add(name, GetType(Double))
            Next
            Dim keyColumn As String = If(isDirektionReport, "DIREKTION", "ABTEILUNG")
            For Each grp In dt.Rows.Cast(Of DataRow).GroupBy(Function(r) r(keyColumn).ToString).OrderBy(Function(g) g.Key)
                Dim row As DataRow = result.NewRow
                row("GRUPPE") = grp.Key
                row("RAEUME") = grp.Select(Function(r) If(IsDBNull(r("RKV_ID")), r("VERSION_ID").ToString & "-" & r("RAUMNR").ToString, r("RKV_ID").ToString)).Distinct.Count
                For Each name As String In {"FLAECHE", "PERSONEN", "ARBEITSPLAETZE", "FREIE_AP"}
                    row(name) = grp.Sum(Function(r) If(IsDBNull(r(name)), 0.0, CDbl(r(name))))
                Next
                result.Rows.Add(row)
                tAbteilungen(grp.Key) = row("FLAECHE")
            Next
            Return result
        End Function

        ''' <summary>
        ''' A copy of a GetRaumliste table sorted by DIREKTION, ABTEILUNG, TUERSNR and RAUMNR.
        ''' Abteilungen and Direktionen get the summed area per department and per Direktion (created
        ''' when Nothing).
        ''' </summary>
        Public Shared Function GetRaumlisteSortiert(ByVal Data As DataTable, ByRef Abteilungen As Dictionary(Of String, Object), ByRef Direktionen As Dictionary(Of String, Object)) As DataTable
            If Abteilungen Is Nothing Then Abteilungen = New Dictionary(Of String, Object)
            If Direktionen Is Nothing Then Direktionen = New Dictionary(Of String, Object)
            For Each r As DataRow In Data.Rows
                Dim area As Double = If(IsDBNull(r("FLAECHE")), 0.0, CDbl(r("FLAECHE")))
                AddArea(Abteilungen, r("ABTEILUNG").ToString, area)
                AddArea(Direktionen, r("DIREKTION").ToString, area)
            Next
            Dim view As New DataView(Data, "", "DIREKTION, ABTEILUNG, TUERSNR, RAUMNR", DataViewRowState.CurrentRows)
            Return view.ToTable
        End Function

        Private Shared Sub AddArea(ByVal sums As Dictionary(Of String, Object), ByVal key As String, ByVal area As Double)
            sums(key) = If(sums.ContainsKey(key), CDbl(sums(key)), 0.0) + area
        End Sub

    End Class
End Namespace
