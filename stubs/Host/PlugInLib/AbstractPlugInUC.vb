' Stand-in for the host's plug-in base control (TORTERIO.PlugInLib.AbstractPlugInUC): a UserControl the host puts
' into its container form; the host hands over the form, its menu and the plug-in manager and reports document and
' selection changes through the overridable members.
Imports TORTERIO.TORTERIO2DEngine.TORTERIODocuments
Imports TORTERIO.TORTERIOCollections

Namespace TORTERIO.PlugInLib
    Public Class AbstractPlugInUC
        Inherits UserControl

        Private m_ContainerForm As Form
        Private m_ContainerFormMenu As MenuStrip
        Private m_PlugInManager As PlugInManager

        ''' <summary>The host's form holding this control (set by the host).</summary>
        Public Property ContainerForm As Form
            Get
                Return m_ContainerForm
            End Get
            Set(value As Form)
                m_ContainerForm = value
            End Set
        End Property

        ''' <summary>The menu of the host's container form (set by the host).</summary>
        Public Property ContainerFormMenu As MenuStrip
            Get
                Return m_ContainerFormMenu
            End Get
            Set(value As MenuStrip)
                m_ContainerFormMenu = value
            End Set
        End Property

        ''' <summary>The plug-in manager given by the host; without one the shared instance.</summary>
        Public Property PlugInManager As PlugInManager
            Get
                If m_PlugInManager Is Nothing Then Return Global.TORTERIO.PlugInLib.PlugInManager.Instance
                Return m_PlugInManager
            End Get
            Set(value As PlugInManager)
                m_PlugInManager = value
            End Set
        End Property

        ''' <summary>The host opened another drawing.</summary>
        Public Overridable Sub XMLDocChanged(ByVal CurrXMLDoc As Global.TORTERIO.XMLStructure.XMLDocument.XMLDoc)
        End Sub

        ''' <summary>The host's graph document changed.</summary>
        Public Overridable Sub GraphDocChanged(ByVal GraphDoc As ISHGDocument)
        End Sub

        ''' <summary>The selection in the drawing changed.</summary>
        Public Overridable Sub SelectedGraphElementsChanged(ByVal Elements As TORTERIOHashArrayList)
        End Sub

    End Class
End Namespace
