' Stand-in for the host's themed list view (TORTERIO.TORTERIO_ListView): a plain ListView.
Namespace TORTERIO
    Public Class TORTERIO_ListView
        Inherits ListView
    End Class
End Namespace
