' Searches for persons in occupancy management. It filters by first name, surname, personnel
' number, phone extension and whether persons who have left are shown. It builds a SQL Server
' query that joins the person, phone directory, booking, room and property tables, and turns the
' rows into search result entries. Search is the entry point: it checks read rights, appends the
' WHERE text from GetSQLWhere and blanks location data in rows whose property the user may not
' read. SearchStringMatchesSearchPattern guesses which field a free-text string belongs to by
' asking GetValueCount, and falls back to GetNameCount to treat the string as a full name, writing
' the split names into Parameters. Every query runs through the data source given to the
' constructor.
Imports System.Data.Common
Imports TORTERIO
Imports TORTERIO.Search
Imports TORTERIO.XMLStructure
Public Class BelManSearchProvider
    Inherits SearchProviderBase

#Region "Eigenschaften"

    ''' <summary>
    ''' Shared slot for one provider instance; nothing in this class assigns it except this setter,
    ''' so it stays Nothing until other code sets it.
    ''' </summary>
    Public Shared Property Instance As BelManSearchProvider
        Get
            Return m_Instance
        End Get
        Set(value As BelManSearchProvider)
            m_Instance = value
        End Set
    End Property
#End Region

#Region "Felder"

    Private Shared m_Instance As BelManSearchProvider
    ''' <summary>
    ''' Data source that creates the database parameters and runs every query of this provider; it
    ''' is set once in the constructor.
    ''' </summary>
    Private m_ds As TORTERIODataSource
#End Region

    ''' <summary>
    ''' Each instance gets a fresh Guid as Id, so two providers built on the same data source still
    ''' have different ids, and AddParameters gives each instance its own parameter list.
    ''' </summary>
    Public Sub New(ByVal ds As TORTERIODataSource)
        m_Id = Guid.NewGuid
        Me.m_ds = ds
        m_Name = "BelManSearchProvider"
        m_DisplayName = "Suche nach Personen"
        m_Description = m_DisplayName

        Me.AddParameters()
    End Sub

    ''' <summary>
    ''' The last argument of each filter names a column by the aliases of the Search query (ipa for
    ''' the person table, tel for the phone directory view), so those aliases and these strings must
    ''' stay in step.
    ''' </summary>
    Private Sub AddParameters()
        Me.m_Parameters = New List(Of ISearchParameter)
        Me.m_Parameters.Add(New SearchParameter("VNAM", "Vorname", GetType(String), "", True, "ipa.VNAM"))
        Me.m_Parameters.Add(New SearchParameter("FNAM", "Nachname", GetType(String), "", True, "ipa.FNAM"))
        Me.m_Parameters.Add(New SearchParameter("PNR", "Personalnummer", GetType(String), "", True, "ipa.PNR"))
        Me.m_Parameters.Add(New SearchParameter("KLAPPE", "Klappe", GetType(String), "", True, "tel.KLAPPE"))
        ' AUSTRITT takes Ja or Nein; Search treats an empty value as Nein and then hides persons
        ' who have left.
        Me.m_Parameters.Add(New SearchParameter("AUSTRITT", "Ausgetretene anzeigen", GetType(String), "Ja / Nein - Standard ist Nein", True, "AUSTRITT"))
    End Sub

    ''' <summary>
    ''' The rights check passes if either Belegungsmanagement or Belegungsmanagement_DataSearch
    ''' grants read; only when both deny is a message box shown and an empty result returned. Any
    ''' exception is reported through LogHandler and also yields an empty SearchResult, so every
    ''' path returns an object rather than Nothing.
    ''' </summary>
    Public Overloads Overrides Function Search(ByVal Parameter As List(Of ISearchParameter)) As ISearchResultList
        Try
            If DRARALIOSecurityProvider.GetInheritedSecPolicy("Belegungsmanagement").AllowRead = False Then
                If DRARALIOSecurityProvider.GetInheritedSecPolicy("Belegungsmanagement_DataSearch").AllowRead = False Then
                    MsgBox("Sie haben leider nicht die nötigen Rechte, um diese Suche auszuführen.", MsgBoxStyle.Information, "Suchen...")
                    Return New SearchResult
                End If
            End If

            Dim sql As String = ""
            sql &= "select" & vbNewLine
            ' ObjBez falls back to the project name from fmsproject when the object has no
            ' description; len() of a NULL description is NULL, so a missing object row also takes
            ' the fallback.
            sql &= "ipa.PNR,ipa.VNAM,ipa.FNAM,lieg.Wirtschaftskoerper as LiegBez,case when len(obj.BEZ)>0 then obj.BEZ else fms.name end as ObjBez," & vbNewLine
            sql &= "qrr.TUERSNR, qrr.RAUMBUCHNUMMER,dbinner.NAME_LANG as ABT_NL,dbinner.name as ABT_N,dbinner.name_kurz as ABT_NK,dbinner.direktion as ABT_DIR," & vbNewLine
            sql &= "dbinner.rkv_id as raum_id,ipa.ORGBEZ,tel.HauptNrBez+tel.Klappe as TelNr,tel.Email,dbinner.LiegObjId,zuw.RKV_ID as AP_RKVID,tel.klappe," & vbNewLine
            sql &= "ipaAustritt.AUSTRITT as AUSTRITT" & vbNewLine
            sql &= "from T_FMS_Person as ipa " & vbNewLine
            sql &= "left join " & vbNewLine
            sql &= "(" & vbNewLine
            ' Departure flag per employment record: Ja as soon as either the leaving date or the
            ' pension date, converted by dbo.FromX8Date_DDMMYYYY, is today or earlier, otherwise
            ' Nein. It is joined back on PNR and DVERNR, so each record keeps its own flag.
            sql &= vbTab & "select PNR,DVERNR, case when dbo.FromX8Date_DDMMYYYY(AUSDAT) <= GETDATE() or dbo.FromX8Date_DDMMYYYY(PENSDT) <= GETDATE() then 'Ja' else 'Nein' END as AUSTRITT from T_FMS_Person" & vbNewLine
            sql &= ") ipaAustritt on ipa.PNR = ipaAustritt.PNR and ipa.DVERNR = ipaAustritt.DVERNR" & vbNewLine
            ' The phone view is keyed by a numeric Id, so it is left-padded to seven characters to
            ' match PNR: Id 4711 becomes '0000000' + '4711' = '00000004711', whose right seven
            ' characters are '0004711'.
            sql &= "left join T_telvz_vwMitarbeiterErw as tel on ipa.PNR = RIGHT('0000000' + convert(varchar,tel.Id),7)" & vbNewLine
            sql &= "LEFT join" & vbNewLine
            sql &= "(" & vbNewLine
            ' Only current bookings count here: the version must have Bestand <> 0, apfrei must
            ' not be 1 and the room number must be positive. Because this block is left joined,
            ' persons without such a booking still appear with room and department columns NULL,
            ' and a person with several bookings appears once per booking.
            sql &= vbTab & "select db.PNR, db.DVERNR, db.RKV_ID LiegObjId, dbr.RKV_ID, abt.NAME_LANG, abt.NAME, abt.NAME_KURZ, abt.Direktion" & vbNewLine
            sql &= vbTab & "from" & vbNewLine
            sql &= vbTab & "T_FM_BELEGPERS as db " & vbNewLine
            sql &= vbTab & "inner join T_FM_BELEGPERS_RAUM as dbr on db.RAUMNR = dbr.RAUMNR and db.VERSION_ID = dbr.VERSION_ID" & vbNewLine
            sql &= vbTab & "inner join T_FM_VERSION as vers on db.VERSION_ID = vers.ID and vers.Bestand <> 0" & vbNewLine
            sql &= vbTab & "inner join T_FM_ABTEILUNG as abt on db.ABT_ID = abt.ID" & vbNewLine
            sql &= vbTab & "where db.apfrei <> 1 and db.RAUMNR > 0" & vbNewLine
            sql &= ") dbinner on dbinner.PNR=ipa.PNR and dbinner.DVERNR = ipa.DVERNR" & vbNewLine
            sql &= vbNewLine
            ' LiegObjId holds the property id in its first six characters and the object id in its
            ' last three; for '123456789' the property is '123456' and the object '789'.
            sql &= "left join T_LIEGENSCHAFT as lieg on left(dbinner.LiegObjId ,6)=lieg.LIEGID" & vbNewLine
            sql &= "left join T_OBJEKT as obj on LEFT(dbinner.LiegObjId,6)=obj.LIEGID and RIGHT(dbinner.LiegObjId,3)=obj.[OBJID]" & vbNewLine
            sql &= "left join fmsproject as fms on dbinner.rkv_id = fms.rkv_key and 3=fms.classid" & vbNewLine
            sql &= "left join QRR_RAUM as qrr on dbinner.RKV_ID = qrr.RKV_ID" & vbNewLine
            ' The workplace assignment must have the same phone extension, and its RKV_ID must
            ' start with the booked room's rkv_id, so only workplaces inside that room are picked.
            sql &= "left join T_FM_BELEG_APKLAPPEN_ZUWEISUNG zuw on zuw.Klappe = tel.Klappe  and len(zuw.Klappe) > 0 and left(zuw.RKV_ID,len(dbinner.rkv_id))=dbinner.rkv_id " & vbNewLine
            sql &= vbNewLine
            ' 1=1 lets every later condition be appended with a leading AND, whether or not any
            ' filter is set.
            sql &= "where 1=1" & vbNewLine

            ' GetSQLWhere returns the WHERE text for the filled parameters together with the
            ' matching database parameters created by m_ds; the text is appended only when it is
            ' not empty.
            Dim sqlParam As Tuple(Of String, IEnumerable(Of IDbDataParameter)) = Me.GetSQLWhere(Parameter, False, AddressOf m_ds.GetNewParameter)
            Dim param As New List(Of DbParameter)
            param = sqlParam.Item2
            If sqlParam.Item1 <> String.Empty Then
                sql &= " AND " & sqlParam.Item1 & vbNewLine
            End If

            ' Within this loop, only an empty AUSTRITT value adds this filter, which hides persons
            ' flagged Ja; a person with no flag counts as Nein and stays visible.
            For Each objParam As ISearchParameter In Parameter
                If objParam.Name = "AUSTRITT" Then
                    If objParam.Value = String.Empty Then
                        sql &= " AND Isnull(ipaAustritt.AUSTRITT,'Nein') = 'Nein'" & vbNewLine
                    End If
                End If
            Next
            ' Rows are sorted by property, object, first name and surname, and the loop below
            ' keeps this order in the result.
            sql &= "order by lieg.wirtschaftskoerper, obj.bez,ipa.vnam,ipa.fnam"

            Dim dt As DataTable = m_ds.RunQuery(sql, param.ToArray)
            Dim result As New SearchResult
            result.Columns.Add(New SearchResultColumn("PNR", "Personalnummer", GetType(String)))
            result.Columns.Add(New SearchResultColumn("VNAM", "Vorname", GetType(String)))
            result.Columns.Add(New SearchResultColumn("FNAM", "Nachname", GetType(String)))
            result.Columns.Add(New SearchResultColumn("KLAPPE", "Klappe", GetType(String)))
            result.Columns.Add(New SearchResultColumn("LiegBez", "Liegenschaft", GetType(String)))
            result.Columns.Add(New SearchResultColumn("ObjBez", "Objekt", GetType(String)))
            result.Columns.Add(New SearchResultColumn("TUERSNR", "Türschildnummer", GetType(String)))
            result.Columns.Add(New SearchResultColumn("RAUMBUCHNUMMER", "Raumbuchnummer", GetType(String)))
            result.Columns.Add(New SearchResultColumn("raum_id", "RKV-ID", GetType(String)))
            result.Columns.Add(New SearchResultColumn("ORGBEZ", "Dienststelle", GetType(String)))
            result.Columns.Add(New SearchResultColumn("TelNr", "Telefonnummer", GetType(String)))
            result.Columns.Add(New SearchResultColumn("Email", "E-Mail", GetType(String)))
            result.Columns.Add(New SearchResultColumn("ABT_NL", "Abteilung Langbez.", GetType(String)))
            result.Columns.Add(New SearchResultColumn("ABT_N", "Abteilung Name", GetType(String)))
            result.Columns.Add(New SearchResultColumn("ABT_NK", "Abteilung Name kurz", GetType(String)))
            result.Columns.Add(New SearchResultColumn("ABT_DIR", "Direktion", GetType(String)))
            result.Columns.Add(New SearchResultColumn("LiegObjId", "Lieg.-Objekt Id", GetType(String)))
            result.Columns.Add(New SearchResultColumn("AP_RKVID", "RKV-ID Arbeitsplatz ", GetType(String)))

            'Prüfen, ob man die Leserechte auf dem Liegenschafts-/Objekt- bzw. FMSProject- bzw. Raumobjekt hat
            For iRowIndex As Integer = dt.Rows.Count - 1 To 0 Step -1
                ' Rows are visited from last to first and each entry is inserted at index 0, so
                ' with rows 0, 1, 2 the list grows as [2], [1,2], [0,1,2] and ends in query order.
                ' The read right is checked per property/object id; a NULL id reaches the check as
                ' an empty string through ToString.
                Dim liegObjId As String = dt.Rows(iRowIndex).Item("liegobjid").ToString
                If DRARALIOSecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement", liegObjId).AllowRead = False Then    'Keine Leserechte vorhanden -> Zeile bleibt erhalten, aber Raumobjekt wird entfernt
                    ' The person, Dienststelle, phone and e-mail columns stay filled; only
                    ' location and department columns are blanked, and the entry is built without
                    ' navigation targets.
                    dt.Rows(iRowIndex).Item("liegobjid") = ""
                    dt.Rows(iRowIndex).Item("LiegBez") = ""
                    dt.Rows(iRowIndex).Item("ObjBez") = ""
                    dt.Rows(iRowIndex).Item("TUERSNR") = ""
                    dt.Rows(iRowIndex).Item("RAUMBUCHNUMMER") = ""
                    dt.Rows(iRowIndex).Item("ABT_NL") = ""
                    dt.Rows(iRowIndex).Item("ABT_N") = ""
                    dt.Rows(iRowIndex).Item("ABT_NK") = ""
                    dt.Rows(iRowIndex).Item("ABT_DIR") = ""
                    dt.Rows(iRowIndex).Item("raum_id") = ""
                    dt.Rows(iRowIndex).Item("AP_RKVID") = ""

                    Dim resultEntry As New SearchResultEntryForDataRow(dt.Rows(iRowIndex))

                    result.InsertResultEntry(resultEntry, 0)
                Else                                                                                    'Zeile bleibt erhalten und Raumobjekt ist als Attachment vorhanden
                    ' Both navigation targets are added only when the row has a room id. The
                    ' workplace target is added even when AP_RKVID is NULL, in which case its id
                    ' is empty and its label shows empty brackets.
                    Dim [dr] As DataRow = dt.Rows(iRowIndex)
                    Dim RKVElementList As New List(Of RKVElement)
                    Dim RKVElement As RKVElement = Nothing
                    If IsDBNull(dr.Item("raum_id")) = False AndAlso dr.Item("raum_id").ToString <> String.Empty Then
                        RKVElement = New RKVElement("Gehe zu Raum (" & dr.Item("Tuersnr") & ")", CType(dr.Item("raum_id"), String), RKVElementType.Element)
                        RKVElementList.Add(RKVElement)

                        RKVElement = New RKVElement("Gehe zu Arbeitsplatz (" & dr.Item("ap_rkvid").ToString & ")", dr.Item("ap_rkvid").ToString, RKVElementType.Element)
                        RKVElementList.Add(RKVElement)
                    End If
                    Dim resultEntry As SearchResultEntryForDataRow
                    ' RKVElement is still Nothing exactly when no target was added, so this picks
                    ' the constructor without attachments.
                    If RKVElement IsNot Nothing Then
                        resultEntry = New SearchResultEntryForDataRow(dr, RKVElementList.ToArray)
                    Else
                        resultEntry = New SearchResultEntryForDataRow(dr)
                    End If
                    result.InsertResultEntry(resultEntry, 0)
                End If
            Next

            Return result
        Catch ex As Exception
            LogHandler.ShowError(GetType(BelManSearchProvider), "Fehler beim Suchen nach Person." & vbNewLine & ex.Message, ex)
        End Try

        Return New SearchResult
    End Function

    ''' <summary>
    ''' Each pattern is *, which the Like operator matches for any string, so GetValueCount runs for
    ''' VNAM, FNAM and PNR in turn and the field with the most matching bookings wins. While the
    ''' best count is still 0, each later key replaces the pick, so the pick only matters once some
    ''' count is positive. When neither a field nor a full name gives a hit, the result is Nothing,
    ''' which is the default KeyValuePair.
    ''' </summary>
    Public Overrides Function SearchStringMatchesSearchPattern(searchString As String) As KeyValuePair(Of String, String())
        Dim searchPattern As New Dictionary(Of String, String())
        searchPattern.Add("VNAM", New String() {"*"})
        searchPattern.Add("FNAM", New String() {"*"})
        searchPattern.Add("PNR", New String() {"*"})
        Dim matchedKeyValuePair As KeyValuePair(Of String, String()) = Nothing
        Dim highestMatchCount As Integer = 0
        For Each keyValuePair As KeyValuePair(Of String, String()) In searchPattern
            For Each fieldSearchPattern As String In keyValuePair.Value
                If searchString Like fieldSearchPattern Then
                    Dim matchCount As Integer = GetValueCount(keyValuePair.Key, searchString, Parameters)
                    If matchCount > highestMatchCount Or highestMatchCount = 0 Then
                        matchedKeyValuePair = keyValuePair
                        highestMatchCount = matchCount
                    End If
                End If
            Next
        Next

        'Wenn ein Label als Fullname registriert wird, dann ist es sehr wahrscheinlich, dass z.B. nach Vorname, Nachname gesucht wird oder umgekehrt
        If highestMatchCount = 0 Then
            ' Commas become spaces before splitting, so 'Anna, Berger' becomes 'Anna  Berger' and
            ' splits into 'Anna', '' and 'Berger'. Sorting by length, longest first, moves empty
            ' pieces to the end, putting 'Berger' at index 0 and 'Anna' at index 1.
            Dim actNames As List(Of String) = searchString.Replace(",", " ").Split(" ").ToList
            If actNames.Count > 1 Then
                actNames.Sort(Function(elementA As String, elementB As String) elementB.Length.CompareTo(elementA.Length))
                ' The longer piece is tried as first name and the shorter as surname. On a hit,
                ' both are written into the VNAM and FNAM parameter values of this provider's
                ' Parameters, where they stay after this method returns.
                highestMatchCount = GetNameCount(actNames(0), actNames(1), Parameters) 'Vorname, Nachname
                If highestMatchCount <> 0 Then
                    For Each param As SearchParameter In Me.Parameters
                        Select Case param.Name.ToLower
                            Case "VNAM".ToLower
                                param.Value = actNames(0)
                            Case "FNAM".ToLower
                                param.Value = actNames(1)
                        End Select
                    Next
                    matchedKeyValuePair = New KeyValuePair(Of String, String())("FULLNAME", New String() {"*"})
                Else
                    ' Otherwise the order is swapped: on a hit, the shorter piece goes to VNAM and
                    ' the longer one to FNAM. The key returned for either full-name hit is
                    ' FULLNAME, which is not one of the declared parameter names.
                    highestMatchCount = GetNameCount(actNames(1), actNames(0), Parameters) 'Nachname, Vorname
                    If highestMatchCount <> 0 Then
                        For Each param As SearchParameter In Me.Parameters
                            Select Case param.Name.ToLower
                                Case "VNAM".ToLower
                                    param.Value = actNames(1)
                                Case "FNAM".ToLower
                                    param.Value = actNames(0)
                            End Select
                        Next
                        matchedKeyValuePair = New KeyValuePair(Of String, String())("FULLNAME", New String() {"*"})
                    End If
                End If
            End If
        End If


        If highestMatchCount > 0 Then
            Return matchedKeyValuePair
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Counts current bookings whose chosen column matches value, and returns 0 without querying
    ''' when Belegungsmanagement denies read. A column is chosen only if Parameter contains a
    ''' parameter named paramName: PNR, FNAM and VNAM select their own column, while KLAPPE or any
    ''' other name keeps the default FNAM.
    ''' </summary>
    Public Overrides Function GetValueCount(paramName As String, value As String, Parameter As List(Of ISearchParameter)) As Integer
        Dim valueCount As Integer = 0
        If DRARALIOSecurityProvider.GetInheritedSecPolicy("Belegungsmanagement").AllowRead Then
            Dim actPNR, actVNAM, actFNAM, actKlappe As Object
            actPNR = DBNull.Value
            actVNAM = DBNull.Value
            actFNAM = DBNull.Value
            actKlappe = DBNull.Value
            Dim searchColumn As String = "FNAM"
            For Each objParam As ISearchParameter In Parameter
                If objParam.Name = paramName Then
                    Select Case objParam.Name
                        Case "PNR"
                            searchColumn = "PNR"
                        Case "FNAM"
                            searchColumn = "FNAM"
                        Case "VNAM"
                            searchColumn = "VNAM"
                        Case "KLAPPE"
                    End Select
                End If
            Next

            ' This query uses the same joins as Search, but with inner joins to property, person,
            ' department and version, so bookings without a matching row there are not counted.
            ' Each @x filter drops out when its value is NULL, because IsNull(@x,'x')='x' is then
            ' true.
            Dim sql As String = "SELECT Count(*) as Anzahl FROM(select" & vbNewLine
            sql &= "db.PNR,db.VNAM,db.FNAM,lieg.Wirtschaftskoerper as LiegBez,case when len(obj.BEZ)>0 then obj.BEZ else fms.name end as ObjBez," & vbNewLine
            sql &= "qrr.TUERSNR, qrr.RAUMBUCHNUMMER,abt.NAME_LANG as ABT_NL,abt.name as ABT_N,abt.name_kurz as ABT_NK,abt.direktion as ABT_DIR," & vbNewLine
            sql &= "dbr.rkv_id as raum_id,ipa.ORGBEZ,tel.HauptNrBez+tel.Klappe as TelNr,tel.Email,db.rkv_id as LiegObjId,zuw.RKV_ID as AP_RKVID,tel.klappe" & vbNewLine
            sql &= "from T_FM_BELEGPERS as db" & vbNewLine
            sql &= "inner join T_LIEGENSCHAFT as lieg on left(db.RKV_ID ,6)=lieg.LIEGID" & vbNewLine
            sql &= "left join T_OBJEKT as obj on LEFT(db.RKV_ID,6)=obj.LIEGID and RIGHT(db.RKV_ID,3)=obj.[OBJID]" & vbNewLine
            sql &= "left join fmsproject as fms on db.rkv_id = fms.rkv_key and 3=fms.classid" & vbNewLine
            sql &= "inner join T_FMS_Person as ipa on db.PNR=ipa.PNR and db.DVERNR = ipa.DVERNR" & vbNewLine
            sql &= "inner join T_FM_ABTEILUNG as abt on db.ABT_ID = abt.ID" & vbNewLine
            sql &= "inner join T_FM_VERSION as vers on db.VERSION_ID = vers.ID" & vbNewLine
            sql &= "left join T_FM_BELEGPERS_RAUM as dbr on db.RAUMNR = dbr.RAUMNR and db.VERSION_ID = dbr.VERSION_ID" & vbNewLine
            sql &= "left join QRR_RAUM as qrr on dbr.RKV_ID = qrr.RKV_ID" & vbNewLine
            sql &= "left join T_telvz_vwMitarbeiterErw as tel on db.PNR = RIGHT('0000000' + convert(varchar,tel.Id),7)" & vbNewLine
            sql &= "left join T_FM_BELEG_APKLAPPEN_ZUWEISUNG zuw on zuw.Klappe = tel.Klappe  and len(zuw.Klappe) > 0  " & vbNewLine
            sql &= "where vers.Bestand <> 0 and db.apfrei <> 1 and" & vbNewLine
            sql &= "( (db.PNR like @pnr or IsNull(@pnr,'x')='x') and (db.VNAM like @vnam or IsNull(@vnam,'x')='x') and (db.FNAM like @fnam or IsNull(@fnam,'x')='x')" & vbNewLine
            sql &= "and (tel.klappe like @klappe or IsNull(@klappe,'x')='x'))) as Search" & vbNewLine
            ' searchColumn only ever holds PNR, VNAM or FNAM, never user input.
            sql &= "where " & searchColumn & " like @value" & vbNewLine

            Dim param As New List(Of DbParameter)
            param.Add(m_ds.GetNewParameter("@pnr", actPNR))
            param.Add(m_ds.GetNewParameter("@vnam", actVNAM))
            param.Add(m_ds.GetNewParameter("@fnam", actFNAM))
            param.Add(m_ds.GetNewParameter("@klappe", actKlappe))
            ' Turns * into the SQL wildcard %, so 'Ber*' becomes 'Ber%'; DBNull values are
            ' skipped. @value is added after this loop, so value reaches LIKE unchanged.
            For Each dbPar As DbParameter In param
                If IsDBNull(dbPar.Value) = False AndAlso dbPar.Value <> String.Empty Then
                    dbPar.Value = dbPar.Value.ToString.Replace("*", "%")
                End If
            Next
            param.Add(m_ds.GetNewParameter("@value", value))
            Dim dt As DataTable = m_ds.RunQuery(sql, param.ToArray)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' The single row holds the Count(*) value; if RunQuery returns Nothing, the
                    ' method returns 0.
                    valueCount = dt.Rows(0).Item(0)
                End If
                Return valueCount
            End If
        End If
        Return valueCount
    End Function

    ''' <summary>
    ''' Counts current bookings whose first name and surname match vName and fName at the same time,
    ''' using the same inner query as GetValueCount with personnel number and extension left open.
    ''' It returns 0 when Belegungsmanagement denies read. Without a * in the names, LIKE compares
    ''' whole values, so 'Berger' does not match 'Bergermann'.
    ''' </summary>
    Public Function GetNameCount(vName As String, fName As String, ByVal Parameter As List(Of ISearchParameter)) As Integer
        Dim valueCount As Integer = 0
        If DRARALIOSecurityProvider.GetInheritedSecPolicy("Belegungsmanagement").AllowRead Then
            Dim actPNR, actVNAM, actFNAM, actKlappe As Object
            actVNAM = vName
            actFNAM = fName
            actPNR = DBNull.Value
            actKlappe = DBNull.Value

            Dim sql As String = "SELECT Count(*) as Anzahl FROM(select" & vbNewLine
            sql &= "db.PNR,db.VNAM,db.FNAM,lieg.Wirtschaftskoerper as LiegBez,case when len(obj.BEZ)>0 then obj.BEZ else fms.name end as ObjBez," & vbNewLine
            sql &= "qrr.TUERSNR, qrr.RAUMBUCHNUMMER,abt.NAME_LANG as ABT_NL,abt.name as ABT_N,abt.name_kurz as ABT_NK,abt.direktion as ABT_DIR," & vbNewLine
            sql &= "dbr.rkv_id as raum_id,ipa.ORGBEZ,tel.HauptNrBez+tel.Klappe as TelNr,tel.Email,db.rkv_id as LiegObjId,zuw.RKV_ID as AP_RKVID,tel.klappe" & vbNewLine
            sql &= "from T_FM_BELEGPERS as db" & vbNewLine
            sql &= "inner join T_LIEGENSCHAFT as lieg on left(db.RKV_ID ,6)=lieg.LIEGID" & vbNewLine
            sql &= "left join T_OBJEKT as obj on LEFT(db.RKV_ID,6)=obj.LIEGID and RIGHT(db.RKV_ID,3)=obj.[OBJID]" & vbNewLine
            sql &= "left join fmsproject as fms on db.rkv_id = fms.rkv_key and 3=fms.classid" & vbNewLine
            sql &= "inner join T_FMS_Person as ipa on db.PNR=ipa.PNR and db.DVERNR = ipa.DVERNR" & vbNewLine
            sql &= "inner join T_FM_ABTEILUNG as abt on db.ABT_ID = abt.ID" & vbNewLine
            sql &= "inner join T_FM_VERSION as vers on db.VERSION_ID = vers.ID" & vbNewLine
            sql &= "left join T_FM_BELEGPERS_RAUM as dbr on db.RAUMNR = dbr.RAUMNR and db.VERSION_ID = dbr.VERSION_ID" & vbNewLine
            sql &= "left join QRR_RAUM as qrr on dbr.RKV_ID = qrr.RKV_ID" & vbNewLine
            sql &= "left join T_telvz_vwMitarbeiterErw as tel on db.PNR = RIGHT('0000000' + convert(varchar,tel.Id),7)" & vbNewLine
            sql &= "left join T_FM_BELEG_APKLAPPEN_ZUWEISUNG zuw on zuw.Klappe = tel.Klappe  and len(zuw.Klappe) > 0  " & vbNewLine
            sql &= "where vers.Bestand <> 0 and db.apfrei <> 1 and" & vbNewLine
            sql &= "( (db.PNR like @pnr or IsNull(@pnr,'x')='x') and (db.VNAM like @vnam or IsNull(@vnam,'x')='x') and (db.FNAM like @fnam or IsNull(@fnam,'x')='x')" & vbNewLine
            sql &= "and (tel.klappe like @klappe or IsNull(@klappe,'x')='x'))) as Search" & vbNewLine

            Dim param As New List(Of DbParameter)
            param.Add(m_ds.GetNewParameter("@pnr", actPNR))
            param.Add(m_ds.GetNewParameter("@vnam", actVNAM))
            param.Add(m_ds.GetNewParameter("@fnam", actFNAM))
            param.Add(m_ds.GetNewParameter("@klappe", actKlappe))
            For Each dbPar As DbParameter In param
                ' A * in the given names becomes %, so a caller can pass 'Ber*' to count every
                ' surname starting with Ber.
                If IsDBNull(dbPar.Value) = False AndAlso dbPar.Value <> String.Empty Then
                    dbPar.Value = dbPar.Value.ToString.Replace("*", "%")
                End If
            Next
            Dim dt As DataTable = m_ds.RunQuery(sql, param.ToArray)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    valueCount = dt.Rows(0).Item(0)
                End If
                Return valueCount
            End If
        End If
        Return valueCount
    End Function

End Class
