' Stand-in for the host's filter box for data grids (TORTERIO.DataGridFilterBox): a text box that filters the rows of
' its grid's DataView by the typed text.
Namespace TORTERIO
    Public Class DataGridFilterBox
        Inherits UserControl

        Private WithEvents txtFilter As TextBox
        Private WithEvents tmrFilter As Timer
        Private WithEvents m_Datagrid As DataGridView

        Private m_FilterPrefix As String
        Private m_FilterPrefixOr As Boolean
        Private m_ManualFilter As String
        Private m_ManualFilterOr As Boolean
        Private m_SuppressTextChanged As Boolean

        ''' <summary>Raised after the grid's row filter was changed.</summary>
        Public Event FilterCompleted As EventHandler

        Public Sub New()
            txtFilter = New TextBox()
            txtFilter.Dock = DockStyle.Fill
            Me.Controls.Add(txtFilter)
            tmrFilter = New Timer()
            tmrFilter.Interval = 500
            Me.MinimumSize = New Size(0, 22)
            Me.Size = New Size(150, 22)
        End Sub

        ''' <summary>The grid whose rows are filtered (its DataSource is a DataTable, DataView or a BindingSource over one).</summary>
        Public Property Datagrid As DataGridView
            Get
                Return m_Datagrid
            End Get
            Set(value As DataGridView)
                m_Datagrid = value
            End Set
        End Property

        ''' <summary>A row filter expression for rows that stay: with FilterPrefixOr they are shown whatever the text,
        ''' otherwise only rows matching it are shown at all.</summary>
        Public Property FilterPrefix As String
            Get
                Return m_FilterPrefix
            End Get
            Set(value As String)
                m_FilterPrefix = value
                ApplyFilter()
            End Set
        End Property

        Public Property FilterPrefixOr As Boolean
            Get
                Return m_FilterPrefixOr
            End Get
            Set(value As Boolean)
                m_FilterPrefixOr = value
                ApplyFilter()
            End Set
        End Property

        ''' <summary>A further row filter expression set by the caller, combined like FilterPrefix.</summary>
        Public Property ManualFilter As String
            Get
                Return m_ManualFilter
            End Get
            Set(value As String)
                m_ManualFilter = value
                ApplyFilter()
            End Set
        End Property

        Public Property ManualFilterOr As Boolean
            Get
                Return m_ManualFilterOr
            End Get
            Set(value As Boolean)
                m_ManualFilterOr = value
                ApplyFilter()
            End Set
        End Property

        ''' <summary>Milliseconds between the last key stroke and the filtering.</summary>
        Public Property FilterDelay As Integer
            Get
                Return tmrFilter.Interval
            End Get
            Set(value As Integer)
                tmrFilter.Interval = Math.Max(1, value)
            End Set
        End Property

        ''' <summary>Columns (names or DataPropertyNames) the text is not searched in.</summary>
        Public Property ExcludeColumns As String() = New String() {}

        ''' <summary>An optional label that shows how many rows the filter leaves.</summary>
        Public Property FilterLabel As Label

        ''' <summary>The filter text; setting it filters at once.</summary>
        Public Property SetFiltertext As String
            Get
                Return txtFilter.Text
            End Get
            Set(value As String)
                m_SuppressTextChanged = True
                txtFilter.Text = If(value, "")
                m_SuppressTextChanged = False
                tmrFilter.Stop()
                ApplyFilter()
            End Set
        End Property

        Private Sub txtFilter_TextChanged(sender As Object, e As EventArgs) Handles txtFilter.TextChanged
            If m_SuppressTextChanged Then Return
            tmrFilter.Stop()
            tmrFilter.Start()
        End Sub

        Private Sub tmrFilter_Tick(sender As Object, e As EventArgs) Handles tmrFilter.Tick
            tmrFilter.Stop()
            ApplyFilter()
        End Sub

        Private Sub m_Datagrid_DataSourceChanged(sender As Object, e As EventArgs) Handles m_Datagrid.DataSourceChanged
            ApplyFilter()
        End Sub

        Private Function GetDataView() As DataView
            If m_Datagrid Is Nothing Then Return Nothing
            Dim src As Object = m_Datagrid.DataSource
            If TypeOf src Is BindingSource Then
                src = DirectCast(src, BindingSource).List
            End If
            If TypeOf src Is DataTable Then
                Return DirectCast(src, DataTable).DefaultView
            End If
            Return TryCast(src, DataView)
        End Function

        ''' <summary>Sets the DataView's RowFilter from the text, the prefix and the manual filter; raises FilterCompleted
        ''' when the filter changed.</summary>
        Private Sub ApplyFilter()
            Dim dv As DataView = GetDataView()
            If dv Is Nothing OrElse dv.Table Is Nothing Then Return

            Dim expr As String = BuildTextFilter(dv.Table)
            expr = Combine(expr, m_FilterPrefix, m_FilterPrefixOr)
            expr = Combine(expr, m_ManualFilter, m_ManualFilterOr)

            If dv.RowFilter <> expr Then
                Try
                    dv.RowFilter = expr
                Catch ex As EvaluateException
                    Return
                Catch ex As SyntaxErrorException
                    Return
                End Try
                If FilterLabel IsNot Nothing Then
                    FilterLabel.Text = dv.Count & " / " & dv.Table.Rows.Count
                End If
                RaiseEvent FilterCompleted(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>An OR'ed extra keeps its rows only beside a text filter; an AND'ed extra always restricts.</summary>
        Private Shared Function Combine(expr As String, extra As String, orExtra As Boolean) As String
            If String.IsNullOrEmpty(extra) Then Return expr
            If orExtra Then
                If expr = String.Empty Then Return String.Empty
                Return "(" & extra & ") OR (" & expr & ")"
            End If
            If expr = String.Empty Then Return "(" & extra & ")"
            Return "(" & extra & ") AND (" & expr & ")"
        End Function

        ''' <summary>Every word of the text must occur in one of the searched columns.</summary>
        Private Function BuildTextFilter(table As DataTable) As String
            Dim words As String() = txtFilter.Text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then Return String.Empty

            Dim cols As List(Of String) = GetSearchColumns(table)
            If cols.Count = 0 Then Return String.Empty

            Dim parts As New List(Of String)
            For Each word As String In words
                Dim pattern As String = EscapeLike(word)
                Dim ors As New List(Of String)
                For Each col As String In cols
                    ors.Add("CONVERT([" & col.Replace("]", "\]") & "], 'System.String') LIKE '*" & pattern & "*'")
                Next
                parts.Add("(" & String.Join(" OR ", ors) & ")")
            Next
            Return String.Join(" AND ", parts)
        End Function

        ''' <summary>The table columns behind the grid's visible columns (all table columns when the grid names none),
        ''' without ExcludeColumns.</summary>
        Private Function GetSearchColumns(table As DataTable) As List(Of String)
            Dim excl As New List(Of String)
            If ExcludeColumns IsNot Nothing Then
                For Each c As String In ExcludeColumns
                    excl.Add(c.ToLower())
                Next
            End If

            Dim cols As New List(Of String)
            For Each gc As DataGridViewColumn In m_Datagrid.Columns
                If gc.Visible AndAlso gc.DataPropertyName <> String.Empty AndAlso table.Columns.Contains(gc.DataPropertyName) _
                    AndAlso Not excl.Contains(gc.Name.ToLower()) AndAlso Not excl.Contains(gc.DataPropertyName.ToLower()) Then
                    Dim name As String = table.Columns(gc.DataPropertyName).ColumnName
                    If Not cols.Contains(name) Then cols.Add(name)
                End If
            Next
            If cols.Count = 0 Then
                For Each dc As DataColumn In table.Columns
                    If Not excl.Contains(dc.ColumnName.ToLower()) Then cols.Add(dc.ColumnName)
                Next
            End If
            Return cols
        End Function

        Private Shared Function EscapeLike(text As String) As String
            Dim sb As New System.Text.StringBuilder()
            For Each ch As Char In text
                Select Case ch
                    Case "["c, "]"c, "*"c, "%"c
                        sb.Append("[").Append(ch).Append("]")
                    Case "'"c
                        sb.Append("''")
                    Case Else
                        sb.Append(ch)
                End Select
            Next
            Return sb.ToString()
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                tmrFilter.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
