Imports System.Reflection

''' <summary>
''' The employee jobs of BelegMan: the editor ucMit (edit, create, remove, duplicate), extra employee and training
''' place, the IPA update FUpdateIPA, the host's person finder and the switch to the Personaldatenverwaltung.
''' </summary>
Public Class EmployeeTests

    ''' <summary>The test site in BelegMan with the department "Controlling" chosen.</summary>
    Private Shared Function OpenDepartment(ByVal ds As TORTERIODataSource) As GarlaRen.BelegMan
        Dim plugIn As GarlaRen.BelegMan = TestHost.ShowPlugIn(ds)
        plugIn.cmbAbteilung.SelectedValue = 1
        Application.DoEvents()
        Return plugIn
    End Function

    ''' <summary>A click on the row of the person list whose IDENT is given (or the row index), as the user makes it.</summary>
    Private Shared Sub ClickPerson(ByVal plugIn As GarlaRen.BelegMan, ByVal ident As String, Optional ByVal rowIndex As Integer = -1)
        Dim grid As DataGridView = plugIn.dgPersList
        If rowIndex < 0 Then
            rowIndex = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CType(r.DataBoundItem, DataRowView)("IDENT").ToString() = ident).Index
        End If
        Dim cell As Drawing.Rectangle = grid.GetCellDisplayRectangle(plugIn.colName.Index, rowIndex, False)
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, cell.X + 5, cell.Y + cell.Height \ 2, 0)
        GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {args})
        Application.DoEvents()
    End Sub

    ''' <summary>The editor BelegMan shows in place of the occupancy grid, Nothing when none is open.</summary>
    Private Shared Function Editor(ByVal plugIn As GarlaRen.BelegMan) As GarlaRen.ucMit
        Return plugIn.splMain.Panel2.Controls.OfType(Of GarlaRen.ucMit)().SingleOrDefault()
    End Function

    ''' <summary>Selects the occupancy grid's row of the person PNR.</summary>
    Private Shared Sub SelectBelegRow(ByVal plugIn As GarlaRen.BelegMan, ByVal pnr As String)
        plugIn.dgBeleg.ClearSelection()
        Dim row As DataGridViewRow = plugIn.dgBeleg.Rows.Cast(Of DataGridViewRow)().First(Function(r) CType(r.DataBoundItem, DataRowView)("PNR").ToString() = pnr)
        plugIn.dgBeleg.CurrentCell = row.Cells(plugIn.dgBeleg.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.Visible).Index)
        row.Selected = True
    End Sub

    Private Shared Function Count(ByVal ds As TORTERIODataSource, ByVal where As String, ByVal ParamArray pairs() As Object) As Integer
        Return CInt(TestHost.Scalar(ds, "SELECT count(*) FROM T_FM_BELEGPERS WHERE " & where, pairs))
    End Function

    <Fact>
    Public Sub EditEmployeeSavesSubDepartmentFunctionAndRemark()
        Dim ds As TORTERIODataSource = TestHost.Reset()
        TestHost.MakeSite(ds)
        Dim plugIn As GarlaRen.BelegMan = OpenDepartment(ds)

        ' "Mitarbeiter bearbeiten..." on Max's row of the occupancy grid.
        SelectBelegRow(plugIn, "0000001")
        plugIn.mnuEditMit.PerformClick()
        Application.DoEvents()
        Dim edit As GarlaRen.ucMit = Editor(plugIn)
        Assert.Equal("1-1", edit.lblPlatzNr.Text)
        Assert.Equal("Speichern", edit.cmdSave.Text)
        edit.txtUAbt.Text = "Kostenrechnung"
        edit.txtFunktion.Text = "Leitung"
        edit.txtBemerkung.Text = "Teilzeit"
        edit.cmdSave.PerformClick()
        Application.DoEvents()

        Assert.Contains("Mitarbeiter wurde erfolgreich geändert!", TestHost.Messages)
        Dim row As DataRow = ds.RunQuery("SELECT * FROM T_FM_BELEGPERS WHERE PNR = '0000001'").Rows(0)
        Assert.Equal({"Kostenrechnung", "Leitung", "Teilzeit"}, {row("UABTEILUNG").ToString(), row("FUNKTION").ToString(), row("BEMERKUNG").ToString()})
        Assert.Null(Editor(plugIn))
        Assert.True(plugIn.panBeleg.Visible)

        ' A click on Eva in the person list opens her row in the editor.
        Console.WriteLine("DBG msgs: " & String.Join(" | ", TestHost.Messages) & " err: " & LogHandler.LastError & " rows: " & String.Join(" | ", plugIn.dgPersList.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.DataBoundItem, DataRowView)("IDENT").ToString() & "/" & CType(r.DataBoundItem, DataRowView)("NameSort").ToString())))
        ClickPerson(plugIn, "Beispiel, Eva")
        Console.WriteLine("DBG2 msgs: " & String.Join(" | ", TestHost.Messages) & " err: " & LogHandler.LastError & " " & String.Join(",", plugIn.splMain.Panel2.Controls.Cast(Of Control).Select(Function(c) c.Name & c.GetType().Name)))
        Assert.Equal("2-1", Editor(plugIn).lblPlatzNr.Text)
        Assert.Equal("0000002", Editor(plugIn).lblPNR.Text)
    End Sub

End Class
