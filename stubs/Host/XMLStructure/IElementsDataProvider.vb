' Stand-in for the host's element data provider interface (TORTERIO.XMLStructure.IElementsDataProvider): a plug-in
' registered in PlugInManager.ElementsDataProviders publishes data for the drawing's elements when the host asks
' (PublishAll when SupportsPulishAll, PublishData by document or by data, QueryData).
Namespace TORTERIO.XMLStructure
    Public Interface IElementsDataProvider
        ReadOnly Property Name As String
        ReadOnly Property ProvidedName As String
        ReadOnly Property ProvidedName2 As String
        ReadOnly Property ProvidedName3 As String
        Function PublishAll(ByVal Doc As Global.TORTERIO.XMLStructure.XMLDocument.XMLDoc) As Integer
        Function PublishData(ByVal Doc As Global.TORTERIO.XMLStructure.XMLDocument.XMLDoc) As Integer
        Function PublishData(ByVal data As System.Collections.IList) As Integer
        Function QueryData(ByVal Doc As Global.TORTERIO.XMLStructure.XMLDocument.XMLDoc) As Object
        ReadOnly Property SupportsPublishDataByData As Boolean
        ReadOnly Property SupportsPublishDataByDoc As Boolean
        ReadOnly Property SupportsPulishAll As Boolean
        ReadOnly Property SupportsQuery As Boolean
    End Interface
End Namespace
