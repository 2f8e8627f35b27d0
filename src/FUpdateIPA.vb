' Lets the user pick, for each version key in the session's "DVersions" dictionary, a target
' version and mark it, then copies current person data from T_FMS_PERSON into T_FM_BELEGPERS for
' every marked version. The constructor fills the list once. Selecting a list item reloads
' cmbVersion with the versions the user may write. Picking in the combo stores the chosen version
' ID in the item's Tag. The checkbox writes "Ja" or "Nein" into the item's third column, which
' both Check4Update and the update run read. m_EnableEvents keeps the combo's rebinding from
' overwriting the selected item.
Imports ISH
Imports ISH.XMLStructure


Public Class FUpdateIPA

    Private m_DataSource As ISHDataSource
    Private m_DVersIds As Integer
    Private m_Bestand As Boolean
    Private m_ObjIds As String()
    ''' <summary>
    ''' False only while lstVersion_SelectedIndexChanged rebinds cmbVersion, so the
    ''' SelectedValueChanged events raised by binding do not replace the selected item's Tag and
    ''' name.
    ''' </summary>
    Private m_EnableEvents As Boolean = True

    ''' <summary>
    ''' Runs one UPDATE per item marked "Ja", all inside one transaction, so an error in any
    ''' statement rolls back every earlier one. The reported count is the sum of rows affected by
    ''' all statements.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click

        Me.Enabled = False

        Dim trans As Common.DbTransaction = Nothing
        Dim cmd As Common.DbCommand
        Dim iSuc As Integer

        Try

            cmdClose.Enabled = False
            cmdUpdate.Enabled = False

            m_DataSource.OpenConnection()

            cmd = m_DataSource.Connection.CreateCommand
            iSuc = 0

            trans = m_DataSource.Connection.BeginTransaction()
            For Each it As ListViewItem In lstVersion.Items

                If it.SubItems.Item(2).Text = "Ja" Then

                    Dim sSql As String = ""

                    sSql += "UPDATE T_FM_BELEGPERS " + vbCrLf
                    sSql += "SET " + vbCrLf
                    sSql += "T_FM_BELEGPERS.IPA_DSTNRK = T_FMS_PERSON.DSTNRK,  " + vbCrLf
                    sSql += "T_FM_BELEGPERS.IPA_DSTNRZK = T_FMS_PERSON.DSTNRZK, " + vbCrLf
                    ' The person number is kept only while AUSDAT is null or blank, or its
                    ' converted date lies after now; otherwise a single blank is stored. For
                    ' example, an empty AUSDAT copies PNR, and an AUSDAT in the past stores ' '.
                    sSql += "T_FM_BELEGPERS.IPA_PNR = CASE WHEN Len(LTrim(RTrim(IsNull(T_FMS_PERSON.AUSDAT,'') ))) = 0 OR dbo.FromX8Date_DDMMYYYY(AUSDAT) > getdate() THEN T_FMS_PERSON.PNR ELSE ' ' END,  " + vbCrLf
                    ' Same leaving-date rule as IPA_PNR, applied to DVERNR.
                    sSql += "T_FM_BELEGPERS.IPA_DVERNR =  CASE WHEN Len(LTrim(RTrim(IsNull(T_FMS_PERSON.AUSDAT,'') ))) = 0 OR dbo.FromX8Date_DDMMYYYY(AUSDAT) > getdate() THEN T_FMS_PERSON.DVERNR ELSE ' ' END, " + vbCrLf
                    sSql += "T_FM_BELEGPERS.FNAM = RTrim(T_FMS_PERSON.FNAM), " + vbCrLf
                    sSql += "T_FM_BELEGPERS.VNAM = RTrim(T_FMS_PERSON.VNAM), " + vbCrLf
                    ' Commas in IDENT become semicolons, e.g. "a,b" is stored as "a;b".
                    sSql += "T_FM_BELEGPERS.IDENT = Replace(RTrim(T_FMS_PERSON.IDENT),',',';') " + vbCrLf
                    sSql += "FROM T_FM_BELEGPERS " + vbCrLf
                    sSql += "INNER JOIN T_FMS_PERSON ON (T_FM_BELEGPERS.PNR = T_FMS_PERSON.PNR AND T_FM_BELEGPERS.DVERNR = T_FMS_PERSON.DVERNR)" + vbCrLf
                    ' The item's Tag holds the version ID, set either from the session dictionary
                    ' or by the combo. A Tag that cannot be converted to Long throws, which leads
                    ' to the rollback below.
                    sSql += "WHERE T_FM_BELEGPERS.VERSION_ID=" & CLng(it.Tag)

                    cmd.CommandText = sSql
                    cmd.Transaction = trans
                    iSuc = iSuc + cmd.ExecuteNonQuery

                End If
            Next
            trans.Commit()
            cmd.Dispose()

            MsgBox("Update erfolgreich durchgeführt!" & vbCrLf & "Es wurden " & iSuc & " Einträge aktualisiert!", MsgBoxStyle.Information, "Update...")

        Catch ex As Exception
            ' trans is still Nothing if the failure happened before BeginTransaction, e.g. in
            ' OpenConnection.
            If Not trans Is Nothing Then
                trans.Rollback()
            End If
            MsgBox("Fehler beim Update der Daten!" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Fehler...")
        End Try

        ' Runs on both success and failure, so the connection is closed and the buttons are
        ' re-enabled either way.
        If Not trans Is Nothing Then
            trans.Dispose()
        End If

        If Not m_DataSource Is Nothing Then
            m_DataSource.CloseConnection()
        End If

        cmdClose.Enabled = True
        cmdUpdate.Enabled = True

        Me.Enabled = True
    End Sub

    Public Sub New(ByVal DataSource As ISHDataSource, ByVal objIds As String())

        InitializeComponent()

        m_DataSource = DataSource
        m_ObjIds = objIds

        ' Sorting decides which element is m_ObjIds(0), the one FillVersionList uses to load the
        ' version table.
        Array.Sort(m_ObjIds)

        FillVersionList()
    End Sub

    ''' <summary>
    ''' Adds an item only for keys where the user may write either Bestand or Planung. The item is
    ''' marked "Ja" only when the right matches the kind of the stored version. For example, a key
    ''' with only Planung write whose version has BESTAND true is shown grey with "Nein".
    ''' </summary>
    Private Sub FillVersionList()
        Dim VersList As Dictionary(Of String, Integer) = CType(SessionService.Get("DVersions", Nothing), Dictionary(Of String, Integer))

        If Not VersList Is Nothing AndAlso VersList.Count > 0 Then

            ' The table is loaded once from the first six characters of the first sorted object id
            ' and is then filtered per key by ID. objIds must therefore hold at least one entry of
            ' six or more characters.
            Dim versions As DataTable = BLL.FMVersionLayer.GetVersionsByBerIdAndRKVId(m_DataSource, 2, m_ObjIds(0).Substring(0, 6), False)

            'throw version where user has no right to write data
            Dim secProviderBestand As LROOESecurityPolicy
            Dim secProviderPlanung As LROOESecurityPolicy
            For Each sVer As String In VersList.Keys
                secProviderBestand = LROOESecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement_Bestand", sVer)
                secProviderPlanung = LROOESecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement_Planung", sVer)
                If secProviderBestand.AllowWrite OrElse secProviderPlanung.AllowWrite Then
                    Dim i As ListViewItem = lstVersion.Items.Add(sVer, sVer)
                    i.Tag = VersList.Item(sVer)
                    Dim dv As New DataView(versions, "ID=" & VersList.Item(sVer), "", Data.DataViewRowState.CurrentRows)
                    If dv.Count > 0 Then
                        i.SubItems.Add(dv.Item(0).Item("NAME") & IIf(dv.Item(0).Item("BESTAND") = True, " (Bestand)", ""))
                        If (dv.Item(0).Item("BESTAND") = True AndAlso secProviderBestand.AllowWrite) OrElse (dv.Item(0).Item("BESTAND") = False AndAlso secProviderPlanung.AllowWrite) Then
                            i.SubItems.Add("Ja")
                        Else
                            i.BackColor = Color.Gainsboro
                            i.SubItems.Add("Nein")
                        End If
                    Else
                        ' A version that is no longer among the detail versions gets an empty name
                        ' and is not marked, so every item has the columns the other handlers read.
                        i.SubItems.Add("")
                        i.SubItems.Add("Nein")
                    End If
                End If
            Next

            ' Selecting the first item raises SelectedIndexChanged, which fills the combo and sets
            ' the checkbox for it.
            If lstVersion.Items.Count > 0 Then
                lstVersion.Items(0).Selected = True
            End If

            Check4Update()
        Else
            ' With no session versions, every input is disabled, so none of the other handlers can
            ' act.
            MsgBox("Es wurden noch keine Versionen angelegt!", MsgBoxStyle.Exclamation, "Versionen...")
            lstVersion.Enabled = False
            cmbVersion.Enabled = False
            chkUpdate.Enabled = False
            cmdUpdate.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the selected item into the checkbox and reloads the combo. With both rights, all
    ''' versions are shown. With only Bestand, rows with BESTAND&lt;&gt;0 are shown; with only
    ''' Planung, rows with BESTAND=0, both sorted by Version. Exceptions are swallowed, so events
    ''' are always re-enabled afterwards.
    ''' </summary>
    Private Sub lstVersion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstVersion.SelectedIndexChanged
        m_EnableEvents = False

        Try
            If lstVersion.SelectedItems.Count > 0 Then

                Dim it As ListViewItem = lstVersion.SelectedItems(0)
                chkUpdate.Checked = IIf(it.SubItems(2).Text = "Ja", True, False)

                ' Clearing the binding first empties the combo for the case where no view is bound
                ' below.
                cmbVersion.DataSource = Nothing
                Dim versions As DataTable = BLL.FMVersionLayer.GetVersionsByBerIdAndRKVId(m_DataSource, 2, it.Text, False)

                'throw version where user has no right to write data
                Dim secProviderBestand As LROOESecurityPolicy
                Dim secProviderPlanung As LROOESecurityPolicy

                secProviderBestand = LROOESecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement_Bestand", it.Text)
                secProviderPlanung = LROOESecurityProvider.GetInheritedSecPolicyProjectDependend("Belegungsmanagement_Planung", it.Text)

                Dim dv As DataView = Nothing
                If secProviderBestand.AllowWrite AndAlso secProviderPlanung.AllowWrite Then
                    dv = versions.DefaultView
                ElseIf secProviderBestand.AllowWrite Then
                    dv = New DataView(versions, "BESTAND<>0", "Version", Data.DataViewRowState.CurrentRows)
                ElseIf secProviderPlanung.AllowWrite Then
                    dv = New DataView(versions, "BESTAND=0", "Version", Data.DataViewRowState.CurrentRows)
                End If

                cmbVersion.ValueMember = "ID"
                cmbVersion.DisplayMember = "Name"
                If Not dv Is Nothing AndAlso dv.Count > 0 Then
                    cmbVersion.Enabled = True
                    cmbVersion.DataSource = dv
                Else
                    cmbVersion.Text = "keine Version vorhanden!"
                    cmbVersion.Enabled = False
                End If

                Dim isBestand As Boolean = BLL.FMVersionLayer.IsVersionBestand(it.Tag, m_DataSource)
                ' The checkbox is enabled only if the user holds the write right matching the kind
                ' of the version currently in the item's Tag.
                chkUpdate.Enabled = (isBestand And secProviderBestand.AllowWrite) Or (Not isBestand And secProviderPlanung.AllowWrite)

            End If
        Catch ex As Exception

        End Try

        m_EnableEvents = True

    End Sub

    ''' <summary>
    ''' The column text set here is the flag that cmdUpdate_Click and Check4Update test.
    ''' </summary>
    Private Sub chkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUpdate.Click
        If lstVersion.SelectedItems.Count > 0 Then
            lstVersion.SelectedItems(0).SubItems(2).Text = IIf(chkUpdate.Checked, "Ja", "Nein")
            Call Check4Update()
        End If
    End Sub

    Private Sub cmbVersion_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbVersion.SelectedValueChanged
        ' Ignores events during rebinding, with nothing selected, or with a null or DBNull value.
        ' Otherwise the chosen ID becomes the VERSION_ID the update filters on.
        If m_EnableEvents AndAlso lstVersion.SelectedItems.Count > 0 AndAlso cmbVersion.SelectedValue IsNot Nothing AndAlso Not IsDBNull(cmbVersion.SelectedValue) Then
            lstVersion.SelectedItems(0).Tag = cmbVersion.SelectedValue
            lstVersion.SelectedItems(0).SubItems(1).Text = cmbVersion.Text
            chkUpdate.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Enables cmdUpdate as soon as one item is marked "Ja"; with no items, or none marked, it
    ''' stays disabled.
    ''' </summary>
    Private Sub Check4Update()

        cmdUpdate.Enabled = False

        For Each it As ListViewItem In lstVersion.Items
            If it.SubItems.Item(2).Text = "Ja" Then
                cmdUpdate.Enabled = True
                Exit Sub
            End If
        Next
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
