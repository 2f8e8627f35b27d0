' Stand-in for the host's themed tool strip (TORTERIO.TORTERIOToolStrip): a plain ToolStrip.
Namespace TORTERIO
    Public Class TORTERIOToolStrip
        Inherits ToolStrip

        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
