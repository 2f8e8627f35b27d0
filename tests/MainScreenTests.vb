Imports System.Drawing
Imports System.Globalization
Imports System.Reflection
Imports System.Threading

''' <summary>
''' BelegMan's main screen: versions, object and departments; the person list with its filters; the occupancy grid
''' with its edits; the info panel "Belegungsplanung"; the data published for the drawing. The site is
''' TestHost.MakeSite plus what each test adds.
''' </summary>
Public Class MainScreenTests

    Private Const Collector As String = "GarlaRen.LROOEDataCollector"
    Private Const DefaultRight As String = "<right area=""*"" read=""true"" write=""true"" groupLevel=""100"" />"

    ''' <summary>The stand-in host's settings file with another default right.</summary>
    Private Shared Function SettingsWithRight(ByVal right As String) As String
        Return IO.File.ReadAllText(IO.Path.Combine(TestHost.RepoDir(), "stubs", "host-settings.xml")).Replace(DefaultRight, right)
    End Function

    ''' <summary>TestHost.MakeSite with a sub-department on every occupancy row (the person list joins the rows by
    ''' sub-department with LIKE, which a row without one never matches).</summary>
    Private Shared Function MakeMainSite(Optional ByVal settingsXml As String = Nothing) As TORTERIODataSource
        Dim ds As TORTERIODataSource = TestHost.Reset(settingsXml)
        TestHost.MakeSite(ds)
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET UABTEILUNG = 'Haushalt'")
        Return ds
    End Function

    Private Shared Function ComboTexts(ByVal cmb As ComboBox) As String()
        Return cmb.Items.Cast(Of Object)().Select(Function(i) cmb.GetItemText(i)).ToArray()
    End Function

    ''' <summary>The names the person list shows, in order.</summary>
    Private Shared Function PersRows(ByVal plugIn As GarlaRen.BelegMan) As String()
        Return plugIn.dgPersList.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(plugIn.colName.Name).Value)).ToArray()
    End Function

    Private Shared Function PersRow(ByVal plugIn As GarlaRen.BelegMan, ByVal name As String) As DataGridViewRow
        Return plugIn.dgPersList.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(plugIn.colName.Name).Value) = name)
    End Function

    ''' <summary>The occupancy grid as "name|Unterabteilung|Funktion|Bemerkung|Ausgetreten", in order.</summary>
    Private Shared Function GridRows(ByVal plugIn As GarlaRen.BelegMan) As String()
        Return plugIn.dgBeleg.Rows.Cast(Of DataGridViewRow)().Select(
            Function(r) String.Join("|", {plugIn.colMitarbeiter, plugIn.colUAbt, plugIn.colFunktion, plugIn.colBemerkung, plugIn.colAusgetreten}.
                                         Select(Function(c) Convert.ToString(r.Cells(c.Index).Value)))).ToArray()
    End Function

    ''' <summary>The occupancy rows of version 2 as "IDENT|UABTEILUNG|FUNKTION|BEMERKUNG", by IDENT.</summary>
    Private Shared Function DbRows(ByVal ds As TORTERIODataSource) As String()
        Return ds.RunQuery("SELECT IDENT || '|' || coalesce(UABTEILUNG, '') || '|' || coalesce(FUNKTION, '') || '|' || coalesce(BEMERKUNG, '')" &
                           " FROM T_FM_BELEGPERS WHERE VERSION_ID = 2 AND NOT APFREI ORDER BY IDENT").Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToArray()
    End Function

    ''' <summary>What the plug-in published for the drawing under one publisher: key -> property values.</summary>
    Private Shared Function Published(ByVal publisher As String) As Dictionary(Of String, IDictionary(Of String, PropertyValue))
        Dim result As New Dictionary(Of String, IDictionary(Of String, PropertyValue))
        Dim byPublisher = PlugInManager.Instance.Published(Collector)
        If byPublisher.ContainsKey(publisher) Then
            For Each entry In byPublisher(publisher)
                result.Add(entry.Key, CType(entry.Value, IDictionary(Of String, PropertyValue)))
            Next
        End If
        Return result
    End Function

    ''' <summary>Clicks a check box as the user does (it toggles and raises Click).</summary>
    Private Shared Sub ClickCheckBox(ByVal chk As CheckBox)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(chk, {EventArgs.Empty})
    End Sub

    ''' <summary>Clicks the entry with this text in a submenu of the grid's context menu.</summary>
    Private Shared Sub ClickMenuEntry(ByVal menu As ToolStripMenuItem, ByVal text As String)
        menu.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = text).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Types a value into a cell of the occupancy grid and leaves the cell.</summary>
    Private Shared Sub TypeIntoCell(ByVal plugIn As GarlaRen.BelegMan, ByVal row As Integer, ByVal col As DataGridViewColumn, ByVal value As String)
        plugIn.dgBeleg.CurrentCell = plugIn.dgBeleg.Rows(row).Cells(col.Index)
        plugIn.dgBeleg.BeginEdit(True)
        plugIn.dgBeleg.EditingControl.Text = value
        plugIn.dgBeleg.EndEdit()
        plugIn.dgBeleg.CurrentCell = Nothing
        Application.DoEvents()
    End Sub

    ''' <summary>Job 1: versions, object and the departments of the object; the choice is remembered.</summary>
    <Fact>
    Public Sub ListsTheVersionsTheObjectAndItsDepartments()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        TestHost.Insert(ds, "T_FM_VERSION", "ID", 3, "NAME", "Detail Plan", "VERSION", 3, "BER_ID", 2, "RKV_ID", TestHost.ObjId, "BESTAND", False)
        TestHost.Insert(ds, "T_FM_VERSION", "ID", 4, "NAME", "Grob Plan", "VERSION", 4, "BER_ID", 1, "RKV_ID", TestHost.LiegId, "BESTAND", False)
        ' "Einkauf" is used only in the plan version.
        TestHost.Insert(ds, "T_FM_ABTEILUNG", "ID", 2, "NAME", "Einkauf", "NAME_KURZ", "EK", "NAME_LANG", "Einkauf und<BR>Lager", "RKV_ID", TestHost.ObjId)
        TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 3, "ABT_ID", 2, "PNR", "0000003", "DVERNR", "1", "IDENT", "Neu, Nina", "APFREI", False,
                        "RAUMNR", 0, "DESK", 0, "RKV_ID", TestHost.ObjId, "RKV_LEN", 10)
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        Assert.Equal({"Grob Bestand (Bestand)", "Grob Plan"}, ComboTexts(plugIn.cmbGBelegVersion))
        Assert.Equal({"Detail Bestand (Bestand)", "Detail Plan"}, ComboTexts(plugIn.cmbDBelegVersion))
        Assert.Equal("Testhaus (" & TestHost.ObjId & ")", plugIn.cmbObjekt.Text)
        Assert.True(plugIn.chkAbt.Checked)
        Assert.Equal({"Bitte wählen... (1)", "Controlling (CO)"}, ComboTexts(plugIn.cmbAbteilung))

        plugIn.cmbGBelegVersion.SelectedValue = 4
        Assert.Equal(4, GarlaRen.My.Settings.GBelegVersion)
        plugIn.cmbDBelegVersion.SelectedValue = "3"
        Assert.Equal("3", GarlaRen.My.Settings.DBelegVersion)
        Assert.Equal({"Bitte wählen... (1)", "Einkauf und Lager (EK)"}, ComboTexts(plugIn.cmbAbteilung))

        ' Without "only used" every department of the object; "Aktualisieren" reads them again.
        TestHost.Insert(ds, "T_FM_ABTEILUNG", "ID", 3, "NAME", "Archiv", "NAME_KURZ", "AR", "NAME_LANG", "Archiv", "RKV_ID", TestHost.ObjId)
        plugIn.cmbDBelegVersion.SelectedValue = "2"
        plugIn.chkAbt.Checked = False
        Assert.Equal({"Bitte wählen... (3)", "Archiv (AR)", "Controlling (CO)", "Einkauf und Lager (EK)"}, ComboTexts(plugIn.cmbAbteilung))
        ' The grid of the chosen department follows the detailed version at once.
        plugIn.cmbAbteilung.SelectedValue = 2
        Assert.Empty(GridRows(plugIn))
        plugIn.cmbDBelegVersion.SelectedValue = "3"
        Assert.Equal({"Neu, Nina||||"}, GridRows(plugIn))

        ' The remembered detail version is chosen again when the drawing is loaded anew.
        plugIn.cmbDBelegVersion.SelectedValue = "3"
        plugIn.XMLDocChanged(XMLDoc.CurrentXMLDoc)
        Assert.Equal("3", CStr(plugIn.cmbDBelegVersion.SelectedValue))
        Assert.Equal(4, CInt(plugIn.cmbGBelegVersion.SelectedValue))
    End Sub

    ''' <summary>Job 2: a department shows its person list and its occupancy grid.</summary>
    <Fact>
    Public Sub DepartmentShowsItsPersonListAndOccupancyGrid()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim ds As TORTERIODataSource = MakeMainSite()
            ' Eva left a month ago: in the grid as "Ausgetreten", no longer in the person list.
            ds.ExcecuteNonQuery("UPDATE T_FMS_PERSON SET AUSDAT = @d WHERE PNR = '0000002'", ds.GetNewParameter("@d", Today.AddDays(-30).ToString("dd.MM.yyyy")))
            TestHost.Insert(ds, "T_FMS_PERSON", "PNR", "0000004", "DVERNR", "1", "IDENT", "Ohne, Raum", "FNAM", "Ohne", "VNAM", "Raum", "DSTNRK", "4741", "DSTNRZK", "4741", "PersType", 10)
            TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 2, "ABT_ID", 1, "PNR", "0000004", "DVERNR", "1", "IDENT", "Ohne, Raum", "APFREI", False,
                            "RAUMNR", 0, "DESK", 0, "IPA_PNR", "0000004", "IPA_DSTNRK", "4741", "UABTEILUNG", "Haushalt", "RKV_ID", TestHost.ObjId, "RKV_LEN", 10)
            Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
            plugIn.cmbAbteilung.SelectedValue = 1
            Application.DoEvents()

            Assert.True(plugIn.dgPersList.Visible)
            Assert.False(plugIn.lblNoAbt.Visible)
            Assert.Equal({"Anz. Mitarbeiter: 3", "Zusätzlicher Ausbildungsplatz...", "Zusätzlicher Mitarbeiter...", "Neu, Nina", "Ohne, Raum", "Muster, Max"}, PersRows(plugIn))
            ' Persons of the department carry their place in the tooltip; room 0 is PeachPuff, a desk the theme's colour.
            Assert.Equal(Color.PeachPuff, PersRow(plugIn, "Ohne, Raum").DefaultCellStyle.BackColor)
            Assert.Equal(TORTERIO.TORTERIO_Theming.Theming.CurrentTheme.PersNormalColor, PersRow(plugIn, "Muster, Max").DefaultCellStyle.BackColor)
            Assert.Equal("", PersRow(plugIn, "Neu, Nina").Cells(0).ToolTipText)
            Assert.EndsWith("Arbeitsplatz: 0-0", PersRow(plugIn, "Ohne, Raum").Cells(0).ToolTipText)
            Assert.StartsWith("Abteilung: Controlling" & vbNewLine & "Unterabteilung: Haushalt", PersRow(plugIn, "Muster, Max").Cells(0).ToolTipText)
            Assert.EndsWith("Arbeitsplatz: 1-1", PersRow(plugIn, "Muster, Max").Cells(0).ToolTipText)

            Assert.True(plugIn.panBeleg.Visible)
            Assert.Equal({"Beispiel, Eva|Haushalt|||Ausgetreten", "Muster, Max|Haushalt|||", "Ohne, Raum|Haushalt|||"}, GridRows(plugIn))
            ' Ohne's office code 4741 differs from the department's filter '4711': both office-code cells are filled.
            Dim ohne As DataGridViewRow = plugIn.dgBeleg.Rows(2)
            Assert.Equal({"'4711' / ", "4741 / 4741"}, {CStr(ohne.Cells(plugIn.colDSTNRZK.Index).Value), CStr(ohne.Cells(plugIn.colDSTNRZK_IPA.Index).Value)})
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>Job 3: sub-department, "Nur Angelegte anzeigen", "Alle anzeigen" and the text filter.</summary>
    <Fact>
    Public Sub FiltersThePersonList()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET UABTEILUNG = CASE PNR WHEN '0000001' THEN 'Haushalt' ELSE 'Kasse' END")
        ' A person of another office: only with "Alle anzeigen".
        TestHost.Insert(ds, "T_FMS_PERSON", "PNR", "0000005", "DVERNR", "1", "IDENT", "Fremd, Fritz", "FNAM", "Fremd", "VNAM", "Fritz", "DSTNRK", "9999", "DSTNRZK", "9999", "PersType", 10)
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        plugIn.cmbAbteilung.SelectedValue = 1
        Application.DoEvents()
        Assert.Equal({"Alle Unterabteilungen...", "Haushalt", "Kasse"}, ComboTexts(plugIn.cmbUAbt).OrderBy(Function(t) t).ToArray())
        Dim header As String() = {"Anz. Mitarbeiter: 3", "Zusätzlicher Ausbildungsplatz...", "Zusätzlicher Mitarbeiter..."}

        plugIn.cmbUAbt.SelectedValue = "Haushalt"
        plugIn.chkOnlyZugew.Checked = True
        Assert.Equal({"Anz. Mitarbeiter: 1", header(1), header(2), "Muster, Max"}, PersRows(plugIn))
        plugIn.cmbUAbt.SelectedIndex = 0
        Assert.Equal({"Anz. Mitarbeiter: 2", header(1), header(2), "Beispiel, Eva", "Muster, Max"}, PersRows(plugIn))
        plugIn.chkOnlyZugew.Checked = False
        Assert.Equal(header.Concat({"Neu, Nina", "Beispiel, Eva", "Muster, Max"}).ToArray(), PersRows(plugIn))

        ClickCheckBox(plugIn.chkShowAllPers)
        Assert.Equal({"Anz. Mitarbeiter: 4", header(1), header(2), "Fremd, Fritz (9999)", "Neu, Nina (4711)", "Beispiel, Eva (4711)", "Muster, Max (4711)"}, PersRows(plugIn))
        ClickCheckBox(plugIn.chkShowAllPers)

        ' The text filter keeps the three rows at the top.
        plugIn.dgvFilterPersTree.SetFiltertext = "muster"
        Assert.Equal(header.Concat({"Muster, Max"}).ToArray(), PersRows(plugIn))
        plugIn.dgvFilterPersTree.SetFiltertext = ""
        Assert.Equal(6, PersRows(plugIn).Length)
    End Sub

    ''' <summary>Job 4: texts edited in the grid and through the context menu; "Speichern" and "Verwerfen".</summary>
    <Fact>
    Public Sub EditsTheOccupancyTextsAndSavesOrDiscardsThem()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET FUNKTION = 'Teamleitung', BEMERKUNG = 'Telearbeit' WHERE PNR = '0000002'")
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        plugIn.cmbAbteilung.SelectedValue = 1
        Application.DoEvents()
        Assert.Equal({"Beispiel, Eva||Teamleitung|Telearbeit|", "Muster, Max||||"}, GridRows(plugIn))
        Assert.False(plugIn.cmdSavePersGridChanges.Enabled)

        TypeIntoCell(plugIn, 1, plugIn.colUAbt, "Haushalt")
        plugIn.dgBeleg.SelectAll()
        ClickMenuEntry(plugIn.mnuTextFunktion, "Teamleitung")
        ClickMenuEntry(plugIn.mnuTextBemerkung, "(leer)")
        Assert.Equal({"Beispiel, Eva||Teamleitung||", "Muster, Max|Haushalt|Teamleitung||"}, GridRows(plugIn))
        Assert.Equal({"Beispiel, Eva||Teamleitung|Telearbeit", "Muster, Max|||"}, DbRows(ds))

        plugIn.cmdSavePersGridChanges.PerformClick()
        Assert.Equal({"Änderungen erfolgreich gespeichert!"}, TestHost.Messages)
        Assert.Equal({"Beispiel, Eva||Teamleitung|", "Muster, Max|Haushalt|Teamleitung|"}, DbRows(ds))
        Assert.False(plugIn.cmdSavePersGridChanges.Enabled)

        TypeIntoCell(plugIn, 0, plugIn.colBemerkung, "Elternzeit")
        Assert.True(plugIn.cmdCancelPersGridChanges.Enabled)
        plugIn.cmdCancelPersGridChanges.PerformClick()
        Assert.Equal({"Beispiel, Eva||Teamleitung||", "Muster, Max|Haushalt|Teamleitung||"}, GridRows(plugIn))
        Assert.Equal({"Beispiel, Eva||Teamleitung|", "Muster, Max|Haushalt|Teamleitung|"}, DbRows(ds))
    End Sub

    ''' <summary>Job 5: the info panel sums the department's areas and the rooms selected in the drawing.</summary>
    <Fact>
    Public Sub InfoPanelShowsTheAreasOfTheDepartmentAndTheSelection()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        ' Floor level (Bestand): the whole ground floor (20 + 30 + 25 m²) is planned for Controlling; roughly it also
        ' has room 1 (counted once, it is in the detailed occupancy) and a room of the upper floor (10 m²).
        Dim room3 As String = "900001-001-E00-003"
        Dim upper As String = "900001-001-O01-001"
        TestHost.Insert(ds, "QRR_RAUM", "RKV_ID", room3, "TUERSNR", "E.003", "NUTZUNG", "Büro", "FLAECHE", 25)
        TestHost.Insert(ds, "QRR_RAUM", "RKV_ID", upper, "TUERSNR", "1.001", "NUTZUNG", "Büro", "FLAECHE", 10)
        TestHost.Insert(ds, "T_FM_VERSION", "ID", 5, "NAME", "Geschossebene", "VERSION", 5, "BER_ID", 3, "RKV_ID", TestHost.LiegId, "BESTAND", True)
        TestHost.Insert(ds, "T_FM_BELEGFLAECHE", "BELEG_ID", 1, "BER_ID", 3, "VERS_ID", 5, "RKV_ID", "900001-001-E00")
        TestHost.Insert(ds, "T_FM_BELEGFLAECHE", "BELEG_ID", 1, "BER_ID", 1, "VERS_ID", 1, "RKV_ID", TestHost.Room1)
        TestHost.Insert(ds, "T_FM_BELEGFLAECHE", "BELEG_ID", 1, "BER_ID", 1, "VERS_ID", 1, "RKV_ID", upper)
        TestHost.Insert(ds, "T_FM_VERSION", "ID", 4, "NAME", "Grob Plan", "VERSION", 4, "BER_ID", 1, "RKV_ID", TestHost.LiegId, "BESTAND", False)
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        plugIn.cmbAbteilung.SelectedValue = 1
        DemoHost.SelectRooms(XMLDoc.CurrentXMLDoc, plugIn, {TestHost.Room1, room3})
        Application.DoEvents()

        Dim tab As TabPage = PlugInManager.Instance.InfoPanel.TabPages("BelegungInfoPanel")
        Assert.Equal("Belegungsplanung", tab.Text)
        Dim info As GarlaRen.ucBelegInfo = tab.Controls.OfType(Of GarlaRen.ucBelegInfo)().Single()
        Dim row As DataRow = CType(info.dgInfo.DataSource, DataTable).Rows.Cast(Of DataRow)().Single()
        Assert.Equal({"Controlling", Format(75, "N2"), Format(60, "N2"), Format(15, "N2"), Format(45, "N2")},
                     {"ABT", "MAXAREA", "USEDAREA", "LEFTAREA", "SELECTEDAREA"}.Select(Function(c) CStr(row(c))).ToArray())
        Assert.Equal(Color.Blue, info.dgInfo.Rows(0).Cells(info.colLeftArea.Name).Style.ForeColor)

        ' Another rough version without Controlling's rough rooms: the figures follow at once.
        plugIn.cmbGBelegVersion.SelectedValue = 4
        row = CType(info.dgInfo.DataSource, DataTable).Rows.Cast(Of DataRow)().Single()
        Assert.Equal({Format(50, "N2"), Format(25, "N2")}, {"USEDAREA", "LEFTAREA"}.Select(Function(c) CStr(row(c))).ToArray())

        ' The placeholder department removes the panel.
        plugIn.cmbAbteilung.SelectedValue = -1
        DemoHost.SelectRooms(XMLDoc.CurrentXMLDoc, plugIn, {TestHost.Room2})
        Assert.False(PlugInManager.Instance.InfoPanel.TabPages.ContainsKey("BelegungInfoPanel"))
    End Sub

    ''' <summary>Job 6: rough, detailed and desk data published for the drawing; the host's PublishAll; RemoveInfo.</summary>
    <Fact>
    Public Sub PublishesTheOccupancyForTheDrawing()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        TestHost.Insert(ds, "T_FM_BELEGFLAECHE", "BELEG_ID", 1, "BER_ID", 1, "VERS_ID", 1, "RKV_ID", TestHost.Room1)
        TestHost.Insert(ds, "T_FM_VERSION", "ID", 3, "NAME", "Detail Plan", "VERSION", 3, "BER_ID", 2, "RKV_ID", TestHost.ObjId, "BESTAND", False)
        TestHost.Insert(ds, "T_FM_BELEGPERS_RAUM", "VERSION_ID", 3, "RAUMNR", 1, "RAUMTYP", 1, "RKV_ID", TestHost.Room1)
        TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 3, "ABT_ID", 1, "PNR", "0000003", "DVERNR", "1", "IDENT", "Neu, Nina", "APFREI", False,
                        "RAUMNR", 1, "DESK", 1, "RKV_ID", TestHost.ObjId, "RKV_LEN", 10)
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)

        Dim grob = Published("BELEGMan")
        Assert.Equal({TestHost.Room1}, grob.Keys.ToArray())
        Assert.Equal({"CO", "Controlling", "Grob Bestand", "1"}, {"GBELEGAbtKurz", "GBELEGAbt", "GBELEGVersName", "GBELEGVersId"}.Select(Function(p) CStr(grob(TestHost.Room1)(p).Value)).ToArray())
        Dim detail = Published("DBMan")
        Assert.Equal({TestHost.Room1, TestHost.Room2}, detail.Keys.OrderBy(Function(k) k).ToArray())
        Assert.Equal("Muster, Max", detail(TestHost.Room1)("DBPersonen").Value)
        Assert.Equal({"Beispiel, Eva" & vbCrLf & "*** FREIER AP ***", "2", "1", "1", "Controlling", "Doppelbüro"},
                     {"DBPersonen", "DBAnzahlAP", "AP", "DBAPCntCAD", "DBAbteilung", "DBRaumTyp"}.Select(Function(p) CStr(detail(TestHost.Room2)(p).Value)).ToArray())
        Assert.Contains(Published("APMan").Values, Function(v) v.ContainsKey("DBAPPers1") AndAlso CStr(v("DBAPPers1").Value) = "Muster, Max")
        ' Max moves to desk 1-3: the drawing loaded again drops his old desk's entry.
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET DESK = 3 WHERE PNR = '0000001' AND VERSION_ID = 2")
        plugIn.XMLDocChanged(XMLDoc.CurrentXMLDoc)
        Assert.False(Published("APMan").ContainsKey("1-1"))
        Assert.Equal("Muster, Max", Published("APMan")("1-3")("DBAPPers1").Value)

        ' The plan version publishes its rooms; the host's PublishAll publishes the Bestand again.
        plugIn.cmbDBelegVersion.SelectedValue = "3"
        Assert.Equal("Neu, Nina", Published("DBMan")(TestHost.Room1)("DBPersonen").Value)
        Assert.Equal({"DBAPCntCAD"}, Published("DBMan")(TestHost.Room2).Keys.ToArray())
        Dim provider As IElementsDataProvider = PlugInManager.Instance.ElementsDataProviders("BELManData")
        provider.PublishAll(XMLDoc.CurrentXMLDoc)
        Assert.Equal("Muster, Max", Published("DBMan")(TestHost.Room1)("DBPersonen").Value)
        Assert.True(Published("DBMan").ContainsKey(TestHost.Room2))

        Dim recolour As Integer = PlugInManager.Instance.PublishCount("Eigenschaftenfärbung")
        GarlaRen.Belegungsmanagement.BELDataProvider.Instance.RemoveInfo(PlugInManager.Instance, TestHost.Room1, GarlaRen.Belegungsmanagement.BELDataProvider.InfoPublisherEnum.Detailbelegung)
        GarlaRen.Belegungsmanagement.BELDataProvider.Instance.RemoveInfo(PlugInManager.Instance, TestHost.Room1, GarlaRen.Belegungsmanagement.BELDataProvider.InfoPublisherEnum.Grobbelegung)
        GarlaRen.Belegungsmanagement.BELDataProvider.Instance.RemoveInfo(PlugInManager.Instance, "2-1", GarlaRen.Belegungsmanagement.BELDataProvider.InfoPublisherEnum.AP)
        Assert.False(Published("DBMan").ContainsKey(TestHost.Room1))
        Assert.True(Published("DBMan").ContainsKey(TestHost.Room2))
        Assert.Empty(Published("BELEGMan"))
        Assert.False(Published("APMan").ContainsKey("2-1"))
        Assert.True(Published("APMan").ContainsKey("2-2"))
        Assert.Equal(recolour + 3, PlugInManager.Instance.PublishCount("Eigenschaftenfärbung"))
    End Sub

    ''' <summary>The placeholder department shows "Keine Abteilung gewählt!"; without write right the person list has no
    ''' "Zusätzlicher ..." rows and the grid cannot be edited.</summary>
    <Fact>
    Public Sub PlaceholderDepartmentAndReadOnlyRights()
        Dim ds As TORTERIODataSource = MakeMainSite(SettingsWithRight("<right area=""*"" read=""true"" write=""false"" groupLevel=""100"" />"))
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        Assert.Equal(-1, CInt(plugIn.cmbAbteilung.SelectedValue))
        Assert.True(plugIn.lblNoAbt.Visible)
        Assert.Equal("Keine Abteilung gewählt!", plugIn.lblNoAbt.Text)
        Assert.False(plugIn.dgPersList.Visible)
        Assert.False(plugIn.panBeleg.Visible)

        plugIn.cmbAbteilung.SelectedValue = 1
        Application.DoEvents()
        Assert.False(plugIn.lblNoAbt.Visible)
        Assert.Equal({"Anz. Mitarbeiter: 3", "Neu, Nina", "Beispiel, Eva", "Muster, Max"}, PersRows(plugIn))
        Assert.True(plugIn.colFunktion.ReadOnly AndAlso plugIn.colUAbt.ReadOnly AndAlso plugIn.colBemerkung.ReadOnly)
        Assert.False(plugIn.mnuTextFunktion.Enabled)

        plugIn.cmbAbteilung.SelectedValue = -1
        Assert.True(plugIn.lblNoAbt.Visible)
        Assert.False(plugIn.cmbUAbt.Enabled)
    End Sub

    ''' <summary>From group level 600 on, only the departments whose rows the user made are offered.</summary>
    <Fact>
    Public Sub HighGroupLevelOffersOnlyTheUsersDepartments()
        Dim ds As TORTERIODataSource = TestHost.Reset(SettingsWithRight("<right area=""*"" read=""true"" write=""true"" groupLevel=""600"" />"))
        TestHost.MakeSite(ds)
        TestHost.Insert(ds, "T_FM_ABTEILUNG", "ID", 2, "NAME", "Einkauf", "NAME_KURZ", "EK", "NAME_LANG", "Einkauf", "RKV_ID", TestHost.ObjId)
        TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 2, "ABT_ID", 2, "PNR", "0000003", "DVERNR", "1", "IDENT", "Neu, Nina", "APFREI", False,
                        "RAUMNR", 0, "DESK", 0, "RKV_ID", TestHost.ObjId, "RKV_LEN", 10, "CRUID", 1, "CHUID", 1)
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        Assert.Equal({"Bitte wählen...(1)", "Einkauf (EK)"}, ComboTexts(plugIn.cmbAbteilung))
        Assert.False(plugIn.chkShowAllPers.Visible)
    End Sub

    ''' <summary>A drawing without rooms drops the site of the drawing before: its rights no longer apply.</summary>
    <Fact>
    Public Sub DrawingWithoutRoomsDropsThePreviousSite()
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(MakeMainSite())
        Assert.True(plugIn.cmdAbtList.Enabled)

        XMLDoc.CurrentXMLDoc = New XMLDoc(DemoHost.PlanFile)
        plugIn.XMLDocChanged(XMLDoc.CurrentXMLDoc)
        Assert.True(plugIn.lblNoKeyData.Visible)
        Assert.False(plugIn.cmdAbtList.Enabled)
    End Sub

    ''' <summary>The Bestand version follows the Bestand rights, not the general ones.</summary>
    <Fact>
    Public Sub BestandVersionFollowsTheBestandRights()
        Dim ds As TORTERIODataSource = MakeMainSite(SettingsWithRight(DefaultRight & "<right area=""Belegungsmanagement_Bestand"" read=""false"" write=""false"" />"))
        TestHost.Insert(ds, "T_FM_BELEGPERS_AP_POSITION", "versionid", 2, "RAUMNUMMER", "1", "TISCHNUMMER", "1", "X", 2.0, "Y", 2.0, "ROTATION", 0.0,
                        "SCALE", 1.0, "SYMBOL_NAME", "", "RKVIDRAUM", TestHost.Room1, "FILENAME", "Plan.dwf")
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        Assert.Empty(Published("DBMan"))
        Assert.Empty(Published("APMan"))

        ' The grid and the desk icon are read-only alike: a selected icon gets no grip.
        Assert.True(plugIn.colFunktion.ReadOnly)
        Dim icon = XMLDoc.CurrentXMLDoc.GraphDoc.GraphObjects.OfType(Of TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGScriptIcon)().Single()
        icon.SelectMe()
        Assert.Null(XMLDoc.CurrentXMLDoc.GraphDoc.GripPoints(icon.Name & "ICO_0"))
    End Sub

    ''' <summary>Above group level 600 a click on a person opens no editor, in a plan version as in the Bestand.</summary>
    <Fact>
    Public Sub HighGroupLevelOpensNoEditorFromThePersonList()
        Dim ds As TORTERIODataSource = MakeMainSite(SettingsWithRight("<right area=""*"" read=""true"" write=""true"" groupLevel=""700"" />"))
        TestHost.Insert(ds, "T_FM_VERSION", "ID", 3, "NAME", "Detail Plan", "VERSION", 3, "BER_ID", 2, "RKV_ID", TestHost.ObjId, "BESTAND", False)
        TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 3, "ABT_ID", 1, "PNR", "0000003", "DVERNR", "1", "IDENT", "Neu, Nina", "APFREI", False,
                        "RAUMNR", 0, "DESK", 0, "UABTEILUNG", "Haushalt", "RKV_ID", TestHost.ObjId, "RKV_LEN", 10)
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        plugIn.cmbDBelegVersion.SelectedValue = "3"
        plugIn.cmbAbteilung.SelectedValue = 1
        Application.DoEvents()

        Dim cell As Rectangle = plugIn.dgPersList.GetCellDisplayRectangle(plugIn.colName.Index, Array.IndexOf(PersRows(plugIn), "Neu, Nina"), False)
        GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(plugIn.dgPersList, {New MouseEventArgs(MouseButtons.Left, 1, cell.X + 5, cell.Y + cell.Height \ 2, 0)})
        Application.DoEvents()
        Assert.Empty(plugIn.splMain.Panel2.Controls.OfType(Of GarlaRen.ucMit)())
        Assert.True(plugIn.panBeleg.Visible)
    End Sub

End Class
