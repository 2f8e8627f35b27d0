' Plugs a Belegungsmanagement service into the host's plug-in system without any window or menu of
' its own. Constructing it registers a search provider with the host and registers a
' Beleg_AP_ScriptIconHandler built on the active project's default data source. InitializePlugIn
' registers such a handler again, and the shared Beleg_AP_ScriptHandler property fetches the
' registered one back by name. The other interface members accept the host's calls and do nothing,
' returning Nothing or True.
Imports System
Imports System.Windows.Forms
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument
Imports ISH.XMLStructure.XMLSchema
Imports ISH.ISHCollections
Imports ISH.ISH2DEngine.ISHDocuments

Imports System.Drawing
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.Search

Imports ISH.PlugInLib
Imports ISH.PlugInLib.CustomAttributes

Imports WeifenLuo.WinFormsUI.Docking


<PlugInInfo("Belegungsmanagement_Service", False, "Abfallmanagement Service.", True)> _
<SecurityInfo("Belegungsmanagement_DataSearch")> _
<SecurityInfo("Belegungsmanagement")> _
Public Class BelMan_Service
    Implements IPlugIn


#Region "Public Constants"
    ''' <summary>
    ''' Holds the same text as the first SecurityInfo attribute on the class.
    ''' </summary>
    Public Const ProvidedName_DataSearch As String = "Belegungsmanagement_DataSearch"
#End Region

#Region "Construction"

	''' <summary>
	''' Runs the search-provider registration first, then the script icon registration; both read
	''' XMLProject.ActiveProject, so an active project must exist when the plug-in is created.
	''' </summary>
	Public Sub New()
		RegisterSearchProvider()

		' The handler gets the project's default data source and Nothing as its second argument.
		ISHGScriptIconManager.RegisterHandler(New Beleg_AP_ScriptIconHandler(XMLProject.ActiveProject.DefaultDataSource, Nothing))
	End Sub


	''' <summary>
	''' Register search providers
	''' </summary>
	''' <remarks></remarks>
	Private Sub RegisterSearchProvider()
		'Register search engine
		If Not PlugInManager.Instance Is Nothing Then
			'get or create search provider
			If BelManSearchProvider.Instance Is Nothing Then
				' Creation happens only while the shared Instance is still Nothing, so later
				' plug-in objects reuse the first provider. If PlugInManager.Instance is Nothing,
				' nothing is created, and the next construction tries again.
				BelManSearchProvider.Instance = New BelManSearchProvider(XMLProject.ActiveProject.DefaultDataSource)

				'register
				PlugInManager.Instance.SearchProviders.Add(BelManSearchProvider.Instance.Id, BelManSearchProvider.Instance)
			End If
		End If
	End Sub
#End Region

	''' <summary>
	''' Looks the handler up under the key "Beleg_AP_ScriptIconHandler". The result is Nothing when
	''' no handler is registered under that key or when the one found is of another type.
	''' </summary>
	Public Shared ReadOnly Property Beleg_AP_ScriptHandler() As Beleg_AP_ScriptIconHandler
		Get
			Dim Handler As ISHGScriptIconHandlerBase = ISHGScriptIconManager.GetHandler("Beleg_AP_ScriptIconHandler")
			If Not Handler Is Nothing Then
				If TypeOf (Handler) Is Beleg_AP_ScriptIconHandler Then
					Return CType(Handler, Beleg_AP_ScriptIconHandler)
				End If
			End If
			Return Nothing
		End Get
	End Property

    ''' <summary>
    ''' Both arguments are ignored; a fresh handler on the default data source is registered and the
    ''' call always reports success.
    ''' </summary>
    Public Function InitializePlugIn(ByVal GraphDoc As TORTERIO.TORTERIO2DEngine.TORTERIODocuments.ISHGDocument, ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc) As Boolean Implements IPlugIn.InitializePlugIn
		ISHGScriptIconManager.RegisterHandler(New Beleg_AP_ScriptIconHandler(XMLProject.ActiveProject.DefaultDataSource, Nothing))
		Return True
	End Function

    ''' <summary>
    ''' The setter discards the assigned form, so the getter returns Nothing whatever the host sets;
    ''' ContainerFormMenu, DockingForm and PlugInManager below behave the same way.
    ''' </summary>
    Public Property ContainerForm() As System.Windows.Forms.Form Implements IPlugIn.ContainerForm
        Get
            Return Nothing
        End Get
        Set(ByVal value As System.Windows.Forms.Form)
        End Set
    End Property

    Public Property ContainerFormMenu() As System.Windows.Forms.MenuStrip Implements IPlugIn.ContainerFormMenu
        Get
            Return Nothing
        End Get
        Set(ByVal value As System.Windows.Forms.MenuStrip)
        End Set
    End Property

    Public Property DockingForm() As WeifenLuo.WinFormsUI.Docking.IDockContent Implements IPlugIn.DockingForm
        Get
            Return Nothing
        End Get
        Set(ByVal value As WeifenLuo.WinFormsUI.Docking.IDockContent)
        End Set
    End Property

    Public Property PlugInManager() As ISH.PlugInLib.PlugInManager Implements IPlugIn.PlugInManager
        Get
            Return Nothing
        End Get
        Set(ByVal value As ISH.PlugInLib.PlugInManager)
        End Set
    End Property

    ''' <summary>
    ''' Neither this event nor PlugInError is raised anywhere in the class.
    ''' </summary>
    Public Event PlugInClosed As ISH.PlugInLib.PlugInClosedHandler Implements IPlugIn.PlugInClosed

    Public Event PlugInError As ISH.PlugInLib.PlugInErrorHandler Implements IPlugIn.PlugInError

    ''' <summary>
    ''' The host's change notifications here and in the handlers below have empty bodies, so they
    ''' cause no reaction.
    ''' </summary>
    Public Sub CollectedDataChanged(ByVal sender As Object) Implements IPlugIn.CollectedDataChanged

    End Sub

    Public Sub GraphDocChanged(ByVal GraphDoc As TORTERIO.TORTERIO2DEngine.TORTERIODocuments.ISHGDocument) Implements IPlugIn.GraphDocChanged

    End Sub

    Public Sub InitializeContainerForm() Implements IPlugIn.InitializeContainerForm

    End Sub

    Public Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String, ByVal Key As String, ByVal Data As Object) Implements IPlugIn.PublishInformation

    End Sub

    Public Sub SelectedGraphElementsChanged(ByVal Elements As TORTERIO.TORTERIOCollections.TORTERIOHashArrayList) Implements IPlugIn.SelectedGraphElementsChanged

    End Sub

    Public Sub UpgradeElementProperties(ByVal BaseElement As TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase, ByVal Values As ISH.XMLStructure.ISHTypeDescriptor) Implements IPlugIn.UpgradeElementProperties

    End Sub

    Public Sub UpgradeTypeDescriptorBeforSelect(ByVal SelectedObject As ISH.XMLStructure.ISHTypeDescriptor) Implements IPlugIn.UpgradeTypeDescriptorBeforSelect

    End Sub

    Public Sub XMLDocChanged(ByVal CurrXMLDoc As ISH.XMLStructure.XMLDocument.XMLDoc) Implements IPlugIn.XMLDocChanged

    End Sub
    ''' <summary>
    ''' Every query yields Nothing, whatever the key or sender.
    ''' </summary>
    Public Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object Implements IPlugIn.QueryInformation
        Return Nothing
    End Function
    ''' <summary>
    ''' Reports success without unregistering the script icon handler or the search provider.
    ''' </summary>
    Public Function ShutDownPlugIn() As Boolean Implements IPlugIn.ShutDownPlugIn
        Return True
    End Function
End Class
