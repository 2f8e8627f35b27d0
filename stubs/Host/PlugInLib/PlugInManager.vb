' Stand-in for the host's plug-in manager (TORTERIO.PlugInLib.PlugInManager): the host services a plug-in reaches
' through it - security provider, registered search and element data providers, the information exchange between
' plug-ins (PublishInformation), the info panel, reports path, help, the switch to other plug-ins and zooming in the
' drawing. Published information is kept per receiver, publisher and key, so the host (the example) or a test can
' read it back with Published(receiver); help, zoom and the person switch raise events the example shows.
Imports TORTERIO.Search
Imports TORTERIO.XMLStructure

Namespace TORTERIO.PlugInLib
    Public Class PlugInManager

        Private Shared s_Instance As PlugInManager
        Private Shared ReadOnly s_PluginSwitch As New PluginSwitch()

        Private m_SecurityProvider As Secure.Interface.ISecurityProvider
        Private ReadOnly m_SearchProviders As New Dictionary(Of Guid, SearchProviderBase)
        Private ReadOnly m_ElementsDataProviders As New Dictionary(Of String, IElementsDataProvider)
        ' receiver -> publisher -> key -> data
        Private ReadOnly m_Published As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Object)))
        Private ReadOnly m_PublishCount As New Dictionary(Of String, Integer)
        Private m_InfoPanel As TabControl
        Private m_ReportsPath As String = ""

        ''' <summary>Raised for every PublishInformation call (after the store is updated).</summary>
        Public Event InformationPublished(ByVal Receiver As String, ByVal Publisher As String, ByVal Key As String, ByVal Data As Object)
        ''' <summary>Raised when a plug-in asks the host to zoom to an element of the drawing.</summary>
        Public Event ZoomRequested(ByVal ElementKey As String)
        ''' <summary>Raised when a plug-in asks the host to show a help topic.</summary>
        Public Event HelpRequested(ByVal Topic As String)

        ''' <summary>The host's plug-in manager; set by the host.</summary>
        Public Shared Property Instance As PlugInManager
            Get
                Return s_Instance
            End Get
            Set(value As PlugInManager)
                s_Instance = value
            End Set
        End Property

        ''' <summary>Switch to other plug-ins of the host.</summary>
        Public Shared ReadOnly Property PluginSwitch As PluginSwitch
            Get
                Return s_PluginSwitch
            End Get
        End Property

        ''' <summary>The signed-in user's security provider (the DRARALIO provider unless the host sets another).</summary>
        Public Property SecurityProvider As Secure.Interface.ISecurityProvider
            Get
                If m_SecurityProvider Is Nothing Then Return Secure.DRARALIOSecurity.DRARALIOSecurityProvider.ProviderInstance
                Return m_SecurityProvider
            End Get
            Set(value As Secure.Interface.ISecurityProvider)
                m_SecurityProvider = value
            End Set
        End Property

        ''' <summary>Search providers the host's search runs, by provider id.</summary>
        Public ReadOnly Property SearchProviders As Dictionary(Of Guid, SearchProviderBase)
            Get
                Return m_SearchProviders
            End Get
        End Property

        ''' <summary>Element data providers, by provider name.</summary>
        Public ReadOnly Property ElementsDataProviders As Dictionary(Of String, IElementsDataProvider)
            Get
                Return m_ElementsDataProviders
            End Get
        End Property

        ''' <summary>The host's info panel; plug-ins add tab pages to it.</summary>
        Public Property InfoPanel As TabControl
            Get
                If m_InfoPanel Is Nothing Then m_InfoPanel = New TabControl()
                Return m_InfoPanel
            End Get
            Set(value As TabControl)
                m_InfoPanel = value
            End Set
        End Property

        ''' <summary>Folder of the host's report definitions.</summary>
        Public Property ReportsPath As String
            Get
                Return m_ReportsPath
            End Get
            Set(value As String)
                m_ReportsPath = value
            End Set
        End Property

        ''' <summary>Help topic last asked for by ShowHelp.</summary>
        Public ReadOnly Property LastHelpTopic As String

        ''' <summary>Key of the element last asked for by ZoomOnElement.</summary>
        Public ReadOnly Property LastZoomElement As String

        ''' <summary>
        ''' Takes information a publisher sends to a receiver under a key. The data is kept per receiver, publisher
        ''' and key; publishing Nothing removes what is held under that key. A Nothing key counts as "".
        ''' </summary>
        Public Sub PublishInformation(ByVal Receiver As String, ByVal Publisher As String, ByVal Key As String, ByVal Data As Object)
            Dim rec As String = If(Receiver, "")
            Dim pub As String = If(Publisher, "")
            Dim k As String = If(Key, "")

            Dim count As Integer = 0
            m_PublishCount.TryGetValue(rec, count)
            m_PublishCount(rec) = count + 1

            Dim byPublisher As Dictionary(Of String, Dictionary(Of String, Object)) = Nothing
            If Not m_Published.TryGetValue(rec, byPublisher) Then
                byPublisher = New Dictionary(Of String, Dictionary(Of String, Object))
                m_Published.Add(rec, byPublisher)
            End If
            Dim byKey As Dictionary(Of String, Object) = Nothing
            If Not byPublisher.TryGetValue(pub, byKey) Then
                byKey = New Dictionary(Of String, Object)
                byPublisher.Add(pub, byKey)
            End If
            If Data Is Nothing Then
                byKey.Remove(k)
                If byKey.Count = 0 Then byPublisher.Remove(pub)
            Else
                byKey(k) = Data
            End If

            RaiseEvent InformationPublished(Receiver, Publisher, Key, Data)
        End Sub

        ''' <summary>What is held for a receiver: publisher -> key -> data (empty if nothing).</summary>
        Public Function Published(ByVal Receiver As String) As Dictionary(Of String, Dictionary(Of String, Object))
            Dim byPublisher As Dictionary(Of String, Dictionary(Of String, Object)) = Nothing
            If m_Published.TryGetValue(If(Receiver, ""), byPublisher) Then Return byPublisher
            Return New Dictionary(Of String, Dictionary(Of String, Object))
        End Function

        ''' <summary>Number of PublishInformation calls a receiver got (e.g. recolour requests).</summary>
        Public Function PublishCount(ByVal Receiver As String) As Integer
            Dim count As Integer = 0
            m_PublishCount.TryGetValue(If(Receiver, ""), count)
            Return count
        End Function

        ''' <summary>Shows a help topic. The stand-in has no help viewer; it keeps the topic and raises HelpRequested.</summary>
        Public Sub ShowHelp(ByVal Parent As Control, ByVal Topic As String)
            _LastHelpTopic = Topic
            RaiseEvent HelpRequested(Topic)
        End Sub

        ''' <summary>
        ''' Zooms the drawing to an element. Only the first argument (the element's key) is used by the stand-in; it
        ''' is kept and ZoomRequested is raised. What the host reads from the other arguments is not known here.
        ''' </summary>
        Public Sub ZoomOnElement(ByVal ElementKey As String, ByVal Arg2 As String, ByVal Arg3 As String, ByVal Arg4 As String, ByVal Arg5 As Integer, ByVal Arg6 As Boolean)
            _LastZoomElement = ElementKey
            RaiseEvent ZoomRequested(ElementKey)
        End Sub

    End Class

    ''' <summary>Stand-in for the host's switch to other plug-ins; it records the last request and raises PersonRequested.</summary>
    Public Class PluginSwitch

        ''' <summary>Raised when a plug-in asks to show a person in the Personaldatenverwaltung.</summary>
        Public Event PersonRequested(ByVal pnr As String, ByVal dvernr As String, ByVal ausgetreten As String)

        Public ReadOnly Property LastPnr As String
        Public ReadOnly Property LastDvernr As String
        Public ReadOnly Property LastAusgetreten As String

        ''' <summary>Asks the host to show a person in the Personaldatenverwaltung plug-in.</summary>
        Public Sub JumpToSpecificPersonInPersonaldatenverwaltungFromOutside(ByVal pnr As String, ByVal dvernr As String, ByVal ausgetreten As String)
            _LastPnr = pnr
            _LastDvernr = dvernr
            _LastAusgetreten = ausgetreten
            RaiseEvent PersonRequested(pnr, dvernr, ausgetreten)
        End Sub
    End Class
End Namespace
