' Stand-in for the host's graph object kinds (TORTERIO.TORTERIO2DEngine.GraphObjectType, used as
' ISH2DEngine.GraphObjectType).
Namespace TORTERIO.TORTERIO2DEngine
    Public Enum GraphObjectType
        gtPolyline
        gtScriptIcon
        gtGroupInstance
        gtGripPoint
    End Enum
End Namespace
