' Stand-in for the host's report window (TORTERIO.BLL.DRARALIO.FReports, ReportWindowStyle and its report control):
' the report viewer is not served here; the window shows in grids the rows that the plug-in's UpdateReportDataSetEvent
' handler loads through the data delegates it registers as user objects.
Imports System.Data.Common
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL.DRARALIO
    Public Enum ReportWindowStyle
        Child
    End Enum

    ''' <summary>Arguments of FReports.UpdateReportDataSetEvent: the data the report shows, which a handler may refresh
    ''' or replace.</summary>
    Public Class UpdateReportDataSetEventArgs
        Inherits EventArgs

        Public Sub New(reportName As String, dataSource As TORTERIODataSource, reportData As DataSet)
            Me.ReportName = reportName
            Me.DataSource = dataSource
            Me.ReportData = reportData
        End Sub

        Public ReadOnly Property ReportName As String
        ''' <summary>The data source the report queries through the user objects.</summary>
        Public ReadOnly Property DataSource As TORTERIODataSource
        Public Property ReportData As DataSet
    End Class

    Public Delegate Sub UpdateReportDataSetEventHandler(sender As Object, e As UpdateReportDataSetEventArgs)

    ''' <summary>The report area of the window: the plug-in's user objects (data delegates by name) and the grids.</summary>
    Public Class ReportControl
        Inherits UserControl

        Private m_Tabs As TabControl

        Public Sub New()
            m_Tabs = New TabControl()
            m_Tabs.Name = "tabData"
            m_Tabs.Dock = DockStyle.Fill
            Me.Controls.Add(m_Tabs)
        End Sub

        ''' <summary>Objects the reports call by name, here delegates that return the report's rows.</summary>
        Public ReadOnly Property UserObjects As New Dictionary(Of String, Object)

        ''' <summary>One tab with a grid per table.</summary>
        Friend Sub ShowData(data As DataSet)
            m_Tabs.TabPages.Clear()
            If data Is Nothing Then Return
            For Each dt As DataTable In data.Tables
                Dim page As New TabPage(dt.TableName & " (" & dt.Rows.Count & ")")
                Dim grid As New DataGridView()
                grid.Name = "dg" & dt.TableName
                grid.Dock = DockStyle.Fill
                grid.ReadOnly = True
                grid.AllowUserToAddRows = False
                grid.AllowUserToDeleteRows = False
                grid.RowHeadersVisible = False
                grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                grid.DataSource = dt
                page.Controls.Add(grid)
                m_Tabs.TabPages.Add(page)
            Next
        End Sub
    End Class

    Public Class FReports
        Inherits Form

        ' Report names of the stand-in; the handler of UpdateReportDataSetEvent reads them ("gruppiert", "Direktion",
        ' "sortiert") to choose the plug-in's user objects.
        Private Shared ReadOnly ReportNames As String() = {
            "Raumliste Detail",
            "Raumliste gruppiert nach Abteilung",
            "Raumliste gruppiert nach Direktion",
            "Raumliste sortiert"}

        Private ReadOnly m_ID As Guid = Guid.NewGuid()
        Private m_ObjectList As String()
        Private m_SelectedObjects As String
        Private m_Shown As Boolean

        Private WithEvents cmbReport As ComboBox
        Private WithEvents cmdRefresh As Button
        Private WithEvents cmdArrange As Button
        Private WithEvents cmdMinimize As Button
        Private WithEvents cmdRestore As Button
        Private lblParameters As Label
        Private m_ReportControl As ReportControl

        Public Event ArrangeReportWindows As EventHandler
        Public Event MinimizeReportWindows As EventHandler
        Public Event RestoreReportWindows As EventHandler
        ''' <summary>Raised after a report was chosen, before its data is loaded (the caller sets ReportParameters).</summary>
        Public Event ReportNameChangedEvent As EventHandler
        ''' <summary>Raised to load the chosen report's data: the handler fills ReportData (the plug-in through its user objects).</summary>
        Public Event UpdateReportDataSetEvent As UpdateReportDataSetEventHandler

        ''' <param name="category">Report group shown ("BELEG").</param>
        ''' <param name="objectList">The drawing's floor ids (quoted).</param>
        ''' <param name="selectedObjects">The selected room ids (quoted).</param>
        Public Sub New(reportsPath As String, category As String, objectList As String(), connection As IDbConnection,
                       selectedObjects As String(), userName As String, style As ReportWindowStyle)
            m_ObjectList = objectList
            m_SelectedObjects = If(selectedObjects Is Nothing, "", String.Join(",", selectedObjects))

            Me.Text = "Berichte - " & category
            Me.Size = New Size(900, 560)

            Dim panTop As New FlowLayoutPanel()
            panTop.Dock = DockStyle.Top
            panTop.Height = 32

            cmbReport = New ComboBox()
            cmbReport.Name = "cmbReport"
            cmbReport.DropDownStyle = ComboBoxStyle.DropDownList
            cmbReport.Width = 280
            cmbReport.Items.AddRange(ReportNames)

            cmdRefresh = NewButton("cmdRefresh", "Aktualisieren")
            cmdArrange = NewButton("cmdArrange", "Nebeneinander")
            cmdMinimize = NewButton("cmdMinimize", "Alle minimieren")
            cmdRestore = NewButton("cmdRestore", "Alle wiederherstellen")
            panTop.Controls.AddRange(New Control() {cmbReport, cmdRefresh, cmdArrange, cmdMinimize, cmdRestore})

            lblParameters = New Label()
            lblParameters.Name = "lblParameters"
            lblParameters.Dock = DockStyle.Top
            lblParameters.Height = 36

            m_ReportControl = New ReportControl()
            m_ReportControl.Dock = DockStyle.Fill

            Me.Controls.Add(m_ReportControl)
            Me.Controls.Add(lblParameters)
            Me.Controls.Add(panTop)
        End Sub

        Private Shared Function NewButton(name As String, text As String) As Button
            Dim cmd As New Button()
            cmd.Name = name
            cmd.Text = text
            cmd.AutoSize = True
            Return cmd
        End Function

        ''' <summary>Identifies the window among several open report windows.</summary>
        Public ReadOnly Property ID As Guid
            Get
                Return m_ID
            End Get
        End Property

        ''' <summary>Values the reports are run with, by parameter name ("@dversid", ...).</summary>
        Public ReadOnly Property SQLParameters As New Dictionary(Of String, String)

        Public ReadOnly Property ReportParameters As New List(Of Microsoft.Reporting.WinForms.ReportParameter)

        Public ReadOnly Property ReportControl As ReportControl
            Get
                Return m_ReportControl
            End Get
        End Property

        ''' <summary>The report shown (its name).</summary>
        Public ReadOnly Property SelectedReport As String
            Get
                Return If(cmbReport.SelectedItem Is Nothing, "", cmbReport.SelectedItem.ToString())
            End Get
        End Property

        ''' <summary>The selected room ids as one quoted comma list; setting them runs the report again.</summary>
        Public Property SelectedObjects As String
            Get
                Return m_SelectedObjects
            End Get
            Set(value As String)
                m_SelectedObjects = value
                If m_Shown Then RunReport()
            End Set
        End Property

        ''' <summary>The drawing's floor ids; setting them runs the report again.</summary>
        Public Property ObjectList As String()
            Get
                Return m_ObjectList
            End Get
            Set(value As String())
                m_ObjectList = value
                If m_Shown Then RunReport()
            End Set
        End Property

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            m_Shown = True
            cmbReport.SelectedIndex = 0
        End Sub

        Private Sub cmbReport_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbReport.SelectedIndexChanged
            RaiseEvent ReportNameChangedEvent(Me, EventArgs.Empty)
            RunReport()
        End Sub

        Private Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click
            RunReport()
        End Sub

        Private Sub cmdArrange_Click(sender As Object, e As EventArgs) Handles cmdArrange.Click
            RaiseEvent ArrangeReportWindows(Me, EventArgs.Empty)
        End Sub

        Private Sub cmdMinimize_Click(sender As Object, e As EventArgs) Handles cmdMinimize.Click
            RaiseEvent MinimizeReportWindows(Me, EventArgs.Empty)
        End Sub

        Private Sub cmdRestore_Click(sender As Object, e As EventArgs) Handles cmdRestore.Click
            RaiseEvent RestoreReportWindows(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Lets the handlers of UpdateReportDataSetEvent load the chosen report's data (the plug-in does it
        ''' through the user objects it registered) and shows it.</summary>
        Private Sub RunReport()
            Dim reportName As String = SelectedReport
            If reportName = String.Empty Then Return

            Dim texts As New List(Of String)
            For Each p As Microsoft.Reporting.WinForms.ReportParameter In ReportParameters
                texts.Add(p.Name & ": " & String.Join(", ", p.Values.Cast(Of String)()))
            Next
            For Each kv As KeyValuePair(Of String, String) In SQLParameters
                texts.Add(kv.Key & "=" & kv.Value)
            Next
            lblParameters.Text = String.Join("   ", texts)

            Try
                Dim ds As TORTERIODataSource = XMLProject.ActiveProject.DefaultDataSource
                Dim data As New DataSet("Report")

                Dim e As New UpdateReportDataSetEventArgs(reportName, ds, data)
                RaiseEvent UpdateReportDataSetEvent(Me, e)
                m_ReportControl.ShowData(e.ReportData)
            Catch ex As Exception
                Dim inner As Exception = If(TypeOf ex Is Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
                m_ReportControl.ShowData(Nothing)
                MessageBox.Show(Me, "Fehler beim Erstellen des Berichts """ & reportName & """." & vbNewLine & inner.Message, Me.Text,
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

    End Class
End Namespace
