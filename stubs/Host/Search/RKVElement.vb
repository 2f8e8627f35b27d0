' Stand-in for the host's search result links (TORTERIO.Search.RKVElement, RKVElementType): a text the host's
' search shows for a result row and the key (RKV id) of the drawing element it navigates to.
Namespace TORTERIO.Search
    Public Enum RKVElementType
        Element
    End Enum

    Public Class RKVElement
        Public Sub New(ByVal text As String, ByVal rkvId As String, ByVal elementType As RKVElementType)
            _Text = text
            _RKVId = rkvId
        End Sub

        Public ReadOnly Property Text As String
        Public ReadOnly Property RKVId As String
    End Class
End Namespace
