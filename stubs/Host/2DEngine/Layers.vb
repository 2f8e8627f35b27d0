' Stand-in for the host's drawing layers (TORTERIO.TORTERIO2DEngine.TORTERIOLayers): a layer with its display
' settings and the document's layer list.
Namespace TORTERIO.TORTERIO2DEngine.TORTERIOLayers
    Public Class ISHLayer
        Public ReadOnly Property Name As String
        Public Property InheritFromParent As Boolean = True
        Public Property PrintAble As Boolean = True
        Public Property DrawOrder As Integer
        Public Property IsVirtual As Boolean

        Public Sub New(ByVal name As String, ByVal parentName As String)
            Me.Name = name
        End Sub
    End Class

    Public Class ISHLayerManager
        Private ReadOnly m_Layers As New List(Of ISHLayer)

        ''' <summary>The layer of that name (case-insensitive), or Nothing.</summary>
        Public Function GetLayer(ByVal name As String) As ISHLayer
            Return m_Layers.FirstOrDefault(Function(l) String.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function AddLayer(ByVal name As String, ByVal parentName As String) As ISHLayer
            Dim layer As New ISHLayer(name, parentName)
            m_Layers.Add(layer)
            Return layer
        End Function
    End Class
End Namespace
