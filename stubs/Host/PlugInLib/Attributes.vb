' Stand-in for the host's plug-in attributes (TORTERIO.PlugInLib.PlugInInfoAttribute, SecurityInfoAttribute): the
' host reads a plug-in's name and description and the security areas it uses from them.
Namespace TORTERIO.PlugInLib
    <AttributeUsage(AttributeTargets.Class)>
    Public Class PlugInInfoAttribute
        Inherits Attribute

        Public Sub New(ByVal name As String, ByVal flag As Boolean, ByVal description As String)
            Me.New(name, flag, description, False)
        End Sub

        Public Sub New(ByVal name As String, ByVal flag As Boolean, ByVal description As String, ByVal isService As Boolean)
            Me.Name = name
            Me.Flag = flag
            Me.Description = description
            Me.IsService = isService
        End Sub

        Public ReadOnly Property Name As String
        ''' <summary>Second argument; both callers pass False, what the host reads from it is not known here.</summary>
        Public ReadOnly Property Flag As Boolean
        Public ReadOnly Property Description As String
        ''' <summary>Fourth argument; True only on the plug-in's service class (guess from that use).</summary>
        Public ReadOnly Property IsService As Boolean
    End Class

    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
    Public Class SecurityInfoAttribute
        Inherits Attribute

        Public Sub New(ByVal area As String)
            Me.Areas = New String() {area}
        End Sub

        Public Sub New(ByVal areas As String())
            Me.Areas = areas
        End Sub

        ''' <summary>Security areas the plug-in asks rights for.</summary>
        Public ReadOnly Property Areas As String()
    End Class
End Namespace
