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
        ''' Under Mono, setting a cell of a row (row.Cells(name) = cell) inserts the new cell in front of the old one
        ''' instead of replacing it, so the row's later cells move one column to the right; the stand-in removes the
        ''' old cell, as the host's grid replaces it.
        ''' </summary>
        Protected Overrides Sub OnRowsAdded(ByVal e As DataGridViewRowsAddedEventArgs)
            MyBase.OnRowsAdded(e)
            For i As Integer = e.RowIndex To e.RowIndex + e.RowCount - 1
                AddHandler Rows(i).Cells.CollectionChanged, AddressOf RowCellsChanged
            Next
        End Sub

        Private Sub RowCellsChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs)
            Dim cells As DataGridViewCellCollection = CType(sender, DataGridViewCellCollection)
            Dim cell As DataGridViewCell = TryCast(e.Element, DataGridViewCell)
            If e.Action = System.ComponentModel.CollectionChangeAction.Add AndAlso cell IsNot Nothing AndAlso cells.Count > Columns.Count Then
                cells.RemoveAt(cell.ColumnIndex + 1)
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
