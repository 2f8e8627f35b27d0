''' <summary>
''' The part the grid dialogs FProzentAufteilung and FRoomType share: the grid fills the form above a
''' bottom panel with OK and Abbrechen, and OK writes the changed rows of the grid's table.
''' </summary>
Friend Module M_GridDialog

    ''' <summary>
    ''' Lays out a created grid dialog: the grid with its columns over the button panel with OK and
    ''' Abbrechen; the form's client area is ClientHeight high. Grid name, row rights, form name and text stay with the form.
    ''' </summary>
    Friend Sub LayoutGridDialog(ByVal frm As Form, ByVal grid As DataGridView, ByVal columns() As DataGridViewColumn,
                                ByVal panButtons As Panel, ByVal cmdOK As Button, ByVal cmdCancel As Button, ByVal ClientHeight As Integer)
        grid.AutoGenerateColumns = False
        grid.RowHeadersWidth = 24
        grid.Columns.AddRange(columns)
        grid.Dock = DockStyle.Fill

        cmdOK.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        cmdOK.Location = New Point(296, 8)
        cmdOK.Name = "cmdOK"
        cmdOK.Size = New Size(90, 25)
        cmdOK.Text = "OK"
        cmdCancel.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        cmdCancel.DialogResult = DialogResult.Cancel
        cmdCancel.Location = New Point(392, 8)
        cmdCancel.Name = "cmdCancel"
        cmdCancel.Size = New Size(90, 25)
        cmdCancel.Text = "Abbrechen"

        ' The panel gets its size before the buttons, so their right anchor keeps them inside it.
        panButtons.Dock = DockStyle.Bottom
        panButtons.Name = "panButtons"
        panButtons.Size = New Size(490, 41)
        panButtons.Controls.Add(cmdOK)
        panButtons.Controls.Add(cmdCancel)

        frm.ClientSize = New Size(490, ClientHeight)
        frm.Controls.Add(grid)
        frm.Controls.Add(panButtons)
        frm.CancelButton = cmdCancel
        frm.MaximizeBox = False
        frm.MinimizeBox = False
        frm.ShowInTaskbar = False
        frm.StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' Fills the grid with the table's rows instead of binding it: bound to a table, Mono's grid cancels a new row's
    ''' pending AddNew when its first edit ends and then fails on the removed row. Each grid row keeps its table row in
    ''' Tag, SaveGridRows writes the rows back; the columns take the types of their table columns.
    ''' </summary>
    Friend Sub FillGridRows(ByVal grid As DataGridView, ByVal dt As DataTable)
        ' The new-row line is made again once the cells have their types.
        Dim AllowAdd As Boolean = grid.AllowUserToAddRows
        grid.AllowUserToAddRows = False
        For Each col As DataGridViewColumn In grid.Columns
            col.CellTemplate.ValueType = dt.Columns(col.DataPropertyName).DataType
        Next
        For Each dr As DataRow In dt.Rows
            Dim gridRow As New DataGridViewRow()
            gridRow.CreateCells(grid, grid.Columns.Cast(Of DataGridViewColumn)().Select(Function(col) dr(col.DataPropertyName)).ToArray())
            gridRow.Tag = dr
            grid.Rows.Add(gridRow)
        Next
        grid.AllowUserToAddRows = AllowAdd
    End Sub

    ''' <summary>
    ''' OK of a grid dialog: ends the edit, writes each row of the table through SaveRow, then accepts
    ''' the changes and closes the form with OK. An error is shown with ErrorText and leaves the dialog open.
    ''' </summary>
    Friend Sub SaveGridRows(ByVal frm As Form, ByVal grid As DataGridView, ByVal dt As DataTable, ByVal ErrorText As String,
                            ByVal SaveRow As Action(Of DataRow))
        grid.EndEdit()
        frm.BindingContext(dt).EndCurrentEdit()
        If grid.DataSource Is Nothing Then
            ' A filled grid (FillGridRows): a table row without its grid row was deleted, a grid row without a table row is new.
            For Each dr As DataRow In dt.Select().Where(Function(r) Not grid.Rows.Cast(Of DataGridViewRow)().Any(Function(g) g.Tag Is r))
                dr.Delete()
            Next
            For Each gridRow As DataGridViewRow In grid.Rows
                If gridRow.IsNewRow Then Continue For
                If gridRow.Tag Is Nothing Then gridRow.Tag = dt.Rows.Add()
                For Each cell As DataGridViewCell In gridRow.Cells
                    Dim column As String = grid.Columns(cell.ColumnIndex).DataPropertyName
                    If cell.Value IsNot Nothing AndAlso Not cell.Value.Equals(gridRow.Tag(column)) Then gridRow.Tag(column) = cell.Value
                Next
            Next
        End If

        Try
            For Each dr As DataRow In dt.Rows
                SaveRow(dr)
            Next
            dt.AcceptChanges()
            frm.DialogResult = DialogResult.OK
        Catch ex As Exception
            LogHandler.ShowError(frm.GetType(), ErrorText & vbNewLine & ex.Message, ex)
        End Try
    End Sub

End Module
