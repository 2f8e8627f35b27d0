''' <summary>
''' The host's part, as the example and the tests do it: the data source of the active project, the signed-in user,
''' the drawing of one site built from the database's room and desk rows, and the plug-in started in a container form.
''' Layout of the drawing: the rooms of a floor lie side by side as squares of side Sqrt(FLAECHE) metres from x=0, y=0
''' with 1 m gaps, the floors of an object are stacked 20 m apart in y, the objects 100 m apart in x.
''' </summary>
Public Class DemoHost

    Public Const DataSourceName As String = "DRARALIO_SQLServer"
    Public Const PlanFile As String = "Plan.dwf.ish.xml"

    ''' <summary>
    ''' The active project's default data source, which the drawing is built from. The plug-in itself looks for the
    ''' one named DataSourceName and shows "Datenquellen nicht vorhanden!" without it.
    ''' </summary>
    Public Shared Function OpenDataSource() As TORTERIODataSource
        Return XMLProject.ActiveProject.DefaultDataSource
    End Function

    ''' <summary>Builds the drawing of a site: rooms (GewerkID 49) with their RKV id and area, desks (GewerkID 196).</summary>
    Public Shared Function BuildDrawing(ByVal ds As TORTERIODataSource, ByVal liegId As String) As XMLDoc
        Dim doc As New XMLDoc(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PlanFile))
        Dim rooms As DataTable = ds.RunQuery("SELECT RKV_ID, FLAECHE FROM QRR_RAUM WHERE RKV_ID LIKE @lieg ORDER BY RKV_ID",
                                             ds.GetNewParameter("@lieg", liegId & "-%"))
        Dim floorX As New Dictionary(Of String, Double)
        Dim floorY As New Dictionary(Of String, Double)
        Dim objects As New List(Of String)
        Dim corners As New Dictionary(Of String, TORTERIOPoint)
        For Each row As DataRow In rooms.Rows
            Dim rkvId As String = row("RKV_ID").ToString()
            Dim objId As String = rkvId.Substring(0, 10)
            Dim floorId As String = rkvId.Substring(0, 14)
            If Not objects.Contains(objId) Then objects.Add(objId)
            If Not floorX.ContainsKey(floorId) Then
                floorX(floorId) = 0
                floorY(floorId) = 20 * floorY.Keys.Where(Function(f) f.StartsWith(objId)).Count()
            End If
            Dim side As Double = Math.Sqrt(CDbl(row("FLAECHE")))
            Dim x As Double = 100 * objects.IndexOf(objId) + floorX(floorId)
            Dim y As Double = floorY(floorId)
            doc.GraphDoc.AddPolyLine(rkvId, Square(x, y, side), rkvId, 49)
            corners(rkvId) = New TORTERIOPoint(x, y)
            floorX(floorId) += side + 1
        Next
        Dim desks As DataTable = ds.RunQuery("SELECT RKV_ID, ZU_RAUM_ID FROM QRR_ARBEITSPLATZ WHERE ZU_RAUM_ID LIKE @lieg ORDER BY RKV_ID",
                                             ds.GetNewParameter("@lieg", liegId & "-%"))
        Dim deskCount As New Dictionary(Of String, Integer)
        For Each row As DataRow In desks.Rows
            Dim roomId As String = row("ZU_RAUM_ID").ToString()
            If Not corners.ContainsKey(roomId) Then Continue For
            Dim n As Integer = If(deskCount.ContainsKey(roomId), deskCount(roomId), 0)
            deskCount(roomId) = n + 1
            Dim corner As TORTERIOPoint = corners(roomId)
            doc.GraphDoc.AddPolyLine(row("RKV_ID").ToString(), Square(corner.X + 0.5 + 1.5 * n, corner.Y + 0.5, 1), row("RKV_ID").ToString(), 196, "ARBEITSPLATZ")
        Next
        XMLDoc.MainXMLDoc = doc
        XMLDoc.CurrentXMLDoc = doc
        Return doc
    End Function

    Private Shared Function Square(ByVal x As Double, ByVal y As Double, ByVal side As Double) As TORTERIOPoint()
        Return {New TORTERIOPoint(x, y), New TORTERIOPoint(x + side, y), New TORTERIOPoint(x + side, y + side), New TORTERIOPoint(x, y + side), New TORTERIOPoint(x, y)}
    End Function

    ''' <summary>
    ''' Starts the plug-in as the host does: the plug-in manager, the service entry (IPlugIn) with InitializePlugIn,
    ''' then BelegMan in the container form. The control loads when the form shows it.
    ''' </summary>
    Public Shared Function StartPlugIn(ByVal container As Form, ByVal doc As XMLDoc) As GarlaRen.BelegMan
        PlugInManager.Instance = New PlugInManager()
        Dim service As New GarlaRen.BelMan_Service()
        service.InitializePlugIn(doc.GraphDoc, doc)
        Dim menu As New MenuStrip()
        container.Controls.Add(menu)
        container.MainMenuStrip = menu
        Dim plugIn As New GarlaRen.BelegMan()
        plugIn.ContainerForm = container
        plugIn.ContainerFormMenu = menu
        plugIn.PlugInManager = PlugInManager.Instance
        plugIn.Dock = DockStyle.Fill
        Return plugIn
    End Function

    ''' <summary>Makes the given rooms the drawing's selection and tells the plug-in, as the host does.</summary>
    Public Shared Sub SelectRooms(ByVal doc As XMLDoc, ByVal plugIn As GarlaRen.BelegMan, ByVal rkvIds As IEnumerable(Of String))
        doc.GraphDoc.DeselectObjects()
        For Each rkvId As String In rkvIds
            CType(doc.GraphDoc.GraphObjects(rkvId), ISHGBase).SelectMe(True)
        Next
        plugIn.SelectedGraphElementsChanged(doc.GraphDoc.SelectedObjects)
    End Sub

End Class
