' Stand-in for the host's 2D geometry functions (TORTERIO.TORTERIO2DEngine.Math): angles, distances, foot points,
' rotation and intersections, computed for real. Angles are radians, counter-clockwise from the X axis in the
' coordinates given (for screen pixels, whose Y points down, that turns clockwise on screen).
Imports TORTERIO.TORTERIOGeometrics

Namespace TORTERIO.TORTERIO2DEngine
    Public Class Math

        ''' <summary>Tolerance of CmpVal and CmpPoint.</summary>
        Public Const Epsilon As Double = 0.000001

        Protected Sub New()
        End Sub

        ''' <summary>Direction of the vector p1 -> p2, in [0, 2π).</summary>
        Public Shared Function AngleFromXAxis(ByVal p1 As TORTERIOPoint, ByVal p2 As TORTERIOPoint) As Double
            Return Angle(p2.X - p1.X, p2.Y - p1.Y)
        End Function

        Public Shared Function AngleFromXAxisPointF(ByVal p1 As PointF, ByVal p2 As PointF) As Double
            Return Angle(CDbl(p2.X) - p1.X, CDbl(p2.Y) - p1.Y)
        End Function

        Private Shared Function Angle(ByVal dx As Double, ByVal dy As Double) As Double
            Dim a As Double = System.Math.Atan2(dy, dx)
            If a < 0 Then a += 2 * System.Math.PI
            Return a
        End Function

        ''' <summary>
        ''' Intersection of the lines a1-a2 and b1-b2, or Nothing when they are parallel. A line that is not extended
        ''' counts only between its end points; excludeEndPoints then also rejects a hit on an end point.
        ''' </summary>
        Public Shared Function IntersectionVector(ByVal a1 As TORTERIOPoint, ByVal a2 As TORTERIOPoint, ByVal b1 As TORTERIOPoint, ByVal b2 As TORTERIOPoint,
                                                  ByVal extendA As Boolean, ByVal extendB As Boolean, ByVal excludeEndPoints As Boolean) As TORTERIOPoint
            Dim rx As Double = a2.X - a1.X, ry As Double = a2.Y - a1.Y
            Dim sx As Double = b2.X - b1.X, sy As Double = b2.Y - b1.Y
            Dim d As Double = rx * sy - ry * sx
            If System.Math.Abs(d) < Epsilon Then Return Nothing
            Dim qx As Double = b1.X - a1.X, qy As Double = b1.Y - a1.Y
            Dim t As Double = (qx * sy - qy * sx) / d
            Dim u As Double = (qx * ry - qy * rx) / d
            If Not extendA AndAlso Not OnSegment(t, excludeEndPoints) Then Return Nothing
            If Not extendB AndAlso Not OnSegment(u, excludeEndPoints) Then Return Nothing
            Return New TORTERIOPoint(a1.X + t * rx, a1.Y + t * ry)
        End Function

        Private Shared Function OnSegment(ByVal t As Double, ByVal excludeEndPoints As Boolean) As Boolean
            If excludeEndPoints Then Return t > Epsilon AndAlso t < 1 - Epsilon
            Return t >= -Epsilon AndAlso t <= 1 + Epsilon
        End Function

        Public Shared Function GetDist2d(ByVal p1 As TORTERIOPoint, ByVal p2 As TORTERIOPoint) As Double
            Return System.Math.Sqrt((p2.X - p1.X) ^ 2 + (p2.Y - p1.Y) ^ 2)
        End Function

        ''' <summary>Distance p1 -> p2 through the direction's sine or cosine (the same value as GetDist2d).</summary>
        Public Shared Function GetDist2d_sincos(ByVal p1 As TORTERIOPoint, ByVal p2 As TORTERIOPoint) As Double
            Dim dx As Double = p2.X - p1.X, dy As Double = p2.Y - p1.Y
            If dx = 0 AndAlso dy = 0 Then Return 0
            Dim a As Double = Angle(dx, dy)
            If System.Math.Abs(System.Math.Cos(a)) >= System.Math.Abs(System.Math.Sin(a)) Then
                Return dx / System.Math.Cos(a)
            End If
            Return dy / System.Math.Sin(a)
        End Function

        ''' <summary>Distance p1 -> p2, negative when p2 lies left of p1 (smaller X).</summary>
        Public Shared Function GetDist2d_sincosPosNeg(ByVal p1 As TORTERIOPoint, ByVal p2 As TORTERIOPoint) As Double
            Dim d As Double = GetDist2d(p1, p2)
            If p2.X < p1.X Then Return -d
            Return d
        End Function

        ''' <summary>The point turned about basePoint by angle (radians, counter-clockwise).</summary>
        Public Shared Function RotateVector(ByVal basePoint As TORTERIOPoint, ByVal point As TORTERIOPoint, ByVal angle As Double) As TORTERIOPoint
            Dim c As Double = System.Math.Cos(angle), s As Double = System.Math.Sin(angle)
            Dim dx As Double = point.X - basePoint.X, dy As Double = point.Y - basePoint.Y
            Return New TORTERIOPoint(basePoint.X + dx * c - dy * s, basePoint.Y + dx * s + dy * c, point.Z)
        End Function

        Public Shared Function CmpVal(ByVal a As Double, ByVal b As Double) As Boolean
            Return System.Math.Abs(a - b) < Epsilon
        End Function

        Public Shared Function CmpPoint(ByVal p1 As TORTERIOPoint, ByVal p2 As TORTERIOPoint) As Boolean
            Return CmpVal(p1.X, p2.X) AndAlso CmpVal(p1.Y, p2.Y)
        End Function

        ''' <summary>
        ''' Distance from p to the segment a1-a2 measured along the normal; footPoint gets the foot on the line. When the
        ''' foot falls outside the segment (or the segment has no length) the result is -1.
        ''' </summary>
        Public Shared Function NormalDist(ByVal a1 As TORTERIOPoint, ByVal a2 As TORTERIOPoint, ByVal p As TORTERIOPoint, ByRef footPoint As TORTERIOPoint) As Double
            Dim t As Double
            Dim d As Double = FootOnLine(a1, a2, p, footPoint, t)
            If footPoint Is Nothing OrElse t < -Epsilon OrElse t > 1 + Epsilon Then Return -1
            Return d
        End Function

        ''' <summary>
        ''' Distance from p to the endless line through a1 and a2; footPoint gets the foot. A line without length gives
        ''' -1 and footPoint Nothing.
        ''' </summary>
        Public Shared Function NormalDistExtendet(ByVal a1 As TORTERIOPoint, ByVal a2 As TORTERIOPoint, ByVal p As TORTERIOPoint, ByRef footPoint As TORTERIOPoint) As Double
            Dim t As Double
            Dim d As Double = FootOnLine(a1, a2, p, footPoint, t)
            If footPoint Is Nothing Then Return -1
            Return d
        End Function

        Private Shared Function FootOnLine(ByVal a1 As TORTERIOPoint, ByVal a2 As TORTERIOPoint, ByVal p As TORTERIOPoint, ByRef footPoint As TORTERIOPoint, ByRef t As Double) As Double
            Dim rx As Double = a2.X - a1.X, ry As Double = a2.Y - a1.Y
            Dim len2 As Double = rx * rx + ry * ry
            If len2 < Epsilon * Epsilon Then
                footPoint = Nothing
                Return -1
            End If
            t = ((p.X - a1.X) * rx + (p.Y - a1.Y) * ry) / len2
            footPoint = New TORTERIOPoint(a1.X + t * rx, a1.Y + t * ry)
            Return GetDist2d(footPoint, p)
        End Function

        ''' <summary>The point at dist from p along the normal of the direction angle (that is, towards angle + π/2).</summary>
        Public Shared Function PointNormalDist(ByVal p As TORTERIOPoint, ByVal angle As Double, ByVal dist As Double) As TORTERIOPoint
            Dim n As Double = angle + System.Math.PI / 2
            Return New TORTERIOPoint(p.X + dist * System.Math.Cos(n), p.Y + dist * System.Math.Sin(n), p.Z)
        End Function

        Public Shared Function GetMidPoint(ByVal p1 As TORTERIOPoint, ByVal p2 As TORTERIOPoint) As TORTERIOPoint
            Return New TORTERIOPoint((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2, (p1.Z + p2.Z) / 2)
        End Function

        Public Shared Function RadToDegree(ByVal rad As Double) As Double
            Return rad * 180.0 / System.Math.PI
        End Function

        Public Shared Function DegreeToRad(ByVal degree As Double) As Double
            Return degree * System.Math.PI / 180.0
        End Function

        ''' <summary>
        ''' Where the two closed areas meet: the crossing points of their outlines plus the corners of each that lie
        ''' inside the other. An empty list means the areas do not overlap.
        ''' </summary>
        Public Shared Function IntersectionAreaWithArea(ByVal area1 As TORTERIOPoint(), ByVal area2 As TORTERIOPoint()) As List(Of TORTERIOPoint)
            Dim result As New List(Of TORTERIOPoint)
            If area1 Is Nothing OrElse area2 Is Nothing OrElse area1.Length = 0 OrElse area2.Length = 0 Then Return result
            For i As Integer = 0 To area1.Length - 1
                Dim a1 As TORTERIOPoint = area1(i), a2 As TORTERIOPoint = area1((i + 1) Mod area1.Length)
                For j As Integer = 0 To area2.Length - 1
                    Dim hit As TORTERIOPoint = IntersectionVector(a1, a2, area2(j), area2((j + 1) Mod area2.Length), False, False, False)
                    If hit IsNot Nothing Then result.Add(hit)
                Next
            Next
            result.AddRange(area2.Where(Function(p) PointInPolygon(area1, p.X, p.Y)))
            result.AddRange(area1.Where(Function(p) PointInPolygon(area2, p.X, p.Y)))
            Return result
        End Function

        ''' <summary>Even-odd test of a point against a closed outline.</summary>
        Friend Shared Function PointInPolygon(ByVal area As IList(Of TORTERIOPoint), ByVal x As Double, ByVal y As Double) As Boolean
            Dim inside As Boolean = False
            Dim n As Integer = area.Count
            Dim j As Integer = n - 1
            For i As Integer = 0 To n - 1
                Dim pi As TORTERIOPoint = area(i), pj As TORTERIOPoint = area(j)
                If (pi.Y > y) <> (pj.Y > y) AndAlso x < (pj.X - pi.X) * (y - pi.Y) / (pj.Y - pi.Y) + pi.X Then
                    inside = Not inside
                End If
                j = i
            Next
            Return inside
        End Function
    End Class
End Namespace
