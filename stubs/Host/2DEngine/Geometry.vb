' Stand-in for the host's geometry types (TORTERIO.TORTERIOGeometrics): a model point (alias ISHPoint) and a model
' rectangle. Model coordinates have Y pointing up.
Namespace TORTERIO.TORTERIOGeometrics
    Public Class TORTERIOPoint
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Shared Function FromPointF(ByVal p As PointF) As TORTERIOPoint
            Return New TORTERIOPoint(p.X, p.Y)
        End Function

        Public Function ToPointF() As PointF
            Return New PointF(CSng(X), CSng(Y))
        End Function

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0}, {1}, {2})", X, Y, Z)
        End Function
    End Class

    ''' <summary>
    ''' Axis-parallel rectangle in model units: Left/Right along X, Bottom/Top along Y (Top = Bottom + height).
    ''' </summary>
    Public Class ISHRectangle
        Public Property Left As Double
        Public Property Bottom As Double
        Public Property Right As Double
        Public Property Top As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double)
            Left = x
            Bottom = y
            Right = x + width
            Top = y + height
        End Sub

        ''' <summary>The four corners, counter-clockwise from (Left, Bottom).</summary>
        Public Function ToPointArray() As TORTERIOPoint()
            Return {New TORTERIOPoint(Left, Bottom), New TORTERIOPoint(Right, Bottom), New TORTERIOPoint(Right, Top), New TORTERIOPoint(Left, Top)}
        End Function
    End Class
End Namespace
