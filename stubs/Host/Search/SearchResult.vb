' Stand-in for the host's search results (TORTERIO.Search.ISearchResultList, SearchResult, SearchResultColumn,
' SearchResultEntry, SearchResultEntryForDataRow): the columns a provider offers and its result rows with their
' links, in the order the provider inserts them.
Namespace TORTERIO.Search
    Public Interface ISearchResultList
        ReadOnly Property Columns As List(Of SearchResultColumn)
        ReadOnly Property Entries As IList(Of SearchResultEntry)
    End Interface

    Public Class SearchResult
        Implements ISearchResultList

        Private ReadOnly m_Columns As New List(Of SearchResultColumn)
        Private ReadOnly m_Entries As New List(Of SearchResultEntry)

        Public ReadOnly Property Columns As List(Of SearchResultColumn) Implements ISearchResultList.Columns
            Get
                Return m_Columns
            End Get
        End Property

        Public ReadOnly Property Entries As IList(Of SearchResultEntry) Implements ISearchResultList.Entries
            Get
                Return m_Entries
            End Get
        End Property

        ''' <summary>Inserts the entry at the given position (0 = first).</summary>
        Public Sub InsertResultEntry(ByVal entry As SearchResultEntry, ByVal index As Integer)
            m_Entries.Insert(index, entry)
        End Sub
    End Class

    Public Class SearchResultColumn
        Public Sub New(ByVal name As String, ByVal displayName As String, ByVal dataType As Type)
            _Name = name
            _DisplayName = displayName
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property DisplayName As String
    End Class

    ''' <summary>One result row: its values by column name and its links.</summary>
    Public MustInherit Class SearchResultEntry
        Private ReadOnly m_Elements As RKVElement()

        Protected Sub New(ByVal elements As RKVElement())
            m_Elements = If(elements, New RKVElement() {})
        End Sub

        Public ReadOnly Property Elements As RKVElement()
            Get
                Return m_Elements
            End Get
        End Property

        Public MustOverride Function GetValue(ByVal columnName As String) As Object
    End Class

    Public Class SearchResultEntryForDataRow
        Inherits SearchResultEntry

        Public Sub New(ByVal row As DataRow)
            Me.New(row, Nothing)
        End Sub

        Public Sub New(ByVal row As DataRow, ByVal elements As RKVElement())
            MyBase.New(elements)
            _Row = row
        End Sub

        Public ReadOnly Property Row As DataRow

        ''' <summary>The row's value of that column (case-insensitive), or Nothing if the row has no such column.</summary>
        Public Overrides Function GetValue(ByVal columnName As String) As Object
            If Not Row.Table.Columns.Contains(columnName) Then Return Nothing
            Return Row(columnName)
        End Function
    End Class
End Namespace
