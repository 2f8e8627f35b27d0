' Stand-in for the host's themed data grid (TORTERIO.TORTERIO_DataGridView): a plain DataGridView, double buffered.
Namespace TORTERIO
    Public Class TORTERIO_DataGridView
        Inherits DataGridView

        Public Sub New()
            MyBase.New()
            Me.DoubleBuffered = True
        End Sub

        ''' <summary>
        ''' Under Mono a row's InheritedStyle has no font of the grid (Nothing); new rows take it from the row
        ''' template, as the host's grid shows them.
        ''' </summary>
        Protected Overrides Sub OnDefaultCellStyleChanged(ByVal e As EventArgs)
            MyBase.OnDefaultCellStyleChanged(e)
            Me.RowTemplate.DefaultCellStyle.Font = If(Me.DefaultCellStyle.Font, Me.Font)
        End Sub
    End Class
End Namespace
