' Stand-in for the report viewer's parameter (Microsoft.Reporting.WinForms.ReportParameter); the report viewer itself
' is not served here, the host's report window stand-in (FReports) shows the parameters.
Imports System.Collections.Specialized

Namespace Microsoft.Reporting.WinForms
    Public Class ReportParameter
        Public Sub New(name As String, value As String)
            Me.Name = name
            Me.Values.Add(value)
        End Sub

        Public Property Name As String
        Public ReadOnly Property Values As New StringCollection()
    End Class
End Namespace
