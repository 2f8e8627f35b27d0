' Stand-in for the host's plug-in interface (TORTERIO.PlugInLib.IPlugIn) and its event delegates: the members the
' host calls on a plug-in entry class.
Imports TORTERIO.TORTERIO2DEngine.TORTERIODocuments
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects
Imports TORTERIO.TORTERIOCollections

Namespace TORTERIO.PlugInLib
    Public Delegate Sub PlugInClosedHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub PlugInErrorHandler(ByVal sender As Object, ByVal e As EventArgs)

    Public Interface IPlugIn
        Function InitializePlugIn(ByVal GraphDoc As ISHGDocument, ByVal CurrXMLDoc As Global.TORTERIO.XMLStructure.XMLDocument.XMLDoc) As Boolean
        Property ContainerForm As Form
        Property ContainerFormMenu As MenuStrip
        Property DockingForm As WeifenLuo.WinFormsUI.Docking.IDockContent
        Property PlugInManager As PlugInManager
        Event PlugInClosed As PlugInClosedHandler
        Event PlugInError As PlugInErrorHandler
        Sub CollectedDataChanged(ByVal sender As Object)
        Sub GraphDocChanged(ByVal GraphDoc As ISHGDocument)
        Sub InitializeContainerForm()
        Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String, ByVal Key As String, ByVal Data As Object)
        Sub SelectedGraphElementsChanged(ByVal Elements As TORTERIOHashArrayList)
        Sub UpgradeElementProperties(ByVal BaseElement As ISHGBase, ByVal Values As Global.TORTERIO.XMLStructure.ISHTypeDescriptor)
        Sub UpgradeTypeDescriptorBeforSelect(ByVal SelectedObject As Global.TORTERIO.XMLStructure.ISHTypeDescriptor)
        Sub XMLDocChanged(ByVal CurrXMLDoc As Global.TORTERIO.XMLStructure.XMLDocument.XMLDoc)
        Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object
        Function ShutDownPlugIn() As Boolean
    End Interface
End Namespace
