''' <summary>
''' The room assignment control BelegMan holds: the single-line ucRaumZuw or the multi-line ucRaumZuwML.
''' BelegMan docks, adds and disposes it like a control.
''' </summary>
Public Interface IucRaumZuw
    Inherits IDisposable

    Event UpdateList(ByVal sender As Object, ByVal e As EventArgs)

    Property RKVID As String
    Property Versions As String
    Property Bestand As Boolean
    Property Dock As DockStyle

    Sub SelectedGraphElementsChanged(ByVal Elements As TORTERIO.TORTERIOCollections.TORTERIOHashArrayList)

End Interface
