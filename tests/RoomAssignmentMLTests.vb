Imports System.Reflection
Imports GarlaRen

''' <summary>The multi-line room assignment (ucRaumZuwML) that BelegMan opens at once while MultiLineRaumZuw is on.</summary>
Public Class RoomAssignmentMLTests

    Private Const Settings As String = "<settings><user id=""1"" name=""test"" mandantId=""1"" />" &
        "<right area=""*"" read=""true"" write=""true"" groupLevel=""100"" />" &
        "<datasource name=""DRARALIO_SQLServer"" default=""true"" connection=""Host=127.0.0.1;Port={PGPORT};Database=garlaren;Username=postgres;Pooling=false"" />" &
        "<property key=""RKVView.BelegMan.MultiLineRaumZuw"" value=""True"" /></settings>"

    Private m_Ds As TORTERIODataSource
    Private m_PlugIn As BelegMan

    ''' <summary>The test site, BelegMan shown and the room assignment it opened at load.</summary>
    Private Function Open(Optional ByVal prepare As Action(Of TORTERIODataSource) = Nothing) As ucRaumZuwML
        m_Ds = TestHost.Reset(Settings)
        TestHost.MakeSite(m_Ds)
        If prepare IsNot Nothing Then prepare(m_Ds)
        m_PlugIn = TestHost.ShowPlugIn(m_Ds)
        Dim uc As ucRaumZuwML = m_PlugIn.splMain.Panel2.Controls.OfType(Of ucRaumZuwML)().Single()
        Application.DoEvents()
        Return uc
    End Function

    Private Shared Function Rows(ByVal uc As ucRaumZuwML) As List(Of DataRowView)
        Return uc.dgRaum.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.DataBoundItem, DataRowView)).ToList()
    End Function

    Private Shared Function RowOf(ByVal uc As ucRaumZuwML, ByVal raumnr As Integer, ByVal desk As Integer) As Integer
        Return Rows(uc).FindIndex(Function(r) CInt(r("RAUMNR")) = raumnr AndAlso CInt(r("DESK")) = desk)
    End Function

    ''' <summary>Calls a protected On... method of a control, as the control does on user input.</summary>
    Private Shared Sub Raise(ByVal ctl As Object, ByVal method As String, ByVal e As EventArgs)
        ctl.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(ctl, {e})
    End Sub

    <Fact>
    Public Sub ListShowsRoomsAndDesksOfTheSite()
        Dim uc As ucRaumZuwML = Open()
        Dim list As List(Of DataRowView) = Rows(uc)
        Assert.Equal(3, list.Count)
    End Sub

End Class
