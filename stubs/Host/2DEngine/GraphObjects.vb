' Stand-in for the host's graph objects (TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects): the common base with
' trade (GewerkID), RKV id, position, rotation (degrees) and selection; closed polylines (rooms, desks), block
' (group) instances, their definitions and attributes, and grip points. Hit tests take screen pixels, as the host
' passes the mouse point.
Imports TORTERIO.TORTERIOGeometrics
Imports TORTERIO.TORTERIO2DEngine.TORTERIODocuments

Namespace TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects

    Public MustInherit Class ISHGBase
        Private m_Selected As Boolean
        Private m_RotateStart As Double

        Public Property Name As String
        Public MustOverride ReadOnly Property GraphObjectType As GraphObjectType
        ''' <summary>Trade of the object: 49 = room, 196 = desk (ObjectKeyProvider.GewerkIds).</summary>
        Public Property GewerkID As Integer
        Public Property RKVId As String = String.Empty
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        ''' <summary>Rotation in degrees, counter-clockwise.</summary>
        Public Property Rotation As Double
        Public Property ScaleX As Double = 1.0
        Public Property ScaleY As Double = 1.0
        Public Property LayerName As String
        ''' <summary>Data hung on the object, e.g. its ISHGraphNode.</summary>
        Public Property AttachedObjects As Object
        Public Property Document As ISHGDocument

        ''' <summary>True between the first RotateDelta and RotateEnd.</summary>
        Public Property InRotate As Boolean

        Public ReadOnly Property Selected As Boolean
            Get
                Return m_Selected
            End Get
        End Property

        Public Sub SetSelection(ByVal value As Boolean)
            m_Selected = value
        End Sub

        ''' <summary>Adds obj to the document's selection; without multiSelect the other selected objects are deselected.</summary>
        Public Sub Add2SelectedObject(ByVal obj As ISHGBase, ByVal notify As Boolean, ByVal multiSelect As Boolean)
            If Document Is Nothing Then Return
            If Not multiSelect Then
                For Each other As ISHGBase In Document.SelectedObjects.Cast(Of ISHGBase)().ToList()
                    If other IsNot obj Then other.DeselectMe()
                Next
            End If
            If Not Document.SelectedObjects.Contains(obj) Then
                Document.SelectedObjects.Add(obj, obj.Name)
            End If
            If notify Then Document.NotifySelectionChangedSubscribers()
        End Sub

        Public Sub RemoveSelectedObject(ByVal obj As ISHGBase, ByVal notify As Boolean)
            If Document Is Nothing Then Return
            Document.SelectedObjects.Remove(obj)
            If notify Then Document.NotifySelectionChangedSubscribers()
        End Sub

        ''' <summary>Selects the object as a click would.</summary>
        Public Overridable Sub SelectMe(Optional ByVal MultiSelect As Boolean = False)
            SetSelection(True)
            Add2SelectedObject(Me, True, MultiSelect)
        End Sub

        Public Overridable Sub DeselectMe()
            SetSelection(False)
            RemoveSelectedObject(Me, False)
        End Sub

        ''' <summary>Hit test at a screen point (pixels).</summary>
        Public Overridable Function PointInObject(ByVal Point As TORTERIOPoint) As Boolean
            Return False
        End Function

        ''' <summary>Turns the object by degree; the rotation at the first call is kept for RotateEnd(True).</summary>
        Public Overridable Sub RotateDelta(ByVal degree As Double)
            If Not InRotate Then
                m_RotateStart = Rotation
                InRotate = True
            End If
            Rotation += degree
        End Sub

        ''' <summary>Ends a rotation; abort turns the object back.</summary>
        Public Overridable Sub RotateEnd(ByVal abort As Boolean)
            If InRotate AndAlso abort Then Rotation = m_RotateStart
            InRotate = False
        End Sub
    End Class

    ''' <summary>A closed outline in model units (a room with GewerkID 49, a desk with 196, ...).</summary>
    Public Class ISHGPolyLine
        Inherits ISHGBase

        Public Property Points As TORTERIOPoint()

        Public Sub New(ByVal name As String, ByVal points As TORTERIOPoint())
            Me.Name = name
            Me.Points = points
        End Sub

        Public Overrides ReadOnly Property GraphObjectType As GraphObjectType
            Get
                Return GraphObjectType.gtPolyline
            End Get
        End Property

        ''' <summary>Enclosed area in square model units.</summary>
        Public ReadOnly Property Area As Double
            Get
                If Points Is Nothing OrElse Points.Length < 3 Then Return 0
                Dim sum As Double = 0
                For i As Integer = 0 To Points.Length - 1
                    Dim a As TORTERIOPoint = Points(i), b As TORTERIOPoint = Points((i + 1) Mod Points.Length)
                    sum += a.X * b.Y - b.X * a.Y
                Next
                Return System.Math.Abs(sum) / 2
            End Get
        End Property

        Public Overrides Function PointInObject(ByVal Point As TORTERIOPoint) As Boolean
            If Points Is Nothing OrElse Document Is Nothing Then Return False
            Dim m As TORTERIOPoint = Document.TransformPointCAD(Point.ToPointF())
            Return Math.PointInPolygon(Points, m.X, m.Y)
        End Function
    End Class

    ''' <summary>A block definition: its outline relative to the insertion point, in model units.</summary>
    Public Class ISHGGroupDefinition
        Public Property Bounds As RectangleF

        Public Sub New(ByVal name As String, ByVal bounds As RectangleF)
            Me.Bounds = bounds
        End Sub
    End Class

    Public Class ISHGAttribute
        Public Property Name As String
        Public Property Value As String

        Public Function Copy() As ISHGAttribute
            Return New ISHGAttribute With {.Name = Name, .Value = Value}
        End Function
    End Class

    ''' <summary>
    ''' An inserted block at X/Y, scaled and turned (degrees). Its outline is the block definition's bounds taken from
    ''' the document's GeomGroupDefinitions (a unit square when the block is unknown).
    ''' </summary>
    Public Class ISHGGroupInstance
        Inherits ISHGBase

        Public Property BlockName As String
        Public ReadOnly Property Attributes As New List(Of ISHGAttribute)

        Public Sub New(ByVal name As String, ByVal blockName As String, ByVal parent As ISHGBase)
            Me.Name = name
            Me.BlockName = blockName
            ' An instance made for an object starts at that object's position.
            If parent IsNot Nothing Then
                X = parent.X
                Y = parent.Y
                Z = parent.Z
            End If
        End Sub

        Public Overrides ReadOnly Property GraphObjectType As GraphObjectType
            Get
                Return GraphObjectType.gtGroupInstance
            End Get
        End Property

        ''' <summary>Model corners: bottom-left, bottom-right, top-right, top-left of the unturned outline.</summary>
        Public ReadOnly Property Extends As TORTERIOPoint()
            Get
                Dim b As New RectangleF(-0.5F, -0.5F, 1.0F, 1.0F)
                Dim def As ISHGGroupDefinition = Nothing
                If Document IsNot Nothing Then def = TryCast(Document.GeomGroupDefinitions(BlockName), ISHGGroupDefinition)
                If def IsNot Nothing Then b = def.Bounds
                Dim origin As New TORTERIOPoint(X, Y)
                Dim corners As TORTERIOPoint() = {New TORTERIOPoint(b.Left, b.Top), New TORTERIOPoint(b.Right, b.Top), New TORTERIOPoint(b.Right, b.Bottom), New TORTERIOPoint(b.Left, b.Bottom)}
                Return corners.Select(Function(c) Math.RotateVector(origin, New TORTERIOPoint(X + c.X * ScaleX, Y + c.Y * ScaleY), Math.DegreeToRad(Rotation))).ToArray()
            End Get
        End Property

        Public ReadOnly Property ExtendsScreen As PointF()
            Get
                If Document Is Nothing Then Return Nothing
                Return Document.TransformPoints(Extends)
            End Get
        End Property

        ''' <summary>Axis-parallel model rectangle around the outline (Location = smallest X and Y).</summary>
        Public Function GetBounds() As RectangleF
            Dim e As TORTERIOPoint() = Extends
            Dim minX As Double = e.Min(Function(p) p.X), minY As Double = e.Min(Function(p) p.Y)
            Return New RectangleF(CSng(minX), CSng(minY), CSng(e.Max(Function(p) p.X) - minX), CSng(e.Max(Function(p) p.Y) - minY))
        End Function

        Public Sub Draw(ByVal g As Graphics)
            Dim pts As PointF() = ExtendsScreen
            If pts Is Nothing Then Return
            g.FillPolygon(Brushes.LightSteelBlue, pts)
            g.DrawPolygon(Pens.DarkBlue, pts)
        End Sub

        Public Sub DrawSelectionBorder(ByVal g As Graphics)
            Dim pts As PointF() = ExtendsScreen
            If pts Is Nothing Then Return
            Using pen As New Pen(Color.Red, 2)
                g.DrawPolygon(pen, pts)
            End Using
        End Sub

        Public Overrides Function PointInObject(ByVal Point As TORTERIOPoint) As Boolean
            Dim pts As PointF() = ExtendsScreen
            If pts Is Nothing Then Return False
            Return Math.PointInPolygon(pts.Select(Function(p) TORTERIOPoint.FromPointF(p)).ToList(), Point.X, Point.Y)
        End Function

        ''' <summary>The stand-in offers no snap points of its own.</summary>
        Public Sub PopulateSnapPoint(ByVal Point As TORTERIOPoint)
        End Sub
    End Class

    ''' <summary>A handle of a selected object; MoveBasePoint is where a drag started.</summary>
    Public Class ISHGGripPoint
        Inherits ISHGBase

        Public ReadOnly Property Owner As ISHGBase
        Public ReadOnly Property Invisible As Boolean
        Public Property FixedScreen As Boolean
        Public Property MoveBasePoint As TORTERIOPoint

        Public Sub New(ByVal point As TORTERIOPoint, ByVal doc As ISHGDocument, ByVal index As Integer, ByVal owner As ISHGBase, ByVal invisible As Boolean)
            X = point.X
            Y = point.Y
            Z = point.Z
            Document = doc
            Me.Owner = owner
            Me.Invisible = invisible
            MoveBasePoint = New TORTERIOPoint(point.X, point.Y, point.Z)
        End Sub

        Public Overrides ReadOnly Property GraphObjectType As GraphObjectType
            Get
                Return GraphObjectType.gtGripPoint
            End Get
        End Property
    End Class
End Namespace
