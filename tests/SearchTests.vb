Imports TORTERIO.Search

''' <summary>The person search the plug-in offers to the host's search (BelManSearchProvider).</summary>
Public Class SearchTests

    ''' <summary>
    ''' The provider comes from the shared Instance, read after a BelMan_Service is constructed;
    ''' Reset sets that Instance to Nothing, so it is read only once a new host session is set up.
    ''' </summary>
    Private Shared Function Provider(ByVal ds As TORTERIODataSource) As GarlaRen.BelManSearchProvider
        Dim service As New GarlaRen.BelMan_Service()
        Return GarlaRen.BelManSearchProvider.Instance
    End Function

    ''' <summary>
    ''' Every parameter is emptied first so no value from an earlier search on the same provider
    ''' carries over; then the arguments are taken as name and value pairs, so Search(p, "VNAM",
    ''' "*", "AUSTRITT", "Ja") sets VNAM to "*" and AUSTRITT to "Ja" and leaves all others empty.
    ''' Each name must match exactly one parameter, or Single throws.
    ''' </summary>
    Private Shared Function Search(ByVal provider As SearchProviderBase, ByVal ParamArray values() As String) As ISearchResultList
        For Each param As ISearchParameter In provider.Parameters
            param.Value = String.Empty
        Next
        For i As Integer = 0 To values.Length - 1 Step 2
            provider.Parameters.Single(Function(p) p.Name = values(i)).Value = values(i + 1)
        Next
        Return provider.Search(provider.Parameters)
    End Function

    ''' <summary>
    ''' Person 0000004, Alt, has a leaving date in AUSDAT and no T_FM_BELEGPERS row.
    ''' </summary>
    Private Shared Sub AddDepartedPerson(ByVal ds As TORTERIODataSource)
        TestHost.Insert(ds, "T_FMS_PERSON", "PNR", "0000004", "DVERNR", "1", "IDENT", "Alt, Otto", "FNAM", "Alt", "VNAM", "Otto",
                        "PersType", 10, "AUSDAT", "31.12.2020", "PENSDT", "")
        ' The directory row and the extension assignment tie extension 123 to Room1 & "-1", the
        ' desk where Muster sits; the first test expects "0711-123", the prefix followed by the
        ' extension.
        TestHost.Insert(ds, "T_telvz_vwMitarbeiterErw", "Id", 1, "HauptNrBez", "0711-", "Klappe", "123", "email", "max@example.org")
        TestHost.Insert(ds, "T_FM_BELEG_APKLAPPEN_ZUWEISUNG", "Klappe", "123", "RKV_ID", TestHost.Room1 & "-1")
    End Sub

    <Fact>
    Public Sub SearchWithParametersGivesLocationAndLinksWhereTheUserMayRead()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        AddDepartedPerson(ds)
        ' Only Muster, Max (0000001, room 1 desk 1) has FNAM "Muster", so exactly one entry comes
        ' back.
        Dim result As ISearchResultList = Search(Provider(ds), "FNAM", "Muster")
        Dim entry As SearchResultEntry = result.Entries.Single()
        Assert.Equal("Test", entry.GetValue("LiegBez"))
        Assert.Equal("Testhaus", entry.GetValue("ObjBez"))
        Assert.Equal("E.001", entry.GetValue("TUERSNR"))
        Assert.Equal("Controlling", entry.GetValue("ABT_N"))
        Assert.Equal("0711-123", entry.GetValue("TelNr"))
        ' The links are the room and then its desk, and the first link's text uses the room's
        ' TUERSNR.
        Assert.Equal({TestHost.Room1, TestHost.Room1 & "-1"}, entry.Elements.Select(Function(e) e.RKVId).ToArray())
        Assert.Equal("Gehe zu Raum (E.001)", entry.Elements(0).Text)

        ' Without read rights on the site the person stays, without location and links.
        HostSettings.Document.DocumentElement.InnerXml &= "<right area=""Belegungsmanagement"" project=""900001"" read=""false"" />"
        ' The denial names project 900001, the site's LiegId, so the person stays but location and
        ' link fields come back empty.
        entry = Search(Provider(ds), "FNAM", "Muster").Entries.Single()
        Assert.Equal("Max", entry.GetValue("VNAM"))
        Assert.Equal("", entry.GetValue("TUERSNR"))
        Assert.Equal("", entry.GetValue("raum_id"))
        Assert.Empty(entry.Elements)

        ' Without read rights on both areas: the message and an empty result.
        HostSettings.Document.DocumentElement.InnerXml &= "<right area=""Belegungsmanagement"" read=""false"" /><right area=""Belegungsmanagement_DataSearch"" read=""false"" />"
        ' With both areas denied, the message box text lands in TestHost.Messages.
        Assert.Empty(Search(Provider(ds), "FNAM", "Muster").Entries)
        Assert.Contains("Sie haben leider nicht die nötigen Rechte, um diese Suche auszuführen.", TestHost.Messages)
    End Sub

    <Fact>
    Public Sub QuickSearchPicksTheFieldWithMostHitsAndFindsFullNames()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Dim p As GarlaRen.BelManSearchProvider = Provider(ds)
        Assert.Equal("PNR", p.SearchStringMatchesSearchPattern("0000002").Key)
        Assert.Equal("FNAM", p.SearchStringMatchesSearchPattern("Beispiel").Key)
        Assert.Equal("Eva", p.Search("Beispiel").Entries.Single().GetValue("VNAM"))
        ' The longer word is tried as first name first: "Nina Neu" hits so, "Muster, Max" only the other way round.
        TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 2, "ABT_ID", 1, "PNR", "0000003", "DVERNR", "1", "IDENT", "Neu, Nina", "FNAM", "Neu", "VNAM", "Nina",
                        "APFREI", False, "RAUMNR", 1, "DESK", 2, "RKV_ID", TestHost.ObjId, "RKV_LEN", 10)
        Assert.Equal("Neu", p.Search("Nina Neu").Entries.Single().GetValue("FNAM"))
        Assert.Equal("Muster", p.Search("Muster, Max").Entries.Single().GetValue("FNAM"))
        ' A string that hits no field gives a pair whose Key is Nothing.
        Assert.Null(p.SearchStringMatchesSearchPattern("Niemand Unbekannt").Key)
    End Sub

    <Fact>
    Public Sub DepartedPersonsOnlyWithTheLeavingStatus()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        AddDepartedPerson(ds)
        Dim p As GarlaRen.BelManSearchProvider = Provider(ds)
        ' The wildcard "*" on VNAM matches every person, yet Alt appears only when AUSTRITT is
        ' "Ja".
        Assert.DoesNotContain("Alt", Search(p, "VNAM", "*").Entries.Select(Function(e) CStr(e.GetValue("FNAM"))))
        Assert.Contains("Alt", Search(p, "VNAM", "*", "AUSTRITT", "Ja").Entries.Select(Function(e) CStr(e.GetValue("FNAM"))))
    End Sub

End Class
