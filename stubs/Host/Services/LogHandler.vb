' Stand-in for the host's error handling (TORTERIO.LogHandler): errors go to log4net; ShowError also shows them in a
' message box. A test may set ShowMessageBox to False; LastError keeps the last message either way.
Namespace TORTERIO
    Public Class LogHandler

        ''' <summary>False keeps ShowError from opening a message box (only logs).</summary>
        Public Shared Property ShowMessageBox As Boolean = True

        ''' <summary>The last message given to ShowError or LogError.</summary>
        Public Shared Property LastError As String

        Public Shared Sub ShowError(ByVal source As Type, ByVal message As String, ByVal ex As Exception)
            LogError(source, message, ex)
            If ShowMessageBox Then
                MessageBox.Show(message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Sub

        Public Shared Sub LogError(ByVal source As Type, ByVal message As String, ByVal ex As Exception)
            LastError = message
            log4net.LogManager.GetLogger(If(source, GetType(LogHandler))).Error(message, ex)
        End Sub

    End Class
End Namespace
