' Stand-in for the host's business layer (TORTERIO.BLL.FMCommon): small helpers shared by the FM
' modules.
Imports TORTERIO.PlugInLib
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL
    Public Class FMCommon

        ''' <summary>
        ''' The value as T, or Nothing (the default of T) for DBNull and Nothing.
        ''' </summary>
        Public Shared Function CheckDBNull(Of T)(ByVal value As Object) As T
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Return DirectCast(value, T)
        End Function

        ''' <summary>
        ''' Marks the rooms RKVIds as rented area (Zuweisen True) or not, on their rough-occupancy
        ''' assignments (T_FM_BELEGFLAECHE.vermietet), with user UID.
        ''' </summary>
        Public Shared Sub RaumZuweisenMietflaeche(ByVal ds As TORTERIODataSource, ByVal RKVIds As String(), ByVal UID As Integer, ByVal Zuweisen As Boolean)
            ds.ExcecuteNonQuery("UPDATE T_FM_BELEGFLAECHE SET vermietet = @v, CHUID = @uid, CHDAT = localtimestamp WHERE BER_ID = 1 AND RKV_ID = ANY(@rkv)",
                                ds.GetNewParameter("@v", Zuweisen), ds.GetNewParameter("@uid", UID), ds.GetNewParameter("@rkv", RKVIds))
        End Sub

        ''' <summary>
        ''' Asks the host to show the drawing element RKVId (Source names the asking module).
        ''' </summary>
        Public Shared Sub ZoomToElement(ByVal RKVId As String, ByVal PlugInManager As PlugInManager, ByVal Source As String)
            If PlugInManager IsNot Nothing Then PlugInManager.ZoomOnElement(RKVId, "", "", "", -1, True)
        End Sub

    End Class
End Namespace
