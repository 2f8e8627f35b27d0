' Stand-in for the host's configuration properties (TORTERIO.PropertyService): values come from the stand-in host's
' settings file, <property key="..." value="..."/> (TORTERIO.HostSettings); a key without an entry reads as the
' caller's default.
Imports System.Globalization
Imports System.Xml

Namespace TORTERIO
    Public Class PropertyService

        Private Shared Function Lookup(ByVal key As String) As String
            For Each node As XmlNode In HostSettings.Nodes("/settings/property")
                Dim el As XmlElement = TryCast(node, XmlElement)
                If el IsNot Nothing AndAlso el.GetAttribute("key") = key AndAlso el.HasAttribute("value") Then
                    Return el.GetAttribute("value")
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The property's value converted to the default's type, or the default.</summary>
        Public Shared Function [Get](Of T)(ByVal key As String, ByVal defaultValue As T) As T
            Dim text As String = Lookup(key)
            If text Is Nothing Then Return defaultValue
            Return CType(Convert.ChangeType(text, GetType(T), CultureInfo.InvariantCulture), T)
        End Function

    End Class
End Namespace
