' Stand-in for the host's project and document structure (TORTERIO.XMLStructure).
Namespace TORTERIO.XMLStructure
    Public Class TORTERIODataSource
    End Class
    Public Class XMLProject
    End Class
    Public Interface IElementsDataProvider
    End Interface
    Public Class ISHTheme
    End Class
    Public Class ISHTypeDescriptor
    End Class
    Public Class ISHGraphNode
    End Class
End Namespace
Namespace TORTERIO.XMLStructure.XMLDocument
    Public Class XMLDoc
    End Class
End Namespace
