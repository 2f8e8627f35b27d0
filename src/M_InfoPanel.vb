' Shows a department area-allocation tab in the plug-in host's info panel, driven by the polylines
' currently selected in the graph document. UpdateInfoPanel sums the area of the selected
' room-type objects, then passes the first object's ID prefix on to a database query. The query
' result is grouped by department name into m_BelegUsedAreaList. PresentBelegInfoData then turns
' that dictionary and m_SelectedArea into a formatted table on the shared ucBelegInfo control. Any
' exception along this path is caught, so the grid simply keeps its previous content.
Imports TORTERIO.PlugInLib
Imports TORTERIO.BLL.Common
Imports TORTERIO.XMLStructure
Module M_InfoPanel

    ''' <summary>
    ''' Keyed by the query's NAME column, with one entry per department; filled in
    ''' UpdateInfoPanelThread and read in PresentBelegInfoData.
    ''' </summary>
    Dim m_BelegUsedAreaList As New Dictionary(Of String, BelegInfoData)
    ''' <summary>
    ''' Total area of the counted selected objects; the same value is shown in every grid row.
    ''' </summary>
    Dim m_SelectedArea As Double
    Const InfoPanelKey As String = "BelegungInfoPanel"
    Const InfoPanelName As String = "Belegungsplanung"

    ''' <summary>
    ''' A single control instance that is reused each time the tab is added again, so grid settings
    ''' survive RemoveInfoPanel.
    ''' </summary>
    Dim m_InfoPanelUC As New ucBelegInfo
    Dim m_InfoPanelInitialized As Boolean = False


    ''' <summary>
    ''' Removes only the tab; m_InfoPanelUC stays alive, and the next UpdateInfoPanel adds it back.
    ''' </summary>
    Public Sub RemoveInfoPanel(ByVal PlugInManager As TORTERIO.PlugInLib.PlugInManager)

        If PlugInManager.InfoPanel.TabPages.ContainsKey(InfoPanelKey) Then
            PlugInManager.InfoPanel.TabPages.RemoveByKey(InfoPanelKey)
        End If

    End Sub
    Public Sub UpdateInfoPanel(AbtID As Integer, ByVal PlugInManager As TORTERIO.PlugInLib.PlugInManager, dssql As TORTERIODataSource)


        Try

            ' The tab is keyed by InfoPanelKey, so repeated updates add it and dock the control
            ' only once.
            If PlugInManager.InfoPanel.TabPages.ContainsKey(InfoPanelKey) = False Then

                PlugInManager.InfoPanel.TabPages.Add(InfoPanelKey, InfoPanelName)
                PlugInManager.InfoPanel.TabPages(InfoPanelKey).Controls.Add(m_InfoPanelUC)
                m_InfoPanelUC.Dock = DockStyle.Fill

            End If
            If TORTERIO.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc IsNot Nothing AndAlso TORTERIO.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects IsNot Nothing Then
                Dim selObjects As ArrayList = TORTERIO.XMLStructure.XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SelectedObjects
                If selObjects IsNot Nothing AndAlso selObjects.Count > 0 Then

                    Dim ids As New ArrayList
                    m_SelectedArea = 0

                    ' Each selected object is cast to ISHGBase; an object of any other type
                    ' throws, and the outer Catch abandons the whole update.
                    For Each element As TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGBase In selObjects
                        If ObjectKeyProvider.IsValidRKVID(element.RKVId) Then
                            ' Only objects with GewerkID 0 or the Raum trade are counted; their
                            ' area comes from a cast to ISHGPolyLine, e.g. selected rooms of 12.5
                            ' and 20 give 32.5.
                            If element.GewerkID = 0 OrElse element.GewerkID = ObjectKeyProvider.GewerkIds.Raum Then
                                ids.Add(element.RKVId)
                                m_SelectedArea += DirectCast(element, TORTERIO.TORTERIO2DEngine.TORTERIOGraphObjects.ISHGPolyLine).Area

                            End If
                        End If
                    Next
                    If ids.Count > 0 Then
                        ' Only the first collected ID is used, cut to 10 characters; a shorter ID
                        ' makes Substring throw, and the update is skipped.
                        UpdateInfoPanelAreaList(dssql, ids(0).ToString.Substring(0, 10), AbtID)

                    End If

                Else
                    ' An empty selection clears the grid but leaves m_SelectedArea at its last
                    ' value.
                    m_InfoPanelUC.dgInfo.DataSource = Nothing
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The argument order dssql, ObjId, AbtId must match the index reads in UpdateInfoPanelThread.
    ''' </summary>
    Private Sub UpdateInfoPanelAreaList(dssql As TORTERIODataSource, ObjId As String, AbtId As Integer)

        Dim parameters As New ArrayList
        parameters.Add(dssql)
        parameters.Add(ObjId)
        parameters.Add(AbtId)
        UpdateInfoPanelThread(parameters)

    End Sub
    Private Sub UpdateInfoPanelThread(parameters As Object)

        Dim dssql As TORTERIODataSource = parameters(0)
        Dim ObjId As String = parameters(1)
        Dim AbtId As Integer = parameters(2)

        Try
            ' The list is cleared before querying, so a failed or skipped query leaves it empty
            ' while the grid keeps its old table.
            m_BelegUsedAreaList.Clear()

            Dim da As System.Data.Common.DbDataAdapter = dssql.GetDataAdapter
            da.SelectCommand = dssql.Connection.CreateCommand
            Dim dversid As String = TORTERIO.SessionService.Get("DVersionsSQL", -1)
            Dim gversid As String = TORTERIO.SessionService.Get("GVERSID", -1)
            ' Without both session version values nothing is queried or shown.
            If dversid <> String.Empty AndAlso gversid <> String.Empty Then
                ' Version lookup uses area 3 and the first 6 characters of the object ID.
                Dim rversid As String = GetRelatedVersionsOrActual(da, dversid, 3, ObjId.Substring(0, 6))
                Dim sqlVerbl As String = My.Resources.sqlBelegAreaListVersion
                sqlVerbl = sqlVerbl.Replace("@dversid", dversid)
                sqlVerbl = sqlVerbl.Replace("@gversid", gversid)
                sqlVerbl = sqlVerbl.Replace("@flversid", rversid)
                ' The placeholders in the resource SQL are replaced as plain text, so the values
                ' must already be valid SQL literals.
                sqlVerbl = sqlVerbl.Replace("@abtid", AbtId)


                da.SelectCommand.CommandText = sqlVerbl
                Dim t As New DataTable
                da.Fill(t)
                SyncLock m_BelegUsedAreaList
                    For Each r As DataRow In t.Rows
                        ' Rows that share a NAME merge into one entry: a GROB row fills the G
                        ' fields and any other source fills the D fields, while MaxArea and Source
                        ' take the last row's values.
                        If m_BelegUsedAreaList.ContainsKey(r.Item("NAME")) = False Then
                            m_BelegUsedAreaList.Add(r.Item("NAME"), New BelegInfoData)
                        End If
                        With m_BelegUsedAreaList.Item(r.Item("NAME"))
                            If r.Item("source") = "GROB" Then
                                .countGBeleg = r.Item("anz")
                                .sumGBeleg = r.Item("sumarea")
                                .Abteilung = r.Item("NAME")
                            Else
                                .countDBeleg = r.Item("anz")
                                .sumDBeleg = r.Item("sumarea")
                                .Abteilung = r.Item("NAME")
                            End If
                            .MaxArea = r.Item("MAXAREA")
                            .Source = r.Item("SOURCE")

                        End With
                    Next
                End SyncLock
                ' The grid is updated through Invoke on the control's own thread, and only once
                ' the control has a window handle.
                If Not m_InfoPanelUC.Handle = IntPtr.Zero Then
                    m_InfoPanelUC.Invoke(New EventHandler(AddressOf PresentBelegInfoData))
                End If


            End If
        Catch ex As Exception

        End Try


    End Sub


    Private Sub PresentBelegInfoData(sender As Object, e As EventArgs)

        Try
            Dim dt As New DataTable
            dt.Columns.Add("ABT")
            dt.Columns.Add("MAXAREA")
            dt.Columns.Add("USEDAREA")
            dt.Columns.Add("LEFTAREA")
            dt.Columns.Add("SELECTEDAREA")

            For Each binf As BelegInfoData In m_BelegUsedAreaList.Values
                Dim r As DataRow = dt.NewRow
                r.Item("ABT") = binf.Abteilung
                r.Item("MAXAREA") = Format(binf.MaxArea, "N2")
                r.Item("USEDAREA") = Format(binf.sumDBeleg + binf.sumGBeleg, "N2")
                ' LEFTAREA is computed from the formatted strings, e.g. MaxArea 150 with D 80 and
                ' G 40 gives USEDAREA 120.00 and LEFTAREA 30.00.
                r.Item("LEFTAREA") = Format(r.Item("MAXAREA") - r.Item("USEDAREA"), "N2")
                r.Item("SELECTEDAREA") = Format(m_SelectedArea, "N2")

                dt.Rows.Add(r)

            Next
            m_InfoPanelUC.dgInfo.DataSource = dt

            For Each dr As DataGridViewRow In m_InfoPanelUC.dgInfo.Rows
                Dim r As DataRow = DirectCast(dr.DataBoundItem, DataRowView).Row
                ' More than 10 left is shown in blue and below -10 in red; anything in between,
                ' e.g. -5, is shown in black.
                If r("LEFTAREA") > 10 Then
                    dr.Cells(m_InfoPanelUC.colLeftArea.Name).Style.ForeColor = Color.Blue

                ElseIf r("LEFTAREA") < -10 Then
                    dr.Cells(m_InfoPanelUC.colLeftArea.Name).Style.ForeColor = Color.Red
                Else
                    dr.Cells(m_InfoPanelUC.colLeftArea.Name).Style.ForeColor = Color.Black

                End If

            Next
        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Returns a comma-separated ID list: the destination versions related to SrcVersions if there
    ''' are any, otherwise every version in area BerId with BESTAND set whose RKV_ID starts with
    ''' RKVId. Returns an empty string if neither is found.
    ''' </summary>
    Private Function GetRelatedVersionsOrActual(ByVal da As System.Data.Common.DbDataAdapter, ByVal SrcVersions As String, ByVal BerId As Integer, ByVal RKVId As String) As String
        Dim ids As String = ""
        Dim relationTable As DataTable = GetVersionRelationsDestinations(da, SrcVersions, BerId)
        'get related versions
        If Not relationTable Is Nothing AndAlso relationTable.Rows.Count > 0 Then
            For Each rowx As DataRow In relationTable.Rows
                ' Destination IDs 5 and 7 give "5,7" once the trailing comma is trimmed.
                ids = ids & rowx("DEST_VERS_ID") & ","
            Next
            ids = ids.TrimEnd(","c)
        Else
            'get actual vers
            Dim vdt As New DataTable
            ' Single quotes in RKVId are doubled, and the match compares the leftmost RKVId.Length
            ' characters of RKV_ID.
            da.SelectCommand.CommandText = "SELECT * FROM T_FM_VERSION WHERE Ber_ID=" & BerId & " AND Left(RKV_ID," & RKVId.Length & ") ='" & RKVId.Replace("'", "''") & "'"
            da.Fill(vdt)
            If Not vdt Is Nothing AndAlso vdt.Rows.Count > 0 Then
                For Each rowx As DataRow In vdt.Rows
                    If rowx("BESTAND") = True Then
                        ids = ids & rowx("ID") & ","
                    End If
                Next
                ids = ids.TrimEnd(","c)
            End If
        End If
        Return ids

    End Function
    ''' <summary>
    ''' BerIds arrives as the integer BerId converted to text, e.g. "3"; an empty value drops the
    ''' area filter.
    ''' </summary>
    Private Function GetVersionRelationsDestinations(ByVal da As System.Data.Common.DbDataAdapter, ByVal SrcVersions As String, ByVal BerIds As String) As DataTable
        Dim dt As DataTable = Nothing
        Try
            dt = New DataTable
            Dim strSQL As String = "SELECT T_FM_VERSION_RELATION.*, FMDEST.NAME AS DESTNAME, FMDEST.VERSION AS DESTVERSION, FMBER.NAME AS BERNAME FROM T_FM_VERSION_RELATION "
            strSQL += " INNER JOIN T_FM_VERSION AS FMDEST ON T_FM_VERSION_RELATION.DEST_VERS_ID = FMDEST.ID"
            strSQL += " INNER JOIN T_FM_VERSION_BEREICH AS FMBER ON FMDEST.BER_ID = FMBER.ID"

            strSQL += " WHERE SRC_VERS_ID IN (" & SrcVersions & ")"
            If BerIds <> String.Empty Then
                strSQL += " AND FMBER.ID IN (" & BerIds & ")"
            End If
            da.SelectCommand.CommandText = strSQL
            da.Fill(dt)
        Catch ex As Exception
            ' Rethrown exceptions end up in the Catch of UpdateInfoPanelThread.
            Throw ex
        End Try
        Return dt
    End Function


    ''' <summary>
    ''' Per-department aggregate: row count and area sum for the GROB source and for the other
    ''' source, plus the department's maximum allowed area.
    ''' </summary>
    Private Class BelegInfoData

        Public countGBeleg As Integer
        Public sumGBeleg As Double
        Public Abteilung As String
        Public sumDBeleg As Double
        Public countDBeleg As Double
        Public Source As String

        Public MaxArea As Double
    End Class
End Module
