' Declares, for the BelegMan plug-in control, the delegate signatures and enums that its other
' partial parts use, and holds no logic itself. Each of the three delegates returns a DataTable.
' The grouping and sorting delegates take their dictionaries ByRef, so a bound method may replace
' the caller's dictionary.
Imports ISH.BLL
Imports ISH.XMLStructure


Partial Public Class BelegMan
    Inherits ISH.PlugInLib.AbstractPlugInUC

#Region "DataGridView Initialization"

#End Region

#Region "Delegates"

    Private Delegate Function DelegateGetRaumliste(ByVal ds As ISHDataSource,
                                                   ByVal dversid As String,
                                                   ByVal gversid As String,
                                                   ByVal flversid As String,
                                                   ByVal rkvids As String) As DataTable

    ''' <summary>
    ''' Only tAbteilungen is ByRef here; the report name and flag arrive as plain values.
    ''' </summary>
    Private Delegate Function DelegateGetRaumlisteGruppiert(ByVal dt As DataTable,
                                                            ByRef tAbteilungen As Dictionary(Of String, Object),
                                                            ByVal reportName As String,
                                                            ByVal isDirektionReport As Boolean) As DataTable

    Private Delegate Function DelegateGetRaumlisteSortiert(ByVal Data As DataTable,
                                                           ByRef Abteilungen As Dictionary(Of String, Object),
                                                           ByRef Direktionen As Dictionary(Of String, Object)) As DataTable

#End Region

#Region "Enums"

    ''' <summary>
    ''' The values are set explicitly, so NoError (0) is also the default of any unassigned
    ''' ErrScreenEnum variable.
    ''' </summary>
    Public Enum ErrScreenEnum As Integer
        NoError = 0
        NoDataSource = 1
        NoDrawing = 2
        NoKeys = 3
    End Enum

    ''' <summary>
    ''' This enum is private, so only code inside BelegMan can name these update sources.
    ''' </summary>
    Private Enum UpdateEventSourceEnum As Integer
        Abteilung = 0
        Objekt = 1
        UAbteilung = 2
        DVers = 3
        MitarbeiterEdit = 4
        Versionsverwaltung = 5
    End Enum

#End Region

End Class
