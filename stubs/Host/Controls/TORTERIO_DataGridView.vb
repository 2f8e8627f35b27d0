' Stand-in for the host's themed data grid (TORTERIO.TORTERIO_DataGridView): a plain DataGridView, double buffered.
Namespace TORTERIO
    Public Class TORTERIO_DataGridView
        Inherits DataGridView

        Public Sub New()
            MyBase.New()
            Me.DoubleBuffered = True
        End Sub
    End Class
End Namespace
