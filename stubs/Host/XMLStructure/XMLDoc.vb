' Stand-in for the host's drawing document (TORTERIO.XMLStructure.XMLDocument.XMLDoc): the loaded plan with its
' file paths, graph document, viewports and themes. The host (here the example or a test) sets CurrentXMLDoc.
Imports TORTERIO.TORTERIOCollections
Imports TORTERIO.TORTERIO2DEngine.TORTERIODocuments

Namespace TORTERIO.XMLStructure.XMLDocument
    Public Class XMLDoc
        Inherits AESuspendable
        Private Shared s_MainXMLDoc As XMLDoc

        ''' <summary>The drawing shown by the host.</summary>
        Public Shared Property CurrentXMLDoc As XMLDoc

        ''' <summary>The main drawing; CurrentXMLDoc unless one was set.</summary>
        Public Shared Property MainXMLDoc As XMLDoc
            Get
                If s_MainXMLDoc Is Nothing Then Return CurrentXMLDoc
                Return s_MainXMLDoc
            End Get
            Set(value As XMLDoc)
                s_MainXMLDoc = value
            End Set
        End Property

        Public Sub New()
            GraphDoc = New ISHGDocument
        End Sub

        ''' <summary>A drawing stored as xmlPath (e.g. "Plan.dwf.ish.xml").</summary>
        Public Sub New(ByVal xmlPath As String)
            Me.New()
            Me.XMLPath = xmlPath
        End Sub

        Public Property GraphDoc As ISHGDocument
        Public Property XMLPath As String = String.Empty
        Public Property DWGPath As String = String.Empty

        ''' <summary>Viewports by number; the plan's view is number 1.</summary>
        Public ReadOnly Property ViewPort As New Dictionary(Of Integer, ISHAcadViewport)

        Public ReadOnly Property IsViewportAviable As Boolean
            Get
                Return ViewPort.ContainsKey(1)
            End Get
        End Property

        ''' <summary>Themes (ISHTheme) by name.</summary>
        Public ReadOnly Property Themes As New TORTERIOHashArrayList
    End Class
End Namespace
