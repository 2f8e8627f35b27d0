' Stand-in for the host's help provider (TORTERIO.BLL.TORTERIOHelpProvider): a WinForms HelpProvider that finds the
' help file of a plug-in.
Namespace TORTERIO.BLL
    Public Class TORTERIOHelpProvider
        Inherits HelpProvider

        ''' <summary>Uses the help file "hilfesystem.chm" beside the type's assembly when there is one.</summary>
        Public Sub InitializeHelpNamespaceFromType(type As Type)
            Dim file As String = IO.Path.Combine(IO.Path.GetDirectoryName(type.Assembly.Location), "hilfesystem.chm")
            If IO.File.Exists(file) Then
                Me.HelpNamespace = file
            End If
        End Sub
    End Class
End Namespace
