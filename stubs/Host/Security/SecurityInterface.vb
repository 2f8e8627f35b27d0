' Stand-in for the host's security interfaces (Secure.Interface): a rights policy for one area and the security
' provider with the signed-in user.
Namespace Secure.Interface
    Public Interface ISecurityPolicy
        ReadOnly Property AllowRead As Boolean
        ReadOnly Property AllowWrite As Boolean
        ''' <summary>Lower grants more; 100 may do everything.</summary>
        ReadOnly Property GroupLevel As Integer
    End Interface

    Public Interface ISecurityUser
        ReadOnly Property ID As Integer
    End Interface

    Public Interface ISecurityProvider
        ''' <summary>The signed-in user, or Nothing.</summary>
        ReadOnly Property CurrentUser As ISecurityUser
        Function GetInheritedSecPolicy(ByVal area As String) As ISecurityPolicy
        Function GetInheritedSecPolicyProjectDependend(ByVal area As String, ByVal projectId As String) As ISecurityPolicy
    End Interface
End Namespace
