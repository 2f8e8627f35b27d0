' Stand-in for the host's search framework (TORTERIO.Search).
Namespace TORTERIO.Search
    Public Interface ISearchParameter
    End Interface
    Public Interface ISearchResultList
    End Interface
    Public MustInherit Class SearchProviderBase
    End Class
End Namespace
