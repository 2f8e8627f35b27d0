' A Windows Forms user control for editing one staff member's workplace row in T_FM_BELEGPERS,
' which is found by the row id given to the constructor. The constructor only stores ids and
' flags. Load reads the row, the person record and the department name, and fills the
' sub-department and function combos. Save then inserts or updates depending on m_New, Delete
' frees or removes the row, and Duplicate adds another row for the same person. Each handler opens
' and closes the shared data source connection itself. The host learns of results through the
' Closing and UpdateList events and the DataChanged field.
Imports TORTERIO
Imports GarlaRen.Belegung

''' <summary>
''' ucMit
''' </summary>
Public Class ucMit
  Private m_AbtId As Integer
  Private m_VersIds As String
  Private m_RaumNr As Integer
  Private m_Desk As Integer
  Private m_IPAPNR As String
  Private m_IPADVERNR As Integer
  Private m_RKVId As String
  Private m_UID As Integer
  Private m_RowId As Integer
  Private m_IPA_DSTNRK As String
  Private m_IPA_DSTNRZK As String
  Private m_FNAM As String
  Private m_VNAM As String
  Private m_IDENT As String
  Private m_PersType As Integer
  ''' <summary>
  ''' Starts True, and Load sets it False only for a row that is not APFREI. Save inserts a new
  ''' person while it is True and updates the existing row once it is False.
  ''' </summary>
  Private m_New As Boolean = True
  ''' <summary>
  ''' When m_ZustMit or m_ZustAus is set, Load skips the T_FMS_PERSON lookup and shows editable name
  ''' boxes instead, and Save also creates the person record itself.
  ''' </summary>
  Private m_ZustMit As Boolean = False
  Private m_ZustAus As Boolean = False
  ''' <summary>
  ''' Shared by every handler; each one opens the connection before its queries and closes it on
  ''' success and in its catch block.
  ''' </summary>
  Private m_dsixfms As TORTERIO.XMLStructure.TORTERIODataSource

  ''' <summary>
  ''' Closing is raised by Cancel and after a successful save; UpdateList is raised after insert,
  ''' update, delete and duplicate so the host can refresh its list.
  ''' </summary>
  Public Event Closing(ByVal sender As Object, ByVal e As EventArgs)
  Public Event UpdateList(ByVal sender As Object, ByVal e As EventArgs)

  ''' <summary>
  ''' Only stores the arguments; no database access happens until the Load event.
  ''' </summary>
  Public Sub New(ByVal dsixfms As TORTERIO.XMLStructure.TORTERIODataSource, ByVal AbtId As Integer, ByVal VersIDs As String, ByVal UID As Integer, ByVal RowID As Integer, ByVal IPAPNR As String, ByVal IPADVERNR As Integer, ByVal RKVId As String, Optional ByVal ZustMit As Boolean = False, Optional ByVal ZustAus As Boolean = False)
    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    m_RKVId = RKVId
    m_dsixfms = dsixfms
    m_AbtId = AbtId
    m_VersIds = VersIDs
    m_IPAPNR = IPAPNR
    m_IPADVERNR = IPADVERNR
    m_ZustAus = ZustAus
    m_ZustMit = ZustMit
    m_UID = UID
    m_RowId = RowID


    hlp.InitializeHelpNamespaceFromType(GetType(BelegMan))
  End Sub
  ' <summary>
  ' Form.Load event
  ' </summary>
  Private Sub ucMit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      m_dsixfms.OpenConnection()
      Dim dbComm As System.Data.IDbCommand = m_dsixfms.Connection.CreateCommand

      dbComm.CommandText = "SELECT * FROM T_FM_BELEGPERS WHERE ROW_ID=" & m_RowId.ToString

      Dim dbReader As IDataReader = dbComm.ExecuteReader
      If dbReader.Read() Then
        ' In normal mode this IDENT from the workplace row is shown first, and it is overwritten
        ' further down by the person record's Ident when one is found.
        If Not (m_ZustAus Or m_ZustMit) Then lblMitarbeiter.Text = dbReader.Item("IDENT")
        If Not (m_ZustAus Or m_ZustMit) Then Label2.Text = "Mitarbeiter:"
        txtUAbt.Text = dbReader.Item("UABTEILUNG").ToString
        txtFunktion.Text = dbReader.Item("FUNKTION").ToString
        txtBemerkung.Text = dbReader.Item("BEMERKUNG").ToString
        ' A free workplace leaves m_New True, so Save inserts a new person at room 0 and desk 0;
        ' the place label shows "0-0".
        If dbReader.Item("APFREI") Then
          lblPlatzNr.Text = "0-0"
          m_RaumNr = 0
          m_Desk = 0
        Else
          m_New = False
          cmdDelete.Enabled = True
          cmdSave.Text = "Speichern"
          ' The place label is room and desk joined by a dash, for example RAUMNR 12 and DESK 3
          ' give "12-3"; the next two lines rely on implicit string-to-Integer conversion.
          lblPlatzNr.Text = dbReader.Item("RAUMNR") & "-" & dbReader.Item("DESK")
          m_RaumNr = dbReader.Item("RAUMNR").ToString
          m_Desk = dbReader.Item("DESK").ToString
        End If
      End If
      ' The same command object is reused for the next queries, so this reader is closed before
      ' another one is opened.
      dbReader.Close()
      dbReader.Dispose()
      lblPNR.Text = m_IPAPNR

      ' In either mode there is no person record, so the name is typed in; the boxes start as
      ' "zusätzlicher" / "Mitarbeiter", and a training place gets a fixed, read-only name.
      If m_ZustAus Or m_ZustMit Then
        txtMitarbeiter.Visible = True
        txtFNAM.Visible = True
        lblMitarbeiter.Visible = False
        txtMitarbeiter.Left = txtBemerkung.Left
        txtMitarbeiter.Text = "Mitarbeiter"
        txtFNAM.Text = "zusätzlicher"
        If m_ZustAus Then
          txtMitarbeiter.Text = "Ausbildungsplatz"
          txtMitarbeiter.ReadOnly = True
        End If
      Else
        ' PNR goes through SqlText so embedded quotes are doubled; DVERNR is an Integer and is
        ' quoted as text.
        dbComm.CommandText = "SELECT * FROM T_FMS_PERSON WHERE PNR='" & SqlText(m_IPAPNR) & "' AND DVERNR='" & m_IPADVERNR & "'"
        dbReader = dbComm.ExecuteReader
        If dbReader.Read() Then
          If Not (m_ZustAus Or m_ZustMit) Then lblMitarbeiter.Text = dbReader.Item("Ident")
          m_IPA_DSTNRK = dbReader.Item("DSTNRK").ToString
          m_IPA_DSTNRZK = dbReader.Item("DSTNRZK").ToString
          ' Names are trimmed and cached here because Save and Duplicate build the person's ident
          ' from them.
          m_FNAM = Trim(dbReader.Item("FNAM").ToString & "")
          m_VNAM = Trim(dbReader.Item("VNAM").ToString & "")
          m_IDENT = Trim(dbReader.Item("IDENT").ToString & "")
          m_PersType = dbReader.Item("PersType")
        End If
        dbReader.Close()
        dbReader.Dispose()
      End If
      dbComm.CommandText = "SELECT NAME_LANG FROM T_FM_ABTEILUNG WHERE ID='" & m_AbtId & "'"

      lblAbt.Text = dbComm.ExecuteScalar
      ' The long department name may contain "<BR>" markup, which is stripped for the label.
      lblAbt.Text = lblAbt.Text.Replace("<BR>", "")

      ' FillCombos runs its own queries through RunQuery while this connection is still open.
      FillCombos()

      dbComm.Dispose()

      m_dsixfms.CloseConnection()

    Catch ex As Exception

      ' Verbindung mit dsixfms schließen
      If m_dsixfms IsNot Nothing Then
        m_dsixfms.CloseConnection()
      End If

      LogHandler.ShowError(GetType(ucMit), "Fehler beim befüllen der Personengrunddaten.", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Each combo gets the distinct values for this department and version, plus a "Bitte wählen..."
  ''' row inserted at index 0 so the placeholder is listed first. Errors are swallowed, so a failed
  ''' query just leaves a combo unfilled.
  ''' </summary>
  Private Sub FillCombos()
    Try
      'combo for UAbt
      cmbUAbt.ValueMember = "UABTEILUNG"
      cmbUAbt.DisplayMember = "UABTEILUNG"
      Dim dtUAbt As DataTable = m_dsixfms.RunQuery("SELECT DISTINCT UABTEILUNG FROM T_FM_BELEGPERS WHERE ABT_ID='" & m_AbtId & "' AND VERSION_ID='" & SqlText(m_VersIds) & "'")
      Dim dr As DataRow = dtUAbt.NewRow
      dr("UAbteilung") = "Bitte wählen..."
      dtUAbt.Rows.InsertAt(dr, 0)
      cmbUAbt.DataSource = dtUAbt

      'combo for Function
      cmbFunktion.ValueMember = "FUNKTION"
      cmbFunktion.DisplayMember = "FUNKTION"
      Dim dtFunktion As DataTable = m_dsixfms.RunQuery("SELECT DISTINCT FUNKTION FROM T_FM_BELEGPERS WHERE ABT_ID='" & m_AbtId & "' AND VERSION_ID='" & SqlText(m_VersIds) & "'")
      Dim dr1 As DataRow = dtFunktion.NewRow
      dr1("FUNKTION") = "Bitte wählen..."
      dtFunktion.Rows.InsertAt(dr1, 0)
      cmbFunktion.DataSource = dtFunktion

    Catch ex As Exception
    End Try
  End Sub

  Private Sub cmbUAbt_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbUAbt.SelectedValueChanged
    Try
      ' Picking an entry copies it into the free-text box; the placeholder is ignored so the
      ' loaded value stays.
      If cmbUAbt.Text <> String.Empty AndAlso cmbUAbt.Text <> "Bitte wählen..." Then
        txtUAbt.Text = cmbUAbt.Text
      End If
    Catch ex As Exception
    End Try
  End Sub

  Private Sub cmbFunktion_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbFunktion.SelectedValueChanged
    Try
      ' ValueMember and DisplayMember are the same column, so SelectedValue holds the same string
      ' as Text.
      If cmbFunktion.Text <> String.Empty AndAlso cmbFunktion.SelectedValue <> "Bitte wählen..." Then
        txtFunktion.Text = cmbFunktion.Text
      End If
    Catch ex As Exception
    End Try
  End Sub

  Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    RaiseEvent Closing(Me, New EventArgs)
  End Sub

  ''' <summary>
  ''' Set True after a save, delete or duplicate so the host can tell whether anything was written.
  ''' </summary>
  Public DataChanged As Boolean = False

  Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
    Try
      ' In additional-employee mode only the name box is checked for emptiness before saving.
      If m_ZustMit Then
        If txtMitarbeiter.Text = String.Empty Then
          MsgBox("Name, Unterabteilung und Funktion des Mitarbeiters müssen ausgefüllt werden!", MsgBoxStyle.Exclamation, "Mitarbeiter anlegen...")
          Exit Sub
        End If
      End If

      ' check if pnr is used by other rkv and ask, if should be made free
      If BLL.FMVersionLayer.IsVersionBestand(m_VersIds, m_dsixfms) Then

        Dim sOtherRkvId As String = M_Shared.APIsPNRUsedOtherRkvIds(m_dsixfms, m_IPAPNR, m_IPADVERNR, m_RKVId)

        If sOtherRkvId <> String.Empty Then

          Dim Result As MsgBoxResult = MsgBox("Mitarbeiter ist bereits bei einer anderen Liegenschaft / Objekt zugewiesen." & vbCrLf &
                                  "Wollen Sie den Mitarbeiter von den anderen Orten entfernen? (wird ein freier Arbeitsplatz)" & _
                                  vbCrLf & sOtherRkvId, MsgBoxStyle.DefaultButton1 Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, "Mitarbeiter entfernen...")


          If Result = MsgBoxResult.Yes Then
            Dim dt As DataTable = M_Shared.APGetRowsByPNR_ExcludeRkvId(m_dsixfms, m_IPAPNR, m_IPADVERNR, m_RKVId)

            For Each drow As DataRow In dt.Rows

              ' Only rows whose own version passes IsVersionBestand are touched.
              If BLL.FMVersionLayer.IsVersionBestand(drow("VERSION_ID"), m_dsixfms) Then

                ' In a desk-sharing room the row is moved to room 0 / desk 0 and then deleted;
                ' otherwise the workplace is only marked free.
                If M_Shared.APCheckRoomIsDeskSharing(m_dsixfms, drow("ROW_ID")) Then
                  M_Shared.APMove2Room(m_dsixfms, drow("ROW_ID"), 0, 0)
                  M_Shared.APDelete(m_dsixfms, drow("ROW_ID"))
                Else
                  M_Shared.APMakeFree(m_dsixfms, drow("ROW_ID"))
                End If
              End If
            Next
          ElseIf Result = MsgBoxResult.No Then
          ElseIf Result = MsgBoxResult.Cancel Then
            Exit Sub
          End If
        End If
      End If

      ' The connection is opened only after the user has confirmed the conflict check, since
      ' M_Shared calls above take the data source themselves.
      m_dsixfms.OpenConnection()

      If m_New Then
        ' With no person record (the Zust modes) the names come from the text boxes. With m_IDENT
        ' empty and the default texts, the ident becomes "zusätzlicher Mitarbeiter".
        If m_VNAM = String.Empty Then m_VNAM = txtMitarbeiter.Text
        If m_FNAM = String.Empty Then m_FNAM = txtFNAM.Text
        Dim IPA_IDENT As String = IIf(m_IDENT <> String.Empty, m_IDENT, Trim(Trim(m_FNAM) & " " & Trim(m_VNAM)))
        Dim IPA_FNAM As String = If(m_FNAM, "").ToString.Trim
        Dim IPA_VNAM As String = If(m_VNAM, "").ToString.Trim
        Dim objCommand As System.Data.IDbCommand = m_dsixfms.Connection.CreateCommand
        ' New rows are always placed at room 0, desk 0; DSTNRK/DSTNRZK left Nothing are passed as
        ' "".
        M_Shared.APInsertNewPerson(m_dsixfms, m_AbtId, m_VersIds, m_IPAPNR, m_IPADVERNR, IPA_IDENT, IPA_FNAM, IPA_VNAM, txtUAbt.Text, txtFunktion.Text, txtBemerkung.Text, 0, 0, If(m_IPA_DSTNRK, ""), If(m_IPA_DSTNRZK, ""), m_RKVId, m_UID)

        ' These modes have no T_FMS_PERSON record, so one is created here, with service numbers
        ' taken from the department's filter columns.
        If ((m_ZustAus Or m_ZustMit)) Then
          Dim dr As DataRow = m_dsixfms.RunQuery("SELECT * FROM T_FM_ABTEILUNG WHERE ID=" & m_AbtId).Rows(0)
          Dim IPA_DSTNRK As String = ""
          Dim IPA_DSTNRZK As String = ""
          If Not IsDBNull(dr("FILTER_DSTNRK")) Then
            If dr("FILTER_DSTNRK").ToString.Contains(",") Then
              IPA_DSTNRK = dr("FILTER_DSTNRK").ToString
              ' Keeps the text before the first comma minus one more character, then strips
              ' quotes. For example "'AB','CD'" has its comma at 4, Substring(0,3) gives "'AB",
              ' and the result is "AB".
              IPA_DSTNRK = IPA_DSTNRK.Substring(0, IPA_DSTNRK.IndexOf(",") - 1)
              IPA_DSTNRK = IPA_DSTNRK.Replace("'", "").Replace(",", "")
            Else
              IPA_DSTNRK = dr("FILTER_DSTNRK").ToString
              IPA_DSTNRK = IPA_DSTNRK.Replace("'", "").Replace(",", "")
            End If
          End If
          If Not IsDBNull(dr("FILTER_DSTNRZK")) Then
            If dr("FILTER_DSTNRZK").ToString.Contains(",") Then
              IPA_DSTNRZK = dr("FILTER_DSTNRZK").ToString
              IPA_DSTNRZK = IPA_DSTNRZK.Substring(0, IPA_DSTNRZK.IndexOf(",") - 1)
              IPA_DSTNRZK = IPA_DSTNRZK.Replace("'", "").Replace(",", "")
            Else
              IPA_DSTNRZK = dr("FILTER_DSTNRZK").ToString
              IPA_DSTNRZK = IPA_DSTNRZK.Replace("'", "").Replace(",", "")
            End If
          End If

          objCommand.Parameters.Clear()
          ' The type argument here always evaluates to 20, because this call is only reached when
          ' a Zust flag is set.
          BLL.FMBelegungLayer.InsertIntoIPA(m_dsixfms, objCommand, m_IPAPNR, m_IPADVERNR, "", IPA_IDENT, m_FNAM, m_VNAM, " ", " ", " ", " ", " ", "M", " ", " ", " ", " ",
                                            IPA_DSTNRK, " ", " ", " ", " ", " ", IPA_DSTNRZK, " ", " ", " ", " ", 0,
                                            " ", " ", " ", " ", " ", " ",
                                            " ", " ", " ", " ", " ", " ",
                                            " ", " ", " ", " ", " ", " ",
                                            IIf(m_ZustAus Or m_ZustMit, 20, 10), DRARALIOSecure.DRARALIOSecurityProvider.CurrentUser.MandantId)
        End If

        MsgBox("Mitarbeiter wurde erfolgreich angelegt!", MsgBoxStyle.Information, "Mitarbeiter ändern...")
        cmdSave.Text = "Speichern"
        cmdDelete.Enabled = True
        ' The control now behaves as an existing entry, so a later save would update rather than
        ' insert again.
        m_New = False
        RaiseEvent UpdateList(Me, New EventArgs)
      Else
        Dim objCommand As System.Data.IDbCommand = m_dsixfms.Connection.CreateCommand
        ' The update changes only sub-department, function and remark of this row; the place and
        ' person are left as they are.
        objCommand.CommandText = "UPDATE T_FM_BELEGPERS SET UABTEILUNG='" & SqlText(txtUAbt.Text) & "', FUNKTION='" & SqlText(txtFunktion.Text) & _
                               "', BEMERKUNG='" & SqlText(txtBemerkung.Text) & "' WHERE ROW_ID=" & m_RowId

        objCommand.ExecuteNonQuery()

        If m_VNAM = String.Empty Then m_VNAM = txtMitarbeiter.Text
        If m_FNAM = String.Empty Then m_FNAM = txtFNAM.Text
        ' Unlike the insert path, the ident here is always first name plus last name, and m_IDENT
        ' is not used.
        Dim IPA_IDENT As String = Trim(m_FNAM) & " " & Trim(m_VNAM)

        Dim dt As DataTable = m_dsixfms.RunQuery("SELECT * FROM T_FMS_PERSON WHERE PNR='" & SqlText(m_IPAPNR) & "'" & " AND DVERNR='" & m_IPADVERNR & "'")
        ' If no person record matches, Rows(0) throws and the catch reports the write error.
        Dim dr As DataRow = dt.Rows(0)
        ' Only person types above 10, such as the 20 written for additional employees and training
        ' places, have their person record rewritten from the edited names.
        If Val(dt.Rows(0).Item("PersType")) > 10 Then
          BLL.FMBelegungLayer.UpdateFromIPA(m_dsixfms, objCommand, m_IPAPNR, m_IPADVERNR, " ", IPA_IDENT, m_FNAM, m_VNAM, " ", " ", " ", " ", " ", "M", " ", " ", " ", " ",
                                            dr("DSTNRK"), " ", " ", " ", " ", " ", dr("DSTNRZK"), " ", " ", " ", " ", 0,
                                            " ", " ", " ", " ", " ", " ",
                                            " ", " ", " ", " ", " ", " ",
                                            " ", " ", " ", " ", " ", " ",
                                            dt.Rows(0).Item("PersType"))
        End If

        RaiseEvent UpdateList(Me, New EventArgs)
        MsgBox("Mitarbeiter wurde erfolgreich geändert!", MsgBoxStyle.Information, "Mitarbeiter ändern...")
      End If

      ' Both branches close the connection and then raise Closing so the host can dismiss the
      ' control.
      m_dsixfms.CloseConnection()
      DataChanged = True
      RaiseEvent Closing(Me, New EventArgs)
    Catch ex As Exception
      ' Verbindung mit dsixfms schließen
      If m_dsixfms IsNot Nothing Then
        m_dsixfms.CloseConnection()
      End If
      MsgBox("Fehler beim Schreiben in die Datenbank!" & vbCrLf & ex.ToString, MsgBoxStyle.Critical, "Fehler...")
    End Try
  End Sub

  Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
    Try
      If MsgBox("Wollen Sie diesen Mitarbeiter wirklich entfernen?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Mitarbeiter entfernen...") = MsgBoxResult.Yes Then
        ' Same rule as the conflict handling in Save: desk-sharing rows are moved to room 0 and
        ' deleted, and others are made free.
        If M_Shared.APCheckRoomIsDeskSharing(m_dsixfms, m_RowId) Then
          M_Shared.APMove2Room(m_dsixfms, m_RowId, 0, 0)
          M_Shared.APDelete(m_dsixfms, m_RowId)
        Else
          M_Shared.APMakeFree(m_dsixfms, m_RowId)
        End If
        cmdSave.Enabled = False
        DataChanged = True
        ' Reloading re-reads the row and labels from the database so the control shows its state
        ' after the removal.
        ucMit_Load(Me, Nothing)
        RaiseEvent UpdateList(Me, New EventArgs)
        MsgBox("Mitarbeiter wurde erfolgreich entfernt!", MsgBoxStyle.Information, "Mitarbeiter entfernen...")
      End If
    Catch ex As Exception
      LogHandler.ShowError(GetType(ucMit), "Fehler beim entfernen des Mitarbeiters.", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Inserts another workplace row for the same person at room 0, desk 0, with the current text-box
  ''' values. There is no Try here, so a failure propagates to the caller.
  ''' </summary>
  Private Sub cmdDuplicate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDuplicate.Click
    If MsgBox("Wollen Sie diesen Mitarbeiter wirklich duplizieren?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Mitarbeiter duplizieren...") = MsgBoxResult.Yes Then
      If m_VNAM = String.Empty Then m_VNAM = txtMitarbeiter.Text
      If m_FNAM = String.Empty Then m_FNAM = txtFNAM.Text
      Dim IPA_IDENT As String = IIf(m_IDENT <> String.Empty, m_IDENT, Trim(Trim(m_FNAM) & " " & Trim(m_VNAM)))
      Dim IPA_FNAM As String = If(m_FNAM, "").ToString.Trim
      Dim IPA_VNAM As String = If(m_VNAM, "").ToString.Trim
      ' Concatenating with "" turns a Nothing service number into an empty string.
      M_Shared.APInsertNewPerson(m_dsixfms, m_AbtId, m_VersIds, m_IPAPNR, m_IPADVERNR, IPA_IDENT, IPA_FNAM, IPA_VNAM, txtUAbt.Text, txtFunktion.Text, txtBemerkung.Text, 0, 0, m_IPA_DSTNRK & "", m_IPA_DSTNRZK & "", m_RKVId, m_UID)
      cmdSave.Enabled = False
      DataChanged = True
      ucMit_Load(Me, Nothing)
      RaiseEvent UpdateList(Me, New EventArgs)
    End If
  End Sub

  ''' <summary>
  ''' Doubles single quotes for use inside a quoted SQL literal and treats Nothing as empty, for
  ''' example a'b becomes a''b.
  ''' </summary>
  Private Shared Function SqlText(ByVal value As String) As String
    Return If(value, "").Replace("'", "''")
  End Function
End Class
