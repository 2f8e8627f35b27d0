' Stand-in for the host's DRARALIO security library (Secure.DRARALIOSecurity.DRARALIOSecurityProvider, its user):
' sign-in and rights come from the stand-in host's settings file (TORTERIO.HostSettings):
'   <user id name mandantId>                              the signed-in user (none -> CurrentUser is Nothing)
'   <right area read write groupLevel [project]>          rights; area "*" is the default, an entry for the area
'                                                         overrides it, and an entry with a project attribute
'                                                         overrides both for project ids starting with that value
' Without any entry the user may do everything (read, write, GroupLevel 100). Area names compare case-insensitively.
' The settings are read on every call, so replacing HostSettings.Document takes effect at once.
Imports System.Xml
Imports Secure.Interface

Namespace Secure.DRARALIOSecurity
    Public Class DRARALIOSecurityProvider
        Implements ISecurityProvider

        Private Shared ReadOnly s_ProviderInstance As New DRARALIOSecurityProvider()

        ''' <summary>The provider object the host hands to dialogs that check rights themselves.</summary>
        Public Shared ReadOnly Property ProviderInstance As DRARALIOSecurityProvider
            Get
                Return s_ProviderInstance
            End Get
        End Property

        ''' <summary>The signed-in user from the settings file, or Nothing when it names none.</summary>
        Public Shared ReadOnly Property CurrentUser As DRARALIOUser
            Get
                Dim node As XmlElement = TryCast(Global.TORTERIO.HostSettings.Document.SelectSingleNode("/settings/user"), XmlElement)
                If node Is Nothing Then Return Nothing
                Return New DRARALIOUser(ToInt(node.GetAttribute("id"), 0), node.GetAttribute("name"), ToInt(node.GetAttribute("mandantId"), 0))
            End Get
        End Property

        Private ReadOnly Property ISecurityProvider_CurrentUser As ISecurityUser Implements ISecurityProvider.CurrentUser
            Get
                Return CurrentUser
            End Get
        End Property

        Private Function ISecurityProvider_GetInheritedSecPolicy(ByVal area As String) As ISecurityPolicy Implements ISecurityProvider.GetInheritedSecPolicy
            Return GetInheritedSecPolicy(area)
        End Function

        Private Function ISecurityProvider_GetInheritedSecPolicyProjectDependend(ByVal area As String, ByVal projectId As String) As ISecurityPolicy Implements ISecurityProvider.GetInheritedSecPolicyProjectDependend
            Return GetInheritedSecPolicyProjectDependend(area, projectId)
        End Function

        ''' <summary>The user's rights on an area.</summary>
        Public Shared Function GetInheritedSecPolicy(ByVal area As String) As DRARALIOSecurityPolicy
            Return GetInheritedSecPolicyProjectDependend(area, Nothing)
        End Function

        ''' <summary>The user's rights on an area for a project (site, object or room key).</summary>
        Public Shared Function GetInheritedSecPolicyProjectDependend(ByVal area As String, ByVal projectId As String) As DRARALIOSecurityPolicy
            Dim allowRead As Boolean = True
            Dim allowWrite As Boolean = True
            Dim groupLevel As Integer = 100
            Dim project As String = If(projectId, "")

            ' 0 = default "*", 1 = area, 2 + length = project prefix: the most specific entry is applied last
            Dim entries As New List(Of KeyValuePair(Of Integer, XmlElement))
            For Each node As XmlNode In Global.TORTERIO.HostSettings.Nodes("/settings/right")
                Dim el As XmlElement = TryCast(node, XmlElement)
                If el Is Nothing Then Continue For
                Dim elArea As String = el.GetAttribute("area")
                Dim rank As Integer
                If elArea = "*" Then
                    rank = 0
                ElseIf String.Equals(elArea, area, StringComparison.OrdinalIgnoreCase) Then
                    rank = 1
                Else
                    Continue For
                End If
                If el.HasAttribute("project") Then
                    Dim elProject As String = el.GetAttribute("project")
                    If project.Length = 0 OrElse Not project.StartsWith(elProject, StringComparison.OrdinalIgnoreCase) Then Continue For
                    rank += 2 + 2 * elProject.Length
                End If
                entries.Add(New KeyValuePair(Of Integer, XmlElement)(rank, el))
            Next
            For Each entry As KeyValuePair(Of Integer, XmlElement) In entries.OrderBy(Function(e) e.Key)
                If entry.Value.HasAttribute("read") Then allowRead = ToBool(entry.Value.GetAttribute("read"), allowRead)
                If entry.Value.HasAttribute("write") Then allowWrite = ToBool(entry.Value.GetAttribute("write"), allowWrite)
                If entry.Value.HasAttribute("groupLevel") Then groupLevel = ToInt(entry.Value.GetAttribute("groupLevel"), groupLevel)
            Next
            Return New DRARALIOSecurityPolicy(area, allowRead, allowWrite, groupLevel)
        End Function

        Private Shared Function ToInt(ByVal text As String, ByVal fallback As Integer) As Integer
            Dim value As Integer
            If Integer.TryParse(text, value) Then Return value
            Return fallback
        End Function

        Private Shared Function ToBool(ByVal text As String, ByVal fallback As Boolean) As Boolean
            Dim value As Boolean
            If Boolean.TryParse(text, value) Then Return value
            Return fallback
        End Function
    End Class

    ''' <summary>The signed-in user.</summary>
    Public Class DRARALIOUser
        Implements ISecurityUser

        Public Sub New(ByVal id As Integer, ByVal name As String, ByVal mandantId As Integer)
            _ID = id
            _Name = name
            _MandantId = mandantId
        End Sub

        Public ReadOnly Property ID As Integer Implements ISecurityUser.ID
        Public ReadOnly Property Name As String
        Public ReadOnly Property MandantId As Integer
    End Class
End Namespace
