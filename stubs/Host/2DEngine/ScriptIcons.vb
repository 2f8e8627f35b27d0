' Stand-in for the host's script icons (TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects): a graph object whose
' drawing, hit tests, selection, grip moves and rotation are done by a handler registered by name with the
' ISHGScriptIconManager; the handler base class a plug-in overrides.
Imports TORTERIO.TORTERIOGeometrics

Namespace TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects

    Public Class ISHGScriptIcon
        Inherits ISHGBase

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Overrides ReadOnly Property GraphObjectType As GraphObjectType
            Get
                Return GraphObjectType.gtScriptIcon
            End Get
        End Property

        ''' <summary>Name of the handler that draws the icon.</summary>
        Public Property ScriptName As String

        ''' <summary>The handler registered under ScriptName, or Nothing.</summary>
        Public ReadOnly Property ScriptHandler As ISHGScriptIconHandlerBase
            Get
                Return ISHGScriptIconManager.GetHandler(ScriptName)
            End Get
        End Property

        ''' <summary>The handler's data for this icon.</summary>
        Public Property Tag As Object
        Public Property IsReadonly As Boolean
        Public Property ShowGripPoints As Boolean
        ''' <summary>True for icons placed in screen pixels (ScreenPoint) instead of model units.</summary>
        Public Property FixedScreen As Boolean
        Public Property ScreenPoint As PointF

        Public Sub SetGripPointVisible(ByVal visible As Boolean)
            ShowGripPoints = visible
        End Sub

        Public Function GetBounds() As RectangleF
            If ScriptHandler Is Nothing Then Return RectangleF.Empty
            Return ScriptHandler.GetBounds(Me)
        End Function

        Public ReadOnly Property ExtendsScreen As PointF()
            Get
                If ScriptHandler Is Nothing Then Return Nothing
                Return ScriptHandler.ExtendsScreen(Me)
            End Get
        End Property

        Public Overrides Function PointInObject(ByVal Point As TORTERIOPoint) As Boolean
            If ScriptHandler Is Nothing Then Return False
            Return ScriptHandler.PointInObject(Point, Me)
        End Function

        Public Overrides Sub SelectMe(Optional ByVal MultiSelect As Boolean = False)
            If ScriptHandler Is Nothing Then
                MyBase.SelectMe(MultiSelect)
            Else
                ScriptHandler.SelectMe(Me, MultiSelect)
            End If
        End Sub

        Public Overrides Sub DeselectMe()
            If ScriptHandler Is Nothing Then
                MyBase.DeselectMe()
            Else
                ScriptHandler.DeselectMe(Me)
            End If
        End Sub

        ''' <summary>Turns the icon by degree through its handler; the icon is InRotate until RotateEnd.</summary>
        Public Overrides Sub RotateDelta(ByVal degree As Double)
            InRotate = True
            ScriptHandler?.RotateDelta(Me, degree)
        End Sub

        Public Overrides Sub RotateEnd(ByVal abort As Boolean)
            ScriptHandler?.RotateEnd(Me, abort)
            InRotate = False
        End Sub
    End Class

    ''' <summary>
    ''' Base of a plug-in's script icon handler. The host calls the overridable members for every icon whose
    ''' ScriptName is the handler's Name; the defaults do nothing.
    ''' </summary>
    Public Class ISHGScriptIconHandlerBase

        ''' <summary>Handlers reach the engine's geometry functions as Math (System.Math is written out).</summary>
        Protected Class Math
            Inherits Global.TORTERIO.TORTERIO2DEngine.Math
        End Class

        Public ReadOnly Property Name As String

        Public Sub New(ByVal name As String, ByVal displayName As String)
            Me.Name = name
        End Sub

        Public Overridable Sub Draw(ByVal g As Graphics, ByVal icon As ISHGScriptIcon)
        End Sub

        Public Overridable Function AreaIntersects(ByVal area As TORTERIOPoint(), ByVal icon As ISHGScriptIcon) As Boolean
            Return False
        End Function

        Public Overridable Sub SelectMe(ByVal icon As ISHGScriptIcon, Optional ByVal MultiSelect As Boolean = False)
        End Sub

        Public Overridable Sub DeselectMe(ByVal icon As ISHGScriptIcon)
        End Sub

        Public Overridable Function GetBounds(ByVal icon As ISHGScriptIcon) As RectangleF
            Return RectangleF.Empty
        End Function

        Public Overridable Function ExtendsScreen(ByVal icon As ISHGScriptIcon) As PointF()
            Return Nothing
        End Function

        ''' <summary>A grip of the icon is dragged to Point (model units).</summary>
        Public Overridable Sub MoveGripPoint(ByVal GripPoint As ISHGGripPoint, ByVal Point As TORTERIOPoint, ByVal icon As ISHGScriptIcon)
        End Sub

        ''' <summary>The drag of a grip ends at point (model units).</summary>
        Public Overridable Sub MoveGripPointEnd(ByVal gripPoint As ISHGGripPoint, ByVal point As TORTERIOPoint, ByVal icon As ISHGScriptIcon)
        End Sub

        ''' <summary>Hit test at a screen point (pixels).</summary>
        Public Overridable Function PointInObject(ByVal Point As TORTERIOPoint, ByVal icon As ISHGScriptIcon) As Boolean
            Return False
        End Function

        Public Overridable Function PointOnObject(ByVal Point As TORTERIOPoint, ByVal icon As ISHGScriptIcon) As Integer
            Return -1
        End Function

        Public Overridable Sub PopulateSnapPoint(ByVal Point As TORTERIOPoint, ByVal icon As ISHGScriptIcon)
        End Sub

        ''' <summary>Turns the icon by radDegree (degrees, as the callers pass them).</summary>
        Public Overridable Sub RotateDelta(ByVal icon As ISHGScriptIcon, ByVal radDegree As Double)
        End Sub

        Public Overridable Sub RotateEnd(ByVal icon As ISHGScriptIcon, ByVal abort As Boolean)
        End Sub
    End Class

    ''' <summary>Keeps the script icon handlers by name; registering a name again replaces the earlier handler.</summary>
    Public Class ISHGScriptIconManager
        Private Shared ReadOnly s_Handlers As New Dictionary(Of String, ISHGScriptIconHandlerBase)

        Public Shared Sub RegisterHandler(ByVal handler As ISHGScriptIconHandlerBase)
            SyncLock s_Handlers
                s_Handlers(handler.Name) = handler
            End SyncLock
        End Sub

        Public Shared Function GetHandler(ByVal name As String) As ISHGScriptIconHandlerBase
            If name Is Nothing Then Return Nothing
            SyncLock s_Handlers
                Dim handler As ISHGScriptIconHandlerBase = Nothing
                s_Handlers.TryGetValue(name, handler)
                Return handler
            End SyncLock
        End Function
    End Class
End Namespace
