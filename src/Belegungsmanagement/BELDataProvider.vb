' Gathers occupancy data from the database and pushes it through the plug-in manager to one
' data-collector address. The data goes out as named property sets keyed by object id, on three
' channels: coarse occupancy, detail occupancy per room, and workplaces. PublishAll walks the
' floor keys of a drawing document, finds the current version and the read rights for each key,
' and calls the internal publish routines. Those routines fill SQL templates, run them on the data
' source and hand each resulting table to the matching PublishInfo method. Each PublishInfo method
' keeps, per source string, the table it published last, sends a Nothing payload for every key in
' it before publishing the new rows, and then broadcasts recolour and annotate requests. The data
' source and plug-in manager are set only by the two-argument constructor, so that constructor
' must be used before anything queries or publishes through those fields.
Imports ISH
Imports ISH.XMLStructure
Imports ISH.PlugInLib
Imports ISH.PlugInLib.Infrastructure
Imports ISH.BLL
Imports ISH.LogHandler
Imports ISH.Common
Imports ISH.ISH2DEngine
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.PlugInLib.PlugInCommon
Imports RKVGUIt.DocumentProvider

Namespace Belegungsmanagement
    ''' <summary>
    ''' Serves the host as an IElementsDataProvider; its Supports flags report publish-all and
    ''' publish-by-document as available and publish-by-data and querying as not available.
    ''' </summary>
    Public Class BELDataProvider
        Implements IElementsDataProvider

        ''' <summary>
        ''' Channel names passed as the second argument of PublishInformation: coarse occupancy,
        ''' detail occupancy and workplaces. PNAP also serves as the channel of the recolour and
        ''' annotate broadcasts sent after each publish round.
        ''' </summary>
        Public Const PNGrobBeleg As String = "BELEGMan"
        Public Const PNDetailBeleg As String = "DBMan"
        Public Const PNAP As String = "APMan"
        ''' <summary>
        ''' Single collector address for every property payload in this class. A call with a key and
        ''' a Nothing payload is how a key is withdrawn, as the Publish...Delete helpers and
        ''' RemoveInfo do.
        ''' </summary>
        Public Const DataCollectorAdress As String = "GarlaRen.LROOEDataCollector"

        ''' <summary>
        ''' Addresses of the follow-up broadcasts, which are sent with no key and no payload and ask
        ''' for properties to be recoloured and labels to be redrawn.
        ''' </summary>
        Public Const PropertyColorAdress As String = "Eigenschaftenfärbung"
        Public Const AnnotateAdress As String = "Beschriften"

        Private OldGBelegRKVIds As New List(Of String)

        ''' <summary>
        ''' Both fields are set only by the two-argument constructor. After the parameterless one
        ''' they stay Nothing, so the internal publish methods fail on their first query, and their
        ''' Catch only logs the error.
        ''' </summary>
        Private m_PManager As PlugInManager
        Private m_ds As ISHDataSource

        Friend Shared Property Instance As BELDataProvider

        Private m_SecPol As Secure.Interface.ISecurityPolicy
        Friend Property SecPol() As Secure.Interface.ISecurityPolicy
            Get
                Return m_SecPol
            End Get
            Set(value As Secure.Interface.ISecurityPolicy)
                m_SecPol = value
            End Set
        End Property

        ''' <summary>
        ''' Fixed identifiers reported to the host through IElementsDataProvider; ProvidedName2 and
        ''' ProvidedName3 return empty strings.
        ''' </summary>
        Public ReadOnly Property Name() As String Implements ISH.XMLStructure.IElementsDataProvider.Name
            Get
                Return "BELManData"
            End Get
        End Property

        Public ReadOnly Property ProvidedName() As String Implements ISH.XMLStructure.IElementsDataProvider.ProvidedName
            Get
                Return "Belegungsmanagement_Bestand"
            End Get
        End Property

        Public ReadOnly Property ProvidedName2() As String Implements ISH.XMLStructure.IElementsDataProvider.ProvidedName2
            Get
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property ProvidedName3() As String Implements ISH.XMLStructure.IElementsDataProvider.ProvidedName3
            Get
                Return String.Empty
            End Get
        End Property

        Private m_Log As log4net.ILog
        ''' <summary>
        ''' The parameterless constructor only creates the logger; the manager and data source
        ''' fields stay unset.
        ''' </summary>
        Sub New()
            m_Log = log4net.LogManager.GetLogger("BelMgmt DataProvider")
        End Sub
        ''' <summary>
        ''' Stores the plug-in manager and data source used by PublishAll and the PublishAllInt
        ''' methods. The PublishInfo methods instead take a manager as an argument, and these
        ''' internal callers pass m_PManager.
        ''' </summary>
        Sub New(ByVal PManager As PlugInLib.PlugInManager, ByVal ds As XMLStructure.TORTERIODataSource)
            m_Log = log4net.LogManager.GetLogger("BelMgmt DataProvider")
            m_PManager = PManager
            m_ds = ds

            m_Log.Debug("DataProvider initialisiert.")
        End Sub

        ''' <summary>
        ''' Withdraws one key on the channel chosen by Publisher by sending a Nothing payload. It
        ''' uses the manager passed in, not the stored one. The recolour and annotate broadcasts
        ''' follow in every case, so the drawing refreshes after the removal.
        ''' </summary>
        Public Sub RemoveInfo(ByVal PlugInManager As ISH.PlugInLib.PlugInManager, ByVal Key As String, ByVal Publisher As BELDataProvider.InfoPublisherEnum)

            Select Case Publisher
                Case InfoPublisherEnum.AP
                    PlugInManager.PublishInformation(DataCollectorAdress, PNAP, Key, Nothing)

                Case InfoPublisherEnum.Detailbelegung
                    PlugInManager.PublishInformation(DataCollectorAdress, PNDetailBeleg, Key, Nothing)

                Case InfoPublisherEnum.Grobbelegung
                    PlugInManager.PublishInformation(DataCollectorAdress, PNGrobBeleg, Key, Nothing)
            End Select

            '----> Eigenschaften neu färben
            PlugInManager.PublishInformation(PropertyColorAdress, PNAP, Nothing, Nothing)

            '----> Beschriftungen
            PlugInManager.PublishInformation(AnnotateAdress, PNAP, Nothing, Nothing)

        End Sub

        ''' <summary>
        ''' For every floor key in the document, publishes detail and workplace data from the plan
        ''' version and coarse data from the stock version. In each case only the first version row
        ''' whose BESTAND flag is true is used. Any exception is logged and ends the whole loop, so
        ''' later keys in the array are then not published. One example is a key shorter than ten
        ''' characters reaching Substring.
        ''' </summary>
        Public Function PublishAll(ByVal Doc As XMLStructure.XMLDocument.XMLDoc) As Integer Implements ISH.XMLStructure.IElementsDataProvider.PublishAll
            Try
                m_Log.Debug("PublishAll mit Dokument:" & Doc.XMLPath)

                '----> Alle Objektschlüssel holen
                Dim ObjIds As String() = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_Arr(Doc)

                ' A Nothing array means the document yielded no floor keys; only a debug line is
                ' written then, and no withdrawals are sent.
                If Not ObjIds Is Nothing Then
                    m_Log.Debug(ObjIds.Length & " Objektschluessel im Dokument gefunden.")

                    For Each ObjId As String In ObjIds
                        '----> Objektschlüssel Plan
                        Dim dtv As DataTable = FMVersionLayer.GetVersionBestandByBerIdAndRKVId(m_ds, 2, ObjId.Substring(0, 10))

                        ' The read permission passed to the publish calls comes from the
                        ' project-dependent policy for this key, while the group level comes from
                        ' the global policy. Both are only read and logged here.
                        Dim DetailSecPolicy As LROOESecurityPolicy = LROOESecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement", ObjId)
                        Dim GlobalSecPolicy As LROOESecurityPolicy = LROOESecurityProvider.GetInheritedSecPolicy("Belegungsmanagement")

                        m_Log.DebugFormat("Eigenschaften werden exportiert von: {0}", ObjId)
                        m_Log.DebugFormat("SecPolicy Project - Read: {0}, Write: {1}, Level: {2}", DetailSecPolicy.AllowRead, DetailSecPolicy.AllowWrite, DetailSecPolicy.GroupLevel)
                        m_Log.DebugFormat("SecPolicy Global  - Read: {0}, Write: {1}, Level: {2}", GlobalSecPolicy.AllowRead, GlobalSecPolicy.AllowWrite, GlobalSecPolicy.GroupLevel)

                        ' Only the first row with BESTAND true is used, and its ID becomes the
                        ' version list for the detail and workplace queries. If no row qualifies,
                        ' nothing is published or withdrawn for this key.
                        For Each dr As DataRow In dtv.Rows
                            If dr("BESTAND") = True Then
                                ' The floor key is passed as GesId and ClearPrevData as False. The
                                ' version ID is handed over in the string form that the SQL IN
                                ' list takes.
                                PublishAllIntDetail(dr("ID"), DetailSecPolicy.AllowRead, GlobalSecPolicy.GroupLevel, False, ObjId)
                                PublishAllIntAP(dr("ID"), DetailSecPolicy.AllowRead, GlobalSecPolicy.GroupLevel, False, ObjId)
                                Exit For
                            End If
                        Next

                        '----> Objektschlüssel Bestand
                        Dim gtv As DataTable = FMVersionLayer.GetVersionBestandByBerIdAndRKVId(m_ds, 1, ObjId.Substring(0, 6))

                        ' The policy variable is reused for the stock area, so the coarse publish
                        ' below checks its own read permission, separate from the plan area's.
                        DetailSecPolicy = LROOESecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement_Bestand", ObjId)

                        For Each dr As DataRow In gtv.Rows
                            If dr("BESTAND") = True Then
                                ' Coarse data for this key, using the version found by the stock
                                ' lookup just above.
                                PublishAllIntGrob(dr("ID"), DetailSecPolicy.AllowRead, False, ObjId)
                                Exit For
                            End If
                        Next
                    Next
                Else
                    m_Log.Debug("Keine Objektschluessel im Plan gefunden.")
                End If

            Catch ex As Exception
                m_Log.Error("Fehler bei PublishAll.", ex)
            End Try
        End Function

        ''' <summary>
        ''' Publishes coarse, detail and workplace data in that order for one set of versions. All
        ''' three get the same read permission and floor keys; the workplace call gets -1 in place
        ''' of the group level.
        ''' </summary>
        Friend Sub PublishAllInt(ByVal DVers_SQLIn As String, ByVal GVersId As Integer, ByVal AllowRead As Boolean, ByVal GroupLevel As Integer, Optional ByVal ClearPrevData As Boolean = True, Optional ByVal GesId As String = "")

            ' Resolving the floor keys once here hands the same list to all three calls below;
            ' each of them would otherwise look it up again itself.
            If GesId = String.Empty Then GesId = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn()

            '----> Grob Publish nur zur Sicherheit
            PublishAllIntGrob(GVersId, AllowRead, ClearPrevData, GesId)

            '----> Eigenschaften Detailbelegungsmanagement
            PublishAllIntDetail(DVers_SQLIn, AllowRead, GroupLevel, ClearPrevData, GesId)

            '----> Eigenschaften Arbeitsplätze
            PublishAllIntAP(DVers_SQLIn, AllowRead, -1, ClearPrevData, GesId)

        End Sub

        ''' <summary>
        ''' Fills the coarse-occupancy SQL resource for the given version and floor keys, and
        ''' publishes the result with the key string as cache source. If the key list is still empty
        ''' after the lookup, the query is skipped, so earlier coarse data stays published.
        ''' </summary>
        Friend Sub PublishAllIntGrob(ByVal GVersID As Integer, ByVal AllowRead As Boolean, Optional ByVal ClearPrevData As Boolean = True, Optional ByVal GesId As String = "")
            Try

                If GesId = String.Empty Then GesId = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn()

                m_Log.DebugFormat("PublishAllIntGrob VersionID: {0}, AllowRead: {1}, ClearPrevData: {2}, GesId: {3}", GVersID, AllowRead, ClearPrevData, GesId)

                If GesId <> String.Empty Then

                    ' A key list that already starts with a quote is treated as quoted and left
                    ' alone. A bare key is wrapped so it can stand in the SQL as a literal, e.g.
                    ' 1234567890AB becomes '1234567890AB'.
                    If Not GesId.StartsWith("'") Then
                        GesId = "'" & GesId & "'"
                    End If

                    ' The placeholders @gesid, @vers and @objid in the resource text are replaced
                    ' textually. @objid gets the first ten characters of the already quoted key
                    ' string, and GVersID is turned into text by the implicit conversion.
                    Dim tSQL As String = My.Resources.sqlGBelegInfoPublish.Replace("@gesid", GesId).Replace("@vers", GVersID).Replace("@objid", GesId.Substring(0, 10))
                    Dim dt As DataTable = m_ds.RunQuery(tSQL)

                    ' GesId becomes the Source, so a later publish for the same key string
                    ' withdraws exactly the keys that this table published.
                    PublishInfoGBeleg(dt, m_PManager, GesId)
                End If
            Catch ex As Exception
                m_Log.Error("Fehler bei PublishAllIntGrob.", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Fills the detail-occupancy SQL resource, fetches the CAD workplace counts per room for
        ''' the same keys, and hands both tables to PublishInfoDetailBeleg. Without versions or
        ''' without read permission nothing is queried and no withdrawal is sent, so whatever was
        ''' published before remains visible.
        ''' </summary>
        Friend Sub PublishAllIntDetail(ByVal DVersID_SQLIn As String, ByVal AllowRead As Boolean, ByVal GroupLevel As Integer, Optional ByVal ClearPrevData As Boolean = True, Optional ByVal GesId As String = "")
            Try
                If GesId = String.Empty Then GesId = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn()

                m_Log.DebugFormat("PublishAllIntDetail VersionID: {0}, AllowRead: {1}, ClearPrevData: {2}, GesId: {3}", DVersID_SQLIn, AllowRead, ClearPrevData, GesId)

                If GesId <> String.Empty Then

                    '----> Wir brauchen noch diese Transformation, da sonst die 
                    '      Unterabteilungen mit den angegebenen Abteilungen 
                    '      initialisiert werden. (Die werden aber Abteilungen zugeordnet)

                    If Not GesId.StartsWith("'") Then
                        GesId = "'" & GesId & "'"
                    End If

                    If Not DVersID_SQLIn = String.Empty Then
                        If AllowRead Then
                            ' @gesid receives the quoted floor keys and @dvers the version list
                            ' exactly as given, for example the single version ID that PublishAll
                            ' passes.
                            Dim SQL As String = My.Resources.sqlDetailBelegInfoPublish.Replace("@gesid", GesId)
                            SQL = SQL.Replace("@dvers", DVersID_SQLIn)

                            Dim dt As DataTable = m_ds.RunQuery(SQL)

                            ' AP-Count auch abfragen
                            Dim dtCadApCount As DataTable = ISH.BLL.FMBelegungLayer.SelectCadAPCount(m_ds, GesId)
                            ' GroupLevel is passed on to GetNameValue, where it decides whether
                            ' person names get the PKRK and hours suffix.
                            PublishInfoDetailBeleg(dt, dtCadApCount, GroupLevel, m_PManager, GesId)
                        End If
                    End If
                End If

            Catch ex As Exception
                m_Log.Error("Fehler bei PublishAllIntDetail.", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the workplace query from GetSQLAPPublish, fills in the version list, floor keys
        ''' and the configured free-place text, and passes the resulting table to PublishInfoAP.
        ''' Like the detail variant, it skips everything without versions or read permission.
        ''' </summary>
        Friend Sub PublishAllIntAP(ByVal DVersID_SQLIn As String, ByVal AllowRead As Boolean, ByVal AbtId As Integer, Optional ByVal ClearPrevData As Boolean = True, Optional ByVal GesId As String = "")
            Try

                If GesId = String.Empty Then GesId = ISH.BLL.Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn()

                m_Log.DebugFormat("PublishAllIntAP VersionID: {0}, AllowRead: {1}, ClearPrevData: {2}, GesId: {3}", DVersID_SQLIn, AllowRead, ClearPrevData, GesId)

                If GesId <> String.Empty Then

                    '----> Wir brauchen noch diese Transformation, da in der
                    '      FMVersionsLayer eine Liste der zu publizierenden
                    '      RKV_IDs benötigt wird.

                    If Not GesId.StartsWith("'") Then
                        GesId = "'" & GesId & "'"
                    End If

                    If Not DVersID_SQLIn = String.Empty Then
                        If AllowRead Then
                            ' Quotes are stripped, the list is split on commas, and each key is
                            ' cut to its first ten characters and quoted again. For example
                            ' '1234567890AB','1234567890CD' becomes '1234567890','1234567890'. A
                            ' key shorter than ten characters makes Substring throw, which lands
                            ' in the Catch.
                            Dim FloorID() As String = GesId.Replace("'", "").Split(","c)
                            For i As Integer = 0 To FloorID.Length - 1
                                FloorID(i) = "'" & FloorID(i).Substring(0, 10) & "'"
                            Next

                            '-----> Eigenschaften für APs erzeugen
                            Dim SQL As String = GetSQLAPPublish()

                            '----> Objektschlüssel setzen
                            SQL = SQL.Replace("@liegobj", Join(FloorID, ","))

                            '----> Alle Vorkommen der Objektschlüssel ersetzen
                            SQL = SQL.Replace("@gesid", GesId)
                            SQL = SQL.Replace("@dvers", DVersID_SQLIn)
                            ' Free places come back from the query with this text as NAME and
                            ' FNAM. ReplaceDBPersName and GetNameValue recognise such names by a
                            ' leading ***, which the default text begins with.
                            SQL = SQL.Replace("@FREIERAP", PropertyService.Get(Of String)("RKVView.BelegMan.FreierAPText", "*** FREIER AP ***"))
                            Dim dt As DataTable = m_ds.RunQuery(SQL)

                            ' The quoted floor keys are the cache source, so the next call with
                            ' the same keys first withdraws this table's workplace keys.
                            PublishInfoAP(dt, m_PManager, GesId)
                        End If
                    End If
                End If

            Catch ex As Exception
                m_Log.Error("Fehler bei PublishAllIntAP.", ex)
            End Try
        End Sub

        Public Function PublishData(ByVal Doc As XMLStructure.XMLDocument.XMLDoc) As Integer Implements ISH.XMLStructure.IElementsDataProvider.PublishData

        End Function

        Public Function PublishData(ByVal data As System.Collections.IList) As Integer Implements ISH.XMLStructure.IElementsDataProvider.PublishData

        End Function

        ''' <summary>
        ''' Turns coarse-occupancy rows into one property set per RKV_KEY and publishes each set.
        ''' Rows are grouped by runs of equal consecutive RKV_KEY, so the query's ordering matters.
        ''' A key whose rows are not adjacent is published once per run, and each time only from
        ''' that run.
        ''' </summary>
        Public Sub PublishInfoGBeleg(ByVal dt As DataTable, ByVal PlugInManager As ISH.PlugInLib.PlugInManager, Optional ByVal Source As String = "Default")
            Dim RKVID As String = String.Empty
            Dim PropertyVals As Dictionary(Of String, PropertyValue)
            Dim PropertyVal As PropertyValue

            Try
                ' This is a Static local in an instance method, so it lives per provider instance
                ' and across calls. It maps each Source to the last table published for it.
                Static GBelegDT As Dictionary(Of String, DataTable)
                If GBelegDT Is Nothing Then
                    GBelegDT = New Dictionary(Of String, DataTable)
                End If


                '----> Alle Elemente ohne Info löschen
                '      die Info ist jeweils die aktuelle Version
                '      Die gelöschten Elemente werden zur Löschung der Info vorgemerkt.
                If GBelegDT.ContainsKey(Source) AndAlso Not GBelegDT.Item(Source) Is Nothing Then
                    For Each dr As DataRow In GBelegDT.Item(Source).Rows
                        PublishGrobDelete(dr("RKV_KEY"), PlugInManager)
                    Next
                    GBelegDT.Remove(Source)
                End If

                ' The new table is stored even when it has no rows, so an empty result leaves
                ' nothing to withdraw next time, while the withdrawals above have already emptied
                ' this Source.
                GBelegDT.Add(Source, dt)

                m_Log.Debug("PublishInfoGBeleg Anzahl der Elemente:" & dt.Rows.Count)

                If dt.Rows.Count > 0 Then
                    ' Seeded from the first row so that the first key change is compared against a
                    ' real key.
                    Dim RKVID_Old As String = dt.Rows(0)("RKV_KEY")
                    Dim AbtKurzs As String = ""
                    Dim Abts As String = ""

                    '------------------------------------------
                    ' Korrektur der Anzeige der Abteilungen
                    Dim EigenschaftenRowColl As DataRowCollection = dt.Rows

                    Dim first As Boolean = True
                    PropertyVals = New Dictionary(Of String, PropertyValue)

                    For Each drLoop As DataRow In EigenschaftenRowColl
                        RKVID = drLoop("RKV_KEY")

                        ' The first row opens the first group, putting its single department into
                        ' both the single and the list fields.
                        If first Then
                            AbtKurzs = drLoop("NAME_KURZ").ToString
                            Abts = drLoop("NAME").ToString

                            PropertyVal = New PropertyValue("GBELEGAbtKurz", drLoop("NAME_KURZ"), "Abteilung (kurz)", "Grobbelegungsmanagement", "", GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            PropertyVal = New PropertyValue("GBELEGAbt", drLoop("NAME"), "Abteilung", "Grobbelegungsmanagement", "", GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            PropertyVal = New PropertyValue("GBELEGAbtsKurz", AbtKurzs, "Abteilungen (kurz)", "Grobbelegungsmanagement", "", GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            PropertyVal = New PropertyValue("GBELEGAbts", Abts, "Abteilungen", "Grobbelegungsmanagement", "", GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            If drLoop("Direktion").ToString <> String.Empty Then
                                PropertyVal = New PropertyValue("GBELEGDirektion", drLoop("Direktion").ToString, "Direktion", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            End If
                            PropertyVal = New PropertyValue("GBELEGVersion", drLoop("VERSION"), "Version", "Grobbelegungsmanagement", "", GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            PropertyVal = New PropertyValue("GBELEGVersName", drLoop("GVersName"), "Versionsname", "Grobbelegungsmanagement", "", GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            PropertyVal = New PropertyValue("GBELEGVersId", drLoop("GVersID"), "Versions-Id", "Grobbelegungsmanagement", "", GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)

                            first = False
                        Else
                            ' Another row for the same key adds its department to the lists. The
                            ' set is then rebuilt from scratch with **MB** in the
                            ' single-department fields, because Dictionary.Add would throw on the
                            ' names already present. E.g. rows K1/IT and K1/HR give GBELEGAbtKurz
                            ' **MB** and GBELEGAbtsKurz IT, HR. Direktion and version come from
                            ' the latest row.
                            If RKVID = RKVID_Old Then
                                AbtKurzs += ", " & drLoop("NAME_KURZ").ToString
                                Abts += ", " & drLoop("NAME").ToString
                                '------------------
                                PropertyVals.Clear()

                                PropertyVal = New PropertyValue("GBELEGAbtKurz", "**MB**", "Abteilung (kurz)", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("GBELEGAbt", "**MB**", "Abteilung", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("GBELEGAbtsKurz", AbtKurzs, "Abteilungen (kurz)", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("GBELEGAbts", Abts, "Abteilungen", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                If drLoop("Direktion").ToString <> String.Empty Then
                                    PropertyVal = New PropertyValue("GBELEGDirektion", drLoop("Direktion").ToString, "Direktion", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                End If
                                PropertyVal = New PropertyValue("GBELEGVersion", drLoop("VERSION"), "Version", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("GBELEGVersName", drLoop("GVersName"), "Versionsname", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("GBELEGVersId", drLoop("GVersID"), "Versions-Id", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)

                                '------------------
                            Else
                                ' A new key closes the previous group, which is published under
                                ' the old key. A new dictionary is then started, because clearing
                                ' would empty the very object just handed to PublishInformation.
                                PlugInManager.PublishInformation(DataCollectorAdress, PNGrobBeleg, RKVID_Old, PropertyVals)

                                PropertyVals = New Dictionary(Of String, PropertyValue)

                                RKVID_Old = RKVID
                                AbtKurzs = drLoop("NAME_KURZ").ToString
                                Abts = drLoop("NAME").ToString

                                PropertyVal = New PropertyValue("GBELEGAbtKurz", drLoop("NAME_KURZ"), "Abteilung (kurz)", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("GBELEGAbt", drLoop("NAME"), "Abteilung", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("GBELEGAbtsKurz", AbtKurzs, "Abteilungen (kurz)", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("GBELEGAbts", Abts, "Abteilungen", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                If drLoop("Direktion").ToString <> String.Empty Then
                                    PropertyVal = New PropertyValue("GBELEGDirektion", drLoop("Direktion").ToString, "Direktion", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                End If
                                PropertyVal = New PropertyValue("GBELEGVersion", drLoop("VERSION"), "Version", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("GBELEGVersName", drLoop("GVersName"), "Versionsname", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("GBELEGVersId", drLoop("GVersID"), "Versions-Id", "Grobbelegungsmanagement", "", GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)

                            End If

                        End If
                    Next

                    ' The loop itself never publishes the last group, so it is sent here. With
                    ' rows present, RKVID is empty only when the key value itself is empty.
                    If RKVID <> String.Empty Then
                        PlugInManager.PublishInformation(DataCollectorAdress, PNGrobBeleg, RKVID, PropertyVals)
                    End If

                    '----> Eigenschaften neu färben
                    PlugInManager.PublishInformation(PropertyColorAdress, PNAP, Nothing, Nothing)

                    '----> Beschriftungen
                    PlugInManager.PublishInformation(AnnotateAdress, PNAP, Nothing, Nothing)
                End If
            Catch ex As Exception
                ShowError(GetType(BELDataProvider), "Fehler beim Publizieren der Eigenschaften! (Grobbelegung)" & ControlChars.NewLine & ex.Message, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Builds one property set per room from detail-occupancy rows grouped by consecutive
        ''' RAUM_ID. Each set holds indexed persons, department and sub-department lists, room data,
        ''' version, person lists, workplace counts, an occupancy state and the CAD workplace count.
        ''' Room-level fields and workplace totals are taken from the first row of each room. Rooms
        ''' that appear only in the CAD count table get a set holding just DBAPCntCAD.
        ''' </summary>
        Public Sub PublishInfoDetailBeleg(ByVal dt As DataTable, ByVal dtApCount As DataTable, ByVal GroupLevel As Integer, ByVal PlugInManager As ISH.PlugInLib.PlugInManager, Optional ByVal Source As String = "Default")

            Try
                ' Korrektur der Anzeige der Abteilungen
                Dim PropertyVals As New Dictionary(Of String, PropertyValue)
                Dim PropertyVal As PropertyValue
                Dim RAumID As String
                Dim RAumIDOld As String
                Dim Personen As String = ""
                Dim PersonenK As String = ""
                Dim PersonenOF As String = ""
                Dim index As Integer = 1
                ' StringDictionary keys are case-insensitive, so departments that differ only in
                ' case count once. Its enumeration order is not insertion order, so the joined
                ' lists may come out in any order.
                Dim Abteilungen As New Collections.Specialized.StringDictionary
                Dim AbteilungenLang As New Collections.Specialized.StringDictionary
                Dim UAbteilungen As New Collections.Specialized.StringDictionary
                Dim Kopf As Integer = 0

                'Freie AP holen
                Dim freieAP As Integer = 0
                Dim APAnzahl As Integer = 0
                Dim BelegterAP As Integer = 0
                Dim BelegZustand As String = ""
                ' A person whose raw name contains this text is left out of DBPersonenOhneFreiAP
                ' but still appears in DBPersonen.
                Dim FreierAP As String = "*** FREIER AP"
                ' Customer setting; only one hard-coded value turns on the short department
                ' properties.
                Dim Customer As String = PropertyService.Get(Of String)("RKVView.Costumer", "")

                m_Log.Debug("PublishInfoDetailBeleg Anzahl der Elemente:" & dt.Rows.Count)

                '----> alle Elemente ohne Info löschen
                '      die Info ist jeweils die aktuelle Version
                '      Die gelöschen Elemente werden zur Löschung der Info vorgemerkt.

                Static DetailBeleg As Dictionary(Of String, DataTable)
                ' Same per-Source cache as in PublishInfoGBeleg. Here it withdraws every previous
                ' RAUM_ID on the detail channel before the new table is stored.
                If DetailBeleg Is Nothing Then
                    DetailBeleg = New Dictionary(Of String, DataTable)
                End If

                If DetailBeleg.ContainsKey(Source) AndAlso Not DetailBeleg.Item(Source) Is Nothing Then
                    For Each dr As DataRow In DetailBeleg.Item(Source).Rows
                        PublishDetailDelete(dr("RAUM_ID"), PlugInManager)
                    Next
                    DetailBeleg.Remove(Source)
                End If

                DetailBeleg.Add(Source, dt)

                ' Maps room id to CAD workplace count; when a room appears twice, its first row
                ' wins. Each room removes its entry when it is published, so the loop at the end
                ' sees only rooms without occupancy rows.
                Dim ApAnzDic As New Dictionary(Of String, Integer)
                For Each dr As DataRow In dtApCount.Rows
                    Dim z_raum_id As Object = dr("ZU_RAUM_ID")
                    Dim apcount As Object = dr("AP_CNT")
                    If Not ApAnzDic.ContainsKey(z_raum_id) Then
                        ApAnzDic.Add(z_raum_id, apcount)
                    End If
                Next


                ' The first row seeds the first room. dr keeps the room's first row, which
                ' supplies the room-level fields written when the room is closed.
                If dt.Rows.Count > 0 Then
                    RAumID = dt.Rows(0)("RAUM_ID")
                    freieAP = dt.Rows(0)("freieAP")
                    APAnzahl = dt.Rows(0)("AnzahlAP")
                    RAumIDOld = RAumID
                    Dim dr As DataRow = dt.Rows(0)

                    ' Korrektur der Anzeige der Abteilungen
                    If (Not IsDBNull(dt.Rows(0)("beschaeftigungsart"))) AndAlso dt.Rows(0)("beschaeftigungsart").ToString <> String.Empty Then
                        PropertyVal = New PropertyValue("DBPers" & index, GetNameValue(dt.Rows(0), GroupLevel) & " (" & dt.Rows(0)("beschaeftigungsart").ToString & ")", "Person " & index, "Detailbelegungsmanagement",, GetType(String).FullName)
                    Else
                        PropertyVal = New PropertyValue("DBPers" & index, GetNameValue(dt.Rows(0), GroupLevel), "Person " & index, "Detailbelegungsmanagement",, GetType(String).FullName)
                    End If
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    Abteilungen.Add(dt.Rows(0)("Abteilung").ToString, dt.Rows(0)("Abteilung").ToString)
                    AbteilungenLang.Add(dt.Rows(0)("Abteilung_Lang").ToString, dt.Rows(0)("Abteilung_lang").ToString)
                    UAbteilungen.Add(dt.Rows(0)("UAbteilung").ToString, dt.Rows(0)("UAbteilung").ToString)

                    If (Not IsDBNull(dt.Rows(0)("beschaeftigungsart"))) AndAlso dt.Rows(0)("beschaeftigungsart").ToString <> String.Empty Then
                        ' Person lists are collected with $$ separators and turned into line
                        ' breaks when the room is closed. The full list keeps free places; the OF
                        ' list skips names that contain the free-place prefix.
                        Personen += ReplaceDBPersName(dt.Rows(0)("NAME")) & " (" & dt.Rows(0)("beschaeftigungsart") & ")" & "$$"
                        If Not dt.Rows(0)("name").ToString.Contains(FreierAP) Then
                            PersonenOF += ReplaceDBPersName(dt.Rows(0)("NAME")) & " (" & dt.Rows(0)("beschaeftigungsart") & ")" & "$$"
                        End If
                    Else
                        Personen += ReplaceDBPersName(dt.Rows(0)("NAME")) & "$$"
                        If Not dt.Rows(0)("name").ToString.Contains(FreierAP) Then
                            PersonenOF += ReplaceDBPersName(dt.Rows(0)("NAME")) & "$$"
                        End If
                    End If

                    ' GroupLevel 999 is above the 100 limit, so the short list never gets the PKRK
                    ' and hours suffix. ShortStyle gives FNAM VNAM unless the short first-name
                    ' style is configured.
                    PersonenK += GetNameValue(dt.Rows(0), 999, True) & "$$"

                    For i As Integer = 1 To dt.Rows.Count - 1
                        Dim drLoop As DataRow = dt.Rows(i)

                        RAumID = drLoop("RAUM_ID")
                        ' Same room: the person index moves on, and each department, long
                        ' department and sub-department is added only if not already present.
                        If RAumID = RAumIDOld Then
                            '------------
                            index += 1

                            ' Korrektur der Anzeige der Abteilungen
                            If (Not IsDBNull(drLoop("beschaeftigungsart"))) AndAlso drLoop("beschaeftigungsart").ToString <> String.Empty Then
                                PropertyVal = New PropertyValue("DBPers" & index, GetNameValue(drLoop, GroupLevel) & " (" & drLoop("beschaeftigungsart").ToString & ")", "Person " & index, "Detailbelegungsmanagement",, GetType(String).FullName)
                            Else
                                PropertyVal = New PropertyValue("DBPers" & index, GetNameValue(drLoop, GroupLevel), "Person " & index, "Detailbelegungsmanagement",, GetType(String).FullName)
                            End If
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            If Not Abteilungen.ContainsKey(drLoop("Abteilung").ToString) Then
                                Abteilungen.Add(drLoop("Abteilung").ToString, drLoop("Abteilung").ToString)
                            End If
                            If Not AbteilungenLang.ContainsKey(drLoop("Abteilung_Lang").ToString) Then
                                AbteilungenLang.Add(drLoop("Abteilung_Lang").ToString, drLoop("Abteilung_Lang").ToString)
                            End If
                            If Not UAbteilungen.ContainsKey(drLoop("UAbteilung").ToString) Then
                                UAbteilungen.Add(drLoop("UAbteilung").ToString, drLoop("UAbteilung").ToString)
                            End If

                            If (Not IsDBNull(drLoop("beschaeftigungsart"))) AndAlso drLoop("beschaeftigungsart").ToString <> String.Empty Then
                                Personen += ReplaceDBPersName(drLoop("NAME")) & " (" & drLoop("beschaeftigungsart") & ")" & "$$"
                                If Not drLoop("name").ToString.Contains(FreierAP) Then
                                    PersonenOF += ReplaceDBPersName(drLoop("NAME")) & " (" & drLoop("beschaeftigungsart") & ")" & "$$"
                                End If
                            Else
                                Personen += ReplaceDBPersName(drLoop("NAME")) & "$$"
                                If Not drLoop("name").ToString.Contains(FreierAP) Then
                                    PersonenOF += ReplaceDBPersName(drLoop("NAME")) & "$$"
                                End If

                            End If

                            PersonenK += GetNameValue(drLoop, 999, True) & "$$"
                            '------------


                        Else
                            ' Room change: the collected room is completed and published under
                            ' RAumIDOld, and then the state is reset for the room of the current
                            ' row.
                            If Abteilungen.Count = 1 Then
                                '-------
                                Dim tAbteil(Abteilungen.Count - 1) As String
                                Abteilungen.Values.CopyTo(tAbteil, 0)
                                Dim tAbteilLang(AbteilungenLang.Count - 1) As String
                                AbteilungenLang.Values.CopyTo(tAbteilLang, 0)
                                PropertyVal = New PropertyValue("DBAbteilungen", tAbteil(0), "Abteilungen", "Detailbelegungsmanagement",, GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("DBAbteilung", tAbteil(0), "Abteilung", "Detailbelegungsmanagement",, GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("DBAbteilungenLang", tAbteilLang(0), "Abteilungen Lang", "Detailbelegungsmanagement",, GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("DBAbteilungLang", tAbteilLang(0), "Abteilung Lang", "Detailbelegungsmanagement",, GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)

                                ' For the configured customer, the short form is the text before
                                ' the first opening parenthesis, trimmed. E.g. IT (Betrieb) gives
                                ' IT, and a name without a parenthesis is kept whole.
                                If Customer = "ZALSAVEX" Then
                                    Dim Abt As String = tAbteil(0)

                                    Dim idx As Integer = Abt.IndexOf("(")
                                    If (idx = -1) Then idx = Abt.Length
                                    Dim tAbteilKurz As String = Abt.Substring(0, idx).Trim
                                    PropertyVal = New PropertyValue("DBAbteilungKurz", tAbteilKurz, "Abteilung Kurz", "Detailbelegungsmanagement",, GetType(String).FullName)
                                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                    PropertyVal = New PropertyValue("DBAbteilungenKurz", tAbteilKurz, "Abteilungen Kurz", "Detailbelegungsmanagement",, GetType(String).FullName)
                                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                                End If
                            ElseIf Abteilungen.Count > 0 Then
                                Dim tAbteil(Abteilungen.Count - 1) As String
                                Abteilungen.Values.CopyTo(tAbteil, 0)
                                Dim tAbteilLang(AbteilungenLang.Count - 1) As String
                                AbteilungenLang.Values.CopyTo(tAbteilLang, 0)
                                PropertyVal = New PropertyValue("DBAbteilungen", Join(tAbteil, ", "), "Abteilungen", "Detailbelegungsmanagement",, GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("DBAbteilung", "**MB**", "Abteilung", "Detailbelegungsmanagement",, GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)

                                PropertyVal = New PropertyValue("DBAbteilungenLang", Join(tAbteilLang, ", "), "Abteilungen Lang", "Detailbelegungsmanagement",, GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                PropertyVal = New PropertyValue("DBAbteilungLang", "**MB**", "Abteilung Lang", "Detailbelegungsmanagement",, GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)


                                AddAbteilungKurzProperty(Customer, PropertyVals, Abteilungen)

                            End If

                            ' Sized from UAbteilungen.Count, which is at least one here, because
                            ' every row adds its sub-department, even an empty one.
                            Dim tUAbteilRaum(UAbteilungen.Count - 1) As String
                            UAbteilungen.Values.CopyTo(tUAbteilRaum, 0)
                            PropertyVal = New PropertyValue("DBUAbteilungen", Join(tUAbteilRaum, ", "), "Unterabteilungen", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)

                            PropertyVal = New PropertyValue("DBRaumNr", dr("RAUMNR"), "Raumnummer ", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            PropertyVal = New PropertyValue("DBRaumTyp", dr("RNAME").ToString, "Raumtyp ", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)


                            ' A null KOPF counts as 0 maximum workplaces for the occupancy state
                            ' below.
                            Kopf = If(IsDBNull(dr("KOPF")), 0, dr("KOPF"))

                            'schreiben 
                            PropertyVal = New PropertyValue("DBRaumTypKopf", If(IsDBNull(dr("KOPF")), 0, dr("KOPF")), "Raumtyp max. AP", "Detailbelegungsmanagement",, GetType(Integer).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)


                            ' Removing the entry keeps the closing loop from publishing this
                            ' room's count a second time, on its own.
                            If ApAnzDic.ContainsKey(RAumIDOld) Then
                                PropertyVal = New PropertyValue("DBAPCntCAD", ApAnzDic(RAumIDOld), "AP anz. aus CAD ", "Detailbelegungsmanagement",, GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                                ApAnzDic.Remove(RAumIDOld)
                            End If

                            '-----------Raumzustand------------------
                            '---------------PropertWerte übergeben-------------------

                            If dr("Direktion").ToString() <> String.Empty Then
                                PropertyVal = New PropertyValue("DBDirektion", dr("Direktion").ToString(), "Direktion ", "Detailbelegungsmanagement",, GetType(String).FullName)
                                PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            End If

                            PropertyVal = New PropertyValue("DBVersion", dr("Version").ToString(), "Version ", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            PropertyVal = New PropertyValue("DBVersName", dr("DVersName").ToString(), "Versionsname ", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            PropertyVal = New PropertyValue("DBVersID", dr("DVersID").ToString(), "Versions-Id ", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)


                            ' TrimEnd drops the trailing separator, then each $$ becomes CRLF;
                            ' e.g. Meier$$Huber$$ becomes Meier and Huber on two lines.
                            Personen = Personen.TrimEnd("$"c).Replace("$$", ControlChars.CrLf)
                            PersonenK = PersonenK.TrimEnd("$"c).Replace("$$", ControlChars.CrLf)
                            PersonenOF = PersonenOF.TrimEnd("$"c).Replace("$$", ControlChars.CrLf)
                            PropertyVal = New PropertyValue("DBPersonen", Personen, "Personen", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)

                            PropertyVal = New PropertyValue("DBPersonenK", PersonenK, "Personen kurz", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            PropertyVal = New PropertyValue("DBPersonenOhneFreiAP", PersonenOF, "Personen ohne Freie AP", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)


                            PropertyVal = New PropertyValue("DBAnzahlAP", APAnzahl, "Anzahl AP", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            PropertyVal = New PropertyValue("AP", freieAP, "freie AP", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            ' Occupied places are the total minus the free ones, both read from
                            ' the room's first row, and the result is compared with KOPF. With 5
                            ' total and 1 free, KOPF 4 gives optimal belegt, 3 gives überbelegt
                            ' and 6 gives unterbelegt. With a null KOPF, which counts as 0, any
                            ' occupied place gives überbelegt.
                            BelegterAP = APAnzahl - freieAP
                            PropertyVal = New PropertyValue("BelegteAP", APAnzahl - freieAP, "Belegte AP", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)

                            '-------- Belegungszustand----------
                            If BelegterAP = Kopf Then
                                BelegZustand = "optimal belegt"
                            ElseIf BelegterAP > Kopf Then
                                BelegZustand = "überbelegt"
                            Else
                                BelegZustand = "unterbelegt"
                            End If

                            PropertyVal = New PropertyValue("DBRaumBelZustand", BelegZustand, "Belegungszustand", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)

                            PropertyVal = New PropertyValue("IPA_DSTNRK", dr("dstnrk").ToString(), "IPA DSTNRK", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)

                            ' Published under the finished room's id, not the current row's.
                            PlugInManager.PublishInformation(DataCollectorAdress, PNDetailBeleg, RAumIDOld, PropertyVals)


                            '--------------------------------
                            RAumIDOld = RAumID

                            ' Reset for the new room: its first row becomes dr, and its workplace
                            ' totals are read at the end of this branch.
                            dr = drLoop
                            index = 1
                            Abteilungen.Clear()
                            AbteilungenLang.Clear()
                            UAbteilungen.Clear()
                            Personen = ""
                            PersonenK = ""
                            PersonenOF = ""
                            ' A fresh dictionary, because the previous one was just handed to
                            ' PublishInformation.
                            PropertyVals = New Dictionary(Of String, PropertyValue)

                            '------------
                            ' Korrektur der Anzeige der Abteilungen
                            PropertyVal = New PropertyValue("DBPers" & index, GetNameValue(drLoop, GroupLevel), "Person " & index, "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)

                            Dim drLoopAbteilung As String = drLoop("Abteilung").ToString()
                            Dim drLoopAbteilungLang As String = drLoop("Abteilung_Lang").ToString()
                            Dim drLoopUAbteilung As String = drLoop("UAbteilung").ToString()

                            If Not Abteilungen.ContainsKey(drLoopAbteilung) Then
                                Abteilungen.Add(drLoopAbteilung, drLoopAbteilung)
                            End If
                            If Not AbteilungenLang.ContainsKey(drLoopAbteilungLang) Then
                                AbteilungenLang.Add(drLoopAbteilungLang, drLoopAbteilungLang)
                            End If
                            If Not UAbteilungen.ContainsKey(drLoopUAbteilung) Then
                                UAbteilungen.Add(drLoopUAbteilung, drLoopUAbteilung)
                            End If

                            If (Not IsDBNull(drLoop("beschaeftigungsart"))) AndAlso drLoop("beschaeftigungsart").ToString <> String.Empty Then
                                Personen += ReplaceDBPersName(drLoop("NAME")) & " (" & drLoop("beschaeftigungsart") & ")" & "$$"
                                If Not drLoop("name").ToString.Contains(FreierAP) Then
                                    PersonenOF += ReplaceDBPersName(drLoop("NAME")) & " (" & drLoop("beschaeftigungsart") & ")" & "$$"
                                End If
                            Else
                                Personen += ReplaceDBPersName(drLoop("NAME")) & "$$"
                                If Not drLoop("name").ToString.Contains(FreierAP) Then
                                    PersonenOF += ReplaceDBPersName(drLoop("NAME")) & "$$"
                                End If
                            End If

                            PersonenK += GetNameValue(drLoop, 999, True) & "$$"

                            ' The new room's workplace totals come from its first row; later rows
                            ' of the same room do not change them.
                            freieAP = drLoop("freieAP")
                            APAnzahl = drLoop("AnzahlAP")
                        End If
                    Next

                    '------------------------------------------------------------
                    '-------------------------------------------------------------
                    If Abteilungen.Count = 1 Then
                        Dim etor As IEnumerator = Abteilungen.GetEnumerator 'indizierter Zugriff nicht möglich
                        etor.MoveNext()                                 'deshalb Abfrage der Elemente über Iterator
                        PropertyVal = New PropertyValue("DBAbteilungen", etor.Current.Value, "Abteilungen", "Detailbelegungsmanagement",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)
                        PropertyVal = New PropertyValue("DBAbteilung", etor.Current.Value, "Abteilung", "Detailbelegungsmanagement",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        If Customer = "ZALSAVEX" Then
                            Dim Abt As String = etor.Current.Value
                            Dim idx As Integer = Abt.IndexOf("(")
                            If (idx = -1) Then idx = etor.Current.Value.Length
                            Dim tAbteilKurz As String = Abt.Substring(0, idx).Trim
                            'geschrieben
                            PropertyVal = New PropertyValue("DBAbteilungKurz", tAbteilKurz, "Abteilung Kurz", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)
                            PropertyVal = New PropertyValue("DBAbteilungenKurz", tAbteilKurz, "Abteilungen Kurz", "Detailbelegungsmanagement",, GetType(String).FullName)
                            PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        End If

                        Dim etorLang As IEnumerator = AbteilungenLang.GetEnumerator
                        etorLang.MoveNext()

                        PropertyVal = New PropertyValue("DBAbteilungenLang", etorLang.Current.Value, "Abteilungen Lang", "Detailbelegungsmanagement",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        PropertyVal = New PropertyValue("DBAbteilungLang", etorLang.Current.Value, "Abteilung Lang", "Detailbelegungsmanagement",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    ElseIf Abteilungen.Count > 0 Then
                        Dim tAbteil(Abteilungen.Count - 1) As String
                        Abteilungen.Values.CopyTo(tAbteil, 0)
                        PropertyVal = New PropertyValue("DBAbteilungen", Join(tAbteil, ", "), "Abteilungen", "Detailbelegungsmanagement",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)
                        PropertyVal = New PropertyValue("DBAbteilung", "**MB**", "Abteilung", "Detailbelegungsmanagement",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        AddAbteilungKurzProperty(Customer, PropertyVals, Abteilungen)

                        Dim tAbteilLang(AbteilungenLang.Count - 1) As String
                        AbteilungenLang.Values.CopyTo(tAbteilLang, 0)
                        PropertyVal = New PropertyValue("DBAbteilungenLang", Join(tAbteilLang, ", "), "Abteilungen Lang", "Detailbelegungsmanagement",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)
                        PropertyVal = New PropertyValue("DBAbteilungLang", "**MB**", "Abteilung Lang", "Detailbelegungsmanagement",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    End If

                    Dim tUAbteil(UAbteilungen.Count - 1) As String
                    UAbteilungen.Values.CopyTo(tUAbteil, 0)
                    PropertyVal = New PropertyValue("DBUAbteilungen", Join(tUAbteil, ", "), "Unterabteilungen", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    PropertyVal = New PropertyValue("DBRaumNr", dr("RAUMNR"), "Raumnummer ", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    PropertyVal = New PropertyValue("DBRaumTyp", dr("RNAME"), "Raumtyp ", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    Kopf = If(IsDBNull(dr("KOPF")), 0, dr("KOPF"))
                    PropertyVal = New PropertyValue("DBRaumTypKopf", Kopf, "Raumtyp max. AP", "Detailbelegungsmanagement",, GetType(Integer).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    If dr("Direktion").ToString() <> String.Empty Then
                        PropertyVal = New PropertyValue("DBDirektion", dr("Direktion").ToString(), "Direktion ", "Detailbelegungsmanagement",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    End If

                    PropertyVal = New PropertyValue("DBVersion", dr("Version").ToString(), "Version ", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    PropertyVal = New PropertyValue("DBVersName", dr("DVersName").ToString(), "Versionsname ", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    PropertyVal = New PropertyValue("DBVersID", dr("DVersID").ToString(), "Versions-Id ", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    Personen = Personen.TrimEnd("$"c).Replace("$$", ControlChars.CrLf)
                    PropertyVal = New PropertyValue("DBPersonen", Personen, "Personen", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    PersonenK = PersonenK.TrimEnd("$"c).Replace("$$", ControlChars.CrLf)
                    PropertyVal = New PropertyValue("DBPersonenK", PersonenK, "Personen kurz", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    PersonenOF = PersonenOF.TrimEnd("$"c).Replace("$$", ControlChars.CrLf)
                    PropertyVal = New PropertyValue("DBPersonenOhneFreiAP", PersonenOF, "Personen ohne Freie AP", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    PropertyVal = New PropertyValue("DBAnzahlAP", APAnzahl, "Anzahl AP", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    PropertyVal = New PropertyValue("AP", freieAP, "AP Frei", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    BelegterAP = APAnzahl - freieAP
                    PropertyVal = New PropertyValue("BelegteAP", BelegterAP, "Belegte AP", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    '---------Raumzustände--- BelegterAP
                    If BelegterAP = Kopf Then
                        BelegZustand = "optimal belegt"
                    ElseIf BelegterAP > Kopf Then
                        BelegZustand = "überbelegt"
                    Else
                        BelegZustand = "unterbelegt"
                    End If

                    PropertyVal = New PropertyValue("DBRaumBelZustand", BelegZustand, "Belegungszustand", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    PropertyVal = New PropertyValue("IPA_DSTNRK", dr("dstnrk").ToString(), "IPA DSTNRK", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    ' At this point RAumID equals RAumIDOld; both name the last room.
                    If ApAnzDic.ContainsKey(RAumID) Then
                        PropertyVal = New PropertyValue("DBAPCntCAD", ApAnzDic(RAumID), "AP anz. aus CAD ", "Detailbelegungsmanagement",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)
                        ApAnzDic.Remove(RAumID)
                    End If

                    PlugInManager.PublishInformation(DataCollectorAdress, PNDetailBeleg, RAumID, PropertyVals)

                End If

                ' Rooms that have CAD workplaces but no occupancy rows get a set holding only
                ' DBAPCntCAD. This runs even when dt is empty.
                For Each RAumID In ApAnzDic.Keys
                    PropertyVals = New Dictionary(Of String, PropertyValue)
                    PropertyVal = New PropertyValue("DBAPCntCAD", ApAnzDic(RAumID), "AP anz. aus CAD ", "Detailbelegungsmanagement",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    PlugInManager.PublishInformation(DataCollectorAdress, PNDetailBeleg, RAumID, PropertyVals)
                Next


                '----> Eigenschaften neu färben
                PlugInManager.PublishInformation(PropertyColorAdress, PNAP, Nothing, Nothing)

                '----> Beschriftungen
                PlugInManager.PublishInformation(AnnotateAdress, PNAP, Nothing, Nothing)
            Catch ex As Exception
                ShowError(GetType(BELDataProvider), "Fehler beim Publizieren der Eigenschaften! (Detailbelegung)" & ControlChars.NewLine & ex.Message, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Adds the short department fields for the configured customer only: **MB** as the single
        ''' value, and the distinct short forms as the list. E.g. IT (Betrieb), IT (Entwicklung) and
        ''' HR give IT and HR, in the dictionary's enumeration order.
        ''' </summary>
        Private Sub AddAbteilungKurzProperty(ByVal tCustomer As String, ByVal tPVals As Dictionary(Of String, PropertyValue), ByVal tAbts As Collections.Specialized.StringDictionary)

            If tCustomer <> "ZALSAVEX" Then Exit Sub

            Dim PropertyVal As PropertyValue

            PropertyVal = New PropertyValue("DBAbteilungKurz", "**MB**", "Abteilung Kurz", "Detailbelegungsmanagement",, GetType(String).FullName)
            tPVals.Add(PropertyVal.Name, PropertyVal)

            Dim tAbts_k(tAbts.Count - 1) As String
            tAbts.Values.CopyTo(tAbts_k, 0)

            For i As Integer = 0 To tAbts_k.Length - 1
                Dim s As String = tAbts_k(i)

                Dim idx As Integer = s.IndexOf("(")
                If (idx = -1) Then idx = s.Length
                ' Keeps the text before the first opening parenthesis, trimmed; without a
                ' parenthesis the whole name is kept.
                tAbts_k(i) = s.Substring(0, idx).Trim
            Next

            PropertyVal = New PropertyValue("DBAbteilungenKurz", Join(tAbts_k.Distinct.ToArray, ", "), "Abteilungen Kurz", "Detailbelegungsmanagement",, GetType(String).FullName)
            tPVals.Add(PropertyVal.Name, PropertyVal)

        End Sub


        ''' <summary>
        ''' Publishes workplace properties in two passes. The first pass sends a baseline set for
        ''' every workplace graphic object: APBelegt Nein and, where found, the door sign number.
        ''' The second pass sends one set per room-and-desk group of rows, with persons, contact
        ''' data, version and the actual occupied state. The refresh broadcasts sit outside the Try,
        ''' so they are sent even after an error.
        ''' </summary>
        Public Sub PublishInfoAP(ByVal dt As DataTable, ByVal PlugInManager As ISH.PlugInLib.PlugInManager, Optional ByVal Source As String = "Default")

            Dim PropertyVal As PropertyValue

            Try
                ' Per-instance cache of the last table per Source, used to withdraw the previous
                ' keys before anything new is sent.
                Static ArbeitsPlatzInfo As Dictionary(Of String, DataTable)
                If ArbeitsPlatzInfo Is Nothing Then
                    ArbeitsPlatzInfo = New Dictionary(Of String, DataTable)
                End If

                '----> alle Elemente ohne Info löschen
                '      die Info ist jeweils die aktuelle Version
                '      Die gelöschen Elemente werden zur Löschung der Info vorgemerkt.

                If ArbeitsPlatzInfo.ContainsKey(Source) AndAlso Not ArbeitsPlatzInfo.Item(Source) Is Nothing Then
                    For Each dr As DataRow In ArbeitsPlatzInfo.Item(Source).Rows
                        ' The key each row was published under below: ap_rkv_id, else "RAUMNR-DESK".
                        PublishAPDelete(If(dr("ap_rkv_id").ToString = String.Empty, dr("RAUMNR").ToString & "-" & dr("DESK").ToString, dr("ap_rkv_id").ToString), PlugInManager)
                    Next
                    ArbeitsPlatzInfo.Remove(Source)
                End If

                ArbeitsPlatzInfo.Add(Source, dt)

                m_Log.Debug("PublishInfoAP Anzahl der Elemente:" & dt.Rows.Count)

                ' Rows are grouped by RAUMNR-DESK, e.g. room 12 and desk A give 12-A. A group
                ' without ap_rkv_id is published under that text.
                Dim raumNrDesks As New Dictionary(Of String, List(Of DataRow))
                Dim objKeys As New HashSet(Of String)

                For Each dr As DataRow In dt.Rows
                    Dim raumNrDesk As String = dr("RAUMNR").ToString() & "-" & dr("DESK").ToString()

                    If Not raumNrDesks.ContainsKey(raumNrDesk) Then
                        raumNrDesks.Add(raumNrDesk, New List(Of DataRow))
                    End If

                    raumNrDesks(raumNrDesk).Add(dr)

                    ' Room ids of at least ten characters contribute their first ten characters as
                    ' an object prefix for the door sign lookup; shorter or empty ids are skipped.
                    If Not dr("RAUM_ID").ToString() = String.Empty Then
                        If dr("RAUM_ID").ToString.Length >= 10 Then
                            Dim objKey As String = dr("RAUM_ID").ToString.Substring(0, 10)
                            If Not objKeys.Contains(objKey) Then
                                objKeys.Add(objKey)
                            End If
                        End If
                    End If
                Next

                Dim tschildNRs As New Dictionary(Of String, String)

                If objKeys.Count > 0 Then
                    ' Single quotes inside a prefix are doubled before the prefixes are joined
                    ' into the IN list, so each prefix stays one SQL literal.
                    Dim Sql As String = "select rkv_id,tuersnr from qrr_raum where left(rkv_id,10) in ('" & Join(objKeys.Select(Function(t) t.Replace("'", "''")).ToArray, "','") & "')"
                    Dim dtt As DataTable = m_ds.RunQuery(Sql)
                    For Each drT As DataRow In dtt.Rows
                        ' Keyed by rkv_id. A repeated rkv_id in the result makes Dictionary.Add
                        ' throw, which ends the method in the Catch.
                        tschildNRs.Add(drT("rkv_id").ToString, drT("TuersnR").ToString)
                    Next
                End If

                ' Baseline for every workplace object. The Nein sent here is overridden for desks
                ' published below under the same key, because those sets arrive later.
                Dim ArbeitsPl As ArrayList = ISH.BLL.Common.ObjectKeyProvider.GetGObjsByGewerkId(ISH.BLL.Common.ObjectKeyProvider.GewerkIds.Arbeitsplatz)
                For Each gObj As ISHGBase In ArbeitsPl
                    Dim iPVals As New Dictionary(Of String, PropertyValue)
                    Dim iPVal As PropertyValue

                    '----> Eigenschaft "Belegt? = Nein" für Arbeitsplatz
                    '       falls er eine Raumnummer hat wird wird auf ja gesetzt
                    '       siehe unten

                    iPVal = New PropertyValue("APBelegt", "Nein", "AP Belegt", "Arbeitsplatz",, GetType(String).FullName)
                    iPVals.Add(iPVal.Name, iPVal)

                    Dim tschildNr As String = String.Empty

                    ' The lookup value comes from the map when the object's own key is a room key
                    ' in it; otherwise it comes from the object's ZU_RAUM_ID theme field, in
                    ' either spelling. APTSNR is added only when that value is itself a key of the
                    ' map.
                    If tschildNRs.ContainsKey(gObj.RKVId) Then
                        tschildNr = tschildNRs(gObj.RKVId)
                    Else
                        Dim gNode As ISHGraphNode = gObj.AttachedObjects
                        If Not gNode Is Nothing Then
                            If gNode.ThemeFieldValColl.ContainsKey("ZU_RAUM_ID") Then
                                tschildNr = gNode.ThemeFieldValColl("ZU_RAUM_ID")
                            ElseIf gNode.ThemeFieldValColl.ContainsKey("zu_raum_id") Then
                                tschildNr = gNode.ThemeFieldValColl("zu_raum_id")
                            End If
                        End If
                    End If

                    If Not tschildNr = String.Empty Then
                        Dim payload As String = Nothing
                        If tschildNRs.TryGetValue(tschildNr, payload) Then
                            iPVal = New PropertyValue("APTSNR", tschildNRs(tschildNr), "Türschildnummer", "Arbeitsplatz",, GetType(String).FullName)
                            iPVals.Add(iPVal.Name, iPVal)
                        End If
                    End If

                    PlugInManager.PublishInformation(DataCollectorAdress, PNAP, gObj.RKVId, iPVals)
                Next

                For Each raumNrDesk As String In raumNrDesks.Keys
                    Dim deskRows As List(Of DataRow) = raumNrDesks(raumNrDesk)


                    Dim PropertyVals As New Dictionary(Of String, PropertyValue)
                    Dim index As Integer = 1
                    Dim Personen As String = ""
                    Dim PersonenFN As String = ""
                    Dim Klappen As String = ""

                    ' Room number, desk and door sign number are taken from the group's first row.
                    PropertyVal = New PropertyValue("DBAPRaumNr", deskRows(0).Item("RAUMNR").ToString(), "Raum Nr.", "Arbeitsplatz",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    PropertyVal = New PropertyValue("DBAPDesk", deskRows(0).Item("DESK").ToString(), "Desk", "Arbeitsplatz",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    PropertyVal = New PropertyValue("DBAPTSNR", deskRows(0).Item("TUERSNR").ToString(), "Türschildnummer", "Arbeitsplatz",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    For Each dr As DataRow In deskRows
                        Dim PropertyValBeschart As String = String.Empty

                        '----> Eigenschaften für Personen
                        PropertyVal = New PropertyValue("DBAPPers" & index, dr("NAME").ToString(), "Person ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        PropertyVal = New PropertyValue("DBAFNam" & index, dr("FNAM").ToString(), "Familienname ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        PropertyVal = New PropertyValue("DBAPVNam" & index, dr("VNAM").ToString(), "Vorname ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        PropertyVal = New PropertyValue("DBAPPNR" & index, dr("PNR").ToString(), "PNR ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)
                        PropertyVal = New PropertyValue("DBAPKuerzel" & index, dr("KUERZEL").ToString(), "Kürzel ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        PropertyVal = New PropertyValue("DBAPFunktion" & index, dr("FUNKTION").ToString(), "Funktion ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)
                        PropertyVal = New PropertyValue("DBAPAbt" & index, dr("ABTEILUNG").ToString(), "Abteilung ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)
                        PropertyVal = New PropertyValue("DBAPUAbt" & index, dr("UABTEILUNG").ToString(), "Unter-Abteilung ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)
                        PropertyVal = New PropertyValue("DBAPUTelNr" & index, dr("hauptnrbez").ToString(), "Haupt. Nr. ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        PropertyVal = New PropertyValue("DBAPUKlappe" & index, dr("klappe").ToString(), "Klappe ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        PropertyVal = New PropertyValue("DBAPUHandyNr" & index, dr("handy").ToString(), "Handy Nr. ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)
                        PropertyVal = New PropertyValue("DBAPUEMail" & index, dr("email").ToString(), "E-Mail ", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        PropertyVal = New PropertyValue("DBAPDNR" & index, dr("DSTNRK").ToString(), "Abteilung aus Personaldaten", "Arbeitsplatz",, GetType(String).FullName)
                        PropertyVals.Add(PropertyVal.Name, PropertyVal)

                        Dim tArbeitszeit As String = ""
                        ' BEXAUSM is treated as a percentage of 40 hours: 50 gives 20 WSt. and 75
                        ' gives 30 WSt. Zero, negative or non-numeric values leave the text empty.
                        If IsNumeric(dr("BEXAUSM")) Then
                            If dr("BEXAUSM") > 0 Then
                                tArbeitszeit = Format((40 * dr("BEXAUSM")) / 100, "#").ToString & " WSt."
                            End If
                        End If

                        Personen += dr("NAME").ToString & ControlChars.NewLine
                        ' Three lines per person: family name, first name, and the hours together
                        ' with PKRK.
                        PersonenFN += dr("FNAM").ToString.Trim & ControlChars.NewLine _
                                    & dr("VNAM").ToString.Trim & ControlChars.NewLine _
                                    & tArbeitszeit & " " & dr("PKRK").ToString.Trim & ControlChars.NewLine
                        ' Extension numbers are listed once each; the check is a substring test
                        ' against the text collected so far.
                        If Not Klappen.Contains(dr("klappe").ToString) Then
                            Klappen += dr("klappe").ToString & ControlChars.NewLine
                        End If

                        index += 1
                    Next


                    ' Cuts the last separator, which is two characters, since ControlChars.NewLine
                    ' is CRLF.
                    If Personen.Length > 0 Then
                        Personen = Personen.Substring(0, Personen.Length - 2)
                    End If
                    If Klappen.Length > 0 Then
                        Klappen = Klappen.Substring(0, Klappen.Length - 2)
                    End If

                    ' Each pair of consecutive line breaks is removed outright and the text
                    ' trimmed, repeated until no pair remains. This removes the breaks around
                    ' empty fields.
                    Do While InStr(PersonenFN, ControlChars.NewLine & ControlChars.NewLine) > 0
                        PersonenFN = PersonenFN.Replace(ControlChars.NewLine & ControlChars.NewLine, "").Trim
                    Loop
                    ' Removes a final CRLF left by the last person.
                    If PersonenFN.EndsWith(ControlChars.NewLine) Then PersonenFN = PersonenFN.Substring(0, PersonenFN.Length - 2)

                    '----> Version(en)
                    PropertyVal = New PropertyValue("DBAPVersion", deskRows(0).Item("Version").ToString(), "Version", "Arbeitsplatz",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    PropertyVal = New PropertyValue("DBAPVersName", deskRows(0).Item("DVersName").ToString(), "Versionsname", "Arbeitsplatz",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    PropertyVal = New PropertyValue("DBAPVersID", deskRows(0).Item("DVersID").ToString(), "Versions-Id", "Arbeitsplatz",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    PropertyVal = New PropertyValue("DBAPPersonen", Personen, "Personen", "Arbeitsplatz",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    PropertyVal = New PropertyValue("DBAPPersonenFN", PersonenFN, "Personen Vor-Nachname", "Arbeitsplatz",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)
                    PropertyVal = New PropertyValue("DBAPUKlappen", Klappen, "Klappen", "Arbeitsplatz",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    '----> Belegt Info für Arbeitsplatz
                    PropertyVal = New PropertyValue("APBelegt", If(CBool(deskRows(0).Item("APFREI")), "Nein", "Ja"), "AP Belegt", "Arbeitsplatz",, GetType(String).FullName)
                    PropertyVals.Add(PropertyVal.Name, PropertyVal)

                    ' The fallback key here must stay in step with the withdrawal key that is
                    ' computed for cached rows at the top of the method.
                    If Not IsDBNull(deskRows(0).Item("ap_rkv_id")) AndAlso Not deskRows(0).Item("ap_rkv_id").ToString = String.Empty Then
                        PlugInManager.PublishInformation(DataCollectorAdress, PNAP, deskRows(0).Item("ap_rkv_id"), PropertyVals)
                    Else
                        PlugInManager.PublishInformation(DataCollectorAdress, PNAP, raumNrDesk, PropertyVals)
                    End If
                Next

            Catch ex As Exception
                ShowError(GetType(BELDataProvider), "Fehler beim Publizieren der Eigenschaften! (Arbeitsplätze)" & ControlChars.NewLine & ex.Message, ex)
            End Try

            '----> Eigenschaften neu färben
            PlugInManager.PublishInformation(PropertyColorAdress, PNAP, Nothing, Nothing)

            '----> Beschriftungen
            PlugInManager.PublishInformation(AnnotateAdress, PNAP, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Each of these three helpers withdraws one key on its channel by sending a Nothing
        ''' payload.
        ''' </summary>
        Public Sub PublishDetailDelete(ByVal RKVID As String, ByVal PlugInManager As ISH.PlugInLib.PlugInManager)
            PlugInManager.PublishInformation(DataCollectorAdress, PNDetailBeleg, RKVID, Nothing)
        End Sub

        Public Sub PublishGrobDelete(ByVal RKVID As String, ByVal PlugInManager As ISH.PlugInLib.PlugInManager)
            PlugInManager.PublishInformation(DataCollectorAdress, PNGrobBeleg, RKVID, Nothing)
        End Sub
        Public Sub PublishAPDelete(ByVal RKVID As String, ByVal PlugInManager As ISH.PlugInLib.PlugInManager)
            PlugInManager.PublishInformation(DataCollectorAdress, PNAP, RKVID, Nothing)
        End Sub
        ''' <summary>
        ''' Any name starting with *** is replaced by the standard free-place text; shorter or empty
        ''' names pass through unchanged.
        ''' </summary>
        Private Function ReplaceDBPersName(ByVal Name As String) As String
            If Name <> String.Empty AndAlso Name.Length >= 3 AndAlso Name.Substring(0, 3) = "***" Then
                Return "*** FREIER AP ***"
            Else
                Return Name
            End If
        End Function

        ''' <summary>
        ''' Gibt den Namen aus dem Datarow für den Publish zurück
        ''' </summary>
        ''' <param name="dr">Datarow aus dem der Name extrahiert werden soll</param>
        ''' <returns>den Namen oder NONAME</returns>
        Private Function GetNameValue(ByVal dr As DataRow, ByVal GroupLevel As Integer, Optional ByVal ShortStyle As Boolean = False) As String
            ' When the short first-name style is configured, the name becomes an initial plus
            ' family name plus desk: VNAM Anna, FNAM Meier and DESK 3 give A. Meier (3), and an
            ' empty first name gives . Meier (3). Otherwise ShortStyle gives FNAM VNAM, and the
            ' default is NAME as read.
            Dim PersName As String = dr("NAME").ToString
            Dim VornameBeachten As Boolean = PropertyService.Get(Of Boolean)("RKVView.BelegMan.NameStyleShortVNam", False)
            'TS300328 Handling des freien APs (STD-Fall!!!)
            If Not PersName.StartsWith("***") Then

                If VornameBeachten Then

                    Dim tVname As String = dr("VNAM").ToString.Trim

                    PersName =
                        If(tVname = String.Empty, "", tVname.Substring(0, 1)) _
                            & ". " _
                            & dr("FNAM").ToString.Trim _
                            & " (" & dr("DESK").ToString & ")"
                Else
                    PersName = IIf(ShortStyle, dr("FNAM").ToString.Trim & " " & dr("VNAM").ToString.Trim, dr("NAME").ToString)
                End If


                ' Group levels up to 100 append PKRK and weekly hours when both are filled: PKRK X
                ' with BEXAUSM 75 gives (X,30h). Val reads only a leading number, so text without
                ' one becomes 0h.
                If GroupLevel <= 100 Then
                    If Not dr("PKRK").ToString.Trim = String.Empty AndAlso Not dr("BEXAUSM").ToString.Trim = String.Empty Then
                        Dim t As Object = Val(dr("BEXAUSM").ToString.Trim)
                        If IsNumeric(t) Then
                            t = Format((t / 100) * 40, "0") & "h"
                        Else
                            t = ""
                        End If

                        PersName &= " (" & dr("PKRK").ToString.Trim & "," & t & ")"
                    End If
                End If

            Else
                ' Free places skip all formatting and get the standard free-place text, without a
                ' suffix.
                Return ReplaceDBPersName(PersName)
            End If

            Return PersName
        End Function

        Public Function QueryData(ByVal Doc As XMLStructure.XMLDocument.XMLDoc) As Object Implements ISH.XMLStructure.IElementsDataProvider.QueryData
            Throw New System.NotImplementedException
        End Function

        ''' <summary>
        ''' Capability flags read by the host. Publishing from a document and publish-all are
        ''' supported; publishing from a data list and querying are not.
        ''' </summary>
        Public ReadOnly Property SupportsPublishDataByData() As Boolean Implements ISH.XMLStructure.IElementsDataProvider.SupportsPublishDataByData
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SupportsPublishDataByDoc() As Boolean Implements ISH.XMLStructure.IElementsDataProvider.SupportsPublishDataByDoc
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsPulishAll() As Boolean Implements ISH.XMLStructure.IElementsDataProvider.SupportsPulishAll
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsQuery() As Boolean Implements ISH.XMLStructure.IElementsDataProvider.SupportsQuery
            Get
                Return False
            End Get
        End Property

        Public Function GetSQLAPPublish() As String
            Try
                Dim ARBEITSPLATZData As Boolean = PropertyService.Get(Of Boolean)(Configs.RKVView_BelegMan_APPublish_QRR_ARBEITSPLATZ, False)
                Dim SQL As String = ""

                ' Wrapping the DISTINCT select in the derived table XX lets the final ORDER BY use
                ' the NAME alias.
                SQL &= "SELECT * FROM" & ControlChars.NewLine
                SQL &= "(" & ControlChars.NewLine
                SQL &= "SELECT DISTINCT    " & ControlChars.NewLine
                SQL &= "T_FM_ABTEILUNG.NAME_KURZ AS ABTEILUNG, T_FM_BELEGPERS.UABTEILUNG, T_FM_BELEGPERS.FUNKTION, " & ControlChars.NewLine
                SQL &= "T_FM_BELEGPERS.DESK, " & ControlChars.NewLine
                ' Free places (APFREI not 0) get the free-place text as NAME and FNAM, and empty
                ' or zero person and contact fields, so PublishInfoAP shows no personal data for
                ' them.
                SQL &= "CASE WHEN T_FM_BELEGPERS.APFREI=0 THEN T_FM_BELEGPERS.IDENT ELSE '@FREIERAP' END AS [NAME]," & ControlChars.NewLine
                SQL &= "CASE WHEN T_FM_BELEGPERS.APFREI=0 THEN T_FM_BELEGPERS.FNAM ELSE '@FREIERAP' END AS [FNAM]," & ControlChars.NewLine
                SQL &= "CASE WHEN T_FM_BELEGPERS.APFREI=0 THEN T_FM_BELEGPERS.VNAM ELSE '' END AS [VNAM]," & ControlChars.NewLine
                SQL &= "T_FM_BELEGPERS.RAUMNR, " & ControlChars.NewLine
                SQL &= "T_FM_BELEGPERS.RKV_ID AS RAUM_ID, " & ControlChars.NewLine
                SQL &= "CASE WHEN T_FM_BELEGPERS.APFREI=0 THEN T_telvz_vwMitarbeiterErw.hauptnrbez ELSE '' END AS hauptnrbez, " & ControlChars.NewLine
                SQL &= "CASE WHEN T_FM_BELEGPERS.APFREI=0 THEN Replace(T_telvz_vwMitarbeiterErw.klappe,' ','') ELSE '' END AS klappe, " & ControlChars.NewLine
                SQL &= "CASE WHEN T_FM_BELEGPERS.APFREI=0 THEN T_telvz_vwMitarbeiterErw.handy ELSE '' END AS handy, " & ControlChars.NewLine
                SQL &= "CASE WHEN T_FM_BELEGPERS.APFREI=0 THEN T_telvz_vwMitarbeiterErw.email ELSE '' END AS email," & ControlChars.NewLine
                SQL &= "CASE WHEN T_FM_BELEGPERS.APFREI=0 THEN T_FMS_PERSON.pnr ELSE '' END AS pnr," & ControlChars.NewLine
                SQL &= "CASE WHEN T_FM_BELEGPERS.APFREI=0 THEN T_FMS_PERSON.knam ELSE '' END AS kuerzel," & ControlChars.NewLine
                ' BEXAUSM is 0 for free places, which leaves the hours text empty in
                ' PublishInfoAP.
                SQL &= "CASE WHEN T_FM_BELEGPERS.APFREI=0 THEN T_FMS_PERSON.BEXAUSM ELSE 0 END AS BEXAUSM," & ControlChars.NewLine
                SQL &= "CASE WHEN T_FM_BELEGPERS.APFREI=0 THEN T_FMS_PERSON.PKRK ELSE '' END AS PKRK," & ControlChars.NewLine
                SQL &= "QRR_RAUM.TUERSNR," & ControlChars.NewLine
                SQL &= "T_FM_VERSION.NAME AS DVERSNAME,T_FM_VERSION.VERSION AS VERSION,T_FM_VERSION.ID AS DVERSID" & ControlChars.NewLine

                ' Both branches produce raumnummer, tischnummer and ap_rkv_id, which PublishInfoAP
                ' reads. With the flag set, ap_rkv_id comes from QRR_ARBEITSPLATZ, matched on room
                ' id and lower-cased desk. Otherwise it comes from T_FM_BELEGPERS_AP, matched on
                ' room number, desk and version.
                If ARBEITSPLATZData Then
                    SQL &= ", case when qrrap.ZU_RAUM_ID is null then null else T_FM_BELEGPERS.RAUMNR end as raumnummer" & ControlChars.NewLine
                    SQL &= ", case when qrrap.ZU_RAUM_ID is null then null else T_FM_BELEGPERS.DESK end as tischnummer" & ControlChars.NewLine
                    SQL &= ", qrrap.RKV_ID ap_rkv_id," & ControlChars.NewLine
                Else
                    SQL &= ",apraum.raumnummer,apraum.tischnummer,APRaum.ap_rkv_id," & ControlChars.NewLine
                End If
                SQL &= "ex.beschaeftigungsart,T_FM_BELEGPERS.APFREI,T_FMS_PERSON.DSTNRK" & ControlChars.NewLine
                SQL &= "FROM" & ControlChars.NewLine
                SQL &= "T_FM_BELEGPERS " & ControlChars.NewLine
                SQL &= "LEFT JOIN T_telvz_vwMitarbeiterErw ON T_FM_BELEGPERS.PNR = T_telvz_vwMitarbeiterErw.id " & ControlChars.NewLine
                SQL &= "LEFT JOIN T_FM_BELEGPERS_RAUM ON T_FM_BELEGPERS.RAUMNR = T_FM_BELEGPERS_RAUM.RAUMNR AND T_FM_BELEGPERS.VERSION_ID=T_FM_BELEGPERS_RAUM.VERSION_ID" & ControlChars.NewLine
                SQL &= "LEFT JOIN T_FM_ABTEILUNG ON T_FM_BELEGPERS.ABT_ID=T_FM_ABTEILUNG.ID" & ControlChars.NewLine
                SQL &= "LEFT JOIN T_FM_VERSION ON T_FM_BELEGPERS.VERSION_ID=T_FM_VERSION.ID" & ControlChars.NewLine

                SQL &= "LEFT JOIN T_FMS_PERSON ON T_FM_BELEGPERS.PNR=T_FMS_PERSON.PNR AND T_FM_BELEGPERS.DVERNR=T_FMS_PERSON.DVERNR" & ControlChars.NewLine
                SQL &= "LEFT JOIN QRR_RAUM ON T_FM_BELEGPERS_RAUM.RKV_ID = QRR_RAUM.RKV_ID" & ControlChars.NewLine
                If ARBEITSPLATZData Then
                    SQL &= "LEFT JOIN RKV.QRR_ARBEITSPLATZ qrrap ON T_FM_BELEGPERS_RAUM.RKV_ID = qrrap.ZU_RAUM_ID and lower(T_FM_BELEGPERS.DESK) = qrrap.RAUMNR_DESK" & ControlChars.NewLine
                Else
                    SQL &= "left join T_FM_BELEGPERS_AP APRaum on Apraum.raumnummer = T_FM_BELEGPERS.Raumnr and APRaum.TischNummer = T_FM_BELEGPERS.DESK and apraum.versionid=T_FM_BELEGPERS.VERSION_ID" & ControlChars.NewLine
                End If
                SQL &= "left join T_FMS_PERSON_EXTENDED ex on ex.pnr=T_FMS_PERSON.pnr" & ControlChars.NewLine
                SQL &= "WHERE " & ControlChars.NewLine
                ' Only rows with a room number above 0 from the requested versions are returned.
                SQL &= "T_FM_BELEGPERS.RaumNr>0 AND " & ControlChars.NewLine
                SQL &= "T_FM_BELEGPERS.VERSION_ID in (@dvers)" & ControlChars.NewLine
                SQL &= ") AS XX" & ControlChars.NewLine
                SQL &= "ORDER BY " & ControlChars.NewLine
                ' This line is a SQL comment that ends at its line break, so every fragment must
                ' keep its trailing NewLine. The result is ordered by XX.NAME alone.
                SQL &= "--T_FM_BELEGPERS_RAUM.RKV_ID;" & ControlChars.NewLine
                SQL &= "XX.NAME" & ControlChars.NewLine

                Return SQL
            Catch ex As Exception
                ShowError(GetType(BELDataProvider), "Fehler bei der Rückgabe des SQL " & ControlChars.NewLine & ex.Message, ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Chooses the channel that RemoveInfo withdraws a key from.
        ''' </summary>
        Enum InfoPublisherEnum
            Detailbelegung
            Grobbelegung
            AP
        End Enum

    End Class
End Namespace
