' Stand-in for the host's session, property and logging services and its theming (TORTERIO namespace).
Namespace TORTERIO
    Public Class SessionService
    End Class
    Public Class PropertyService
    End Class
    Public Class LogHandler
    End Class
End Namespace
Namespace TORTERIO.TORTERIO_Theming
    Public Class Theming
    End Class
End Namespace
Namespace TORTERIO.Tools
    Public Class DataGridViewTools
    End Class
    Public Class DataGridViewServiceProvider
    End Class
End Namespace
