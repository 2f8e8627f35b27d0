''' <summary>
''' Orders two values in the direction held by SortOrder: None makes every pair equal, and
''' Descending swaps the signs of the ascending result. Both values are compared with late-bound
''' Object comparison.
''' </summary>
Public Class ClassComparer
    Implements IComparer

    Private _propertyToSort As String
    Private _sortOrder As SortOrder

    Public Sub New(ByVal propertyToSort As String)
        ' Defaults to ascending order.
        MyClass.New(propertyToSort, SortOrder.Ascending)
    End Sub

    Public Sub New(ByVal propertyToSort As String, ByVal sortOrder As SortOrder)
        _propertyToSort = propertyToSort
        _sortOrder = sortOrder
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare


        'Wert aus Datanbank = null ... dann wir Eigenschaft-Objekt = "" ...

        '... and null != empty string
        If (x = String.Empty) Then
            ' Under late-bound comparison Nothing equals String.Empty, so a null value becomes ""
            ' and sorts together with empty strings.
            x = ""
        End If
        If (y = String.Empty) Then
            y = ""
        End If

        If (Me.SortOrder = Windows.Forms.SortOrder.None) OrElse (x = y) Then
            Return 0
        ElseIf (x > y) Then
            If Me.SortOrder = System.Windows.Forms.SortOrder.Ascending Then
                Return 1
            Else
                Return -1
            End If
        Else
            If Me.SortOrder = System.Windows.Forms.SortOrder.Ascending Then
                Return -1
            Else
                Return 1
            End If
        End If

    End Function

    Public Property SortOrder() As SortOrder
        Get
            Return _sortOrder
        End Get
        Set(ByVal value As SortOrder)
            _sortOrder = value
        End Set
    End Property

    Public Property PropertyToSort() As String
        Get
            Return _propertyToSort
        End Get
        Set(ByVal value As String)
            _propertyToSort = value
        End Set
    End Property
End Class
