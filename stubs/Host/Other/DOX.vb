' Stand-in for the host's DOX document framework (DOX.Framework.Core), compile-only: the plug-in reaches it only from
' Beleg_AP_ScriptIconHandler.OnCommandExecuted, which nothing subscribes (and its ApplicationSpace is always
' Nothing). The functions return nothing.
Imports TORTERIO.XMLStructure

Namespace DOX.Framework.Core
    Public Class ApplicationSpace
        ''' <summary>The framework's security provider (not modelled).</summary>
        Public Property SecurityProvider As Object
    End Class

    Public Class SingleEntryCommandParameter
        Public Property GUID As String
    End Class

    Public Class PIDXEntry
        Public Property GUID As String
    End Class

    Public Class FixedGUIDs
        Public Shared ReadOnly BAUDOK_AppSpaceUid As Guid = Guid.Empty
    End Class

    Public Class DataElements
        Public Shared Function SelectElement(ByVal ds As TORTERIODataSource, ByVal guid As String, ByVal filter As String) As PIDXEntry
            Return Nothing
        End Function
    End Class

    Public Class DataElementPosition
        Public Shared Function SelectPosition(ByVal ds As TORTERIODataSource, ByVal xmlPath As String, ByVal elementUid As Guid, ByVal symbolUid As Guid) As DataTable
            Return Nothing
        End Function
    End Class
End Namespace

Namespace DOX.Framework.Core.DataSettings
    Public Class SpecialFunctions
        Public Shared Function GetSymbRepresentation(ByVal ds As TORTERIODataSource, ByVal appSpaceUid As Guid, ByVal userId As Integer) As Guid
            Return Guid.Empty
        End Function
    End Class
End Namespace

Namespace DOX.Framework.Core.Events
    Public Class Command
        Public Property Name As String
    End Class

    Public Class CommandExecutedEventArgs
        Inherits EventArgs

        Public Property Command As Command
        Public Property Param As Object
    End Class
End Namespace
