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
    ''' OK of a grid dialog: ends the edit, writes each row of the table through SaveRow, then accepts
    ''' the changes and closes the form with OK. An error is shown with ErrorText and leaves the dialog open.
    ''' </summary>
    Friend Sub SaveGridRows(ByVal frm As Form, ByVal grid As DataGridView, ByVal dt As DataTable, ByVal ErrorText As String,
                            ByVal SaveRow As Action(Of DataRow))
        grid.EndEdit()
        frm.BindingContext(dt).EndCurrentEdit()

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
