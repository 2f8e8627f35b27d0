' Stand-ins for third-party pieces the host ships: palette (Markup.Core), DOX framework, CefSharp browser control,
' report viewer parameters.
Namespace Markup.Core
    Public Class PaletteItem
    End Class
End Namespace
Namespace DOX.Framework.Core
    Public Class ApplicationSpace
    End Class
End Namespace
Namespace DOX.Framework.Core.Events
    Public Class CommandExecutedEventArgs
        Inherits EventArgs
    End Class
End Namespace
Namespace CefSharpBrowserControls
    Public Class CefSharpBrowserWinForms
        Inherits UserControl
    End Class
End Namespace
