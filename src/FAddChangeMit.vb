' Dialog for choosing one person and an Abteilung, editing PNR, DVERNR and AbtId, which the caller
' reads after the dialog closes. The constructor shows the names for the given PNR, binds the
' Abteilung combo to the rows for the RKV id, and preselects abtId. Picking a person through
' PersonSelector fixes DVERNR to "1" and tries to preselect the Abteilung matching that person's
' DSTNRZK. Save and Exit only set the DialogResult.
Imports ISH
Imports ISH.XMLStructure
Imports ISH.BLL.Persons

Public Class FAddChangeMit

	Private _PNR As String
	Private _DVERNR As String
    Private _AbtId As Integer

    Private m_ds As ISHDataSource
    Private m_RkvId As String


    Public Property PNR As String
        Get
            Return _PNR
        End Get
        Set(ByVal value As String)
            _PNR = value
        End Set
    End Property

    Public Property DVERNR As String
        Get
            Return _DVERNR
        End Get
        Set(ByVal value As String)
            _DVERNR = value
        End Set
    End Property

    Public Property AbtId As Integer
        Get
            Return _AbtId
        End Get
        Set(ByVal value As Integer)
            _AbtId = value
        End Set
    End Property

    Public Sub New(ByVal ds As ISHDataSource, ByVal pnr As String, ByVal dvernr As String, ByVal abtId As Integer, ByVal rkvId As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        m_ds = ds
        m_RkvId = rkvId
        Me.PNR = pnr
        Me.DVERNR = dvernr
        Me.AbtId = abtId

        ' PNRs2Names turns the stored PNR into display names, using ";" as the separator.
        txtMitarbeiter.Text = ISH.BLL.FMPerson.PNRs2Names(m_ds, Me.PNR, ";")
        FillAbtCombo()
        ' An abtId of -1 means no preselection.
        If Not abtId = -1 Then
            Me.cmbAbteilung.SelectedValue = abtId
        End If
    End Sub

    Private Sub FillAbtCombo()


        Try
            Dim dt As DataTable = BLL.FMBelegungLayer.GetAbteilungenByRKVId(m_ds, m_RkvId)
            ' Display and value members are set before DataSource so the bound list shows
            ' NAME_LANG and yields ID as SelectedValue.
            cmbAbteilung.DisplayMember = "NAME_LANG"
            cmbAbteilung.ValueMember = "ID"
            cmbAbteilung.DataSource = dt
        Catch ex As Exception
            ' After this error the combo stays unbound, so cmdMit_Click stops before trying to
            ' match an Abteilung.
            LogHandler.ShowError(GetType(FAddChangeMit), "Fehler beim laden der Abteilungen!", ex)
        End Try

    End Sub

    Private Sub cmdMit_Click(sender As System.Object, e As System.EventArgs) Handles cmdMit.Click

        Dim selector As New ISH.BLL.Persons.PersonSelector(PNR, 1, m_ds, PersonSelector.FormContent.DatenFelder, PersonSelector.FormInitialState.Default, PersonSelector.ExternalActions.None, Nothing)
        If selector.ShowSelector(Me) = Windows.Forms.DialogResult.OK Then

            'Set person data
            Me.PNR = selector.PNRs.Replace(";", "")
            ' DVERNR is always reset to "1" after a new pick, and the person lookup below uses
            ' that value.
            Me.DVERNR = "1"
            Me.txtMitarbeiter.Text = selector.Names

            Dim dt As DataTable = ISH.BLL.FMPerson.GetPersonByPNR(m_ds, PNR, DVERNR)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' The quotes make Contains match a whole quoted code: DSTNRZK " 12 " becomes
                ' "'12'", which is found in a filter text "'12','13'" but not in "'123'".
                Dim Abteilung As String = "'" & dt.Rows(0)("DSTNRZK").ToString.Trim & "'"

                If Not Abteilung = String.Empty Then

                    ' This is the DataTable bound in FillAbtCombo; Nothing when loading failed there.
                    Dim dtCombo As DataTable = cmbAbteilung.DataSource
                    If dtCombo Is Nothing Then Return

                    For Each dr As DataRow In dtCombo.Rows
                        ' The first row whose filter contains the code wins, and the search stops
                        ' there.
                        If dr("FILTER_DSTNRZK").ToString.Contains(Abteilung) Then
                            cmbAbteilung.SelectedValue = dr("ID")
                            Return
                        End If
                    Next

                End If

            End If

        End If

    End Sub

    Private Sub cmdSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdSave.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdExit_Click(sender As System.Object, e As System.EventArgs) Handles cmdExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmbAbteilung_SelectedValueChanged(sender As System.Object, e As System.EventArgs) Handles cmbAbteilung.SelectedValueChanged
        ' Runs on every selection change, including the preselection done in the constructor and
        ' in cmdMit_Click, so AbtId follows the combo.
        Me.AbtId = cmbAbteilung.SelectedValue
    End Sub

End Class
