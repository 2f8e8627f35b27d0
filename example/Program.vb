''' <summary>
''' The example host program: starts (or reuses) the private database with the demo data, signs in the configured
''' user and shows the plug-in on the demo site. Usage: GarlaRenExample.exe [site id, default 100001]
''' </summary>
Public Module Program

    <STAThread>
    Public Sub Main(ByVal args As String())
        ' The host's machine runs in German: dates such as a leaving date "31.03.2026" are read with it.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Application.EnableVisualStyles()
        Dim liegId As String = If(args.Length > 0, args(0), "100001")
        Dim ds As TORTERIODataSource = DemoHost.OpenDataSource()
        Dim user = Secure.DRARALIOSecurity.DRARALIOSecurityProvider.CurrentUser
        Dim doc As XMLDoc = DemoHost.BuildDrawing(ds, liegId)
        Application.Run(New MainForm(doc, "Angemeldet: " & user.Name, liegId))
    End Sub

End Module
