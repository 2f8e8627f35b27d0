' Stand-in for the host's plug-in library (TORTERIO.PlugInLib): plug-in base control, manager, attributes.
Namespace TORTERIO.PlugInLib
    Public Class AbstractPlugInUC
        Inherits UserControl
    End Class
    Public Class PlugInManager
    End Class
    Public Interface IPlugIn
    End Interface
    Public Delegate Sub PlugInClosedHandler(sender As Object, e As EventArgs)
    Public Delegate Sub PlugInErrorHandler(sender As Object, e As EventArgs)
    <AttributeUsage(AttributeTargets.Class)>
    Public Class PlugInInfoAttribute
        Inherits Attribute
    End Class
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
    Public Class SecurityInfoAttribute
        Inherits Attribute
    End Class
    Public Class PropertyValue
    End Class
End Namespace
