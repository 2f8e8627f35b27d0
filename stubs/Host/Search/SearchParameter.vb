' Stand-in for the host's search parameters (TORTERIO.Search.ISearchParameter, SearchParameter): one field of a
' search provider, with the database column its value filters (see SearchProviderBase.GetSQLWhere).
Namespace TORTERIO.Search
    Public Interface ISearchParameter
        ReadOnly Property Name As String
        ReadOnly Property DisplayName As String
        ReadOnly Property Description As String
        ReadOnly Property Column As String
        ''' <summary>The text the user entered; empty or Nothing = no filter.</summary>
        Property Value As String
    End Interface

    Public Class SearchParameter
        Implements ISearchParameter

        ''' <param name="description">Hint shown with the field (e.g. "Ja / Nein - Standard ist Nein").</param>
        ''' <param name="column">Database column (as the provider's SQL names it) the value filters.</param>
        Public Sub New(ByVal name As String, ByVal displayName As String, ByVal parameterType As Type, ByVal description As String, ByVal visible As Boolean, ByVal column As String)
            _Name = name
            _DisplayName = displayName
            _Description = description
            _Column = column
        End Sub

        Public ReadOnly Property Name As String Implements ISearchParameter.Name
        Public ReadOnly Property DisplayName As String Implements ISearchParameter.DisplayName
        Public ReadOnly Property Description As String Implements ISearchParameter.Description
        Public ReadOnly Property Column As String Implements ISearchParameter.Column
        Public Property Value As String Implements ISearchParameter.Value
    End Class
End Namespace
