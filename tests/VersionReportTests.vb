''' <summary>The buttons of BelegMan that hand over to host windows: versions, reports, version comparison, help.</summary>
Public Class VersionReportTests

    ''' <summary>
    ''' Finds a button by name among the controls of the plug-in's panTop panel through
    ''' TestHost.FindControl; the report and help tests reach their header buttons this way instead
    ''' of through plug-in fields.
    ''' </summary>
    Private Shared Function HeaderButton(ByVal plugIn As GarlaRen.BelegMan, ByVal name As String) As Button
        Return TestHost.FindControl(Of Button)(plugIn.panTop, name)
    End Function

    ''' <summary>
    ''' Takes every open FReports form from Application.OpenForms, so report windows left open by
    ''' earlier clicks are counted too; the report test closes its windows before it checks that no
    ''' new one opens.
    ''' </summary>
    Private Shared Function ReportWindows() As List(Of TORTERIO.BLL.DRARALIO.FReports)
        Return Application.OpenForms.OfType(Of TORTERIO.BLL.DRARALIO.FReports)().ToList()
    End Function

    <Fact>
    Public Sub VersionAdministrationRefillsBothVersionListsAndKeepsTheSelection()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        ' The current selections are kept before the click so that, once the lists are refilled,
        ' they must still show the same values.
        Dim gVers As Object = plugIn.cmbGBelegVersion.SelectedValue
        Dim dVers As Object = plugIn.cmbDBelegVersion.SelectedValue
        ' The handler stands in for the modal version dialog: it checks the dialog type, adds a
        ' second version for each list (BER_ID 1 and 2) while the dialog is open, then closes it,
        ' so the refill after the dialog returns finds two rows per list.
        TestHost.OnDialog = Sub(f)
                                Assert.IsType(Of TORTERIO.BLL.FVersionAdmin)(f)
                                TestHost.Insert(ds, "T_FM_VERSION", "NAME", "Grob Plan", "VERSION", 2, "BER_ID", 1, "RKV_ID", TestHost.LiegId, "BESTAND", False)
                                TestHost.Insert(ds, "T_FM_VERSION", "NAME", "Detail Plan", "VERSION", 2, "BER_ID", 2, "RKV_ID", TestHost.ObjId, "BESTAND", False)
                                f.Close()
                            End Sub
        plugIn.cmdVersion.PerformClick()
        Assert.Equal(2, plugIn.cmbGBelegVersion.Items.Count)
        Assert.Equal(2, plugIn.cmbDBelegVersion.Items.Count)
        Assert.Equal(gVers, plugIn.cmbGBelegVersion.SelectedValue)
        Assert.Equal(dVers, plugIn.cmbDBelegVersion.SelectedValue)
    End Sub

    <Fact>
    Public Sub WithoutSiteVersionAdministrationDoesNotOpen()
        TestHost.Reset()
        ' The plug-in is built from the demo plan file without TestHost.MakeSite, so it has no
        ' site or object id to work with.
        Dim container As New Form()
        XMLDoc.CurrentXMLDoc = New XMLDoc(DemoHost.PlanFile)
        Dim plugIn As GarlaRen.BelegMan = DemoHost.StartPlugIn(container, XMLDoc.CurrentXMLDoc)
        container.Controls.Add(plugIn)
        container.Show()
        Application.DoEvents()
        ' Any dialog at all fails the test; the only expected outcome is the message that
        ' TestHost.Messages records.
        TestHost.OnDialog = Sub(f) Assert.Fail("Die Versionsverwaltung darf nicht öffnen.")
        ' The button sits on the hidden main panel; its click is raised directly.
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(plugIn.cmdVersion, {EventArgs.Empty})
        Assert.Contains("Noch keine Liegenschafts oder Objekt-Id vorhanden!", TestHost.Messages)
        container.Dispose()
    End Sub

    <Fact>
    Public Sub ReportsShowTheRoomListOfTheChosenVersions()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        HeaderButton(plugIn, "cmdReport").PerformClick()
        ' Each click opens its own report window, which is why two windows are expected below.
        HeaderButton(plugIn, "cmdReport").PerformClick()
        Application.DoEvents()
        Dim windows As List(Of TORTERIO.BLL.DRARALIO.FReports) = ReportWindows()
        Assert.Equal(2, windows.Count)
        ' One column of the report's rows, as the window's grid shows them.
        Dim column = Function(window As Form, name As String) CType(TestHost.FindControl(Of DataGridView)(window, "dgRaumliste").DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(r) r(name).ToString()).ToArray()
        For Each window As TORTERIO.BLL.DRARALIO.FReports In windows
            ' Both windows get the same query parameters, rough version id "1" and the site id,
            ' and the same version label.
            Assert.Equal("1", window.SQLParameters("@gversid"))
            Assert.Equal(TestHost.LiegId, window.SQLParameters("@liegid"))
            Dim versAnzeige As Microsoft.Reporting.WinForms.ReportParameter = window.ReportParameters.Single(Function(p) p.Name = "VersAnzeige")
            Assert.Equal("Grob:7,  Detail:1,  Fl:", versAnzeige.Values(0).ToString())
            Assert.Equal({"E.001", "E.002"}, column(window, "TUERSNR").OrderBy(Function(t) t).ToArray())
        Next

        ' The grouped and sorted reports, with room 1 given to "Personal" (ID 2) in the same Direktion as "Controlling".
        TestHost.Insert(ds, "T_FM_ABTEILUNG", "NAME", "Personal", "NAME_KURZ", "PE", "NAME_LANG", "Personal", "Direktion", "Zentrale", "RKV_ID", TestHost.ObjId)
        ' Department 1 is moved into the same Direktion as the new department 2, and room 1 is
        ' given to department 2.
        ds.ExcecuteNonQuery("UPDATE T_FM_ABTEILUNG SET Direktion = 'Zentrale' WHERE ID = 1")
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET ABT_ID = 2 WHERE RAUMNR = 1")
        Dim report As ComboBox = TestHost.FindControl(Of ComboBox)(windows(0), "cmbReport")
        ' The asserts right after each selection rely on the grid being refilled during the
        ' selection change, without pumping messages.
        report.SelectedItem = "Raumliste gruppiert nach Abteilung"
        ' Room 1 now belongs to department 2 and room 2 stays with department 1, so grouping by
        ' department yields two groups while grouping by Direktion yields one.
        Assert.Equal({"Controlling", "Personal"}, column(windows(0), "GRUPPE"))
        report.SelectedItem = "Raumliste gruppiert nach Direktion"
        Assert.Equal({"Zentrale"}, column(windows(0), "GRUPPE"))
        report.SelectedItem = "Raumliste sortiert"
        Assert.Equal({"E.002", "E.001"}, column(windows(0), "TUERSNR"))

        ' "Nebeneinander" gives each report window half the screen (minimising needs a window manager, which Xvfb lacks).
        TestHost.FindControl(Of Button)(windows(0), "cmdArrange").PerformClick()
        ' For a working area 1024 pixels wide, half is 512, so the windows must sit at left 0 and
        ' 512, each 512 wide; for an odd width such as 1025, CInt rounds 512.5 to the even 512.
        Dim half As Integer = CInt(Screen.FromHandle(windows(0).Handle).WorkingArea.Width / 2)
        Assert.Equal({0, half}, windows.Select(Function(w) w.Left).OrderBy(Function(x) x).ToArray())
        Assert.True(windows.All(Function(w) w.Width = half))
        ' Closing the windows here lets ReportWindows come back empty in the last check.
        windows.ForEach(Sub(w) w.Close())

        ' Without a rough version no report opens.
        ds.ExcecuteNonQuery("DELETE FROM T_FM_VERSION WHERE BER_ID = 1")
        HeaderButton(plugIn, "cmdReport").PerformClick()
        Assert.Empty(ReportWindows())
        Assert.Contains("Keine Grobbelegungsversion gefunden! Berichte können nicht angezeigt werden!", TestHost.Messages)
    End Sub

    <Fact>
    Public Sub VersionComparisonOpensForTheSiteAndTheDetailVersion()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        ' The property is appended to the host settings before the site is made and the plug-in is
        ' shown, and the plug-in then shows the version comparison button.
        HostSettings.Document.DocumentElement.InnerXml &= "<property key=""RKVView.Costumer"" value=""TalneTro"" />"
        TestHost.MakeSite(ds)
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        Assert.True(plugIn.cmdVersionsvergleich.Visible)
        Dim chosen As String = Nothing
        TestHost.OnDialog = Sub(f)
                                Dim grid As DataGridView = TestHost.FindControl(Of DataGridView)(f, "dgVersions")
                                ' DataTable.Select("GEWAEHLT") keeps only rows whose GEWAEHLT
                                ' column is true, and Single fails unless exactly one version is
                                ' marked as chosen.
                                chosen = CType(grid.DataSource, DataTable).Select("GEWAEHLT").Single()("NAME").ToString()
                                f.Close()
                            End Sub
        plugIn.cmdVersionsvergleich.PerformClick()
        Assert.Equal("Detail Bestand", chosen)
    End Sub

    <Fact>
    Public Sub HelpAsksTheHostForThePluginsPage()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        HeaderButton(plugIn, "cmdHelp").PerformClick()
        ' LastHelpTopic holds what the plug-in last asked the host for; the check only needs the
        ' page name to appear in it.
        Assert.Contains("Belegungsmanagement.htm", PlugInManager.Instance.LastHelpTopic)
    End Sub

End Class
