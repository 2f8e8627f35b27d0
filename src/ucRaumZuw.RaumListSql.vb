' Builds the SQL text that lists every occupant row in the rooms a department uses, and provides
' an empty handler for selection changes in a graph view. The query string contains the
' placeholders @abtid, @dvers, @rkvid and @UABTFILTER. It does not bind them, so callers must
' supply their values before the query runs.
Imports TORTERIO

Partial Public Class ucRaumZuw
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw

    Private Function GetSQL_RaumListItemArea() As String

        Try

            ' The subquery collects the room numbers (RaumNr>0) that have a row for the given
            ' department, versions and room ids. The outer query then returns all rows in those
            ' rooms, including other departments' occupants. Room number and desk come from APRaum
            ' when it matches on door number (spaces removed), desk and version; otherwise they
            ' come from T_FM_BELEGPERS, cast to nvarchar. A row with APFREI=1 and IDENT 'A12'
            ' shows '*** FREIER AP (A12) ***'. @UABTFILTER stands where a clause goes, so it must
            ' be replaced textually.
            GetSQL_RaumListItemArea = "" _
    & "SELECT" & Chr(13) & Chr(10) _
    & "T_FM_BELEGPERS.VERSION_ID,T_FM_BELEGPERS.ABT_ID,T_FM_BELEGPERS.PNR,T_FM_BELEGPERS.DVERNR," & Chr(13) & Chr(10) _
    & "CASE T_FM_BELEGPERS.APFREI WHEN 0 THEN T_FM_BELEGPERS.IDENT ELSE '*** FREIER AP (' + T_FM_BELEGPERS.IDENT + ') ***' END AS IDENT," & Chr(13) & Chr(10) _
    & "T_FM_BELEGPERS.APFREI,T_FM_BELEGPERS.UABTEILUNG,T_FM_BELEGPERS.FUNKTION,T_FM_BELEGPERS.BEMERKUNG," & Chr(13) & Chr(10) _
    & "case when apraum.ap_rkv_id is null  then convert(nvarchar(max),T_FM_BELEGPERS.RAUMNR) else apraum.raumnummer  end as RAUMNR," & Chr(13) & Chr(10) _
    & "case when  apraum.ap_rkv_id is null  then  convert(nvarchar(max),T_FM_BELEGPERS.DESK) else apraum.tischnummer end as DESK," _
    & "T_FM_BELEGPERS.FNAM,T_FM_BELEGPERS.VNAM,T_FM_BELEGPERS.IPA_PNR,T_FM_BELEGPERS.IPA_DVERNR," & Chr(13) & Chr(10) _
    & "T_FM_BELEGPERS.IPA_DSTNRK,T_FM_BELEGPERS.IPA_DSTNRZK,T_FM_BELEGPERS.RKV_ID,T_FM_BELEGPERS.RKV_LEN,T_FM_BELEGPERS.ROW_ID," & Chr(13) & Chr(10) _
    & "T_FM_BELEGPERS.CRUID,T_FM_BELEGPERS.CRDAT,T_FM_BELEGPERS.CHUID,T_FM_BELEGPERS.CHDAT, " & Chr(13) & Chr(10) _
    & "T_FM_RAUMTYP.ID, T_FM_RAUMTYP.M2, T_FMS_Person.AUSDAT, T_FMS_Person.PENSDT," & Chr(13) & Chr(10) _
    & "case when apraum.ap_rkv_id is null then T_FM_BELEGPERS_RAUM.RKV_ID  else apraum.ap_rkv_id end AS RAUM_ID, " & Chr(13) & Chr(10) _
    & "0 AS AREA, '' AS TUERSNR, '' AS RAUMBUCHNUMMER, '' AS NUTZUNG," & Chr(13) & Chr(10) _
    & "T_FM_ABTEILUNG.FILTER_DSTNRK AS BEL_DSTNRK,T_FM_ABTEILUNG.FILTER_DSTNRZK AS BEL_DSTNRZK," & Chr(13) & Chr(10) _
    & "T_FM_ABTEILUNG.NAME_LANG + ' (' + T_FM_ABTEILUNG.NAME_KURZ + ')' AS ABT_NAME_LANG," & Chr(13) & Chr(10) _
    & "T_FMS_Person.DSTNRK AS FMS_DSTNRK,T_FMS_Person.DSTNRZK AS FMS_DSTNRZK, T_FMS_Person.DSTNRK  + ' / ' + T_FMS_Person.DSTNRZK  AS FMSDST,apraum.ap_rkv_id" & Chr(13) & Chr(10) _
    & "FROM " & Chr(13) & Chr(10) _
    & "T_FM_BELEGPERS LEFT JOIN T_FM_BELEGPERS_RAUM ON T_FM_BELEGPERS.RAUMNR = T_FM_BELEGPERS_RAUM.RAUMNR AND T_FM_BELEGPERS.VERSION_ID=T_FM_BELEGPERS_RAUM.VERSION_ID " & Chr(13) & Chr(10) _
    & "LEFT JOIN T_FM_RAUMTYP ON T_FM_BELEGPERS_RAUM.RAUMTYP = T_FM_RAUMTYP.ID " & Chr(13) & Chr(10) _
    & "LEFT JOIN T_FM_ABTEILUNG ON T_FM_BELEGPERS.ABT_ID = T_FM_ABTEILUNG.ID " & Chr(13) & Chr(10) _
    & "LEFT JOIN T_FMS_Person ON T_FM_BELEGPERS.PNR = T_FMS_Person.PNR AND T_FM_BELEGPERS.DVERNR = T_FMS_Person.DVERNR" & Chr(13) & Chr(10) _
    & "left Join QRR_RAUM ON T_FM_BELEGPERS_RAUM.RKV_ID = QRR_RAUM.RKV_ID" & Chr(13) & Chr(10) _
    & "Left Join T_FM_BELEGPERS_AP APRaum On replace(Apraum.tuersnr,' ','') = replace(QRR_RAUM.TUERSNR, ' ' ,'') and APRaum.TischNummer = T_FM_BELEGPERS.DESK and APRaum.versionid=T_FM_BELEGPERS.VERSION_ID" & Chr(13) & Chr(10) _
    & "WHERE " & Chr(13) & Chr(10) _
    & "T_FM_BELEGPERS.RAUMNR in" & Chr(13) & Chr(10) _
    & "(" & Chr(13) & Chr(10) _
    & "SELECT RAUMNR FROM T_FM_BELEGPERS " & Chr(13) & Chr(10) _
    & "WHERE T_FM_BELEGPERS.ABT_ID=@abtid AND T_FM_BELEGPERS.VERSION_ID in (@dvers) AND T_FM_BELEGPERS.RKV_ID in (@rkvid)  AND T_FM_BELEGPERS.RaumNr>0 " & Chr(13) & Chr(10) _
    & ") AND T_FM_BELEGPERS.VERSION_ID in (@dvers)" & Chr(13) & Chr(10) _
    & "@UABTFILTER" & Chr(13) & Chr(10) _
    & "ORDER BY T_FM_BELEGPERS.RAUMNR, T_FM_BELEGPERS.DESK" & Chr(13) & Chr(10)

        Catch ex As Exception
            ' After a failure, the error is shown and the function returns Nothing, because no
            ' value was assigned.
            LogHandler.ShowError(GetType(ucRaumZuw), "Fehler bei der Rückgabe sql " & vbCrLf & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' The empty body means graph selection changes have no effect on this control.
    ''' </summary>
    Public Sub SelectedGraphElementsChanged(ByVal Elements As TORTERIO.TORTERIOCollections.TORTERIOHashArrayList) Implements IucRaumZuw.SelectedGraphElementsChanged

    End Sub 'SelectedGraphElementsChanged

End Class
