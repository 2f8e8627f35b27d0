' Stand-in for the host's DRARALIO rights policy (Secure.DRARALIOSecurity.DRARALIOSecurityPolicy): the signed-in
' user's rights on one area, as DRARALIOSecurityProvider reads them from the settings file.
Imports Secure.Interface

Namespace Secure.DRARALIOSecurity
    Public Class DRARALIOSecurityPolicy
        Implements ISecurityPolicy

        Public Sub New(ByVal area As String, ByVal allowRead As Boolean, ByVal allowWrite As Boolean, ByVal groupLevel As Integer)
            _Area = area
            _AllowRead = allowRead
            _AllowWrite = allowWrite
            _GroupLevel = groupLevel
        End Sub

        Public ReadOnly Property Area As String
        Public ReadOnly Property AllowRead As Boolean Implements ISecurityPolicy.AllowRead
        Public ReadOnly Property AllowWrite As Boolean Implements ISecurityPolicy.AllowWrite
        ''' <summary>Lower grants more; 100 may do everything.</summary>
        Public ReadOnly Property GroupLevel As Integer Implements ISecurityPolicy.GroupLevel

        Public Overrides Function ToString() As String
            Return Area & ": read=" & AllowRead & ", write=" & AllowWrite & ", groupLevel=" & GroupLevel
        End Function
    End Class
End Namespace
