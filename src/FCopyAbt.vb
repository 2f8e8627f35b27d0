' Copies one department record, found by the id given to the constructor, from a chosen source
' version into a version of a target object the user picks. The constructor loads the source row
' and fills the source version list. Choosing a target object fills the destination version list.
' Each selection change in either list re-runs an overlap check that enables or disables OK, and
' OK passes both version ids, the source row's ID and the target object id to
' FMBelegungLayer.CopyAbteilung.
Imports System.Windows.Forms
Imports TORTERIO
Imports TORTERIO.BLL
Imports TORTERIO.XMLStructure

Public Class FCopyAbt
    Private m_ds As TORTERIODataSource
    ''' <summary>
    ''' First row returned for the constructor's id; its RKV_ID drives the source version query and
    ''' its ID the overlap check and the copy. It stays Nothing if the lookup returns no rows.
    ''' </summary>
    Private m_drSourceAbt As DataRow

    Public Sub New(ByVal ds As TORTERIODataSource, ByVal abtId As Integer)
        InitializeComponent()
        m_ds = ds
        ' Must run before LoadSourceVersions, which reads RKV_ID from the row loaded here.
        LoadSourceAbt(abtId)
        LoadSourceVersions()
    End Sub

    Private Sub LoadSourceAbt(ByVal id As Integer)
        Dim dtDaten As DataTable
        dtDaten = FMBelegungLayer.GetAbteilungByID(m_ds, id)
        If Not dtDaten Is Nothing AndAlso dtDaten.Rows.Count > 0 Then
            m_drSourceAbt = dtDaten.Rows(0)
        End If
    End Sub

    Private Sub LoadSourceVersions()
        Dim dtDaten As DataTable
        dtDaten = FMVersionLayer.GetVersionsByBerIdAndRKVId(m_ds, 2, m_drSourceAbt("RKV_ID"), False)
        If Not dtDaten Is Nothing AndAlso dtDaten.Rows.Count > 0 Then
            Me.cmbSrcVersions.DisplayMember = "NAME"
            Me.cmbSrcVersions.ValueMember = "ID"
            Me.cmbSrcVersions.DataSource = dtDaten
        Else
            MsgBox("Es gibt leider keine Versionen die die Quellabteilung verwenden." + vbCrLf + "Bitte prüfen Sie ihre Daten.", MsgBoxStyle.Exclamation, "Keine Daten vorhanden...")
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Close()
        End If
    End Sub

    Private Sub LoadDestVersions()
        Dim dtDaten As DataTable
        ' The target object id is held in txtObjekt.Tag, which cmdSelectObjekt_Click sets just
        ' before calling this method.
        dtDaten = FMVersionLayer.GetVersionsByBerIdAndRKVId(m_ds, 2, Me.txtObjekt.Tag, False)
        If Not dtDaten Is Nothing AndAlso dtDaten.Rows.Count > 0 Then
            Me.cmbDestVersions.DisplayMember = "NAME"
            Me.cmbDestVersions.ValueMember = "ID"
            ' OK is enabled before the DataSource is set, because setting it raises
            ' SelectedValueChanged, whose check may disable OK again.
            Me.OK_Button.Enabled = True
            Me.cmbDestVersions.DataSource = dtDaten
            Me.cmbDestVersions.Enabled = True
        Else
            MsgBox("Es sind leider keine Versionen im gewählten Zielobjekt vorhanden.", MsgBoxStyle.Exclamation, "Keine Versionen vorhanden...")
            ' Without destination versions there is no target for the copy, so OK and the list are
            ' both disabled.
            Me.OK_Button.Enabled = False
            Me.cmbDestVersions.Enabled = False
        End If
    End Sub
    Private Sub cmdSelectObjekt_Click(sender As Object, e As EventArgs) Handles cmdSelectObjekt.Click
        Dim sObjektId = ""
        ' Passes the current target object, if one is chosen, to the selection dialog; otherwise
        ' an empty string.
        If Me.txtObjekt.Tag <> String.Empty Then sObjektId = Me.txtObjekt.Tag

        Dim objSelect As New FObjektSelect(m_ds, "Belegungsmanagement", DRARALIOSecurityProvider.ProviderInstance, sObjektId)
        If objSelect.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Me.txtObjekt.Tag = objSelect.ObjektId
            Me.txtObjekt.Text = objSelect.ObjektBez
            LoadDestVersions()
        End If
    End Sub

    Private Sub cmbDestVersions_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbDestVersions.SelectedValueChanged, cmbSrcVersions.SelectedValueChanged
        ' Runs for both lists but skips until a destination version exists, for example while the
        ' source list fills in the constructor.
        If Me.cmbDestVersions.SelectedItem IsNot Nothing Then
            ' Setting the DataSource in LoadDestVersions also raises this event, so the check runs
            ' on the first version too. A source version chosen later is checked the same way.
            Dim dtAbtPers = FMBelegungLayer.GetPersIntersections(m_ds, cmbSrcVersions.SelectedValue, m_drSourceAbt("ID"), cmbDestVersions.SelectedValue)
            If Not dtAbtPers Is Nothing AndAlso dtAbtPers.Rows.Count > 0 Then
                ' Sorted, comma-separated IDENT values: rows "B" and "A" give "A, B".
                Dim lstPers = Join((From row As DataRow In dtAbtPers.Rows Select ident = row("IDENT").ToString).OrderBy(Function(ident) ident).ToArray, ", ")
                MsgBox("Es wurde festgestellt das die unten angegebenen Personen bereits im Ziel vorhanden sind." + vbCrLf + lstPers, MsgBoxStyle.Exclamation, "Personen vorhanden...")
                OK_Button.Enabled = False
            Else
                OK_Button.Enabled = True
            End If
        End If
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            ' If the copy throws, the error is logged and the dialog stays open so the user can
            ' retry or cancel.
            FMBelegungLayer.CopyAbteilung(m_ds, cmbSrcVersions.SelectedValue, m_drSourceAbt("ID"), cmbDestVersions.SelectedValue, Me.txtObjekt.Tag)
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        Catch ex As Exception
            LogHandler.LogError(GetType(FCopyAbt), "Fehler beim kopieren der Abteilung.", ex)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

End Class
