' Stand-ins for third-party pieces the host ships: palette (Markup.Core), DOX framework, CefSharp browser control,
' report viewer parameters.
