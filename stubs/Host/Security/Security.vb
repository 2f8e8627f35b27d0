' Stand-in for the host's security library (Secure.Interface, DRARALIO security provider and policies).
Namespace Secure.Interface
    Public Interface ISecurityPolicy
    End Interface
    Public Interface ISecurityProvider
    End Interface
End Namespace
Namespace Secure.DRARALIOSecurity
    Public Class DRARALIOSecurityProvider
    End Class
    Public Class DRARALIOSecurityPolicy
    End Class
End Namespace
