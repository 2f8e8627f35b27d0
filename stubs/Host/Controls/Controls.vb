' Stand-in for the host's themed controls (TORTERIO namespace): grids, tool strips, filter box, header.
Namespace TORTERIO
    Public Class TORTERIO_DataGridView
        Inherits DataGridView
    End Class
    Public Class TORTERIOToolStrip
        Inherits ToolStrip
        Public Sub New()
            MyBase.New()
        End Sub
    End Class
    Public Class DataGridFilterBox
        Inherits UserControl
    End Class
    Public Class TORTERIO_ListView
        Inherits ListView
    End Class
End Namespace
Namespace TORTERIO.PlugInLib
    Public Class ucHeader
        Inherits UserControl
    End Class
End Namespace
