''' <summary>
''' Grid host whose column auto-generation is off, so only designer-defined columns appear.
''' </summary>
Public Class ucBelegInfo

    Public ReadOnly Property InfoGrid As DataGridView
        Get
            Return Me.dgInfo
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        dgInfo.AutoGenerateColumns = False
    End Sub

End Class
