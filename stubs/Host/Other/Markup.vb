' Stand-in for the host's symbol palettes (Markup.Core): the palette items by palette name. No palette is loaded
' unless the host (the example or a test) sets PalettsItems; then PalettsItems is Nothing.
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects

Namespace Markup.Core
    Public Class Markup
        Private Shared ReadOnly s_Instance As New Markup

        Public Shared ReadOnly Property Instance As Markup
            Get
                Return s_Instance
            End Get
        End Property

        Public ReadOnly Property Paletts As New Paletts
    End Class

    Public Class Paletts
        ''' <summary>Palette items by palette name; Nothing while no palette is loaded.</summary>
        Public Property PalettsItems As Dictionary(Of String, List(Of PaletteItem))
    End Class

    ''' <summary>A symbol of a palette: the block instance to insert and the palette drawing holding its definition.</summary>
    Public Class PaletteItem
        Public Property Item As ISHGGroupInstance
        Public Property XMLDoc As Global.TORTERIO.XMLStructure.XMLDocument.XMLDoc
    End Class
End Namespace
