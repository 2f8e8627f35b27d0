' Stand-in for the host's business layer (TORTERIO.BLL).
Namespace TORTERIO.BLL
    Public Class TORTERIOHelpProvider
        Inherits HelpProvider
    End Class
    Public Class FMVersionLayer
    End Class
    Public Class FMBelegungLayer
    End Class
    Public Class FMGBelegLayer
    End Class
    Public Class FMCommon
    End Class
    Public Class FMRKVLayer
    End Class
    Public Class InsertUpateManager
    End Class
    Public Class Versionsvergleich
        Inherits Form
    End Class
    Public Class FObjektSelect
        Inherits Form
    End Class
End Namespace
Namespace TORTERIO.BLL.Persons
    Public Class FMPerson
    End Class
    Public Class PersonSelector
    End Class
End Namespace
Namespace TORTERIO.BLL.Forms
    Public Class FIPAFindPers
        Inherits Form
    End Class
End Namespace
Namespace TORTERIO.BLL.DRARALIO
    Public Class FReports
        Inherits Form
    End Class
End Namespace
Namespace TORTERIO.BLL.Common
    Public Class ObjectKeyProvider
    End Class
End Namespace
