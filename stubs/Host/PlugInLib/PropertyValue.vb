' Stand-in for the host's published property value (TORTERIO.PlugInLib.PropertyValue): one named value a plug-in
' publishes for a drawing element (the texts for the host's property grid are taken, not kept).
Namespace TORTERIO.PlugInLib
    Public Class PropertyValue

        Public Sub New(ByVal name As String, ByVal value As Object, ByVal displayName As String, ByVal category As String,
                       Optional ByVal description As String = "", Optional ByVal typeName As String = Nothing)
            Me.Name = name
            Me.Value = value
        End Sub

        Public ReadOnly Property Name As String
        Public Property Value As Object
    End Class
End Namespace
