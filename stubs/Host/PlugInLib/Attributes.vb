' Stand-in for the host's plug-in attributes (TORTERIO.PlugInLib.PlugInInfoAttribute, SecurityInfoAttribute): the
' plug-in's name, description and security areas for the host; the stand-in only takes them.
Namespace TORTERIO.PlugInLib
    <AttributeUsage(AttributeTargets.Class)>
    Public Class PlugInInfoAttribute
        Inherits Attribute

        Public Sub New(ByVal name As String, ByVal flag As Boolean, ByVal description As String)
            Me.New(name, flag, description, False)
        End Sub

        Public Sub New(ByVal name As String, ByVal flag As Boolean, ByVal description As String, ByVal isService As Boolean)
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
    Public Class SecurityInfoAttribute
        Inherits Attribute

        Public Sub New(ByVal area As String)
        End Sub

        Public Sub New(ByVal areas As String())
        End Sub
    End Class
End Namespace
