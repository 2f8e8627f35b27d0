' Stand-in for the host's colour theme (TORTERIO.TORTERIO_Theming.Theming.CurrentTheme).
Namespace TORTERIO.TORTERIO_Theming
    Public Class Theming
        Private Shared m_CurrentTheme As New Theme()

        ''' <summary>The theme the host's windows are drawn with; the stand-in has one fixed theme.</summary>
        Public Shared ReadOnly Property CurrentTheme As Theme
            Get
                Return m_CurrentTheme
            End Get
        End Property
    End Class

    Public Class Theme
        ''' <summary>Accent for header bars and the selection in grids.</summary>
        Public ReadOnly Property AccentColor As Color = Color.FromArgb(0, 99, 151)
        ''' <summary>Text in grids.</summary>
        Public ReadOnly Property TextColor As Color = Color.FromArgb(32, 32, 32)
        ''' <summary>Back colour of a person who has a place in the department.</summary>
        Public ReadOnly Property PersNormalColor As Color = Color.FromArgb(214, 240, 214)
        ''' <summary>Back colour of read-only info fields.</summary>
        Public ReadOnly Property InfoColor As Color = Color.FromArgb(255, 255, 225)
    End Class
End Namespace
