' Stand-in for the host's 2D engine (TORTERIO.TORTERIO2DEngine): documents, graph objects, layers.
Namespace TORTERIO.TORTERIO2DEngine.TORTERIODocuments
    Public Class ISHGDocument
    End Class
    Public Class CommandCommitAbortEventArgs
        Inherits EventArgs
    End Class
End Namespace
Namespace TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects
    Public Class ISHGBase
    End Class
    Public Class ISHGScriptIcon
        Inherits ISHGBase
    End Class
    Public Class ISHGScriptIconHandlerBase
    End Class
    Public Class ISHGScriptIconManager
    End Class
    Public Class ISHGGripPoint
        Inherits ISHGBase
    End Class
    Public Class ISHGGroupInstance
        Inherits ISHGBase
    End Class
    Public Class ISHGPolyLine
        Inherits ISHGBase
    End Class
End Namespace
Namespace TORTERIO.TORTERIO2DEngine.TORTERIOLayers
    Public Class ISHLayer
    End Class
End Namespace
Namespace TORTERIO.TORTERIOGeometrics
    Public Class TORTERIOPoint
    End Class
    Public Class ISHRectangle
    End Class
End Namespace
Namespace TORTERIO.TORTERIOCollections
    Public Class TORTERIOHashArrayList
        Inherits ArrayList
    End Class
End Namespace
