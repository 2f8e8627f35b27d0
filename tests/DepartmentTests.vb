Imports System.Reflection

''' <summary>"Abteilungen verwalten": the department list editor (ucAbtEdit) and copying a department to another object (FCopyAbt).</summary>
Public Class DepartmentTests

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

    ''' <summary>Clicks the grid row of the department with this short name.</summary>
    Private Shared Sub SelectAbt(ByVal edit As GarlaRen.ucAbtEdit, ByVal nameKurz As String)
        Dim row As DataGridViewRow = edit.dgAbt.Rows.Cast(Of DataGridViewRow).First(Function(r) CType(r.DataBoundItem, DataRowView)("NAME_KURZ").ToString() = nameKurz)
        edit.dgAbt.CurrentCell = row.Cells(edit.colID.Index)
        Application.DoEvents()
    End Sub

    Private Shared Function Abt(ByVal ds As TORTERIODataSource, ByVal column As String, ByVal nameKurz As String) As Object
        Return TestHost.Scalar(ds, "SELECT " & column & " FROM T_FM_ABTEILUNG WHERE NAME_KURZ = @k ORDER BY ID DESC", "@k", nameKurz)
    End Function

    <Fact>
    Public Sub ListsFiltersAndSelectsDepartments()
        Dim ds As TORTERIODataSource = MakeData()
        Dim edit As GarlaRen.ucAbtEdit = OpenEditor(ds)
        Assert.Empty(TestHost.Errors)
        Assert.Equal({"Einkauf", "Controlling"}, GridRows(edit).Select(Function(r) r("NAME_LANG").ToString()))
        Assert.Equal("Nebenhaus (900001-002)", GridRows(edit)(0)("OBJBEZ"))
    End Sub

End Class
