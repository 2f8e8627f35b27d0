Imports System.Reflection

''' <summary>"Abteilungen verwalten": the department list editor (ucAbtEdit) and copying a department to another object (FCopyAbt).</summary>
Public Class DepartmentTests
    Implements IDisposable

    Private Const Obj2 As String = "900001-002"

    ''' <summary>The test site plus a second object "Nebenhaus" with the department "Einkauf" (ID 2, not in use).</summary>
    Private Shared Function MakeData() As TORTERIODataSource
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        TestHost.Insert(ds, "T_OBJEKT", "LIEGID", TestHost.LiegId, "OBJID", "002", "BEZ", "Nebenhaus")
        TestHost.Insert(ds, "T_FM_ABTEILUNG", "ID", 2, "NAME", "Einkauf", "NAME_KURZ", "EK", "NAME_LANG", "Einkauf", "KOPF", 2, "RKV_ID", Obj2)
        ds.ExcecuteNonQuery("SELECT setval(pg_get_serial_sequence('dbo.t_fm_abteilung', 'id'), 2)")
        Return ds
    End Function

    ''' <summary>Shows BelegMan and clicks "Abteilungen verwalten".</summary>
    Private Shared Function OpenEditor(ByVal ds As TORTERIODataSource) As GarlaRen.ucAbtEdit
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        plugIn.cmdAbtList.PerformClick()
        Application.DoEvents()
        Return TestHost.FindControl(Of GarlaRen.ucAbtEdit)(plugIn, "ucAbtEdit")
    End Function

    Private Shared Function GridRows(ByVal edit As GarlaRen.ucAbtEdit) As List(Of DataRow)
        Return edit.dgAbt.Rows.Cast(Of DataGridViewRow).Select(Function(r) CType(r.DataBoundItem, DataRowView).Row).ToList()
    End Function

    Private Shared Function Names(ByVal edit As GarlaRen.ucAbtEdit) As IEnumerable(Of String)
        Return GridRows(edit).Select(Function(r) r("NAME_LANG").ToString())
    End Function

    ''' <summary>Clicks the grid row of the department with this short name.</summary>
    Private Shared Sub SelectAbt(ByVal edit As GarlaRen.ucAbtEdit, ByVal nameKurz As String)
        Dim row As DataGridViewRow = edit.dgAbt.Rows.Cast(Of DataGridViewRow).First(Function(r) CType(r.DataBoundItem, DataRowView)("NAME_KURZ").ToString() = nameKurz)
        edit.dgAbt.CurrentCell = row.Cells(edit.colID.Index)
        Application.DoEvents()
    End Sub

    ''' <summary>A column of the newest department with this short name, as text.</summary>
    Private Shared Function Abt(ByVal ds As TORTERIODataSource, ByVal column As String, ByVal nameKurz As String) As String
        Return TestHost.Scalar(ds, "SELECT " & column & " FROM T_FM_ABTEILUNG WHERE NAME_KURZ = @k ORDER BY ID DESC", "@k", nameKurz).ToString()
    End Function

    Private Shared Function Count(ByVal ds As TORTERIODataSource, ByVal fromWhere As String) As Long
        Return CLng(TestHost.Scalar(ds, "SELECT count(*) FROM " & fromWhere))
    End Function

    ''' <summary>Types into a text box: sets the text and raises KeyPress, as a key stroke does.</summary>
    Private Shared Sub Type(ByVal box As TextBox, ByVal text As String)
        box.Text = text
        Raise(box, "OnKeyPress", New KeyPressEventArgs("x"c))
    End Sub

    Private Shared Sub Raise(ByVal ctrl As Control, ByVal method As String, ByVal args As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctrl, New Object() {args})
    End Sub

    ''' <summary>In the host's object selection: clicks the row of the object and OK.</summary>
    Private Shared Sub PickObject(ByVal f As Form, ByVal rkvId As String)
        Dim grid As DataGridView = TestHost.FindControl(Of DataGridView)(f, "dgObjekte")
        Dim row As DataGridViewRow = grid.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) r.Cells("RKV_ID").Value.ToString() = rkvId)
        If row Is Nothing Then Return
        grid.CurrentCell = row.Cells("RKV_ID")
        TestHost.FindControl(Of Button)(f, "cmdOK").PerformClick()
    End Sub

    ''' <summary>
    ''' The context menu "copy to another object" on the selected department; in the dialog "..." picks the object
    ''' rkvId, then finish gets the dialog and closes it.
    ''' </summary>
    Private Shared Sub CopyToObject(ByVal edit As GarlaRen.ucAbtEdit, ByVal rkvId As String, ByVal finish As Action(Of GarlaRen.FCopyAbt))
        Dim started, picked As Boolean
        TestHost.OnDialog = Sub(f)
                                If TypeOf f Is TORTERIO.BLL.FObjektSelect Then
                                    PickObject(f, rkvId)
                                ElseIf TypeOf f Is GarlaRen.FCopyAbt Then
                                    Dim fc As GarlaRen.FCopyAbt = CType(f, GarlaRen.FCopyAbt)
                                    If Not started Then
                                        ' Clicked from the message loop: a dialog opened inside this timer tick would get no ticks.
                                        started = True
                                        fc.BeginInvoke(New Action(Sub()
                                                                      fc.cmdSelectObjekt.PerformClick()
                                                                      picked = True
                                                                  End Sub))
                                    ElseIf picked Then
                                        picked = False
                                        finish(fc)
                                    End If
                                End If
                            End Sub
        edit.mnuCopyAbtToNewLieg.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Job 1: the departments with their objects, the two selection filters, a click fills the fields.</summary>
    <Fact>
    Public Sub ListsFiltersAndSelectsDepartments()
        Dim ds As TORTERIODataSource = MakeData()
        Dim edit As GarlaRen.ucAbtEdit = OpenEditor(ds)
        Assert.Equal({"Einkauf", "Controlling"}, Names(edit))
        Assert.Equal({"Nebenhaus (900001-002)", "Testhaus (900001-001)"}, GridRows(edit).Select(Function(r) r("OBJBEZ").ToString()))

        edit.cmbSelLieg.SelectedValue = TestHost.ObjId
        Assert.Equal({"Controlling"}, Names(edit))
        Assert.Equal({"Bitte auswählen...", "Controlling"}, CType(edit.cmbSelAbt.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r("NAME_LANG").ToString()))
        edit.cmbSelLieg.SelectedIndex = 0
        edit.cmbSelAbt.SelectedValue = "Einkauf"
        Assert.Equal({"Einkauf"}, Names(edit))
        Assert.Equal({"Bitte auswählen...", "Test-Nebenhaus"}, CType(edit.cmbSelLieg.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r("Liegname").ToString()))

        edit.cmbSelAbt.SelectedIndex = 0
        SelectAbt(edit, "CO")
        Assert.Equal({"Controlling", "CO", "Controlling", "3", "Testhaus (900001-001)"},
                     {edit.txtNameGrp.Text, edit.txtNameKurz.Text, edit.txtNameLang.Text, edit.txtKopf.Text, edit.txtObjekt.Text})
        Assert.Equal({"4711"}, edit.lstNRK.Items.Cast(Of String))
        Assert.Empty(TestHost.Errors)
    End Sub

    ''' <summary>Job 2: a new department (in the object shown last), a copy of one, and a change, each saved.</summary>
    <Fact>
    Public Sub CreatesCopiesAndChangesDepartments()
        Dim ds As TORTERIODataSource = MakeData()
        Dim edit As GarlaRen.ucAbtEdit = OpenEditor(ds)
        SelectAbt(edit, "CO")
        edit.cmdNewAbt.PerformClick()
        Type(edit.txtNameGrp, "Vertrieb")
        Type(edit.txtNameKurz, "VT")
        Type(edit.txtNameLang, "Vertrieb")
        Type(edit.txtKopf, "5")
        edit.cmdSave.PerformClick()
        Assert.Equal({"Vertrieb", "Vertrieb", "5", TestHost.ObjId}, {Abt(ds, "NAME", "VT"), Abt(ds, "NAME_LANG", "VT"), Abt(ds, "KOPF", "VT"), Abt(ds, "RKV_ID", "VT")})

        SelectAbt(edit, "EK")
        edit.cmdCopyAbt.PerformClick()
        Type(edit.txtNameGrp, "Einkauf Süd")
        Type(edit.txtNameKurz, "EKS")
        edit.cmdSave.PerformClick()
        Assert.Equal({"Einkauf Süd", "Einkauf", "2", Obj2}, {Abt(ds, "NAME", "EKS"), Abt(ds, "NAME_LANG", "EKS"), Abt(ds, "KOPF", "EKS"), Abt(ds, "RKV_ID", "EKS")})

        SelectAbt(edit, "CO")
        Assert.False(edit.cmdSave.Enabled)
        Type(edit.txtNameLang, "Controlling Nord")
        Type(edit.txtDirektion, "D1")
        edit.cmdSave.PerformClick()
        Assert.Equal({"Controlling Nord", "D1", "1"}, {Abt(ds, "NAME_LANG", "CO"), Abt(ds, "Direktion", "CO"), Abt(ds, "CHUID", "CO")})
        Assert.Equal({"Abteilung wurde erfolgreich angelegt!", "Abteilung wurde erfolgreich angelegt!", "Abteilung wurde erfolgreich geändert!"}, TestHost.Messages)
        Assert.Equal(4, GridRows(edit).Count)
    End Sub

    ''' <summary>Job 2, the checks before saving: nothing is written while one fails.</summary>
    <Fact>
    Public Sub SaveChecksTheFields()
        Dim ds As TORTERIODataSource = MakeData()
        Dim edit As GarlaRen.ucAbtEdit = OpenEditor(ds)
        SelectAbt(edit, "CO")
        edit.cmdNewAbt.PerformClick()
        Type(edit.txtNameGrp, "Vertrieb")
        Type(edit.txtNameLang, "Vertrieb")
        Type(edit.txtNameKurz, "VT")
        For Each kopf In {"abc", "-5"}
            Type(edit.txtKopf, kopf)
            edit.cmdSave.PerformClick()
        Next
        Type(edit.txtNameKurz, "")
        Type(edit.txtKopf, "4")
        edit.cmdSave.PerformClick()
        Type(edit.txtNameKurz, "VT")
        Type(edit.txtNameGrp, "")
        edit.cmdSave.PerformClick()
        Assert.Equal({"Feld Kopf muss eine Zahl sein!", "Bitte geben Sie eine gültige Koftanzahl ein." & vbNewLine,
                      "Es wurden noch nicht alle Felder und Listen ausgefüllt!", "Bitte füllen Sie den Namen aus." & vbNewLine}, TestHost.Messages)

        ' A copy that keeps the name is refused in the same object, whatever its short name.
        TestHost.Messages.Clear()
        SelectAbt(edit, "CO")
        edit.cmdCopyAbt.PerformClick()
        Type(edit.txtNameKurz, "CO2")
        edit.cmdSave.PerformClick()
        Assert.Equal({"Abteilung existiert in diesem Objekt schon!"}, TestHost.Messages)
        Assert.Equal(2L, Count(ds, "T_FM_ABTEILUNG"))
    End Sub

    ''' <summary>Job 3: office-code filters added from the lists of the personnel data and removed by a key stroke.</summary>
    <Fact>
    Public Sub AddsAndRemovesOfficeCodeFilters()
        Dim ds As TORTERIODataSource = MakeData()
        ds.ExcecuteNonQuery("UPDATE T_FM_ABTEILUNG SET FILTER_DSTNRZK = '''4711''' WHERE ID = 1")
        TestHost.Insert(ds, "T_FMS_PERSON", "PNR", "0000004", "DVERNR", "1", "IDENT", "Vier, Vera", "DSTNRK", "4712", "DSTNRZK", "4799")
        Dim edit As GarlaRen.ucAbtEdit = OpenEditor(ds)
        SelectAbt(edit, "CO")
        edit.cmbNRK.SelectedValue = "4712"
        edit.cmdNRK.PerformClick()
        edit.cmbNRZK.SelectedValue = "4799"
        edit.cmdAddNRZK.PerformClick()
        ' An arrow key keeps the first entry, Delete removes it.
        For Each key In {Keys.Down, Keys.Delete}
            edit.lstNRZK.SelectedIndex = 0
            Raise(edit.lstNRZK, "OnKeyDown", New KeyEventArgs(key))
        Next
        Assert.Equal({"4799"}, edit.lstNRZK.Items.Cast(Of String))
        edit.cmdSave.PerformClick()
        Assert.Equal({"'4711','4712'", "'4799'"}, {Abt(ds, "FILTER_DSTNRK", "CO"), Abt(ds, "FILTER_DSTNRZK", "CO")})
    End Sub

    ''' <summary>Job 4: a department not in use goes at once; one in use only after the question, with its occupancy.</summary>
    <Fact>
    Public Sub RemovesDepartments()
        Dim ds As TORTERIODataSource = MakeData()
        TestHost.Insert(ds, "T_FM_BELEGFLAECHE", "BER_ID", 1, "BELEG_ID", 1, "VERS_ID", 1, "RKV_ID", TestHost.Room1)
        TestHost.Insert(ds, "T_FM_ABTEILUNG", "NAME", "Recht", "NAME_KURZ", "RE", "NAME_LANG", "Recht", "KOPF", 1, "RKV_ID", Obj2)
        TestHost.Insert(ds, "T_FM_BELEGFLAECHE", "BER_ID", 1, "BELEG_ID", 3, "VERS_ID", 1, "RKV_ID", TestHost.Room2)
        Dim edit As GarlaRen.ucAbtEdit = OpenEditor(ds)

        SelectAbt(edit, "EK")
        edit.cmdDeleteAbt.PerformClick()
        Assert.Equal({"Abteilung erfolgreich gelöscht!"}, TestHost.Messages)
        Assert.Equal(0L, Count(ds, "T_FM_ABTEILUNG WHERE ID = 2"))

        ' In use by persons (CO) or only by rough-occupancy areas (RE): "Nein" keeps everything.
        For Each kurz In {"CO", "RE"}
            TestHost.Messages.Clear()
            SelectAbt(edit, kurz)
            TestHost.Answers.Enqueue(DialogResult.No)
            edit.cmdDeleteAbt.PerformClick()
            Assert.StartsWith("Achtung diese Abteilung wird noch verwendet.", TestHost.Messages.Single())
        Next
        Assert.Equal(2L, Count(ds, "T_FM_ABTEILUNG"))

        SelectAbt(edit, "CO")
        edit.cmdDeleteAbt.PerformClick()
        Assert.Equal({0L, 0L, 0L, 1L}, {Count(ds, "T_FM_ABTEILUNG WHERE ID = 1"), Count(ds, "T_FM_BELEGPERS"), Count(ds, "T_FM_BELEGPERS_RAUM"), Count(ds, "T_FM_BELEGFLAECHE")})
        Assert.Equal({"Recht"}, Names(edit))
    End Sub

    ''' <summary>Job 5: the object from the host's object selection; a department in use stays in its object.</summary>
    <Fact>
    Public Sub MovesDepartmentToChosenObject()
        Dim ds As TORTERIODataSource = MakeData()
        Dim edit As GarlaRen.ucAbtEdit = OpenEditor(ds)
        TestHost.OnDialog = Sub(f) PickObject(f, TestHost.ObjId)
        SelectAbt(edit, "EK")
        edit.cmdSelectObjekt.PerformClick()
        Assert.Equal({"Testhaus (900001-001)", TestHost.ObjId}, {edit.txtObjekt.Text, edit.txtObjekt.Tag})
        edit.cmdSave.PerformClick()
        Assert.Equal(TestHost.ObjId, Abt(ds, "RKV_ID", "EK"))

        TestHost.Messages.Clear()
        TestHost.OnDialog = Sub(f) PickObject(f, Obj2)
        SelectAbt(edit, "CO")
        edit.cmdSelectObjekt.PerformClick()
        edit.cmdSave.PerformClick()
        Assert.Equal({"Abteilung darf keinem anderen Objekt zugeordnet werden," & vbNewLine & "da es noch einen Zuweisung gibt"}, TestHost.Messages)
        Assert.Equal(TestHost.ObjId, Abt(ds, "RKV_ID", "CO"))
    End Sub

    ''' <summary>Job 6: the department with its persons copied into a detail version of another object.</summary>
    <Fact>
    Public Sub CopiesDepartmentToVersionOfOtherObject()
        Dim ds As TORTERIODataSource = MakeData()
        TestHost.Insert(ds, "T_FM_VERSION", "ID", 3, "NAME", "Detail Nebenhaus", "VERSION", 1, "BER_ID", 2, "RKV_ID", Obj2, "BESTAND", True)
        Dim edit As GarlaRen.ucAbtEdit = OpenEditor(ds)
        SelectAbt(edit, "CO")
        Dim okEnabled As Boolean
        CopyToObject(edit, Obj2, Sub(fc)
                                     okEnabled = fc.OK_Button.Enabled
                                     fc.OK_Button.PerformClick()
                                 End Sub)
        Assert.True(okEnabled)
        Assert.Empty(TestHost.Messages)
        Dim newAbt As String = TestHost.Scalar(ds, "SELECT ID FROM T_FM_ABTEILUNG WHERE RKV_ID = @r AND NAME = 'Controlling'", "@r", Obj2).ToString()
        Dim copied As DataTable = ds.RunQuery("SELECT PNR, ABT_ID, RAUMNR, RKV_ID FROM T_FM_BELEGPERS WHERE VERSION_ID = 3 ORDER BY PNR")
        Assert.Equal({"0000001", "0000002"}, copied.Rows.Cast(Of DataRow).Select(Function(r) r("PNR").ToString()))
        Assert.All(copied.Rows.Cast(Of DataRow), Sub(r) Assert.Equal({newAbt, "0", Obj2}, {r("ABT_ID").ToString(), r("RAUMNR").ToString(), r("RKV_ID").ToString()}))
        Assert.Equal(3, GridRows(edit).Count)
    End Sub

    ''' <summary>Job 6, the messages: no version of the source, none in the target object, persons already in the target.</summary>
    <Fact>
    Public Sub CopyToOtherObjectWarns()
        Dim ds As TORTERIODataSource = MakeData()
        Dim edit As GarlaRen.ucAbtEdit = OpenEditor(ds)
        SelectAbt(edit, "EK")
        CopyToObject(edit, TestHost.ObjId, Sub(fc) fc.Cancel_Button.PerformClick())
        Assert.Equal({"Es gibt leider keine Versionen die die Quellabteilung verwenden." & vbCrLf & "Bitte prüfen Sie ihre Daten."}, TestHost.Messages)

        Dim okEnabled As Boolean = True
        Dim closeIt As Action(Of GarlaRen.FCopyAbt) = Sub(fc)
                                                          okEnabled = fc.OK_Button.Enabled
                                                          fc.Cancel_Button.PerformClick()
                                                      End Sub
        TestHost.Messages.Clear()
        SelectAbt(edit, "CO")
        CopyToObject(edit, Obj2, closeIt)
        Assert.Equal({"Es sind leider keine Versionen im gewählten Zielobjekt vorhanden."}, TestHost.Messages)
        Assert.False(okEnabled)

        TestHost.Insert(ds, "T_FM_VERSION", "ID", 3, "NAME", "Detail Nebenhaus", "VERSION", 1, "BER_ID", 2, "RKV_ID", Obj2, "BESTAND", True)
        For Each person In {Tuple.Create("0000002", "Beispiel, Eva"), Tuple.Create("0000001", "Muster, Max")}
            TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 3, "ABT_ID", 2, "PNR", person.Item1, "DVERNR", "1", "IDENT", person.Item2, "RAUMNR", 0, "DESK", 0)
        Next
        TestHost.Messages.Clear()
        okEnabled = True
        CopyToObject(edit, Obj2, closeIt)
        Assert.Equal({"Es wurde festgestellt das die unten angegebenen Personen bereits im Ziel vorhanden sind." & vbCrLf & "Beispiel, Eva, Muster, Max"}, TestHost.Messages)
        Assert.False(okEnabled)
        Assert.Equal(2L, Count(ds, "T_FM_BELEGPERS WHERE VERSION_ID = 3"))

        ' The source version is checked too when it is chosen after the target: "Alt" (first, without persons), then "Detail Bestand".
        TestHost.Insert(ds, "T_FM_VERSION", "ID", 4, "NAME", "Alt", "VERSION", 2, "BER_ID", 2, "RKV_ID", TestHost.ObjId, "BESTAND", False)
        TestHost.Messages.Clear()
        okEnabled = True
        CopyToObject(edit, Obj2, Sub(fc) fc.BeginInvoke(New Action(Sub()
                                                                        fc.cmbSrcVersions.SelectedValue = 2
                                                                        closeIt(fc)
                                                                    End Sub)))
        Assert.StartsWith("Es wurde festgestellt das die unten angegebenen Personen bereits im Ziel vorhanden sind.", TestHost.Messages.Single())
        Assert.False(okEnabled)
    End Sub

    ''' <summary>Closes the test's forms, so no editor is left to the finalizer (its Dispose touches the parent splitter).</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
    End Sub

End Class
