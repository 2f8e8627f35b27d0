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

        ''' <summary>
        ''' Under Mono a cell of an image column without a value is formatted from an empty text and throws while
        ''' painting; the stand-in shows the column's Image, as the host's grid does.
        ''' </summary>
        Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            If e.Value Is Nothing AndAlso e.ColumnIndex >= 0 AndAlso TypeOf Columns(e.ColumnIndex) Is DataGridViewImageColumn Then
                e.Value = CType(Columns(e.ColumnIndex), DataGridViewImageColumn).Image
                e.FormattingApplied = True
            End If
        End Sub

        ''' <summary>
        ''' Under Mono a right click on a cell does not ask for the cell's menu (CellContextMenuStripNeeded); the
        ''' stand-in asks and shows the menu at the mouse, as the host's grid does.
        ''' </summary>
        Protected Overrides Sub OnCellMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseClick(e)
            If e.Button <> MouseButtons.Right OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim args As New DataGridViewCellContextMenuStripNeededEventArgs(e.ColumnIndex, e.RowIndex)
            OnCellContextMenuStripNeeded(args)
            If args.ContextMenuStrip IsNot Nothing Then args.ContextMenuStrip.Show(Me, PointToClient(MousePosition))
        End Sub
    End Class
End Namespace
