''' <summary>
''' Keys of the host properties (PropertyService) the plug-in reads. The name of each constant is
''' its key with the dots written as underscores.
''' </summary>
Public NotInheritable Class Configs

    ''' <summary>
    ''' True: the room assignment shows the workplace column by door number instead of room number.
    ''' </summary>
    Public Const RKVView_BelegMan_AlternativeAPColumnStyle As String = "RKVView.BelegMan.AlternativeAPColumnStyle"

    ''' <summary>
    ''' True: desk data is published from QRR_ARBEITSPLATZ instead of T_FM_BELEGPERS_AP.
    ''' </summary>
    Public Const RKVView_BelegMan_APPublish_QRR_ARBEITSPLATZ As String = "RKVView.BelegMan.APPublish_QRR_ARBEITSPLATZ"

    Private Sub New()
    End Sub

End Class
