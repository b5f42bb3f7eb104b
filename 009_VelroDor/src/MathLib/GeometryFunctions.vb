Imports VelroDor.GeometricEntities

Namespace MathLib
''' <summary>
''' Plane geometry used by the geometric entities and the DMT distance code. Points are in the XY
''' plane; angles are given as each function states.
''' </summary>
Public Module GeometryFunctions

    ''' <summary>
    ''' Intersection of the infinite lines through p1-p2 and q1-q2. Invalid when they are parallel.
    ''' </summary>
    Public Function IntersectLines(ByVal p1 As Point2D, ByVal p2 As Point2D, ByVal q1 As Point2D, ByVal q2 As Point2D) As Point2D
        Dim t, u As Double
        If Not LineParameters(p1, p2, q1, q2, t, u) Then Return New Point2D With {.Invalid = True}
        Return p1 + (p2 - p1) * t
    End Function

    ''' <summary>
    ''' Intersection of the segments p1-p2 and q1-q2, ends included. Invalid when they do not cross.
    ''' </summary>
    Public Function IntersectLinesNoProjection(ByVal p1 As Point2D, ByVal p2 As Point2D, ByVal q1 As Point2D, ByVal q2 As Point2D) As Point2D
        Const Tol As Double = 0.000000001
        Dim t, u As Double
        If Not LineParameters(p1, p2, q1, q2, t, u) OrElse t < -Tol OrElse t > 1 + Tol OrElse u < -Tol OrElse u > 1 + Tol Then
            Return New Point2D With {.Invalid = True}
        End If
        Return p1 + (p2 - p1) * t
    End Function

    ''' <summary>
    ''' Parameters t along p1-p2 and u along q1-q2 of the crossing point; False when parallel.
    ''' </summary>
    Private Function LineParameters(ByVal p1 As Point2D, ByVal p2 As Point2D, ByVal q1 As Point2D, ByVal q2 As Point2D, ByRef t As Double, ByRef u As Double) As Boolean
        Dim d1 As Vector2D = p2 - p1
        Dim d2 As Vector2D = q2 - q1
        Dim w As Vector2D = q1 - p1
        Dim den As Double = d1.I * d2.J - d1.J * d2.I
        If Math.Abs(den) <= 0.000000001 * d1.Len * d2.Len Then Return False
        t = (w.I * d2.J - w.J * d2.I) / den
        u = (w.I * d1.J - w.J * d1.I) / den
        Return True
    End Function

    ''' <summary>
    ''' The two points where lines from pt touch the circle (centre, radius): (0) lies anticlockwise
    ''' of the direction centre-pt, (1) clockwise. Both are Invalid when pt lies inside the circle.
    ''' </summary>
    Public Function GetTangentPointToArc(ByVal pt As Point2D, ByVal centre As Point2D, ByVal radius As Double) As Point2D()
        Dim toPoint As Vector2D = pt - centre
        Dim dist As Double = toPoint.Len
        If dist < radius OrElse dist = 0 Then
            Return {New Point2D With {.Invalid = True}, New Point2D With {.Invalid = True}}
        End If
        Dim baseAngle As Double = toPoint.GetPolarAngle
        Dim halfAngle As Double = Math.Acos(radius / dist)
        Return {centre + radius * New Vector2D(baseAngle + halfAngle), centre + radius * New Vector2D(baseAngle - halfAngle)}
    End Function

    ''' <summary>
    ''' Centres of the arcs of the given radius that touch both the (infinite) line and the circle of
    ''' the arc. Index: 0, 1 centre left of the line direction, outside the circle; 2, 3 right,
    ''' outside; 4, 5 left, inside; 6, 7 right, inside. Within each pair the centre further back
    ''' along the line comes first. A missing solution is an Invalid point; trailing missing ones are
    ''' left off. Throws when there is no solution at all.
    ''' </summary>
    Public Function GetFilletArcBetweenLineAndArc(ByVal trimLine As Line, ByVal trimArc As Arc, ByVal radius As Double) As Point()
        Dim d As Vector = trimLine.LineDirection
        Dim leftNormal As New Vector(-d.J, d.I, 0)
        Dim solutions(7) As Point
        Dim last As Integer = -1
        For index As Integer = 0 To 7 Step 2
            Dim side As Double = If(index Mod 4 = 0, 1.0, -1.0)
            Dim circleRadius As Double = If(index < 4, trimArc.Radius + radius, trimArc.Radius - radius)
            ' Centres lie on the line offset by the radius and on the circle offset by the radius.
            Dim origin As Point = trimLine.StartPoint + leftNormal * (side * radius)
            Dim w As New Vector(origin.X - trimArc.Centre.X, origin.Y - trimArc.Centre.Y, 0)
            Dim b As Double = w * d
            Dim disc As Double = b * b - (w * w - circleRadius * circleRadius)
            If circleRadius <= 0 OrElse disc < 0 Then
                solutions(index) = New Point With {.Invalid = True}
                solutions(index + 1) = New Point With {.Invalid = True}
            Else
                solutions(index) = New Point(origin.X + d.I * (-b - Math.Sqrt(disc)), origin.Y + d.J * (-b - Math.Sqrt(disc)), 0)
                solutions(index + 1) = New Point(origin.X + d.I * (-b + Math.Sqrt(disc)), origin.Y + d.J * (-b + Math.Sqrt(disc)), 0)
                last = index + 1
            End If
        Next
        If last = -1 Then Throw New Exception("No fillet arc between the line and the arc.")
        ReDim Preserve solutions(last)
        Return solutions
    End Function

    ''' <summary>
    ''' Angle in degrees from startAngle to endAngle (both in degrees). Shortest: the signed
    ''' difference in (-180, 180]; otherwise the anticlockwise difference in [0, 360).
    ''' </summary>
    Public Function GetAngularDifference(ByVal startAngle As Double, ByVal endAngle As Double, ByVal shortest As Boolean) As Double
        Dim diff As Double = (endAngle - startAngle) Mod 360.0
        If diff < 0 Then diff += 360.0
        If shortest AndAlso diff > 180.0 Then diff -= 360.0
        Return diff
    End Function

    ''' <summary>
    ''' Side of the line (x1, y1)-(x2, y2) on which the point lies: 1 left, -1 right, 0 on the line
    ''' (within 1e-6). A point inside an anticlockwise triangle gives 1 for all three edges.
    ''' </summary>
    Public Function G2SILP(ByVal px As Double, ByVal py As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Integer
        Dim length As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        Dim cross As Double = (x2 - x1) * (py - y1) - (y2 - y1) * (px - x1)
        If Math.Abs(cross) <= 0.000001 * Math.Max(length, 1) Then Return 0
        Return If(cross > 0, 1, -1)
    End Function

    ''' <summary>
    ''' Parameter t of the foot of the perpendicular from (px, py) on the line (x1, y1)-(x2, y2):
    ''' 0 at the first point, 1 at the second. A zero-length line gives 0.
    ''' </summary>
    Public Sub G2LINP(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal px As Double, ByVal py As Double, ByRef t As Double)
        Dim len2 As Double = (x2 - x1) ^ 2 + (y2 - y1) ^ 2
        t = If(len2 = 0, 0, ((px - x1) * (x2 - x1) + (py - y1) * (y2 - y1)) / len2)
    End Sub

    ''' <summary>
    ''' Distance from (px, py) to the infinite line (x1, y1)-(x2, y2). T is 0 when the distance is
    ''' valid, 1 when the line has no length.
    ''' </summary>
    Public Function G2DIPL(ByVal px As Double, ByVal py As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef T As Integer) As Double
        Dim length As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        If length = 0 Then
            T = 1
            Return 0
        End If
        T = 0
        Return Math.Abs((x2 - x1) * (py - y1) - (y2 - y1) * (px - x1)) / length
    End Function

End Module
End Namespace
