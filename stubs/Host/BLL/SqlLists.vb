' Stand-in for the host's business layer (TORTERIO.BLL): turns the lists the plug-in hands to the
' business layer ("5,7", "'A','B'", "A,B") into arrays that go into SQL as one parameter (= ANY(@p)).
Namespace TORTERIO.BLL
    Friend NotInheritable Class SqlLists

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Entries of a comma list without blanks and surrounding quotes; doubled quotes are undone.
        ''' Empty entries are dropped.
        ''' </summary>
        Public Shared Function Texts(ByVal list As String) As String()
            Dim result As New List(Of String)
            For Each entry As String In If(list, "").Split(","c)
                Dim s As String = entry.Trim
                If s.Length >= 2 AndAlso s.StartsWith("'") AndAlso s.EndsWith("'") Then s = s.Substring(1, s.Length - 2).Replace("''", "'")
                If s <> String.Empty Then result.Add(s)
            Next
            Return result.ToArray
        End Function

        ''' <summary>
        ''' The integer entries of a comma list (e.g. version ids); other entries are dropped.
        ''' </summary>
        Public Shared Function Ints(ByVal list As String) As Integer()
            Dim result As New List(Of Integer)
            For Each s As String In Texts(list)
                Dim i As Integer
                If Integer.TryParse(s, i) Then result.Add(i)
            Next
            Return result.ToArray
        End Function

        ''' <summary>
        ''' ID of the signed-in user for the audit columns, 0 when nobody is signed in.
        ''' </summary>
        Public Shared Function CurrentUid() As Integer
            Dim user = Secure.DRARALIOSecurity.DRARALIOSecurityProvider.CurrentUser
            Return If(user Is Nothing, 0, user.ID)
        End Function

    End Class
End Namespace
