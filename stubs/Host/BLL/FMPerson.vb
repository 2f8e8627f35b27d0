' Stand-in for the host's business layer (TORTERIO.BLL.FMPerson, which the plug-in reaches as
' ISH.BLL.FMPerson and FMPerson): the personnel data T_FMS_PERSON.
Imports System.Data.Common
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL
    Public Class FMPerson

        ''' <summary>
        ''' The highest extra-staff number ("90" and five digits) in T_FMS_PERSON, "9000000" when there
        ''' is none; the caller adds 1. Runs on the caller's command (open connection).
        ''' </summary>
        Public Shared Function GetNextFreeExtPNR(ByVal cmd As DbCommand) As String
            cmd.CommandText = "SELECT max(PNR) FROM T_FMS_PERSON WHERE PNR LIKE '90_____' AND length(PNR) = 7"
            cmd.Parameters.Clear()
            Dim value As Object = cmd.ExecuteScalar
            Return If(value Is Nothing OrElse IsDBNull(value), "9000000", value.ToString)
        End Function

        ''' <summary>
        ''' The person PNR/DVERNR of T_FMS_PERSON (all columns); no row when unknown.
        ''' </summary>
        Public Shared Function GetPersonByPNR(ByVal ds As TORTERIODataSource, ByVal PNR As String, ByVal DVERNR As String) As DataTable
            Return ds.RunQuery("SELECT * FROM T_FMS_PERSON WHERE PNR = @pnr AND DVERNR = @dvernr",
                               ds.GetNewParameter("@pnr", PNR), ds.GetNewParameter("@dvernr", DVERNR))
        End Function

        ''' <summary>
        ''' The names (IDENT) of the persons in PNRs, a list split by Separator, joined by ", " in list
        ''' order; an unknown PNR stays as it is (database function dbo.PnrsToNames).
        ''' </summary>
        Public Shared Function PNRs2Names(ByVal ds As TORTERIODataSource, ByVal PNRs As String, ByVal Separator As String) As String
            Dim value As Object = ds.GetValue("SELECT dbo.PnrsToNames(@pnrs, @sep, ', ', '')",
                                              ds.GetNewParameter("@pnrs", If(PNRs, "")), ds.GetNewParameter("@sep", Separator))
            Return If(value Is Nothing OrElse IsDBNull(value), "", value.ToString)
        End Function

    End Class
End Namespace
