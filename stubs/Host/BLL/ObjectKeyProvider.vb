' Stand-in for the host's key provider (TORTERIO.BLL.Common.ObjectKeyProvider): the site, object and floor keys of
' the rooms in the current drawing, and graph objects by trade. Keys come from the rooms' RKV ids
' "LLLLLL-OOO-FFF-...": site LIEGID = 6 characters, object key LIEGID-OBJID = 10, floor key = 14. Rooms are the
' graph objects with GewerkID 49 and a valid RKV id; lists keep the drawing's order, without repeats.
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects
Imports TORTERIO.XMLStructure.XMLDocument

Namespace TORTERIO.BLL.Common
    Public Class ObjectKeyProvider

        ''' <summary>Trades (GewerkID) of graph objects.</summary>
        Public Enum GewerkIds
            Raum = 49
            Arbeitsplatz = 196
        End Enum

        Private Const LiegIdLength As Integer = 6
        Private Const ObjIdLength As Integer = 10
        Private Const FloorIdLength As Integer = 14

        ''' <summary>An RKV id that starts with an object key "LLLLLL-OOO".</summary>
        Public Shared Function IsValidRKVID(ByVal rkvId As String) As Boolean
            Return rkvId IsNot Nothing AndAlso rkvId Like "??????-???*"
        End Function

        Public Shared Function GetLiegIds_FromROOMs_Arr() As String()
            Return KeysFromRooms(XMLDoc.CurrentXMLDoc, LiegIdLength)
        End Function

        Public Shared Function GetObjIds_FromROOMs_Arr() As String()
            Return KeysFromRooms(XMLDoc.CurrentXMLDoc, ObjIdLength)
        End Function

        ''' <summary>Object keys as an SQL IN list ("'LLLLLL-OOO','...'"), "" without rooms.</summary>
        Public Shared Function GetObjIds_FromROOMs_SQLIn() As String
            Return ToSQLIn(GetObjIds_FromROOMs_Arr())
        End Function

        ''' <summary>Floor keys of the given drawing (the current one when Nothing).</summary>
        Public Shared Function GetFloorIds_FromROOMs_Arr(Optional ByVal doc As XMLDoc = Nothing) As String()
            Return KeysFromRooms(If(doc, XMLDoc.CurrentXMLDoc), FloorIdLength)
        End Function

        ''' <summary>Floor keys as an SQL IN list ("'LLLLLL-OOO-FFF','...'"), "" without rooms.</summary>
        Public Shared Function GetFloorIds_FromROOMs_SQLIn() As String
            Return ToSQLIn(GetFloorIds_FromROOMs_Arr())
        End Function

        ''' <summary>RKV ids of the selected objects on the layer (e.g. "NETTOFLAECHE") as an SQL IN list.</summary>
        Public Shared Function GetRKVIds_FromCurrentSel_SQLIn(ByVal layerName As String) As String
            Dim doc As XMLDoc = XMLDoc.CurrentXMLDoc
            If doc Is Nothing OrElse doc.GraphDoc Is Nothing Then Return String.Empty
            Dim ids As String() = doc.GraphDoc.SelectedObjects.Cast(Of ISHGBase)().
                Where(Function(o) String.Equals(o.LayerName, layerName, StringComparison.OrdinalIgnoreCase) AndAlso IsValidRKVID(o.RKVId)).
                Select(Function(o) o.RKVId).Distinct().ToArray()
            Return ToSQLIn(ids)
        End Function

        ''' <summary>All graph objects of the current drawing with that trade.</summary>
        Public Shared Function GetGObjsByGewerkId(ByVal gewerkId As GewerkIds) As ArrayList
            Dim doc As XMLDoc = XMLDoc.CurrentXMLDoc
            If doc Is Nothing OrElse doc.GraphDoc Is Nothing Then Return New ArrayList
            Return New ArrayList(doc.GraphDoc.GraphObjects.Cast(Of ISHGBase)().Where(Function(o) o.GewerkID = gewerkId).ToList())
        End Function

        ''' <summary>The selected graph objects of the current drawing with that trade.</summary>
        Public Shared Function GetFromSelectionByGewerkId(ByVal gewerkId As GewerkIds) As ArrayList
            Dim doc As XMLDoc = XMLDoc.CurrentXMLDoc
            If doc Is Nothing OrElse doc.GraphDoc Is Nothing Then Return New ArrayList
            Return New ArrayList(doc.GraphDoc.SelectedObjects.Cast(Of ISHGBase)().Where(Function(o) o.GewerkID = gewerkId).ToList())
        End Function

        ''' <summary>The distinct leading parts of the rooms' RKV ids; Nothing when the drawing has no such room.</summary>
        Private Shared Function KeysFromRooms(ByVal doc As XMLDoc, ByVal length As Integer) As String()
            If doc Is Nothing OrElse doc.GraphDoc Is Nothing Then Return Nothing
            Dim keys As String() = doc.GraphDoc.GraphObjects.Cast(Of ISHGBase)().
                Where(Function(o) o.GewerkID = GewerkIds.Raum AndAlso IsValidRKVID(o.RKVId) AndAlso o.RKVId.Length >= length).
                Select(Function(o) o.RKVId.Substring(0, length)).Distinct().ToArray()
            If keys.Length = 0 Then Return Nothing
            Return keys
        End Function

        Private Shared Function ToSQLIn(ByVal keys As String()) As String
            If keys Is Nothing OrElse keys.Length = 0 Then Return String.Empty
            Return String.Join(",", keys.Select(Function(k) "'" & k.Replace("'", "''") & "'"))
        End Function
    End Class
End Namespace
