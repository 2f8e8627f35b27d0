' Stand-in for the host's keyed list (TORTERIO.TORTERIOCollections.TORTERIOHashArrayList, alias ISHHashArrayList):
' an ArrayList that also finds its entries by a string key. The drawing keeps its graph objects, selection, grip
' points, block definitions and themes in it; enumerating it yields the entries, not the keys.
Namespace TORTERIO.TORTERIOCollections
    Public Class TORTERIOHashArrayList
        Inherits ArrayList

        Private ReadOnly m_Keys As New Dictionary(Of String, Object)

        ''' <summary>Adds the entry under the key; an entry already held under that key is replaced.</summary>
        Public Overloads Sub Add(ByVal value As Object, ByVal key As String)
            If m_Keys.ContainsKey(key) Then
                Remove(key)
            End If
            MyBase.Add(value)
            m_Keys.Add(key, value)
        End Sub

        Public Function ContainsKey(ByVal key As String) As Boolean
            Return key IsNot Nothing AndAlso m_Keys.ContainsKey(key)
        End Function

        ''' <summary>The entry held under the key, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal key As String) As Object
            Get
                Dim value As Object = Nothing
                If key IsNot Nothing AndAlso m_Keys.TryGetValue(key, value) Then
                    Return value
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>Removes the entry held under the key; an unknown key does nothing.</summary>
        Public Overloads Sub Remove(ByVal key As String)
            Dim value As Object = Nothing
            If key IsNot Nothing AndAlso m_Keys.TryGetValue(key, value) Then
                m_Keys.Remove(key)
                MyBase.Remove(value)
            End If
        End Sub

        Public Overrides Sub Remove(ByVal obj As Object)
            MyBase.Remove(obj)
            DropKeysOf(obj)
        End Sub

        Public Overrides Sub RemoveAt(ByVal index As Integer)
            Dim value As Object = MyBase.Item(index)
            MyBase.RemoveAt(index)
            DropKeysOf(value)
        End Sub

        Public Overrides Sub Clear()
            MyBase.Clear()
            m_Keys.Clear()
        End Sub

        Private Sub DropKeysOf(ByVal value As Object)
            If MyBase.Contains(value) Then Return
            For Each k As String In m_Keys.Where(Function(kv) kv.Value Is value).Select(Function(kv) kv.Key).ToList()
                m_Keys.Remove(k)
            Next
        End Sub
    End Class
End Namespace
