' Stand-in for the host's themed data grid (TORTERIO.TORTERIO_DataGridView): a double-buffered DataGridView with
' workarounds that make Mono's grid behave as .NET's (row styles, late columns, fonts, replaced cells, combo
' cell texts, right-click menus).
Namespace TORTERIO
    Public Class TORTERIO_DataGridView
        Inherits DataGridView

        Public Sub New()
            MyBase.New()
            Me.DoubleBuffered = True
            Me.RowTemplate = New OwnStyleRow()
        End Sub

        ''' <summary>
        ''' Mono makes every new row as a copy of the RowTemplate that shares the template's DefaultCellStyle, so all rows
        ''' would take one colour; a row copied from this template gets a style of its own, as in .NET.
        ''' </summary>
        Private Class OwnStyleRow
            Inherits DataGridViewRow

            Public Overrides Function Clone() As Object
                Dim row As DataGridViewRow = CType(MyBase.Clone(), DataGridViewRow)
                row.DefaultCellStyle = New DataGridViewCellStyle(Me.DefaultCellStyle)
                Return row
            End Function
        End Class

        ''' <summary>
        ''' Under Mono the grid does not take up columns added to its bound table later (e.g. the columns of the
        ''' occupancy grid's office codes); the stand-in binds the table again, as the host's grid takes them up.
        ''' </summary>
        Protected Overrides Sub OnDataSourceChanged(ByVal e As EventArgs)
            MyBase.OnDataSourceChanged(e)
            Dim table As DataTable = TryCast(DataSource, DataTable)
            If table Is Nothing Then Return
            RemoveHandler table.Columns.CollectionChanged, AddressOf BoundColumnsChanged
            AddHandler table.Columns.CollectionChanged, AddressOf BoundColumnsChanged
        End Sub

        Private Sub BoundColumnsChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs)
            Dim table As DataTable = TryCast(DataSource, DataTable)
            If e.Action <> System.ComponentModel.CollectionChangeAction.Add OrElse table Is Nothing OrElse sender IsNot table.Columns Then Return
            DataSource = Nothing
            DataSource = table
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
        Protected Overrides Sub OnDataBindingComplete(ByVal e As DataGridViewBindingCompleteEventArgs)
            MyBase.OnDataBindingComplete(e)
            For Each row As DataGridViewRow In Rows
                RemoveHandler row.Cells.CollectionChanged, AddressOf RowCellsChanged
                AddHandler row.Cells.CollectionChanged, AddressOf RowCellsChanged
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
        ''' Under Mono a combo box cell shows its value (e.g. a room type's ID), not the item's text; the stand-in shows
        ''' the DisplayMember of the column's item with that value, as the host's grid does.
        ''' </summary>
        Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            Dim column As DataGridViewComboBoxColumn = If(e.ColumnIndex >= 0, TryCast(Columns(e.ColumnIndex), DataGridViewComboBoxColumn), Nothing)
            Dim items As DataTable = If(column Is Nothing, Nothing, TryCast(column.DataSource, DataTable))
            If e.FormattingApplied OrElse items Is Nothing OrElse e.Value Is Nothing OrElse column.DisplayMember = String.Empty Then Return
            For Each item As DataRow In items.Rows
                If item(column.ValueMember).ToString() = e.Value.ToString() Then
                    e.Value = item(column.DisplayMember).ToString()
                    e.FormattingApplied = True
                    Return
                End If
            Next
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
