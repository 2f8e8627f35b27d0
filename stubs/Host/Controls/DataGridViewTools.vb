' Stand-in for the host's grid helpers (TORTERIO.Tools): DataGridViewTools and DataGridViewServiceProvider.
Imports System.Reflection

Namespace TORTERIO.Tools
    Public Class DataGridViewTools
        ''' <summary>Switches the grid's (protected) DoubleBuffered property on or off.</summary>
        Public Shared Sub DoubleBuffered(grid As DataGridView, setting As Boolean)
            Dim prop As PropertyInfo = GetType(Control).GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
            prop.SetValue(grid, setting, Nothing)
        End Sub
    End Class

    Public Class DataGridViewServiceProvider
        ''' <summary>Takes the grid into the provider's care; the stand-in has nothing to set up.</summary>
        Public Shared Sub Register(grid As DataGridView)
        End Sub

        ''' <summary>Binds the data to the grid: afterwards grid.DataSource is the given DataView.</summary>
        Public Shared Sub Fill(grid As DataGridView, data As DataView)
            grid.DataSource = data
        End Sub

        ''' <summary>Binds the table to the grid: afterwards grid.DataSource is the given DataTable.</summary>
        Public Shared Sub Fill(grid As DataGridView, data As DataTable)
            grid.DataSource = data
        End Sub
    End Class
End Namespace
