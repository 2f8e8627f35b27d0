''' <summary>Start of the plug-in in the host: data sources, drawing keys, registration.</summary>
Public Class StartTests

    <Fact>
    Public Sub WithoutDataSourceShowsTheDataSourceScreen()
        TestHost.Reset("<settings><user id=""1"" name=""test"" /><right area=""*"" read=""true"" write=""true"" groupLevel=""100"" /></settings>")
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(Nothing)
        Dim label As Label = TestHost.FindControl(Of Label)(plugIn, "lblNoDataSource")
        Assert.True(label.Visible)
        Assert.Equal("Datenquellen nicht vorhanden!", label.Text)
    End Sub

End Class
