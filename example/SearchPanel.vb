Imports TORTERIO.Search

''' <summary>
''' The host's search field: runs the registered search providers on the typed text and lists the result rows; the
''' links of the chosen row ("Gehe zu Raum ...") are listed below, and a double-click on one raises LinkChosen. Below
''' the field, as in the host's extended search, one field per parameter the providers declare and "Suchen" runs the
''' providers' parameter search with them.
''' </summary>
Public Class SearchPanel
    Inherits Panel

    Private ReadOnly m_Text As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly m_Result As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                                                       .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    Private ReadOnly m_Links As New ListBox With {.Dock = DockStyle.Bottom, .Height = 80}
    Private ReadOnly m_Entries As New List(Of SearchResultEntry)
    Private ReadOnly m_Fields As New Dictionary(Of String, TextBox)

    Public Event LinkChosen(ByVal rkvId As String)

    Public Sub New()
        Dim fields As New TableLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .ColumnCount = 2}
        fields.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        fields.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        For Each provider As SearchProviderBase In PlugInManager.Instance.SearchProviders.Values
            For Each param As ISearchParameter In provider.Parameters
                If m_Fields.ContainsKey(param.Name) Then Continue For
                m_Fields(param.Name) = New TextBox With {.Dock = DockStyle.Fill}
                fields.Controls.Add(New Label With {.Text = param.DisplayName & If(param.Description = "", "", " (" & param.Description & ")"), .AutoSize = True, .Anchor = AnchorStyles.Left})
                fields.Controls.Add(m_Fields(param.Name))
            Next
        Next
        Dim search As New Button With {.Text = "Suchen", .AutoSize = True}
        AddHandler search.Click, Sub() ShowResults(AddressOf SearchByParameters)
        fields.Controls.Add(search)
        Controls.Add(m_Result)
        Controls.Add(m_Links)
        Controls.Add(fields)
        Controls.Add(m_Text)
        AddHandler m_Text.KeyDown, Sub(sender, e) If e.KeyCode = Keys.Enter Then ShowResults(Function(provider) provider.Search(m_Text.Text))
        AddHandler m_Result.SelectionChanged, AddressOf ShowLinks
        AddHandler m_Links.DoubleClick, Sub() If m_Links.SelectedItem IsNot Nothing Then RaiseEvent LinkChosen(CType(m_Links.SelectedItem, RKVElement).RKVId)
        m_Links.DisplayMember = "Text"
    End Sub

    ''' <summary>The provider's parameter search with the values of the parameter fields.</summary>
    Private Function SearchByParameters(ByVal provider As SearchProviderBase) As ISearchResultList
        For Each param As ISearchParameter In provider.Parameters
            param.Value = m_Fields(param.Name).Text
        Next
        Return provider.Search(provider.Parameters)
    End Function

    ''' <summary>Runs the search on every registered provider and lists the result rows.</summary>
    Private Sub ShowResults(ByVal search As Func(Of SearchProviderBase, ISearchResultList))
        Dim table As New DataTable()
        m_Entries.Clear()
        For Each provider As SearchProviderBase In PlugInManager.Instance.SearchProviders.Values
            Dim result As ISearchResultList = search(provider)
            For Each col As SearchResultColumn In result.Columns
                If Not table.Columns.Contains(col.Name) Then table.Columns.Add(col.Name).Caption = col.DisplayName
            Next
            For Each entry As SearchResultEntry In result.Entries
                Dim row As DataRow = table.NewRow()
                For Each col As SearchResultColumn In result.Columns
                    row(col.Name) = entry.GetValue(col.Name)
                Next
                table.Rows.Add(row)
                m_Entries.Add(entry)
            Next
        Next
        m_Result.DataSource = table
        For Each col As DataGridViewColumn In m_Result.Columns
            col.HeaderText = table.Columns(col.DataPropertyName).Caption
        Next
    End Sub

    Private Sub ShowLinks(ByVal sender As Object, ByVal e As EventArgs)
        m_Links.Items.Clear()
        If m_Result.CurrentRow Is Nothing OrElse m_Result.CurrentRow.Index >= m_Entries.Count Then Return
        Dim elements As RKVElement() = m_Entries(m_Result.CurrentRow.Index).Elements
        If elements IsNot Nothing Then m_Links.Items.AddRange(elements)
    End Sub

End Class
