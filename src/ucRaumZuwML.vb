' Declares the designer-side half of a docking user control that implements IucRaumZuw: its grid
' columns, toolbar items, shared state fields and disposal. The state fields declared here (data
' source, tables, tooltips, security policies, search and drag state) are shared with the rest of
' the partial class, which reads and fills them. Dispose releases the designer container before
' handing off to the base control. The interface's Dock and UpdateList members are satisfied here,
' so callers holding only an IucRaumZuw can dock the control and receive its list-update
' notifications.
Imports WeifenLuo.WinFormsUI.Docking
Imports ISH.XMLStructure
Imports ISH.XMLStructure.Compare
Imports System.Collections.Generic
Imports System.Windows.Forms

Imports ISH.BLL
Imports ISH.PlugInLib
Imports RKVView
Imports System.Data.OleDb
Imports log4net

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucRaumZuwML
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose call, not from the finalizer path,
        ' and only if the designer created a container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in both cases, so the control's own handle and resources are always
        ' released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in the other half of the partial class attach to these grid
    ''' columns and toolbar items.
    ''' </summary>
    Friend WithEvents colMit As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colBem As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAbteilung As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFMSDSTNRK As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colKosten As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRaumnutzung As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProzent As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colZuw As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents APNummer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colInfo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFill As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbPosAP As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPosAPDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tscbSymbol As System.Windows.Forms.ToolStripComboBox

    Dim m_dsixfms As ISHDataSource
    Dim m_AbtId As String
    Dim m_PrimaryAbtId As String
    Dim m_Abts As DataTable
    Dim m_Versions As String
    Dim m_VersionsRkvIds As Dictionary(Of String, Integer)
    Dim m_Bestand As Boolean
    Dim m_RKVIds As String
    Dim m_dtRaumList As DataTable
    Private m_dtRaumContainerList As DataTable
    Private m_MitTip As ToolTip
    Private m_AttTip As ToolTip

    Private m_SearchCol As Integer


    Dim m_MitRowDrag As DataRow
    'Release 4.05: Verhindert, dass gleich mit mit neuer row 2 Zuweisungen passieren

    ''' <summary>
    ''' Starts True, so user edits of room type and Bemerkung are saved; switched off only while
    ''' the handler itself writes rows.
    ''' </summary>
    Private m_EnableEvents As Boolean = True

    Private m_doDragDrop As DataRow
    Private m_doDragDropContainer As DataRow

    Private m_DSHColCount As Integer

    Private m_SecPolicy As LROOESecurityPolicy
    Private m_SecPolicyBest As LROOESecurityPolicy
    Private m_SecPolicyPlan As LROOESecurityPolicy

    Private m_PlugInManager As PlugInManager
    Private m_dtRaumTyp As DataTable

    Public Event UpdateList As IucRaumZuw.UpdateListEventHandler Implements IucRaumZuw.UpdateList

    Private m_LastSearchText As String
    Private m_LastSearchColumnIndex As Integer
    Private m_AddingNew As Boolean
    ''' <summary>
    ''' A new GUID per instance gives each control its own key string, so two open instances never
    ''' share a key.
    ''' </summary>
    Private m_CommandCommitHandlerKey As String = Guid.NewGuid.ToString

    ''' <summary>
    ''' Private, so it is reachable only through IucRaumZuw; it simply forwards to the control's own
    ''' Dock, and setting it re-docks the control in its parent.
    ''' </summary>
    Private Property IucRaumZuw_Dock As DockStyle Implements IucRaumZuw.Dock
        Get
            Return Me.Dock
        End Get
        Set(ByVal value As DockStyle)
            Me.Dock = value
        End Set
    End Property


End Class
