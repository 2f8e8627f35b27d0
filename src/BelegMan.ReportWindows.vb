' Part of the BelegMan plug-in control: it keeps every open FReports window in m_ReportWindows
' under its Guid, and pushes the current room and floor selection into all of them together. It
' also tiles, minimizes, restores and closes them as a group. Closing relies on a handshake:
' ReportFormClosing drops a window from the dictionary unless its Tag is "IGNORE", which
' CloseAllReportWindows sets before closing each one and then clears the dictionary itself. The
' rest handles the department checkbox, help, the version comparison dialog and one-time
' registration of the shared data and search providers.
Imports TORTERIO.DRARALIOSecurity
Imports TORTERIO.BLL
Imports TORTERIO.BLL.DRARALIO
Imports TORTERIO.DRARALIOSecure
Imports TORTERIO.PlugInLib
Imports TORTERIO.XMLStructure
Imports System.ComponentModel
Imports TORTERIO.Tools
Imports clBauUtils
Imports System.Data.SqlClient
Imports TORTERIO


Partial Public Class BelegMan
    Inherits AbstractPlugInUC
#Region "Eigenschaften"
    Private m_EnableEvents As Boolean = True
    'Liegenschaft 
    Private m_LoadBestandsVersionFirstLoad As Boolean = True
    'Gebäude 
    Private m_LoadBestandsVersionFirstLoadGrob As Boolean = True

    Private m_ChangeLocation As Boolean = True

    'Dictionary für die Versionsattribute für das Plugin Belegung
    Private m_DVersions As New Dictionary(Of String, Integer)
    Private m_SelectedDVersions As New Dictionary(Of String, Integer)
    ' Dictionary zum Managen und Synchronisieren mehrerer offener Reporting-Masken
    Private m_ReportWindows As New Dictionary(Of Guid, FReports)
    ' Objekt-Referenz für das (einzige) Laufzeit-Report-Fenster
    ' Anzeigemodus für Versionen
    Private m_Versanzeige As String = ""

#End Region

    'Required by the Windows Form Designer

    Private Sub ReportFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        ' Datenstruktur aufbauen
        Try
            ' The sender must be an FReports; any other sender throws, and the empty Catch
            ' swallows it.
            Dim rForm As FReports = sender
            Dim winID As Guid = rForm.ID
            ' Windows tagged "IGNORE" are being closed by CloseAllReportWindows, which is still
            ' enumerating the dictionary, so removing them here would break that loop.
            If m_ReportWindows.ContainsKey(winID) AndAlso rForm.Tag <> "IGNORE" Then
                m_ReportWindows.Remove(winID)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CloseAllReportWindows()
        Try
            ' Each window is tagged before Close so its FormClosing handler leaves the dictionary
            ' untouched during this enumeration.
            For Each rForm As FReports In m_ReportWindows.Values
                rForm.Tag = "IGNORE"
                rForm.Close()
                rForm.Dispose()
            Next
            ' Entries are cleared only after the loop, because changing a Dictionary while it is
            ' enumerated throws.
            m_ReportWindows.Clear()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateReportWindows()
        ' Splitting the comma-separated SQL IN list gives one entry per floor id; an empty list
        ' still yields one empty element.
        Dim objListe As String() = Common.ObjectKeyProvider.GetFloorIds_FromROOMs_SQLIn.Split(","c)
        Dim rkvIDs As String = Common.ObjectKeyProvider.GetRKVIds_FromCurrentSel_SQLIn("NETTOFLAECHE")
        For Each rForm As FReports In m_ReportWindows.Values
            ' All open windows get the same selection, which keeps them in sync.
            rForm.SelectedObjects = rkvIDs
            rForm.ObjectList = objListe
        Next
    End Sub

    Private Sub ArrangeReportWindows(ByVal sender As Object, ByVal e As EventArgs)
        ' Tiling uses the working area of the screen showing the window that raised the event.
        Dim parentScreen As Screen = Screen.FromHandle(DirectCast(sender, FReports).Handle)
        ' Each window gets an equal share of the width, e.g. 1920 pixels over 3 windows gives 640
        ' each, placed at x = 0, 640 and 1280; CInt rounds, so 1920 / 7 gives 274.
        Dim screenW As Integer = CInt(parentScreen.WorkingArea.Width / m_ReportWindows.Count)
        Dim count As Integer = 0
        For Each rForm As Form In m_ReportWindows.Values
            ' Forms are set to Normal first, since Location and Size do not take visible effect
            ' while a form is maximized or minimized.
            rForm.WindowState = System.Windows.Forms.FormWindowState.Normal
            rForm.Location = New Point(screenW * count, 0)
            rForm.Size = New Size(screenW, parentScreen.WorkingArea.Height)
            count += 1
        Next
    End Sub

    Private Sub MinimizeWindows(ByVal sender As Object, ByVal e As EventArgs)
        For Each rForm As Form In m_ReportWindows.Values
            rForm.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Next
    End Sub

    Private Sub RestoreWindows(ByVal sender As Object, ByVal e As EventArgs)
        For Each rForm As Form In m_ReportWindows.Values
            rForm.WindowState = System.Windows.Forms.FormWindowState.Normal
        Next
    End Sub

  Private Sub SetVersParameter(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Parameters are rebuilt from scratch on each call, so VersAnzeige is never added twice.
    m_tRepForm.ReportParameters.Clear()
    ' The match is case-insensitive and needs the trailing space after "raumliste"; all other
    ' reports get an empty VersAnzeige.
    If m_tRepForm.SelectedReport.ToString.ToLower.Contains("raumliste ") Then
      m_tRepForm.ReportParameters.Add(New Microsoft.Reporting.WinForms.ReportParameter("VersAnzeige", m_Versanzeige))
    Else
      m_tRepForm.ReportParameters.Add(New Microsoft.Reporting.WinForms.ReportParameter("VersAnzeige", ""))
    End If
  End Sub
  Private Sub chkAbt_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkAbt.CheckedChanged
        ' The khaki background marks the checkbox as active; unchecked returns it to transparent.
        chkAbt.BackColor = CType(IIf(chkAbt.Checked, Color.Khaki, Color.Transparent), Color)

        If m_dssql IsNot Nothing Then
            ' ... dann hat sich das in form_load oder updaterequest ausgelöst,
            ' wir haben ein Sql-Fenster und müssen combos füllen.
            FillAbtCombo()
            ApplyRights()
        Else
            ' ... sonst kommen wir vom Designer oder wollen in XML speichern, dann
            ' hat sich das Ganze in designer.vb ausgelöst und wir wollen
            ' nur das Backcolor setzen und sonst nix
        End If

    End Sub
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        PlugInManager.ShowHelp(Me, "ms-its:hilfesystem.chm::/Belegungsmanagement.chm::/Belegungsmanagement.htm#TelUeberschrift")
    End Sub

    Private Sub RegisterDataProvider()
        ' The provider is a shared singleton, built once with this control's PlugInManager and
        ' m_dssql; later calls do nothing.
        If Belegungsmanagement.BELDataProvider.Instance Is Nothing Then
            Belegungsmanagement.BELDataProvider.Instance = New Belegungsmanagement.BELDataProvider(PlugInManager, m_dssql)
            ' The Name check keeps Dictionary.Add from throwing when a provider of that name is
            ' already registered.
            If Not PlugInManager.ElementsDataProviders.ContainsKey(Belegungsmanagement.BELDataProvider.Instance.Name) Then
                PlugInManager.ElementsDataProviders.Add(Belegungsmanagement.BELDataProvider.Instance.Name, Belegungsmanagement.BELDataProvider.Instance)
            End If
        End If
    End Sub

    Private Sub RegisterSearchProvider()
        ' Registration happens only once a PlugInManager exists and no search provider instance
        ' has been created yet.
        If PlugInManager IsNot Nothing AndAlso BelManSearchProvider.Instance Is Nothing Then
            BelManSearchProvider.Instance = New BelManSearchProvider(m_dssql)
            PlugInManager.SearchProviders.Add(BelManSearchProvider.Instance.Id, BelManSearchProvider.Instance)
        End If
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Doublebuffered setzen für Performance-Verbesserung
        DataGridViewTools.DoubleBuffered(dgPersList, True)
        DataGridViewTools.DoubleBuffered(dgBeleg, True)

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub cmdVersionsvergleich_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdVersionsvergleich.Click
        Try
            ' If m_DrawingLiegId is Nothing, the null-conditional gives Nothing, which VB treats
            ' as equal to "", so the comparison returns early without a property.
            If m_DrawingLiegId?.ToString = "" Then Return

            Dim iVersVergl_Fall As Integer = 2
            ' The comparison runs for the selected property, the version chosen in
            ' cmbDBelegVersion and the current user's name.
            Dim oVersVergleich = New TORTERIO.BLL.Versionsvergleich(m_dssql, m_DrawingLiegId, cmbDBelegVersion.SelectedValue,
                                                               DRARALIOSecurityProvider.CurrentUser.Name, "BELEGVersion", iVersVergl_Fall)
            ' The dialog is modal, so Dispose runs only after the user closes it.
            oVersVergleich.ShowDialog()
            oVersVergleich.Dispose()
        Catch ex As Exception
            ' Any failure is shown to the user with the exception message appended, not rethrown.
            LogHandler.ShowError(GetType(BelegMan), "Fehler beim Versionsvergleich-Bericht " & ex.Message, ex)
        End Try
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer-created components are released only on an explicit dispose, not during
        ' finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
