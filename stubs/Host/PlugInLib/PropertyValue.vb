' Stand-in for the host's published property value (TORTERIO.PlugInLib.PropertyValue): one named value a plug-in
' publishes for a drawing element, with the text and category the host's property grid shows.
Namespace TORTERIO.PlugInLib
    Public Class PropertyValue

        Public Sub New(ByVal name As String, ByVal value As Object, ByVal displayName As String, ByVal category As String,
                       Optional ByVal description As String = "", Optional ByVal typeName As String = Nothing)
            Me.Name = name
            Me.Value = value
            Me.DisplayName = displayName
            Me.Category = category
            Me.Description = description
            Me.TypeName = typeName
        End Sub

        Public ReadOnly Property Name As String
        Public Property Value As Object
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Category As String
        Public ReadOnly Property Description As String
        ''' <summary>Full name of the value's type, e.g. "System.String".</summary>
        Public ReadOnly Property TypeName As String
    End Class
End Namespace
