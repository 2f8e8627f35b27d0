Imports System.Reflection

''' <summary>
''' The employee jobs of BelegMan: the editor ucMit (edit, create, remove, duplicate), extra employee and training
''' place, the IPA update FUpdateIPA, the host's person finder and the switch to the Personaldatenverwaltung.
''' </summary>
Public Class EmployeeTests

    ''' <summary>The test site in BelegMan with the department "Controlling" chosen.</summary>
    Private Shared Function OpenDepartment(ByVal ds As TORTERIODataSource) As GarlaRen.BelegMan
        ' Rows with a sub-department (here empty) count as assigned in the person list.
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET UABTEILUNG = ''")
        ' The rows are updated before ShowPlugIn, so the plug-in's first read already sees them;
        ' SelectedValue 1 then loads the person list and occupancy grid of department 1, and
        ' DoEvents lets the queued UI work finish before any test reads the controls.
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        plugIn.cmbAbteilung.SelectedValue = 1
        Application.DoEvents()
        Return plugIn
    End Function

    ''' <summary>A click on a row of the person list (by IDENT, or by index), as the user makes it.</summary>
    Private Shared Sub ClickPerson(ByVal plugIn As GarlaRen.BelegMan, ByVal ident As String, Optional ByVal rowIndex As Integer = -1)
        Dim grid As DataGridView = plugIn.dgPersList
        If rowIndex < 0 Then
            ' Without an index, the row is looked up by the IDENT of its bound DataRowView. First
            ' throws if no row carries that IDENT, so a misspelt name fails here instead of
            ' clicking another row. Callers pass an index for the "Zusätzlicher ..." rows, which
            ' are reached by position with ident Nothing.
            rowIndex = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CType(r.DataBoundItem, DataRowView)("IDENT").ToString() = ident).Index
        End If
        ' The click point is 5 pixels inside the name cell's left edge and at its vertical middle;
        ' for example, a cell at X=0, Y=44, Height=22 gives the point (5, 55), which the grid's
        ' hit test maps back to colName of that row.
        Dim cell As Drawing.Rectangle = grid.GetCellDisplayRectangle(plugIn.colName.Index, rowIndex, False)
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, cell.X + 5, cell.Y + cell.Height \ 2, 0)
        ' OnMouseClick is protected on Control and DataGridView has no PerformClick, so reflection
        ' raises the MouseClick handling as a real left click would.
        GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {args})
        Application.DoEvents()
    End Sub

    ''' <summary>The editor BelegMan shows in place of the occupancy grid; Nothing when none is open.</summary>
    Private Shared Function Editor(ByVal plugIn As GarlaRen.BelegMan) As GarlaRen.ucMit
        ' SingleOrDefault gives Nothing when Panel2 holds no ucMit and throws when it holds more
        ' than one, so every lookup also checks that at most one editor is shown.
        Return plugIn.splMain.Panel2.Controls.OfType(Of GarlaRen.ucMit)().SingleOrDefault()
    End Function

    ''' <summary>Selects the row of the person PNR in the occupancy grid.</summary>
    Private Shared Sub SelectBelegRow(ByVal plugIn As GarlaRen.BelegMan, ByVal pnr As String)
        ' Clearing first leaves only this row selected for the menu command that follows.
        plugIn.dgBeleg.ClearSelection()
        Dim row As DataGridViewRow = plugIn.dgBeleg.Rows.Cast(Of DataGridViewRow)().First(Function(r) CType(r.DataBoundItem, DataRowView)("PNR").ToString() = pnr)
        ' CurrentCell must be a visible cell, hence the first visible one. Making the row current
        ' before marking it selected keeps the current row and the selection on the same person.
        plugIn.dgBeleg.CurrentCell = row.Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible)
        row.Selected = True
    End Sub

    ''' <summary>
    ''' The condition is pasted into the SQL as it stands, so callers pass a complete predicate such
    ''' as "PNR = '0000001'". Ordering by ROW_ID lets tests index the result: they expect an
    ''' existing row at index 0 and a newly added one at index 1.
    ''' </summary>
    Private Shared Function Rows(ByVal ds As TORTERIODataSource, ByVal where As String) As DataTable
        Return ds.RunQuery("SELECT * FROM T_FM_BELEGPERS WHERE " & where & " ORDER BY ROW_ID")
    End Function

    ''' <summary>
    ''' PerformClick runs the save handler at once; DoEvents then lets posted UI work run before the
    ''' asserts look for the editor or the grid.
    ''' </summary>
    Private Shared Sub Save(ByVal edit As GarlaRen.ucMit)
        edit.cmdSave.PerformClick()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub EditEmployeeSavesSubDepartmentFunctionAndRemark()
        ' Each test starts from Reset and MakeSite, so it works on its own data. Max (0000001),
        ' Eva (0000002) and Nina (0000003) used below are people of that site.
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        ' An extra employee (type 20) whose person record the editor rewrites.
        TestHost.Insert(ds, "T_FMS_PERSON", "PNR", "9000001", "DVERNR", "1", "IDENT", "alt", "FNAM", "Neuer", "VNAM", "Gast", "DSTNRK", "4711", "DSTNRZK", "4711", "PersType", 20)
        ' The occupancy row at desk 1-2 carries the IDENT "Neuer Gast", while the person record
        ' 9000001 says "alt"; the end of the test expects the record to take the row's name.
        TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 2, "ABT_ID", 1, "PNR", "9000001", "DVERNR", "1", "IDENT", "Neuer Gast", "APFREI", False,
                        "RAUMNR", 1, "DESK", 2, "RKV_ID", TestHost.ObjId, "RKV_LEN", 10)
        Dim plugIn As GarlaRen.BelegMan = OpenDepartment(ds)

        ' "Mitarbeiter bearbeiten..." on Max's row of the occupancy grid.
        SelectBelegRow(plugIn, "0000001")
        ' The command works on the grid row chosen by SelectBelegRow and puts the editor into
        ' splMain.Panel2, where Editor finds it.
        plugIn.mnuEditMit.PerformClick()
        Application.DoEvents()
        Dim edit As GarlaRen.ucMit = Editor(plugIn)
        ' "1-1" is Max's RAUMNR-DESK. The button text "Speichern" marks editing an existing row,
        ' as opposed to "Anlegen" for creating one.
        Assert.Equal("1-1", edit.lblPlatzNr.Text)
        Assert.Equal("Speichern", edit.cmdSave.Text)
        edit.txtUAbt.Text = "Kostenrechnung"
        edit.txtFunktion.Text = "Leitung"
        edit.txtBemerkung.Text = "Teilzeit"
        Save(edit)

        ' TestHost.Messages collects the texts the plug-in showed, which is how the tests see
        ' success and questions.
        Assert.Contains("Mitarbeiter wurde erfolgreich geändert!", TestHost.Messages)
        Dim row As DataRow = Rows(ds, "PNR = '0000001'").Rows(0)
        Assert.Equal({"Kostenrechnung", "Leitung", "Teilzeit"}, {row("UABTEILUNG").ToString(), row("FUNKTION").ToString(), row("BEMERKUNG").ToString()})
        ' Saving replaces the editor by the occupancy panel. The grid's own DataTable already
        ' holds the new sub-department without the department being chosen again.
        Assert.Null(Editor(plugIn))
        Assert.True(plugIn.panBeleg.Visible)
        Assert.Equal("Kostenrechnung", CType(plugIn.dgBeleg.DataSource, DataTable).Select("PNR = '0000001'")(0)("UABTEILUNG"))

        ' A click in the person list opens the extra employee; saving rewrites the name of the person record.
        ClickPerson(plugIn, "alt")
        ' The person list shows the person record's IDENT "alt", while the row at desk 1-2 is what
        ' opens in the editor.
        Assert.Equal("1-2", Editor(plugIn).lblPlatzNr.Text)
        Save(Editor(plugIn))
        ' Saving with no field changed still writes the row's IDENT into the person record of this
        ' extra employee.
        Assert.Equal("Neuer Gast", TestHost.Scalar(ds, "SELECT IDENT FROM T_FMS_PERSON WHERE PNR = '9000001'"))
    End Sub

    <Fact>
    Public Sub CreatesTheRowOfAPersonWithoutOne()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Dim plugIn As GarlaRen.BelegMan = OpenDepartment(ds)

        ' Nina has a person record but no occupancy row in this department, so the click opens the
        ' editor in create mode.
        ClickPerson(plugIn, "Neu, Nina")
        Dim edit As GarlaRen.ucMit = Editor(plugIn)
        ' The PNR comes from the person record, and the button reads "Anlegen" because a row is to
        ' be created.
        Assert.Equal("0000003", edit.lblPNR.Text)
        Assert.Equal("Anlegen", edit.cmdSave.Text)
        edit.txtUAbt.Text = "Buchhaltung"
        edit.txtFunktion.Text = "Sachbearbeitung"
        Save(edit)

        Assert.Contains("Mitarbeiter wurde erfolgreich angelegt!", TestHost.Messages)
        Dim created As DataTable = Rows(ds, "PNR = '0000003'")
        Assert.Equal(1, created.Rows.Count)
        Dim row As DataRow = created.Rows(0)
        ' The created row gets department 1, version 2 and the site's object. RAUMNR 0 and DESK 0
        ' mean that no desk is assigned, and APFREI False means that the row is occupied. The
        ' IDENT is the name as the list shows it.
        Assert.Equal({"1", "2", "Neu, Nina", "Buchhaltung", "Sachbearbeitung", "0", "0", TestHost.ObjId, "False"},
                     {row("ABT_ID").ToString(), row("VERSION_ID").ToString(), row("IDENT").ToString(), row("UABTEILUNG").ToString(),
                      row("FUNKTION").ToString(), row("RAUMNR").ToString(), row("DESK").ToString(), row("RKV_ID").ToString(), row("APFREI").ToString()})
        ' The grid shows the new employee once the editor has closed.
        Assert.Null(Editor(plugIn))
        ' Select on the grid's table returns exactly one row for Nina, so the new row appears
        ' once.
        Assert.Single(CType(plugIn.dgBeleg.DataSource, DataTable).Select("PNR = '0000003'"))
    End Sub

    <Fact>
    Public Sub PersonWithADeskInAnotherRoomIsAskedBeforeItIsReleased()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        ' A second department (ID 2) lets Otto's desk lie outside department 1, which
        ' OpenDepartment chooses.
        TestHost.Insert(ds, "T_FM_ABTEILUNG", "ID", 2, "NAME", "Einkauf", "NAME_KURZ", "EK", "NAME_LANG", "Einkauf", "KOPF", 1, "RKV_ID", TestHost.ObjId)
        ' Otto (no family name in the personnel data) shares desk 1-2 with a free row, in the other department.
        TestHost.Insert(ds, "T_FMS_PERSON", "PNR", "0000004", "DVERNR", "1", "IDENT", "Otto", "VNAM", "Otto", "DSTNRK", "4711", "DSTNRZK", "4711", "PersType", 10)
        ' Two rows share desk 1-2 in department 2: Otto's taken row (APFREI False) and a free row
        ' with PNR 0000000 (APFREI True).
        For Each desk In {Tuple.Create("0000004", False), Tuple.Create("0000000", True)}
            TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 2, "ABT_ID", 2, "PNR", desk.Item1, "DVERNR", "1", "IDENT", "Otto", "APFREI", desk.Item2,
                            "RAUMNR", 1, "DESK", 2, "RKV_ID", TestHost.ObjId, "RKV_LEN", 10)
        Next
        Dim plugIn As GarlaRen.BelegMan = OpenDepartment(ds)

        ' No keeps the desk, and no editor opens.
        TestHost.Answers.Enqueue(DialogResult.No)
        ' The queued No answers the question this click raises.
        ClickPerson(plugIn, "Otto")
        Assert.Contains("Die Person hat bereits einen Arbeitsplatz in einem anderen Raum. Wollen Sie diesen Arbeitsplatz löschen?", TestHost.Messages)
        Assert.Null(Editor(plugIn))
        ' After No, Otto's row is still there.
        Assert.Equal(1, Rows(ds, "PNR = '0000004'").Rows.Count)

        ' Yes: the shared desk 1-2 is left entirely (the row is deleted), and the editor opens to create the row.
        ClickPerson(plugIn, "Otto")
        ' With the answer queue now empty, the second click's question goes ahead as on Yes.
        ' Otto's row is deleted, and the single row left at 1-2 is the free one inserted above.
        Assert.Equal(0, Rows(ds, "PNR = '0000004'").Rows.Count)
        Assert.Equal(1, Rows(ds, "RAUMNR = 1 AND DESK = 2").Rows.Count)
        ' With his old desk gone, Otto has no row, so the editor opens in create mode.
        Assert.Equal("Anlegen", Editor(plugIn).cmdSave.Text)
    End Sub

    <Fact>
    Public Sub BestandQuestionAboutOtherSitesCancelsOrReleasesTheOtherDesk()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        ' Nina already sits at desk 5-1 of another object in the Bestand version.
        TestHost.Insert(ds, "T_FM_BELEGPERS", "VERSION_ID", 2, "ABT_ID", 1, "PNR", "0000003", "DVERNR", "1", "IDENT", "Neu, Nina", "APFREI", False,
                        "RAUMNR", 5, "DESK", 1, "RKV_ID", "900001-002", "RKV_LEN", 10)
        Dim plugIn As GarlaRen.BelegMan = OpenDepartment(ds)
        ClickPerson(plugIn, "Neu, Nina")
        Dim edit As GarlaRen.ucMit = Editor(plugIn)

        ' Cancel saves nothing and keeps the editor open.
        TestHost.Answers.Enqueue(DialogResult.Cancel)
        Save(edit)
        ' Single checks that the question was shown exactly once. It names the person and the
        ' other desk as RAUMNR-DESK.
        Dim question As String = TestHost.Messages.Single(Function(m) m.StartsWith("Mitarbeiter ist bereits bei einer anderen Liegenschaft / Objekt zugewiesen."))
        Assert.Contains("PNR: 0000003, NAME: Neu, Nina", question)
        Assert.Contains("RAUMNR-DESK: 5-1", question)
        Assert.Equal(1, Rows(ds, "PNR = '0000003'").Rows.Count)
        ' Cancel leaves the same editor instance in place, so the user can still save or leave.
        Assert.Same(edit, Editor(plugIn))

        ' Yes makes the other desk free and creates the row here.
        Save(edit)
        ' The second save finds no queued answer and goes ahead as on Yes. In ROW_ID order, the
        ' old row at 5-1 is now free and the new row lies at this object with RAUMNR 0 and APFREI
        ' False.
        Dim nina As DataTable = Rows(ds, "PNR = '0000003'")
        Assert.Equal(2, nina.Rows.Count)
        Assert.True(CBool(nina.Rows(0)("APFREI")))
        Assert.Equal({TestHost.ObjId, "0", "False"}, {nina.Rows(1)("RKV_ID").ToString(), nina.Rows(1)("RAUMNR").ToString(), nina.Rows(1)("APFREI").ToString()})
    End Sub

    <Fact>
    Public Sub RemovesAndDuplicatesAnEmployeeAfterConfirmation()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Dim plugIn As GarlaRen.BelegMan = OpenDepartment(ds)
        ' Max's row at desk 1-1 is opened through the grid's context-menu command.
        SelectBelegRow(plugIn, "0000001")
        plugIn.mnuEditMit.PerformClick()
        Application.DoEvents()
        Dim edit As GarlaRen.ucMit = Editor(plugIn)

        ' Duplicate: No does nothing, Yes adds a second row of Max in the department without a room.
        TestHost.Answers.Enqueue(DialogResult.No)
        ' The queued No turns down the duplicate question, so nothing is added.
        edit.cmdDuplicate.PerformClick()
        Assert.Equal(1, Rows(ds, "PNR = '0000001'").Rows.Count)
        ' This time no answer is queued, and the duplicate goes ahead.
        edit.cmdDuplicate.PerformClick()
        Assert.Contains("Wollen Sie diesen Mitarbeiter wirklich duplizieren?", TestHost.Messages)
        Dim max As DataTable = Rows(ds, "PNR = '0000001'")
        Assert.Equal(2, max.Rows.Count)
        ' The copy at index 1 keeps the name but has RAUMNR 0 and DESK 0, that is no room.
        Assert.Equal({"Muster, Max", "0", "0"}, {max.Rows(1)("IDENT").ToString(), max.Rows(1)("RAUMNR").ToString(), max.Rows(1)("DESK").ToString()})

        ' Remove: No keeps the desk, Yes makes desk 1-1 free.
        TestHost.Answers.Enqueue(DialogResult.No)
        ' No keeps the desk taken.
        edit.cmdDelete.PerformClick()
        ' The RAUMNR = 1 filter leaves out the duplicate at room 0, so Rows(0) is Max's desk row.
        Assert.False(CBool(Rows(ds, "PNR = '0000001' AND RAUMNR = 1").Rows(0)("APFREI")))
        ' Without a queued answer, the removal goes ahead.
        edit.cmdDelete.PerformClick()
        Assert.Contains("Mitarbeiter wurde erfolgreich entfernt!", TestHost.Messages)
        ' Removing frees the desk row (APFREI True) instead of deleting it.
        Assert.True(CBool(Rows(ds, "PNR = '0000001' AND RAUMNR = 1").Rows(0)("APFREI")))
        ' The editor's place label falls back to 0-0.
        Assert.Equal("0-0", edit.lblPlatzNr.Text)
    End Sub

    <Fact>
    Public Sub ExtraEmployeeAndTrainingPlaceGetTheNextExtraNumbers()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Dim plugIn As GarlaRen.BelegMan = OpenDepartment(ds)

        ' "Zusätzlicher Mitarbeiter..." (row 2): the first extra number, the typed name.
        ClickPerson(plugIn, Nothing, 2)
        ' Row 2 of the person list is "Zusätzlicher Mitarbeiter...". No PNR starting with 90
        ' exists yet, and the first extra number shown is 9000001.
        Dim edit As GarlaRen.ucMit = Editor(plugIn)
        Assert.Equal("9000001", edit.lblPNR.Text)
        ' FNAM and txtMitarbeiter become the record's FNAM and VNAM; the IDENT joins them as
        ' "Neuer Gast".
        edit.txtFNAM.Text = "Neuer"
        edit.txtMitarbeiter.Text = "Gast"
        edit.txtUAbt.Text = "Team"
        edit.txtFunktion.Text = "Aushilfe"
        Save(edit)

        ' "Zusätzlicher Ausbildungsplatz..." (row 1): the next number, the fixed name.
        ClickPerson(plugIn, Nothing, 1)
        ' Row 1 is "Zusätzlicher Ausbildungsplatz...", and the number goes on to 9000002.
        edit = Editor(plugIn)
        Assert.Equal("9000002", edit.lblPNR.Text)
        ' The name of a training place cannot be typed; it is saved as FNAM "zusätzlicher" and
        ' VNAM "Ausbildungsplatz".
        Assert.True(edit.txtMitarbeiter.ReadOnly)
        Save(edit)

        Assert.Equal(2, TestHost.Messages.Where(Function(m) m = "Mitarbeiter wurde erfolgreich angelegt!").Count())
        Dim persons As DataTable = ds.RunQuery("SELECT * FROM T_FMS_PERSON WHERE PNR LIKE '90%' ORDER BY PNR")
        ' Both records get DVERNR 1, DSTNRK 4711 and PersType 20, the same values as the extra
        ' employee inserted by hand in the first test.
        Assert.Equal({"9000001|1|Neuer Gast|Neuer|Gast|4711|20", "9000002|1|zusätzlicher Ausbildungsplatz|zusätzlicher|Ausbildungsplatz|4711|20"},
                     persons.Rows.Cast(Of DataRow)().Select(Function(p) String.Join("|", p("PNR"), p("DVERNR"), p("IDENT"), p("FNAM"), p("VNAM"), p("DSTNRK"), p("PersType"))).ToArray())
        Dim rowsNew As DataTable = Rows(ds, "PNR LIKE '90%'")
        ' The training place is saved with an empty sub-department and function, and both new rows
        ' start without a room.
        Assert.Equal({"9000001|Neuer Gast|Team|Aushilfe|0", "9000002|zusätzlicher Ausbildungsplatz|||0"},
                     rowsNew.Rows.Cast(Of DataRow)().Select(Function(p) String.Join("|", p("PNR"), p("IDENT"), p("UABTEILUNG"), p("FUNKTION"), p("RAUMNR"))).ToArray())
    End Sub

    <Fact>
    Public Sub ExtraEmployeeWithoutNameIsNotCreated()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Dim plugIn As GarlaRen.BelegMan = OpenDepartment(ds)
        ClickPerson(plugIn, Nothing, 2)
        Dim edit As GarlaRen.ucMit = Editor(plugIn)
        ' Clearing the name makes the save fail the required-field check.
        edit.txtMitarbeiter.Text = ""
        Save(edit)

        ' The check's message is the only text shown; no success message follows.
        Assert.Equal({"Name, Unterabteilung und Funktion des Mitarbeiters müssen ausgefüllt werden!"}, TestHost.Messages.ToArray())
        ' count(*) comes back as a 64-bit integer, hence 0L.
        Assert.Equal(0L, TestHost.Scalar(ds, "SELECT count(*) FROM T_FMS_PERSON WHERE PNR LIKE '90%'"))
        Assert.Equal(0, Rows(ds, "PNR LIKE '90%'").Rows.Count)
        ' After the failed check, the same editor stays open.
        Assert.Same(edit, Editor(plugIn))
    End Sub

    <Fact>
    Public Sub UpdateIPAWritesThePersonnelDataIntoTheMarkedVersions()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        ' Max changed his name; Eva has left.
        ds.ExcecuteNonQuery("UPDATE T_FMS_PERSON SET FNAM = 'Mustermann', IDENT = 'Mustermann, Max' WHERE PNR = '0000001'")
        ds.ExcecuteNonQuery("UPDATE T_FMS_PERSON SET AUSDAT = '01.01.2020' WHERE PNR = '0000002'")
        ' The detail version also covers a second object; that part is deleted while the plug-in is open.
        TestHost.Insert(ds, "T_FM_VERSION", "NAME", "Detail Bestand", "VERSION", 1, "BER_ID", 2, "RKV_ID", "900001-002", "BESTAND", True)
        Dim plugIn As GarlaRen.BelegMan = OpenDepartment(ds)
        ' The version is deleted after the plug-in has read it. The dialog still lists its object,
        ' without a version name and marked "Nein".
        ds.ExcecuteNonQuery("DELETE FROM T_FM_VERSION WHERE ID = 3")

        Dim listed As String() = Nothing
        Dim started As Boolean = False
        ' The hook runs for the forms the host shows, and started makes it act on the first
        ' FUpdateIPA only. BeginInvoke posts the click and the close to the dialog's message
        ' queue, so they run once the dialog processes messages, not inside the hook.
        TestHost.OnDialog = Sub(f As Form)
                                Dim dialog As GarlaRen.FUpdateIPA = TryCast(f, GarlaRen.FUpdateIPA)
                                If dialog Is Nothing OrElse started Then Return
                                started = True
                                ' Each list item is flattened to its sub-item texts joined by "|".
                                listed = dialog.lstVersion.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))).ToArray()
                                dialog.BeginInvoke(Sub()
                                                       dialog.cmdUpdate.PerformClick()
                                                       dialog.Close()
                                                   End Sub)
                            End Sub
        ' FindControl looks up the button by the name "cmdReserve"; clicking it shows FUpdateIPA.
        TestHost.FindControl(Of Button)(plugIn, "cmdReserve").PerformClick()

        Assert.Equal({TestHost.ObjId & "|Detail Bestand (Bestand)|Ja", "900001-002||Nein"}, listed)
        ' The two updated entries are the rows of Max and Eva.
        Assert.Contains("Update erfolgreich durchgeführt!" & vbCrLf & "Es wurden 2 Einträge aktualisiert!", TestHost.Messages)
        Dim max As DataRow = Rows(ds, "PNR = '0000001'").Rows(0)
        ' The update writes "Mustermann, Max" into the row as "Mustermann; Max" and fills IPA_PNR
        ' with the PNR.
        Assert.Equal({"Mustermann", "Mustermann; Max", "0000001"}, {max("FNAM").ToString(), max("IDENT").ToString(), max("IPA_PNR").ToString()})
        ' Eva has a leaving date (AUSDAT), and her IPA_PNR becomes a single space.
        Assert.Equal(" ", Rows(ds, "PNR = '0000002'").Rows(0)("IPA_PNR"))
    End Sub

    <Fact>
    Public Sub UpdateIPAWithoutVersionsSaysSo()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        ' Deleting every version with BER_ID 2 leaves the site without detail versions.
        ds.ExcecuteNonQuery("DELETE FROM T_FM_VERSION WHERE BER_ID = 2")
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        Dim updateEnabled As Boolean = True
        TestHost.OnDialog = Sub(f As Form)
                                Dim dialog As GarlaRen.FUpdateIPA = TryCast(f, GarlaRen.FUpdateIPA)
                                If dialog Is Nothing Then Return
                                ' The button state is read before the dialog is closed, because
                                ' nothing can be read from it afterwards.
                                updateEnabled = dialog.cmdUpdate.Enabled
                                dialog.Close()
                            End Sub
        TestHost.FindControl(Of Button)(plugIn, "cmdReserve").PerformClick()

        Assert.Contains("Es wurden noch keine Versionen angelegt!", TestHost.Messages)
        Assert.False(updateEnabled)
    End Sub

    <Fact>
    Public Sub FindPersonOpensTheFinderAndKeepsTheButtonDisabledUntilItCloses()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)

        plugIn.cmdFindPerson.PerformClick()
        Application.DoEvents()
        ' Single checks that exactly one finder form is open.
        Dim finder As Form = Application.OpenForms.OfType(Of TORTERIO.BLL.Forms.FIPAFindPers)().Single()
        Assert.True(finder.Visible)
        ' The button stays disabled while the finder is open, which keeps a second finder from
        ' being started.
        Assert.False(plugIn.cmdFindPerson.Enabled)

        finder.Close()
        Application.DoEvents()
        ' Closing the finder enables the button again once its events have run.
        Assert.True(plugIn.cmdFindPerson.Enabled)
    End Sub

    <Fact>
    Public Sub ShowInPersonaldatenverwaltungHandsTheSelectedPersonToTheHost()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        ' Both the person record and the occupancy row get DVERNR 3, so the value handed over can
        ' be traced to them.
        ds.ExcecuteNonQuery("UPDATE T_FMS_PERSON SET DVERNR = '3' WHERE PNR = '0000002'")
        ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET DVERNR = '3' WHERE PNR = '0000002'")
        Dim plugIn As GarlaRen.BelegMan = OpenDepartment(ds)

        SelectBelegRow(plugIn, "0000002")
        plugIn.mnuTextPersonaldatenverwaltung.PerformClick()

        ' The switch stub records the last values handed over. LastAusgetreten is empty because
        ' this test sets no leaving date for Eva.
        Assert.Equal({"0000002", "3", ""}, {PlugInManager.PluginSwitch.LastPnr, PlugInManager.PluginSwitch.LastDvernr, PlugInManager.PluginSwitch.LastAusgetreten})
    End Sub

End Class
