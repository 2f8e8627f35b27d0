Imports System.Xml

''' <summary>Start of the plug-in in the host: data sources, drawing keys, registration with the host.</summary>
Public Class StartTests

    ''' <summary>
    ''' Holds a user and a wildcard right granting read and write on every area, and no data source.
    ''' </summary>
    Private Const NoDataSourceSettings As String = "<settings><user id=""1"" name=""test"" /><right area=""*"" read=""true"" write=""true"" groupLevel=""100"" /></settings>"

    <Fact>
    Public Sub WithoutDataSourceShowsTheDataSourceScreenUntilCheckedAgain()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        ' The current settings are kept so the data source can be restored after the empty state
        ' is checked.
        Dim settings As XmlDocument = HostSettings.Document
        HostSettings.Document = New XmlDocument()
        HostSettings.Document.LoadXml(NoDataSourceSettings)
        ' A new project follows each settings change, so it is built against the settings just
        ' set.
        XMLProject.ActiveProject = New XMLProject()
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(Nothing)
        Assert.True(plugIn.lblNoDataSource.Visible)
        Assert.Equal("Datenquellen nicht vorhanden!", plugIn.lblNoDataSource.Text)
        Assert.True(plugIn.cmdReloadDataSources.Visible)

        ' The data source appears in the project; "Erneut prüfen..." checks again and opens the main panel.
        HostSettings.Document = settings
        XMLProject.ActiveProject = New XMLProject()
        ' The built drawing of the site gives the reload the key data it needs to open the main
        ' panel.
        XMLDoc.CurrentXMLDoc = DemoHost.BuildDrawing(ds, TestHost.LiegId)
        plugIn.cmdReloadDataSources.PerformClick()
        Assert.False(plugIn.lblNoDataSource.Visible)
        Assert.True(plugIn.panMain.Visible)
    End Sub

    <Fact>
    Public Sub OnADrawingWithoutRoomsShowsTheKeyDataScreen()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Dim container As New Form()
        ' The plan file alone has no rooms; this container is made here rather than by ShowPlugIn,
        ' so Reset does not dispose it and the test does at the end.
        Dim plugIn As GarlaRen.BelegMan = DemoHost.StartPlugIn(container, New XMLDoc(DemoHost.PlanFile))
        XMLDoc.CurrentXMLDoc = New XMLDoc(DemoHost.PlanFile)
        container.Controls.Add(plugIn)
        container.Show()
        Application.DoEvents()
        Assert.True(plugIn.lblNoKeyData.Visible)
        Assert.Equal("Keine Liegenschafts und Objektdaten in aktueller Zeichnung gefunden!", plugIn.lblNoKeyData.Text)
        Assert.False(plugIn.panMain.Visible)
        container.Dispose()
    End Sub

    <Fact>
    Public Sub ServiceRegistersTheSearchProviderAndTheWorkplaceIconHandler()
        TestHost.Reset()
        Dim service As New GarlaRen.BelMan_Service()
        service.InitializePlugIn(Nothing, Nothing)
        Assert.Same(GarlaRen.BelManSearchProvider.Instance, PlugInManager.Instance.SearchProviders(GarlaRen.BelManSearchProvider.Instance.Id))
        Assert.IsType(Of GarlaRen.Beleg_AP_ScriptIconHandler)(GarlaRen.BelMan_Service.Beleg_AP_ScriptHandler)
        ' A second instance keeps the one provider.
        Dim second As New GarlaRen.BelMan_Service()
        Assert.Equal(1, PlugInManager.Instance.SearchProviders.Count)
    End Sub

End Class
