' Stand-in for the host's graph document (TORTERIO.TORTERIO2DEngine.TORTERIODocuments.ISHGDocument): it holds the
' drawing's graph objects by name, the selection, grip points, block definitions and layers, a simple model-to-screen
' transform (scale, offset, rotation) and the point command. Rendering is the host's (the example's) job.
Imports TORTERIO.TORTERIOCollections
Imports TORTERIO.TORTERIOGeometrics
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects
Imports TORTERIO.TORTERIO2DEngine.TORTERIOLayers

Namespace TORTERIO.TORTERIO2DEngine.TORTERIODocuments

    ''' <summary>Handler of a draw command that was committed or aborted.</summary>
    Public Delegate Sub CommandCommitAbort(ByVal sender As Object, ByVal e As CommandCommitAbortEventArgs)

    Public Class CommandCommitAbortEventArgs
        Inherits EventArgs

        ''' <summary>The command that ran (e.g. PointId).</summary>
        Public Property CommandText As ISHGDocument.DrawCommands
        ''' <summary>How it ended: Commit or Abort.</summary>
        Public Property RealCommandText As ISHGDocument.DrawCommands
        ''' <summary>What the command produced: the picked TORTERIOPoint for PointId, else Nothing.</summary>
        Public Property CommandObj As Object

        Public Sub New(ByVal commandText As ISHGDocument.DrawCommands, ByVal realCommandText As ISHGDocument.DrawCommands, ByVal commandObj As Object)
            Me.CommandText = commandText
            Me.RealCommandText = realCommandText
            Me.CommandObj = commandObj
        End Sub
    End Class

    ''' <summary>Sent with NotifySubscribers when the view has to be painted again.</summary>
    Public Class RequestRedrawEventArgs
        Inherits EventArgs

        Public Sub New(ByVal reason As String)
        End Sub
    End Class

    ''' <summary>A viewport of the drawing: its rotation (radians) about RotationNullPoint.</summary>
    Public Class ISHAcadViewport
        Public Property Rotation As Double
        Public Property RotationNullPoint As New TORTERIOPoint
    End Class

    ''' <summary>Suspending of the automatic updates (AE), counted; shared by ISHGDocument and XMLDoc.</summary>
    Public MustInherit Class AESuspendable
        Private m_AESuspendCount As Integer

        Public Sub SuspendAE()
            m_AESuspendCount += 1
        End Sub

        Public Sub ResumeAE()
            If m_AESuspendCount > 0 Then m_AESuspendCount -= 1
        End Sub

        Public ReadOnly Property IsAESuspended As Boolean
            Get
                Return m_AESuspendCount > 0
            End Get
        End Property
    End Class

    Public Class ISHGDocument
        Inherits AESuspendable

        Public Enum DrawCommands
            Abort
            Commit
            PointId
        End Enum

        <Flags>
        Public Enum SnapModes
            None = 0
            SnapTo_FG_Line = 1
            SnapTo_TreeSymbol = 2
            SensitiveGrid = 4
        End Enum

        Private ReadOnly m_GraphObjects As New TORTERIOHashArrayList
        Private ReadOnly m_SelectedObjects As New TORTERIOHashArrayList
        Private ReadOnly m_GripPoints As New TORTERIOHashArrayList
        Private ReadOnly m_GeomGroupDefinitions As New TORTERIOHashArrayList
        Private ReadOnly m_LayerManager As New ISHLayerManager
        Private ReadOnly m_CommandHandlers As New List(Of KeyValuePair(Of String, CommandCommitAbort))
        Private m_ActiveCommand As DrawCommands
        Private m_CMDActive As Boolean

        ''' <summary>Raised by NotifySubscribers unless DropNotifySubscribers is set (e may be Nothing).</summary>
        Public Event Changed(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>Raised by NotifySelectionChangedSubscribers.</summary>
        Public Event SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

#Region "Objects"
        ''' <summary>All graph objects, keyed by their Name.</summary>
        Public ReadOnly Property GraphObjects As TORTERIOHashArrayList
            Get
                Return m_GraphObjects
            End Get
        End Property

        Public ReadOnly Property SelectedObjects As TORTERIOHashArrayList
            Get
                Return m_SelectedObjects
            End Get
        End Property

        ''' <summary>Grip points shown for selected objects, keyed by the owner's choice (e.g. name &amp; "ICO_0").</summary>
        Public ReadOnly Property GripPoints As TORTERIOHashArrayList
            Get
                Return m_GripPoints
            End Get
        End Property

        ''' <summary>Block definitions (ISHGGroupDefinition) keyed by block name.</summary>
        Public ReadOnly Property GeomGroupDefinitions As TORTERIOHashArrayList
            Get
                Return m_GeomGroupDefinitions
            End Get
        End Property

        Public ReadOnly Property LayerManager As ISHLayerManager
            Get
                Return m_LayerManager
            End Get
        End Property

        ''' <summary>Adds a script icon at the model point under the name (an object of that name is replaced).</summary>
        Public Function AddScriptIcon(ByVal name As String, ByVal point As TORTERIOPoint) As ISHGScriptIcon
            Dim icon As New ISHGScriptIcon(name)
            icon.X = point.X
            icon.Y = point.Y
            icon.Z = point.Z
            icon.Document = Me
            m_GraphObjects.Add(icon, name)
            Return icon
        End Function

        ''' <summary>
        ''' Adds a closed polyline (a room with GewerkID 49, a desk with 196, ...) under the name. Rooms of the stand-in
        ''' drawing lie on the layer "NETTOFLAECHE" unless another is given.
        ''' </summary>
        Public Function AddPolyLine(ByVal name As String, ByVal points As TORTERIOPoint(), ByVal rkvId As String, ByVal gewerkId As Integer, Optional ByVal layerName As String = "NETTOFLAECHE") As ISHGPolyLine
            Dim poly As New ISHGPolyLine(name, points)
            poly.RKVId = If(rkvId, String.Empty)
            poly.GewerkID = gewerkId
            poly.LayerName = layerName
            poly.Document = Me
            If layerName <> String.Empty AndAlso m_LayerManager.GetLayer(layerName) Is Nothing Then
                m_LayerManager.AddLayer(layerName, "ISH")
            End If
            m_GraphObjects.Add(poly, name)
            Return poly
        End Function

        ''' <summary>
        ''' The graph objects under a screen point, topmost first; gewerkId &gt;= 0 keeps only objects of that trade.
        ''' The stand-in has no hidden or unrelated objects, so filter, visibleOnly and hideNotRelated change nothing.
        ''' </summary>
        Public Function GetGraphElementsByPoint(ByVal screenPoint As PointF, Optional ByVal filter As ArrayList = Nothing, Optional ByVal firstOnly As Boolean = False,
                                                Optional ByVal visibleOnly As Boolean = True, Optional ByVal hideNotRelated As Boolean = True, Optional ByVal gewerkId As Integer = -1) As ArrayList
            Dim result As New ArrayList
            Dim p As New TORTERIOPoint(screenPoint.X, screenPoint.Y)
            For i As Integer = m_GraphObjects.Count - 1 To 0 Step -1
                Dim obj As ISHGBase = TryCast(m_GraphObjects(i), ISHGBase)
                If obj Is Nothing Then Continue For
                If gewerkId >= 0 AndAlso obj.GewerkID <> gewerkId Then Continue For
                If obj.PointInObject(p) Then
                    result.Add(obj)
                    If firstOnly Then Exit For
                End If
            Next
            Return result
        End Function
#End Region

#Region "Selection"
        Public Sub DeselectObjects()
            For Each obj As ISHGBase In m_SelectedObjects.Cast(Of ISHGBase)().ToList()
                obj.DeselectMe()
            Next
            m_SelectedObjects.Clear()
            NotifySelectionChangedSubscribers()
        End Sub

        Public Sub NotifySelectionChangedSubscribers()
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub
#End Region

#Region "Notifications"
        ''' <summary>While True, NotifySubscribers sends nothing.</summary>
        Public Property DropNotifySubscribers As Boolean

        Public Sub NotifySubscribers(ByVal sender As Object, ByVal e As EventArgs)
            If DropNotifySubscribers Then Return
            RaiseEvent Changed(If(sender, Me), e)
        End Sub
#End Region

#Region "Commands"
        ''' <summary>True while a draw command (e.g. picking a point) waits for the user.</summary>
        Public ReadOnly Property CMDActive As Boolean
            Get
                Return m_CMDActive
            End Get
        End Property

        ''' <summary>PointId starts picking a point; Abort ends a running command; Commit ends it without a point.</summary>
        Public Sub ExcecuteCmd(ByVal cmd As DrawCommands)
            Select Case cmd
                Case DrawCommands.PointId
                    m_ActiveCommand = cmd
                    m_CMDActive = True
                Case Else
                    If m_CMDActive Then EndCommand(cmd, Nothing)
            End Select
        End Sub

        ''' <summary>The host's side of a point command: the user picked this model point.</summary>
        Public Sub CommitPointCommand(ByVal point As TORTERIOPoint)
            If m_CMDActive AndAlso m_ActiveCommand = DrawCommands.PointId Then
                EndCommand(DrawCommands.Commit, point)
            End If
        End Sub

        Private Sub EndCommand(ByVal how As DrawCommands, ByVal result As Object)
            m_CMDActive = False
            Dim e As New CommandCommitAbortEventArgs(m_ActiveCommand, how, result)
            For Each h As KeyValuePair(Of String, CommandCommitAbort) In m_CommandHandlers.ToList()
                h.Value.Invoke(Me, e)
            Next
        End Sub

        Public Sub AddEventHandler(ByVal key As String, ByVal handler As CommandCommitAbort)
            m_CommandHandlers.Add(New KeyValuePair(Of String, CommandCommitAbort)(key, handler))
        End Sub

        Public Function ExistEventHandler(ByVal key As String) As Boolean
            Return m_CommandHandlers.Any(Function(h) String.Equals(h.Key, key))
        End Function
#End Region

#Region "View and transform"
        ''' <summary>Pixels per model unit.</summary>
        Public Property Scale As Double = 1.0
        ''' <summary>Screen position (pixels) of the model origin.</summary>
        Public Property OffsetX As Double
        Public Property OffsetY As Double
        ''' <summary>View rotation in radians; the drawing turns clockwise on screen by it.</summary>
        Public Property Rotation As Double
        Public Property SnapMode As SnapModes
        Public Property GridSpacing As Double = 1.0
        Public Property GridBasePoint As New TORTERIOPoint
        ''' <summary>The Graphics the host currently paints with.</summary>
        Public Property Graph As Graphics

        Public Function TransformPoint(ByVal point As TORTERIOPoint) As PointF
            Dim c As Double = System.Math.Cos(Rotation), s As Double = System.Math.Sin(Rotation)
            Dim xr As Double = point.X * c + point.Y * s
            Dim yr As Double = -point.X * s + point.Y * c
            Return New PointF(CSng(OffsetX + xr * Scale), CSng(OffsetY - yr * Scale))
        End Function

        Public Function TransformPoint(ByVal obj As ISHGBase) As PointF
            Return TransformPoint(New TORTERIOPoint(obj.X, obj.Y))
        End Function

        Public Function TransformPoints(ByVal points As IEnumerable(Of TORTERIOPoint)) As PointF()
            If points Is Nothing Then Return Nothing
            Return points.Select(Function(p) TransformPoint(p)).ToArray()
        End Function

        ''' <summary>The same as TransformPoint: the stand-in's transform always includes the rotation.</summary>
        Public Function TransformPointWithRotation(ByVal point As TORTERIOPoint) As PointF
            Return TransformPoint(point)
        End Function

        Public Function TransformPointWithRotation(ByVal obj As ISHGBase) As PointF
            Return TransformPoint(obj)
        End Function

        ''' <summary>Screen pixels to model point.</summary>
        Public Function TransformPointCAD(ByVal screenPoint As PointF) As TORTERIOPoint
            Dim xr As Double = (screenPoint.X - OffsetX) / Scale
            Dim yr As Double = (OffsetY - screenPoint.Y) / Scale
            Dim c As Double = System.Math.Cos(Rotation), s As Double = System.Math.Sin(Rotation)
            Return New TORTERIOPoint(xr * c - yr * s, xr * s + yr * c)
        End Function

        Public Function TransformPointCAD_WithRotation(ByVal screenPoint As PointF) As TORTERIOPoint
            Return TransformPointCAD(screenPoint)
        End Function

        ''' <summary>Model length to pixels.</summary>
        Public Function TransformDist2d(ByVal dist As Double) As Double
            Return dist * Scale
        End Function

        ''' <summary>The pixel distance between two screen points in model units, per axis (X and Y, both positive).</summary>
        Public Function TransformDist2d(ByVal p1 As Point, ByVal p2 As Point) As PointF
            Return New PointF(CSng(System.Math.Abs(p2.X - p1.X) / Scale), CSng(System.Math.Abs(p2.Y - p1.Y) / Scale))
        End Function
#End Region

    End Class
End Namespace
