' Lets the user browse, filter, create, copy, edit and delete the department rows of
' T_FM_ABTEILUNG. Two filter combos, one for department name and one for property/object, narrow
' each other and the grid. Selecting a grid row loads it into the edit fields. The New and Copy
' buttons switch to insert mode through m_New. Save validates the fields, turns both filter lists
' into quoted comma lists, inserts or updates with parameters and then reloads the grid under the
' current filters. SelCombosActive stops the combo events from firing while lists are rebound, and
' m_ObjektAlt keeps the loaded object so a move can be refused while persons are still assigned.
Imports ISH.XMLStructure
Imports ISH.RKVView.CommonUIControls.Tools

Public Class ucAbtEdit
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Data source for every query, connection and command in the control.
    ''' </summary>
    Dim m_dsixfms As ISHDataSource
    Dim m_Abteilung, m_RKVId As String
    ''' <summary>
    ''' User id written into CRUID and CHUID on insert and into CHUID on update.
    ''' </summary>
    Dim m_UID As Integer
    Dim m_ParentSplitter As SplitContainer
    Dim m_SecPolicy As LROOESecurityPolicy
    ''' <summary>
    ''' True while the edit fields describe a department that does not exist yet. Save then inserts
    ''' instead of updating. It is set by New and Copy and cleared by a grid selection or a
    ''' successful save.
    ''' </summary>
    Dim m_New As Boolean = False
    ''' <summary>
    ''' Guard for the two selection combos. While it is False, their SelectedIndexChanged handlers
    ''' do nothing, so rebinding DataSource or setting SelectedIndex cannot start another refill.
    ''' </summary>
    Dim SelCombosActive As Boolean = True
    ''' <summary>
    ''' Value of the "Bitte auswählen..." placeholder row in both selection combos. Callers strip it
    ''' with Replace(EmptyCmb, ""), so choosing the placeholder gives an empty filter, which means
    ''' no filter.
    ''' </summary>
    Private Const EmptyCmb As String = "XXX"

    Public Sub New(ByVal dsixfms As ISHDataSource, ByVal Abteilung As String, ByVal RKVId As String, _
                   ByVal ParentSplitter As SplitContainer, ByVal UID As Integer)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        m_dsixfms = dsixfms
        m_Abteilung = Abteilung
        m_RKVId = RKVId
        m_UID = UID
        ' The grid shows only its designer-defined columns, even though the query returns every
        ' department column.
        dgAbt.AutoGenerateColumns = False
        m_ParentSplitter = ParentSplitter
        ' The parent's first panel is hidden from the moment this control is created.
        m_ParentSplitter.Panel1Collapsed = True

        ' Points the help provider at the help namespace of the BelegMan type.
        CType(hlp, TORTERIO.BLL.TORTERIOHelpProvider).InitializeHelpNamespaceFromType(GetType(BelegMan))

    End Sub

    Private Sub ucAbtEdit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dgAbt.AutoGenerateColumns = False
        FillCombos()
        FillAbtList()
    End Sub

    ''' <summary>
    ''' Rebinds the two selection combos. Nothing for a parameter leaves that combo untouched, an
    ''' empty string loads it unfiltered, and any other value filters it. Load fills both
    ''' unfiltered, choosing an object refills only the department combo, and choosing a department
    ''' refills only the object combo.
    ''' </summary>
    Private Sub FillCombos(Optional ByVal RKVID As String = "", Optional ByVal AbtName As String = "")
        Dim sql, CurRKV_ID As String
        ' Setting DataSource and SelectedIndex below raises SelectedIndexChanged, and the handlers
        ' must ignore it until the refill is finished.
        SelCombosActive = False
        If Not m_dsixfms Is Nothing Then
            If Not RKVID Is Nothing Then
                cmbSelAbt.DisplayMember = "NAME_LANG"
                cmbSelAbt.ValueMember = "NAME_LANGORI"
                If RKVID = String.Empty Then
                    ' The text is shown with '<BR>' turned into a space, but the untouched text is
                    ' the value. For example, "A<BR>B" shows as "A B" while filters still match
                    ' the stored "A<BR>B".
                    sql = "SELECT DISTINCT replace(NAME_LANG,'<BR>',' ') as NAME_LANG, NAME_LANG as NAME_LANGORI FROM T_FM_ABTEILUNG ORDER BY NAME_LANG"
                Else
                    sql = "SELECT DISTINCT replace(NAME_LANG,'<BR>',' ') as NAME_LANG, NAME_LANG as NAME_LANGORI FROM T_FM_ABTEILUNG WHERE RKV_ID='" & RKVID.Replace("'", "''") & "' ORDER BY NAME_LANG"
                End If
                CurRKV_ID = ""
                Dim dtpt As DataTable = m_dsixfms.RunQuery(sql)
                Dim drpt As DataRow = dtpt.NewRow()
                drpt.Item("NAME_LANG") = "Bitte auswählen..."
                drpt.Item("NAME_LANGORI") = EmptyCmb
                ' The placeholder is inserted at index 0, so SelectedIndex = 0 below always picks
                ' it first.
                dtpt.Rows.InsertAt(drpt, 0)
                ' The current selection is read before rebinding, because assigning DataSource
                ' resets it. It is then restored by value if it was set.
                If Not cmbSelAbt.SelectedItem Is Nothing Then
                    CurRKV_ID = cmbSelAbt.SelectedValue
                End If
                cmbSelAbt.DataSource = dtpt
                cmbSelAbt.SelectedIndex = 0
                If CurRKV_ID <> String.Empty Then
                    cmbSelAbt.SelectedValue = CurRKV_ID
                End If
            End If
            If Not AbtName Is Nothing Then
                cmbSelLieg.DisplayMember = "Liegname"
                cmbSelLieg.ValueMember = "RKVID"
                If AbtName = String.Empty Then
                    ' The value is LiegID + '-' + ObjID. FillAbtList and the department query
                    ' compare it with T_FM_ABTEILUNG.RKV_ID, so that column is expected in the
                    ' same form.
                    sql = "select distinct (Wirtschaftskoerper + '-' + Bez) as Liegname, (T_Objekt.LiegID + '-' + ObjID) as RKVID " & _
                    "FROM T_LIEGENSCHAFT INNER JOIN T_OBJEKT ON T_LIEGENSCHAFT.LIEGID=T_Objekt.LIEGID"
                Else
                    ' Keeps only the objects that have a department with exactly this stored
                    ' NAME_LANG.
                    sql = "select * from (select distinct (Wirtschaftskoerper + '-' + Bez) as Liegname, (T_Objekt.LiegID + '-' + ObjID) as RKVID " & _
                    "FROM T_LIEGENSCHAFT INNER JOIN T_OBJEKT ON T_LIEGENSCHAFT.LIEGID=T_Objekt.LIEGID) as tmp Where tmp.RKVID in (select RKV_ID from T_FM_Abteilung where [NAME_LANG]='" & AbtName.Replace("'", "''") & "')"
                End If
                CurRKV_ID = ""
                Dim dtpt As DataTable = m_dsixfms.RunQuery(sql)
                ' Rows the user may not read are collected first and removed after the loop,
                ' because a DataTable row collection cannot change while For Each enumerates it.
                Dim removes As New ArrayList
                For Each rw As DataRow In dtpt.Rows
                    Try
                        ' Reads the inherited security policy for each object. If the check
                        ' throws, the row stays in the list.
                        If Not LROOESecurityProvider.GetInheritedSecPolicyProjectDependend("BelegungsManagement_Bestand", rw("RKVID")).AllowRead Then
                            removes.Add(rw)
                        End If
                    Catch ex As Exception

                    End Try
                Next
                For Each remRow As DataRow In removes
                    dtpt.Rows.Remove(remRow)
                Next
                ' Commits the removals before the placeholder row is added.
                dtpt.AcceptChanges()

                Dim drpt As DataRow = dtpt.NewRow()
                drpt.Item("Liegname") = "Bitte auswählen..."
                drpt.Item("RKVID") = EmptyCmb
                dtpt.Rows.InsertAt(drpt, 0)
                If Not cmbSelLieg.SelectedItem Is Nothing Then
                    CurRKV_ID = cmbSelLieg.SelectedValue
                End If
                cmbSelLieg.DataSource = dtpt
                cmbSelLieg.SelectedIndex = 0
                If CurRKV_ID <> String.Empty Then
                    cmbSelLieg.SelectedValue = CurRKV_ID
                End If
            End If
        End If
        SelCombosActive = True
    End Sub

    ''' <summary>
    ''' Loads the grid with departments and their display name, filtered by object id and/or stored
    ''' long name. Both empty means all departments. It also refreshes the two value combos used for
    ''' the NRK and NRZK filter lists.
    ''' </summary>
    Private Sub FillAbtList(Optional ByVal LiegID As String = "", Optional ByVal AbtName As String = "")
        Try
            If Not m_dsixfms Is Nothing Then
                Dim sql As String
                Dim filter As String = ""
                If LiegID <> String.Empty Then
                    ' Quotes in the value are doubled so it can sit inside the SQL literal.
                    filter = " ABT.RKV_ID='" & LiegID.Replace("'", "''") & "' "
                End If
                If AbtName <> String.Empty Then
                    If filter <> String.Empty Then
                        ' With both filters set, the WHERE becomes " ABT.RKV_ID='x' and
                        ' ABT.NAME_LANG='y' ".
                        filter &= " and "
                    End If
                    filter = filter & " ABT.NAME_LANG='" & AbtName.Replace("'", "''") & "' "
                End If
                ' OBJBEZ uses the object name when it is non-blank, otherwise the class-3 project
                ' name, followed by the RKV_ID in brackets. For example, blank BEZ, project "P"
                ' and RKV_ID "123456-001" give "P (123456-001)".
                sql = "SELECT  abt.id as abteilungsid,case when len(isnull(OBJ.BEZ,'')) > 0 then obj.bez else fms.name end + ' (' + ABT.RKV_ID + ')' AS OBJBEZ," & vbNewLine
                sql = sql & "ABT.* FROM T_FM_ABTEILUNG AS ABT" & vbNewLine
                ' The object is found from the first 6 and last 3 characters of RKV_ID, which
                ' matches the LiegID-ObjID form built in FillCombos.
                sql = sql & "LEFT JOIN T_OBJEKT AS OBJ ON LEFT(ABT.RKV_ID,6)=OBJ.LIEGID AND RIGHT(ABT.RKV_ID,3)=OBJ.OBJID" & vbNewLine
                sql = sql & "LEFT JOIN fmsProject AS fms ON abt.rkv_id = fms.rkv_key and 3 = fms.classid" & vbNewLine
                If filter <> String.Empty Then
                    sql = sql & " where " & filter
                End If
                sql = sql & "  ORDER BY OBJBEZ,ABT.NAME_KURZ"

                DataGridViewServiceProvider.Fill(dgAbt, m_dsixfms.RunQuery(sql))

                cmbNRK.DisplayMember = "DSTNRK"
                cmbNRK.ValueMember = "DSTNRK"
                ' Only distinct, non-null, non-blank values from T_FMS_PERSON are offered for
                ' adding to the lists.
                cmbNRK.DataSource = m_dsixfms.RunQuery("SELECT DISTINCT DSTNRK FROM T_FMS_PERSON WHERE DSTNRK is not NULL AND Len(RTrim(DSTNRK))>0 ORDER BY DSTNRK")
                cmbNRZK.DisplayMember = "DSTNRZK"
                cmbNRZK.ValueMember = "DSTNRZK"
                cmbNRZK.DataSource = m_dsixfms.RunQuery("SELECT DISTINCT DSTNRZK FROM T_FMS_PERSON WHERE DSTNRZK is not NULL AND Len(RTrim(DSTNRZK))>0 ORDER BY DSTNRZK")
            End If
        Catch ex As Exception
            ' The connection is closed before the message, so a failed query does not leave it
            ' open.
            If Not m_dsixfms Is Nothing Then
                m_dsixfms.CloseConnection()
            End If
            MsgBox("Fehler beim Laden der Abteilungsliste!" & vbNewLine & ex.ToString, MsgBoxStyle.Critical, "Fehler...")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected department into the edit fields and leaves insert mode. Save starts
    ''' disabled because nothing has been changed yet. Any error while reading the row leaves the
    ''' fields as they are.
    ''' </summary>
    Private Sub dgAbt_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgAbt.SelectionChanged
        Try
            If dgAbt.SelectedRows.Count > 0 Then
                m_New = False
                cmdSave.Enabled = False
                Dim rw As DataRow = CType(dgAbt.SelectedRows(0).DataBoundItem, DataRowView).Row
                txtNameGrp.Text = rw("NAME").ToString
                txtNameKurz.Text = rw("NAME_KURZ").ToString
                txtNameLang.Text = rw("NAME_LANG").ToString
                txtKopf.Text = rw("Kopf").ToString
                txtObjekt.Text = rw("OBJBEZ").ToString
                ' The Tag holds the RKV_ID that Save writes, while Text only shows the display
                ' name.
                txtObjekt.Tag = rw("RKV_ID").ToString
                ' The loaded object is remembered so Save can detect that the department is being
                ' moved to another object.
                m_ObjektAlt = rw("rkv_id").ToString
                txtDirektion.Text = rw("Direktion").ToString
                ' The filters are stored as a quoted, comma-separated list. "'A','B'" becomes the
                ' list entries A and B. An empty column gives no entry.
                Dim arrnrk() As String = rw("FILTER_DSTNRK").ToString.Replace("'", "").Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                Dim arrnrzk() As String = rw("FILTER_DSTNRZK").ToString.Replace("'", "").Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                lstNRK.Items.Clear()
                lstNRZK.Items.Clear()
                For Each nrk As String In arrnrk
                    lstNRK.Items.Add(nrk)
                Next
                For Each nrzk As String In arrnrzk
                    lstNRZK.Items.Add(nrzk)
                Next

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the ID of the selected grid row, or -1 when no row is selected. Save and the
    ''' object-change check use it, so it must be read before the grid is refilled.
    ''' </summary>
    Private ReadOnly Property RowID() As Integer
        Get
            If dgAbt.SelectedRows.Count > 0 Then
                Return CType(dgAbt.SelectedRows(0).DataBoundItem, DataRowView).Item("ID")
            Else
                Return -1
            End If
        End Get
    End Property

    Private Sub cmdNRK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNRK.Click
        ' The chosen value is appended even if the list already holds it.
        cmdSave.Enabled = True
        lstNRK.Items.Add(cmbNRK.SelectedValue)
    End Sub

    Private Sub cmdAddNRZK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddNRZK.Click
        cmdSave.Enabled = True
        lstNRZK.Items.Add(cmbNRZK.SelectedValue)
    End Sub

    ''' <summary>
    ''' The Delete key removes the selected entry; other keys, such as the arrow keys, keep it.
    ''' </summary>
    Private Sub lstNRK_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstNRK.KeyDown
        If e.KeyCode = Keys.Delete AndAlso lstNRK.SelectedIndex >= 0 Then
            cmdSave.Enabled = True
            lstNRK.Items.RemoveAt(lstNRK.SelectedIndex)
        End If
    End Sub

    Private Sub lstNRZK_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstNRZK.KeyDown
        If e.KeyCode = Keys.Delete AndAlso lstNRZK.SelectedIndex >= 0 Then
            cmdSave.Enabled = True
            lstNRZK.Items.RemoveAt(lstNRZK.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Saves the edit fields. CheckFields runs first, then a second pass collects every missing or
    ''' invalid field into one message. In insert mode the row is added only if no department with
    ''' the same object and NAME exists. In edit mode a move to another object is refused while
    ''' T_FM_BELEGPERS still references the department.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        If CheckFields() Then
            Try
                m_dsixfms.OpenConnection()
                Dim ChangeOK As Boolean = False
                Dim cmd As IDbCommand = m_dsixfms.Connection.CreateCommand
                Dim nrk, nrzk As String
                nrk = String.Empty
                nrzk = String.Empty
                Dim ErrString As String = ""
                If txtNameLang.Text.Trim = String.Empty Then
                    ErrString = ErrString & "Bitte füllen Sie den Namen lang aus." & vbNewLine
                End If
                If txtNameKurz.Text.Trim = String.Empty Then
                    ErrString = ErrString & "Bitte füllen Sie den Namen kurz aus." & vbNewLine
                End If
                If txtNameGrp.Text = String.Empty Then
                    ErrString = ErrString & "Bitte füllen Sie den Namen aus." & vbNewLine
                End If
                ' Kopf must also parse as an unsigned integer. For example, "-5" passes the Short
                ' check in CheckFields but is rejected here.
                If txtKopf.Text.Trim = String.Empty OrElse Not UInteger.TryParse(txtKopf.Text, 0) Then
                    ErrString = ErrString & "Bitte geben Sie eine gültige Koftanzahl ein." & vbNewLine
                End If
                If txtObjekt.Tag = String.Empty Then
                    ErrString = ErrString & "Bitte wählen sie eine Liegenschaft / Objekt aus." & vbNewLine
                End If
                ' On a validation error, the command and connection opened above are released
                ' before leaving.
                If ErrString <> String.Empty Then
                    MsgBox(ErrString, MsgBoxStyle.Exclamation, "Abteilung " & IIf(m_New, "anlegen", "speichern") & "...")
                    cmd.Dispose()
                    m_dsixfms.CloseConnection()
                    Exit Sub
                End If

                ' Builds the same quoted list format that the selection handler reads back.
                ' Entries "A" and "B" become "'A',", then "'A','B',", and the trailing comma is
                ' cut to give "'A','B'". An empty list stores an empty string.
                For Each s As String In lstNRK.Items
                    nrk &= "'" & s.Trim & "',"
                Next
                If nrk <> String.Empty Then
                    nrk = nrk.Substring(0, nrk.Length - 1)
                End If
                For Each s As String In lstNRZK.Items
                    nrzk &= "'" & s.Trim & "',"
                Next
                If nrzk <> String.Empty Then
                    nrzk = nrzk.Substring(0, nrzk.Length - 1)
                End If

                If m_New Then
                    ' A department counts as a duplicate when the same RKV_ID and NAME already
                    ' exist. Only when this lookup yields no value is the INSERT run.
                    If CStr(m_dsixfms.GetValue("SELECT RKV_ID FROM  T_FM_Abteilung where RKV_ID='" & Replace(CStr(txtObjekt.Tag), "'", "''") & "' and name='" & txtNameGrp.Text.Replace("'", "''") & "'")) Is Nothing Then
                        cmd.CommandText = "INSERT INTO T_FM_ABTEILUNG (NAME,NAME_KURZ,NAME_LANG,KOPF,RKV_ID,FILTER_DSTNRK,FILTER_DSTNRZK,Direktion" & _
                            ",CRUID,CRDAT,CHUID,CHDAT" & _
                            ") VALUES (@name,@namek,@namel,@kopf,@rkvid,@dstnrk,@dstnrzk,@direktion," & _
                            m_UID & ",GetDate()," & _
                            m_UID & ",GetDate())"
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("name", txtNameGrp.Text))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("namek", txtNameKurz.Text))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("namel", txtNameLang.Text))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("kopf", txtKopf.Text))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("rkvid", txtObjekt.Tag))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("dstnrk", nrk))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("dstnrzk", nrzk))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("direktion", txtDirektion.Text))
                        cmd.ExecuteNonQuery()
                        MsgBox("Abteilung wurde erfolgreich angelegt!", MsgBoxStyle.Information, "Abteilung anlegen...")
                        ChangeOK = True
                    Else
                        MsgBox("Abteilung existiert in diesem Objekt schon!", MsgBoxStyle.Exclamation, "Abteilung existiert bereits...")
                    End If
                Else
                    Dim DoUpdate As Boolean = True
                    ' The move check runs only when the object differs from the one loaded, so
                    ' saving an unchanged object never queries T_FM_BELEGPERS.
                    If m_ObjektAlt <> txtObjekt.Tag Then
                        If m_dsixfms.RunQuery("Select * from t_fm_belegpers where abt_id=" & RowID).Rows.Count > 0 Then
                            DoUpdate = False
                        End If
                    End If
                    If DoUpdate Then
                        cmd.CommandText = "UPDATE T_FM_ABTEILUNG SET FILTER_DSTNRK=@dstnrk, FILTER_DSTNRZK=@dstnrzk, "
                        cmd.CommandText &= " RKV_ID=@rkvid,Direktion=@direktion,CHUID=" & m_UID & ",CHDAT=GetDate(), "
                        cmd.CommandText &= " NAME=@name, NAME_KURZ=@namek, NAME_LANG=@namel, KOPF=@kopf" & vbNewLine
                        cmd.CommandText = cmd.CommandText & " WHERE ID=@id"
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("dstnrk", nrk))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("dstnrzk", nrzk))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("rkvid", txtObjekt.Tag))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("direktion", txtDirektion.Text))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("name", txtNameGrp.Text))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("namek", txtNameKurz.Text))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("namel", txtNameLang.Text))
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("kopf", txtKopf.Text))
                        ' RowID is taken from the grid selection here, before FillAbtList below
                        ' replaces the rows.
                        cmd.Parameters.Add(m_dsixfms.GetNewParameter("id", RowID))
                        cmd.ExecuteNonQuery()
                        MsgBox("Abteilung wurde erfolgreich geändert!", MsgBoxStyle.Information, "Abteilung ändern...")
                        ChangeOK = True
                        ' After a successful update, the new object becomes the baseline for the
                        ' next move check.
                        m_ObjektAlt = txtObjekt.Tag
                    Else
                        MsgBox("Abteilung darf keinem anderen Objekt zugeordnet werden," & vbNewLine & _
                               "da es noch einen Zuweisung gibt", MsgBoxStyle.Information)
                    End If

                End If
                ' The grid is reloaded under the current filters whatever the outcome, and a
                ' placeholder selection becomes an empty filter.
                FillAbtList(cmbSelLieg.SelectedValue.ToString.Replace(EmptyCmb, ""), cmbSelAbt.SelectedValue.ToString.Replace(EmptyCmb, ""))

                cmd.Dispose()
                m_dsixfms.CloseConnection()
                ' Save stays enabled and insert mode stays on after a refused save, so the user
                ' can correct the fields and try again.
                If ChangeOK Then
                    cmdSave.Enabled = False
                    m_New = False
                End If
            Catch ex As Exception
                If Not m_dsixfms Is Nothing Then
                    m_dsixfms.CloseConnection()
                End If
                MsgBox("Fehler beim Speicher der Abteilungsdaten!" & vbNewLine & ex.Message, _
                    MsgBoxStyle.Critical, "Fehler...")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears the name fields, Kopf and both filter lists and makes them editable. Objekt and
    ''' Direktion keep their values, so the new department starts on the currently shown object.
    ''' </summary>
    Private Sub cmdNewAbt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNewAbt.Click
        m_New = True
        txtNameKurz.Text = String.Empty
        txtNameKurz.BackColor = SystemColors.Window
        txtNameKurz.ReadOnly = False
        txtNameGrp.Text = String.Empty
        txtNameGrp.BackColor = SystemColors.Window
        txtNameGrp.ReadOnly = False
        txtNameLang.Text = String.Empty
        txtNameLang.BackColor = SystemColors.Window
        txtNameLang.ReadOnly = False
        txtKopf.Text = String.Empty
        txtKopf.BackColor = SystemColors.Window
        txtKopf.ReadOnly = False

        lstNRK.Items.Clear()
        lstNRZK.Items.Clear()
        cmdSave.Enabled = True
    End Sub

    ''' <summary>
    ''' Keeps every field and both lists and only switches to insert mode. Saving then inserts a
    ''' copy, which the duplicate check accepts only if NAME or the object differs.
    ''' </summary>
    Private Sub cmdCopyAbt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopyAbt.Click

        m_New = True
        txtNameGrp.BackColor = SystemColors.Window
        txtNameGrp.ReadOnly = False
        txtNameKurz.BackColor = SystemColors.Window
        txtNameKurz.ReadOnly = False
        txtNameLang.BackColor = SystemColors.Window
        txtNameLang.ReadOnly = False
        txtKopf.BackColor = SystemColors.Window
        txtKopf.ReadOnly = False
        cmdSave.Enabled = True


    End Sub

    ''' <summary>
    ''' Deletes the selected department. With no selected row, SelectedRows(0) throws and the error
    ''' message is shown.
    ''' </summary>
    Private Sub cmdDeleteAbt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteAbt.Click
        Try
            m_dsixfms.OpenConnection()
            Dim rw As DataRow = CType(dgAbt.SelectedRows(0).DataBoundItem, DataRowView).Row
            ' ok ends up True when the department is still referenced by T_FM_BELEGPERS or by a
            ' T_FM_BELEGFLAECHE row with BER_ID=1, and False when neither lookup finds a row.
            Dim ok As Boolean = True
            Dim cmd As IDbCommand = m_dsixfms.Connection.CreateCommand
            cmd.CommandText = "SELECT ABT_ID FROM T_FM_BELEGPERS WHERE ABT_ID=" & rw("ID")
            If cmd.ExecuteScalar Is Nothing Then
                cmd.CommandText = "SELECT BELEG_ID FROM T_FM_BELEGFLAECHE WHERE BER_ID=1 AND BELEG_ID=" & rw("ID")
                If cmd.ExecuteScalar Is Nothing Then
                    ok = False
                End If
            End If
            If ok Then
                ' A referenced department is deleted only after confirmation, and then its
                ' dependent rows are deleted too. Answering No changes nothing.
                If MsgBox("Achtung diese Abteilung wird noch verwendet." & vbNewLine & _
                       "Wollen Sie diese Abteilung wirklich löschen? (Alle Daten dieser Abteilung in allen Versionen werden gelöscht!)", _
                       MsgBoxStyle.Exclamation Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                       "Abteilung löschen...") = MsgBoxResult.Yes Then
                    cmd.CommandText = "DELETE FROM T_FM_ABTEILUNG WHERE ID=" & rw("ID")
                    cmd.ExecuteNonQuery()
                    'Belegflächen
                    m_dsixfms.ExcecuteNonQuery("DELETE FROM T_FM_BELEGFLAECHE WHERE BELEG_ID=" & rw("ID") & " AND BER_ID=1")
                    'Belegpersonen und Raumzuweisung
                    m_dsixfms.ExcecuteNonQuery("DELETE FROM T_FM_BELEGPERS WHERE ABT_ID=" & rw("ID"))
                    ' This runs after the T_FM_BELEGPERS delete, so room assignments whose RAUMNR
                    ' no longer appears there are removed as well.
                    m_dsixfms.ExcecuteNonQuery("DELETE FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR NOT IN (SELECT RAUMNR FROM T_FM_BELEGPERS)")
                    MsgBox("Abteilung erfolgreich gelöscht!", MsgBoxStyle.Information, "Abteilung löschen...")
                    FillAbtList(cmbSelLieg.SelectedValue.ToString.Replace(EmptyCmb, ""), cmbSelAbt.SelectedValue.ToString.Replace(EmptyCmb, ""))
                End If
            Else
                ' An unreferenced department is deleted without asking, and only its own row is
                ' removed.
                cmd.CommandText = "DELETE FROM T_FM_ABTEILUNG WHERE ID=" & rw("ID")
                cmd.ExecuteNonQuery()
                MsgBox("Abteilung erfolgreich gelöscht!", MsgBoxStyle.Information, "Abteilung löschen...")
                FillAbtList(cmbSelLieg.SelectedValue.ToString.Replace(EmptyCmb, ""), cmbSelAbt.SelectedValue.ToString.Replace(EmptyCmb, ""))
            End If
            m_dsixfms.CloseConnection()
        Catch ex As Exception
            If Not m_dsixfms Is Nothing Then
                m_dsixfms.CloseConnection()
            End If
            MsgBox("Fehler beim Löschen der Abteilung!" & vbNewLine & ex.Message, _
                MsgBoxStyle.Critical, "Fehler...")
        End Try
    End Sub

    ''' <summary>
    ''' First check on saving. Kopf must parse as a Short, between -32768 and 32767, and the long
    ''' name, short name, Kopf and object text must be non-empty. An empty Kopf fails the parse
    ''' first, so the number message is the one shown.
    ''' </summary>
    Private Function CheckFields() As Boolean
        Try
            Dim iVal As Short
            If Not Short.TryParse(txtKopf.Text, iVal) Then
                MsgBox("Feld Kopf muss eine Zahl sein!", MsgBoxStyle.Information, "Speichern...")
                Return False
            End If

            If (txtNameLang.Text = String.Empty) Or (txtNameKurz.Text = String.Empty) Or _
            (txtKopf.Text = String.Empty) Or (txtObjekt.Text = String.Empty) Then
                MsgBox("Es wurden noch nicht alle Felder und Listen ausgefüllt!", MsgBoxStyle.Exclamation, "Speichern...")
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Typing in any of the edit boxes enables Save.
    ''' </summary>
    Private Sub txtNameKurz_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNameKurz.KeyPress, txtNameLang.KeyPress, txtKopf.KeyPress, _
        txtObjekt.KeyPress, txtNameGrp.KeyPress, txtDirektion.KeyPress
        cmdSave.Enabled = True
    End Sub

    Private Sub cmdAbtGrpEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbtGrpEdit.Click
        splMain.Visible = False
    End Sub

    ''' <summary>
    ''' Opens the object picker with the current RKV_ID preselected, or with an empty string when
    ''' none is set. Only OK writes the chosen id to Tag and its name to Text.
    ''' </summary>
    Private Sub cmdSelectObjekt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSelectObjekt.Click
        Dim rkvid As String
        rkvid = ""
        If txtObjekt.Tag <> String.Empty Then
            rkvid = txtObjekt.Tag
        End If
        Dim fos As New ISH.BLL.FObjektSelect(Me.m_dsixfms, "Belegungsmanagement", LROOESecurityProvider.ProviderInstance, rkvid)

        If fos.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtObjekt.Tag = fos.ObjektId
            txtObjekt.Text = fos.ObjektBez
            cmdSave.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Choosing a department refills only the object combo, limited to objects that have this
    ''' department, and reloads the grid under both filters. The flag is reset in Finally, so an
    ''' error cannot leave the combos disabled.
    ''' </summary>
    Private Sub cmbSelAbt_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSelAbt.SelectedIndexChanged
        If SelCombosActive Then
            Try
                SelCombosActive = False
                FillCombos(Nothing, cmbSelAbt.SelectedValue.ToString.Replace(EmptyCmb, ""))
                FillAbtList(cmbSelLieg.SelectedValue.ToString.Replace(EmptyCmb, ""), cmbSelAbt.SelectedValue.ToString.Replace(EmptyCmb, ""))
            Catch ex As Exception

            Finally
                SelCombosActive = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Choosing an object refills only the department combo, limited to that object, and reloads
    ''' the grid.
    ''' </summary>
    Private Sub cmbSelLieg_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSelLieg.SelectedIndexChanged
        If SelCombosActive Then
            Try
                SelCombosActive = False
                FillCombos(cmbSelLieg.SelectedValue.ToString.Replace(EmptyCmb, ""), Nothing)
                FillAbtList(cmbSelLieg.SelectedValue.ToString.Replace(EmptyCmb, ""), cmbSelAbt.SelectedValue.ToString.Replace(EmptyCmb, ""))
            Catch ex As Exception

            Finally
                SelCombosActive = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' RKV_ID of the department as loaded from the grid. It is compared with txtObjekt.Tag in Save
    ''' to detect a move.
    ''' </summary>
    Private m_ObjektAlt As String = ""
    ''' <summary>
    ''' Opens the copy dialog for the selected department's ID and reloads the grid only when it
    ''' returns OK. The dialog is shown only if it has not been disposed after construction.
    ''' </summary>
    Private Sub mnuCopyAbtToNewLieg_Click(sender As Object, e As EventArgs) Handles mnuCopyAbtToNewLieg.Click
        If dgAbt.SelectedRows.Count > 0 Then
            Dim rw As DataRowView = CType(dgAbt.SelectedRows(0).DataBoundItem, DataRowView)
            Dim fc As New FCopyAbt(m_dsixfms, CInt(rw("ID")))
            If Not fc.IsDisposed AndAlso fc.ShowDialog() = DialogResult.OK Then
                FillAbtList(cmbSelLieg.SelectedValue.ToString.Replace(EmptyCmb, ""), cmbSelAbt.SelectedValue.ToString.Replace(EmptyCmb, ""))
            End If

        End If
    End Sub
End Class
