' Stand-in for the host's session store (TORTERIO.SessionService): values plug-ins keep for the running session.
' Setting Nothing removes a value; a missing value reads as the caller's default.
Namespace TORTERIO
    Public Class SessionService

        Private Shared ReadOnly s_Values As New Dictionary(Of String, Object)

        Public Shared Function [Get](ByVal key As String, Optional ByVal defaultValue As Object = Nothing) As Object
            Dim value As Object = Nothing
            If s_Values.TryGetValue(key, value) Then Return value
            Return defaultValue
        End Function

        Public Shared Sub [Set](ByVal key As String, ByVal value As Object)
            If value Is Nothing Then
                s_Values.Remove(key)
            Else
                s_Values(key) = value
            End If
        End Sub

        ''' <summary>A value kept under an owner's name (e.g. a control's).</summary>
        Public Shared Sub [Set](ByVal owner As String, ByVal key As String, ByVal value As Object)
            [Set](owner & "." & key, value)
        End Sub

    End Class
End Namespace
