Imports TORTERIO.BLL.DRARALIO

''' <summary>
''' Helpers of the detailed occupancy that BelegMan calls: the next number for extra staff and the
''' data of the room list reports.
''' </summary>
Public NotInheritable Class BelegDetail

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Next free personnel number for an extra employee or training place ("90..." numbers). The
    ''' value is one above what FMPerson.GetNextFreeExtPNR returns, e.g. "9000012" gives 9000013.
    ''' Any failure, including a non-numeric result, returns -1.
    ''' </summary>
    Public Shared Function GetNext90PNR(ByVal ds As TORTERIODataSource) As Integer
        Try
            ds.OpenConnection()
            Dim cmdNext90 As System.Data.Common.DbCommand = ds.Connection.CreateCommand()
            Dim sNext90Pnr As String = FMPerson.GetNextFreeExtPNR(cmdNext90)
            cmdNext90.Dispose()
            Return CInt(sNext90Pnr) + 1
        Catch ex As Exception
            Return -1
        Finally
            If Not ds Is Nothing Then
                ds.CloseConnection()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Handler of FReports.UpdateReportDataSetEvent: loads the report's rows again through the
    ''' delegates BelegMan registered as user objects ("getraumliste", and for grouped or sorted
    ''' reports "getraumlistegrouped" / "getraumlistesortet") with the window's SQL parameters, and
    ''' puts them into the report's data as table "Raumliste". A report without these user objects
    ''' keeps its data.
    ''' </summary>
    Public Shared Sub UpdateReportDataSet(ByVal sender As Object, ByVal e As UpdateReportDataSetEventArgs)
        Dim tRepForm As FReports = TryCast(sender, FReports)
        If tRepForm Is Nothing OrElse e.DataSource Is Nothing Then Exit Sub

        Dim deGetRaumliste As [Delegate] = GetUserObject(tRepForm, "getraumliste")
        If deGetRaumliste Is Nothing Then Exit Sub

        ' The selected rooms are used when there are any, otherwise the floors of the drawing.
        Dim rkvIds As String = tRepForm.SelectedObjects
        If String.IsNullOrEmpty(rkvIds) OrElse rkvIds.Trim(" "c, ","c) = String.Empty Then
            If tRepForm.ObjectList IsNot Nothing Then rkvIds = String.Join(",", tRepForm.ObjectList)
        End If
        If String.IsNullOrEmpty(rkvIds) OrElse rkvIds.Trim(" "c, ","c) = String.Empty Then rkvIds = "''"

        Dim dt As DataTable = deGetRaumliste.DynamicInvoke(e.DataSource, GetSQLParameter(tRepForm, "@dversid"), GetSQLParameter(tRepForm, "@gversid"),
                                                           GetSQLParameter(tRepForm, "@flversid"), rkvIds)
        If dt Is Nothing Then Exit Sub

        Dim reportName As String = String.Concat(e.ReportName, "").ToLower
        If reportName.Contains("gruppiert") AndAlso GetUserObject(tRepForm, "getraumlistegrouped") IsNot Nothing Then
            Dim args As Object() = {dt, New Dictionary(Of String, Object), e.ReportName, reportName.Contains("direktion")}
            dt = GetUserObject(tRepForm, "getraumlistegrouped").DynamicInvoke(args)
        ElseIf reportName.Contains("sortiert") AndAlso GetUserObject(tRepForm, "getraumlistesortet") IsNot Nothing Then
            Dim args As Object() = {dt, New Dictionary(Of String, Object), New Dictionary(Of String, Object)}
            dt = GetUserObject(tRepForm, "getraumlistesortet").DynamicInvoke(args)
        End If
        If dt Is Nothing Then Exit Sub

        If e.ReportData Is Nothing Then e.ReportData = New DataSet("Report")
        If dt.DataSet IsNot Nothing Then dt = dt.Copy()
        dt.TableName = "Raumliste"
        If e.ReportData.Tables.Contains("Raumliste") Then e.ReportData.Tables.Remove("Raumliste")
        e.ReportData.Tables.Add(dt)
    End Sub

    Private Shared Function GetUserObject(ByVal tRepForm As FReports, ByVal name As String) As [Delegate]
        Dim obj As Object = Nothing
        If tRepForm.ReportControl.UserObjects.TryGetValue(name, obj) Then Return TryCast(obj, [Delegate])
        Return Nothing
    End Function

    ''' <summary>
    ''' A parameter that is missing or empty is passed as "-1", as BelegMan does for empty versions.
    ''' </summary>
    Private Shared Function GetSQLParameter(ByVal tRepForm As FReports, ByVal name As String) As String
        Dim value As String = Nothing
        If tRepForm.SQLParameters.TryGetValue(name, value) AndAlso Not String.IsNullOrEmpty(value) Then Return value
        Return "-1"
    End Function

End Class
