' Carries the designer-generated part of the ucRaumZuw user control: disposal of its component
' container, the private fields its partial class shares, the explicit Dock mapping for IucRaumZuw
' and a user32 SendMessage import.
Imports DRARALIOSecure
Imports RKVView.BLL
Imports ISH.XMLStructure
Imports ISH
Imports ISH.ISHObjectLibrary
Imports ISH.PlugInLib
Imports CefSharpBrowserControls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucRaumZuw
    Inherits System.Windows.Forms.UserControl
    Implements IucRaumZuw

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing when the designer created no container-owned components, and
        ' they are released only on the explicit disposing path, never from a finalizer.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs in every case, so the base control still frees its handle and child controls.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private m_ds As ISHDataSource
    Private m_AbtId As String
    Private m_PrimaryAbtId As String
    Private m_Abts As DataTable
    Private m_Version As String
    Private m_Bestand As Boolean
    Private m_RKVId As String
    Private m_dtRaumList As DataTable ' stores current filtered rooms
    Private m_MitTip As ToolTip
    Private m_AttTip As ToolTip
    Private m_SearchCol As Integer
    Private m_MitRowDrag As DataRow


    Private m_doDragDrop As DataRow

    Private m_SecPolicy As DRARALIOSecurityPolicy
    Private m_SecPolicyBest As DRARALIOSecurityPolicy
    Private m_SecPolicyPlan As DRARALIOSecurityPolicy

    Private m_PlugInManager As PlugInManager

    Private m_dtRaumTyp As DataTable

    ''' <summary>
    ''' Code holding only an IucRaumZuw reference reaches the control's own Dock through this
    ''' private implementation.
    ''' </summary>
    Private Property IucRaumZuw_Dock As DockStyle Implements IucRaumZuw.Dock
        Get
            Return Me.Dock
        End Get
        Set(ByVal value As DockStyle)
            Me.Dock = value
        End Set
    End Property

    ''' <summary>
    ''' Auto picks the Unicode or ANSI entry point and marshals lParam to match.
    ''' </summary>
    Private Declare Auto Function SendMessage Lib "user32" _
    (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, _
     ByVal lParam As String) As IntPtr

End Class
