Imports System.Windows.Forms

Public Class FChangeAbt

  ''' <summary>
  ''' Erzeuge neue Instanz mit Übergabe der möglichen Abteilung und der aktuell gewählten/zugewiesenen Abteilung
  ''' </summary>
  ''' <param name="Abts">Datentabelle mit den möglichen Abteilungen</param>
  ''' <param name="CurrentAbt">Mögliches Abteilungs-ID, welches z.B. derzeit zugewiesen ist</param>
  Public Sub New(ByVal Abts As DataTable, ByVal CurrentAbt As Integer)

    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    ' Zeilen der Abteilung entfernen, welche zugewiesen ist, um Doppelzuweisungen zu vermeiden
    Dim choices As DataTable = Abts.Copy
    For i As Integer = 0 To choices.Rows.Count - 1
      If choices.Rows(i).Item("ID") = CurrentAbt Then
        ' Only the first matching row is removed; leaving the loop also avoids reading past the
        ' shortened row list.
        choices.Rows.RemoveAt(i)
        Exit For
      End If
    Next
    If choices.Rows.Count = 0 Then
      MsgBox("Es wurde leider keine gültige Zielabteilung gefunden.", MsgBoxStyle.Exclamation)
      ' The form cannot close from its constructor, so Cancel is clicked once it is shown and
      ' ShowDialog returns Cancel.
      AddHandler Me.Shown, Sub() cmdCancel.PerformClick()
    End If

    cmbAbteilung.ValueMember = "ID"
    cmbAbteilung.DisplayMember = "NAME_LANG"
    cmbAbteilung.DataSource = choices

  End Sub

  ''' <summary>
  ''' Gibt die neu zugewiesene Abt-ID zurück
  ''' </summary>
  Public ReadOnly Property SelectedAbt() As Integer
    Get
      Return cmbAbteilung.SelectedValue
    End Get
  End Property

End Class
