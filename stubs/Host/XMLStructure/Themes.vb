' Stand-in for the host's themes and theme nodes (TORTERIO.XMLStructure): a theme with its field table, the node
' that ties a graph object to a theme and holds its field values, and the property descriptor the host hands to
' IPlugIn (signatures only).
Imports TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects

Namespace TORTERIO.XMLStructure
    Public Class ISHTheme
        ''' <summary>Columns of FieldTable, in this order.</summary>
        Public Enum ThemeFieldCols
            Name
            DisplayName
            TypeInt
        End Enum

        Public Enum ThemeFieldDataTyp
            VarChar
        End Enum

        Public ReadOnly Property ThemeName As String
        Public ReadOnly Property FieldTable As New DataTable("ThemeFields")

        Public Sub New(ByVal themeName As String)
            Me.ThemeName = themeName
            FieldTable.Columns.Add("Name", GetType(String))
            FieldTable.Columns.Add("DisplayName", GetType(String))
            FieldTable.Columns.Add("TypeInt", GetType(Integer))
        End Sub

        ''' <summary>The field row of that name, or Nothing.</summary>
        Public Function GetField(ByVal fieldName As String) As DataRow
            Return FieldTable.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) String.Equals(r(ThemeFieldCols.Name).ToString, fieldName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub AddField(ByVal row As DataRow)
            FieldTable.Rows.Add(row)
        End Sub
    End Class

    Public Class ISHGraphNode
        Public Property GElement As ISHGBase
        Public Property ThemeStr As String
        ''' <summary>Field values of the node by field name.</summary>
        Public ReadOnly Property ThemeFieldValColl As New Dictionary(Of String, Object)

        ''' <summary>The field values as a table (columns Name, Value).</summary>
        Public ReadOnly Property ThemeFieldValues As DataTable
            Get
                Dim dt As New DataTable("ThemeFieldValues")
                dt.Columns.Add("Name", GetType(String))
                dt.Columns.Add("Value", GetType(Object))
                For Each kv As KeyValuePair(Of String, Object) In ThemeFieldValColl
                    dt.Rows.Add(kv.Key, kv.Value)
                Next
                Return dt
            End Get
        End Property
    End Class

    Public Class ISHTypeDescriptor
    End Class
End Namespace
