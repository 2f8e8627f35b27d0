Imports System.Reflection
Imports System.Xml

''' <summary>
''' The host's part for the tests: the stand-in host's settings, a cleared database, a small site the test makes
''' itself, the plug-in loaded in a container form as the example host does, and the answers to message boxes.
''' </summary>
Public Module TestHost

    Public Const LiegId As String = "900001"
    Public Const ObjId As String = "900001-001"
    Public Const Room1 As String = "900001-001-E00-001"
    Public Const Room2 As String = "900001-001-E00-002"

    ''' <summary>Texts of the message boxes shown since the last Reset.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>Answers for the next message boxes; without one a box is answered with Yes or OK.</summary>
    Public ReadOnly Answers As New Queue(Of DialogResult)
    ''' <summary>Called for every other modal form the code opens; the test closes it.</summary>
    Public Property OnDialog As Action(Of Form)

    ''' <summary>Exceptions the plug-in's event handlers let through to the message loop since the last Reset.</summary>
    Public ReadOnly Errors As New List(Of Exception)

    Private WithEvents m_DialogTimer As Timer
    Private m_Forms As New List(Of Form)

    ''' <summary>Default settings, a new project and plug-in manager, an empty database.</summary>
    Public Function Reset(Optional ByVal settingsXml As String = Nothing) As TORTERIODataSource
        For Each f As Form In m_Forms
            f.Dispose()
        Next
        m_Forms.Clear()
        Messages.Clear()
        Answers.Clear()
        OnDialog = Nothing
        Dim settings As New XmlDocument()
        If settingsXml Is Nothing Then
            settings.Load(IO.Path.Combine(RepoDir(), "stubs", "host-settings.xml"))
        Else
            settings.LoadXml(settingsXml)
        End If
        HostSettings.Document = settings
        XMLProject.ActiveProject = New XMLProject()
        PlugInManager.Instance = New PlugInManager()
        ' The plug-in keeps its data provider in a shared field; a new host session registers a new one.
        GarlaRen.Belegungsmanagement.BELDataProvider.Instance = Nothing
        GarlaRen.BelManSearchProvider.Instance = Nothing
        LogHandler.ShowMessageBox = False
        LogHandler.LastError = Nothing
        Errors.Clear()
        If m_DialogTimer Is Nothing Then
            AddHandler Application.ThreadException, Sub(sender, e) Errors.Add(e.Exception)
            m_DialogTimer = New Timer With {.Interval = 50}
            m_DialogTimer.Start()
        End If
        Dim ds As TORTERIODataSource = XMLProject.ActiveProject.GetDataSource(DemoHost.DataSourceName)
        If ds IsNot Nothing Then ClearDatabase(ds)
        Return ds
    End Function

    Public Function RepoDir() As String
        Dim dir As String = IO.Path.GetDirectoryName(GetType(TestHost).Assembly.Location)
        While Not IO.File.Exists(IO.Path.Combine(dir, "stubs", "host-settings.xml"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        Return dir
    End Function

    Private Sub ClearDatabase(ByVal ds As TORTERIODataSource)
        Dim tables As DataTable = ds.RunQuery("SELECT table_name FROM information_schema.tables WHERE table_schema = 'dbo' AND table_type = 'BASE TABLE'")
        Dim names As String = String.Join(", ", tables.Rows.Cast(Of DataRow)().Select(Function(r) "dbo." & r(0).ToString()))
        ds.ExcecuteNonQuery("TRUNCATE " & names & " RESTART IDENTITY")
    End Sub

    ''' <summary>Inserts one row: Insert(ds, "T_X", "COL1", value1, "COL2", value2, ...).</summary>
    Public Sub Insert(ByVal ds As TORTERIODataSource, ByVal table As String, ByVal ParamArray pairs() As Object)
        Dim cols As New List(Of String)
        Dim params As New List(Of Common.DbParameter)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            cols.Add(CStr(pairs(i)))
            params.Add(ds.GetNewParameter("@p" & i, pairs(i + 1)))
        Next
        ds.ExcecuteNonQuery("INSERT INTO " & table & " (" & String.Join(", ", cols) & ") VALUES (" &
                            String.Join(", ", params.Select(Function(p) "@" & p.ParameterName.TrimStart("@"c))) & ")", params.ToArray())
    End Sub

    Public Function Scalar(ByVal ds As TORTERIODataSource, ByVal sql As String, ByVal ParamArray pairs() As Object) As Object
        Dim params As New List(Of Common.DbParameter)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            params.Add(ds.GetNewParameter(CStr(pairs(i)), pairs(i + 1)))
        Next
        Return ds.RunQuery(sql, params.ToArray()).Rows(0)(0)
    End Function

    ''' <summary>
    ''' A small site: one object with two rooms (20 and 30 m², types Einzelbüro and Doppelbüro), the department
    ''' "Controlling" (ID 1), a rough Bestand version (ID 1, VERSION 7) and a detail Bestand version (ID 2) (identity keys, in this
    ''' order after the cleared database); persons 0000001 (room 1
    ''' desk 1) and 0000002 (room 2 desk 1), a free desk 2 in room 2, person 0000003 without a desk.
    ''' </summary>
    Public Sub MakeSite(ByVal ds As TORTERIODataSource)
        Insert(ds, "T_LIEGENSCHAFT", "LIEGID", LiegId, "Wirtschaftskoerper", "Test")
        Insert(ds, "T_OBJEKT", "LIEGID", LiegId, "OBJID", "001", "BEZ", "Testhaus")
        Insert(ds, "T_FM_RAUMTYP", "NAME", "Einzelbüro", "KOPF", 1, "M2", 12)
        Insert(ds, "T_FM_RAUMTYP", "NAME", "Doppelbüro", "KOPF", 2, "M2", 20)
        For Each room In {Tuple.Create(Room1, "E.001", 20), Tuple.Create(Room2, "E.002", 30)}
            Insert(ds, "QRR_RAUM", "RKV_ID", room.Item1, "TUERSNR", room.Item2, "RAUMBUCHNUMMER", room.Item2, "NUTZUNG", "Büro", "FLAECHE", room.Item3)
        Next
        Insert(ds, "QRR_ARBEITSPLATZ", "RKV_ID", Room2 & "-1", "ZU_RAUM_ID", Room2, "NUMMER", "1", "RAUMNR_DESK", "2-1")
        Insert(ds, "T_FM_ABTEILUNG", "NAME", "Controlling", "NAME_KURZ", "CO", "NAME_LANG", "Controlling", "KOPF", 3, "RKV_ID", ObjId, "FILTER_DSTNRK", "'4711'")
        Insert(ds, "T_FM_VERSION", "NAME", "Grob Bestand", "VERSION", 7, "BER_ID", 1, "RKV_ID", LiegId, "BESTAND", True)
        Insert(ds, "T_FM_VERSION", "NAME", "Detail Bestand", "VERSION", 1, "BER_ID", 2, "RKV_ID", ObjId, "BESTAND", True)
        For Each person In {Tuple.Create("0000001", "Muster", "Max"), Tuple.Create("0000002", "Beispiel", "Eva"), Tuple.Create("0000003", "Neu", "Nina")}
            Insert(ds, "T_FMS_PERSON", "PNR", person.Item1, "DVERNR", "1", "IDENT", person.Item2 & ", " & person.Item3, "FNAM", person.Item2, "VNAM", person.Item3,
                   "DSTNRK", "4711", "DSTNRZK", "4711", "PersType", 10, "AUSDAT", "", "PENSDT", "")
        Next
        Insert(ds, "T_FM_BELEGPERS_RAUM", "VERSION_ID", 2, "RAUMNR", 1, "RAUMTYP", 1, "RKV_ID", Room1)
        Insert(ds, "T_FM_BELEGPERS_RAUM", "VERSION_ID", 2, "RAUMNR", 2, "RAUMTYP", 2, "RKV_ID", Room2)
        For Each desk In {Tuple.Create(1, 1, "0000001", "Muster", "Max", False), Tuple.Create(2, 1, "0000002", "Beispiel", "Eva", False),
                          Tuple.Create(2, 2, "0000000", "Neuer", "Arbeitsplatz", True)}
            Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 2, "ABT_ID", 1, "PNR", desk.Item3, "DVERNR", "1", "IDENT", desk.Item4 & ", " & desk.Item5,
                   "FNAM", desk.Item4, "VNAM", desk.Item5, "APFREI", desk.Item6, "RAUMNR", desk.Item1, "DESK", desk.Item2,
                   "IPA_PNR", desk.Item3, "IPA_DVERNR", "1", "IPA_DSTNRK", "4711", "IPA_DSTNRZK", "4711", "RKV_ID", ObjId, "RKV_LEN", 10)
        Next
    End Sub

    ''' <summary>Builds the drawing of the test site and shows BelegMan in a container form, as the host does.</summary>
    Public Function ShowPlugIn(ByVal ds As TORTERIODataSource) As GarlaRen.BelegMan
        Dim doc As XMLDoc = If(ds Is Nothing, New XMLDoc(DemoHost.PlanFile), DemoHost.BuildDrawing(ds, LiegId))
        XMLDoc.CurrentXMLDoc = doc
        Dim container As New Form With {.Size = New Drawing.Size(1200, 800)}
        m_Forms.Add(container)
        Dim plugIn As GarlaRen.BelegMan = DemoHost.StartPlugIn(container, doc)
        container.Controls.Add(plugIn)
        container.Show()
        Application.DoEvents()
        If Errors.Count > 0 Then Throw New InvalidOperationException("Fehler beim Laden", Errors(0))
        Return plugIn
    End Function

    Public Function FindControl(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Answers message boxes and hands other modal forms to OnDialog while the test's code waits in them.</summary>
    Private Sub m_DialogTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_DialogTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                Dim buttons As MessageBoxButtons = CType(f.GetType().GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), MessageBoxButtons)
                f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(),
                                    If(buttons = MessageBoxButtons.YesNo OrElse buttons = MessageBoxButtons.YesNoCancel, DialogResult.Yes, DialogResult.OK))
            ElseIf OnDialog IsNot Nothing Then
                OnDialog.Invoke(f)
            End If
        Next
    End Sub

End Module
