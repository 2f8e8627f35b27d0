' Stand-in for the host's open project (TORTERIO.XMLStructure.XMLProject): the active project and its data
' sources, taken from the stand-in host's settings file (<datasource name default connection>).
Imports System.Xml

Namespace TORTERIO.XMLStructure

    Public Class XMLProject

        Private Shared s_ActiveProject As XMLProject
        Private ReadOnly m_DataSources As New Dictionary(Of String, TORTERIODataSource)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>The open project; without one set, a project on the settings file.</summary>
        Public Shared Property ActiveProject As XMLProject
            Get
                If s_ActiveProject Is Nothing Then s_ActiveProject = New XMLProject()
                Return s_ActiveProject
            End Get
            Set(value As XMLProject)
                s_ActiveProject = value
            End Set
        End Property

        ''' <summary>The data source of that name in the settings file (one instance per name), or Nothing.</summary>
        Public Function GetDataSource(ByVal name As String) As TORTERIODataSource
            If m_DataSources.ContainsKey(name) Then Return m_DataSources(name)
            For Each node As XmlElement In HostSettings.Nodes("/settings/datasource")
                If String.Equals(node.GetAttribute("name"), name, StringComparison.OrdinalIgnoreCase) Then
                    Dim ds As New TORTERIODataSource(node.GetAttribute("connection").Replace("{PGPORT}", HostSettings.PgPort))
                    m_DataSources(name) = ds
                    Return ds
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The data source marked default="true" in the settings file, else the first one.</summary>
        Public ReadOnly Property DefaultDataSource As TORTERIODataSource
            Get
                Dim first As String = Nothing
                For Each node As XmlElement In HostSettings.Nodes("/settings/datasource")
                    If first Is Nothing Then first = node.GetAttribute("name")
                    If String.Equals(node.GetAttribute("default"), "true", StringComparison.OrdinalIgnoreCase) Then
                        Return GetDataSource(node.GetAttribute("name"))
                    End If
                Next
                Return If(first Is Nothing, Nothing, GetDataSource(first))
            End Get
        End Property

    End Class

End Namespace
