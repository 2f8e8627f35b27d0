' Stand-in for the host's business layer (TORTERIO.BLL.FMRKVLayer): names of the rooms of the room
' register (QRR_RAUM).
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL
    Public Class FMRKVLayer

        ''' <summary>
        ''' The door-sign number (TUERSNR) of room RKVId, or its RAUMBUCHNUMMER when UseTuersNr is
        ''' False; NotFoundText when the room or the value is missing.
        ''' </summary>
        Public Shared Function GetRoomName(ByVal ds As TORTERIODataSource, ByVal RKVId As String, ByVal UseTuersNr As Boolean, ByVal NotFoundText As String) As String
            Dim value As Object = ds.GetValue("SELECT " & If(UseTuersNr, "TUERSNR", "RAUMBUCHNUMMER") & " FROM QRR_RAUM WHERE RKV_ID = @rkv",
                                              ds.GetNewParameter("@rkv", RKVId))
            Dim name As String = If(value Is Nothing OrElse IsDBNull(value), "", value.ToString.Trim)
            Return If(name = String.Empty, NotFoundText, name)
        End Function

    End Class
End Namespace
