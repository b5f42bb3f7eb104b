' V2: lines, fillets, polylines, point files and point sections.
Public Class GeometryJobTests

    Private Shared Sub Near(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal p As Point)
        Assert.Equal(x, p.X, 6)
        Assert.Equal(y, p.Y, 6)
        Assert.Equal(z, p.Z, 6)
    End Sub

    <Fact>
    Public Sub LineAtAnAngleEndsOnTheTrimLineAndAParallelOneIsRefused()
        Dim trimLine As New Line(New Point(5, -10, 0), New Point(5, 10, 0), False)
        Near(5, 5, 0, New Line(New Point(0, 0, 0), Math.PI / 4, trimLine, False).EndPoint)
        Assert.ThrowsAny(Of Exception)(Function() New Line(New Point(0, 0, 0), Math.PI / 2, trimLine, False))
        ' Tangent from (0, 0) to the unit circle at (2, 0): solution 0 lies anticlockwise about the centre.
        Near(1.5, -Math.Sqrt(3) / 2, 0, New Line(New Point(0, 0, 0), New Arc(New Point(2, 0, 0), 1, False), 0, False).EndPoint)
    End Sub

    <Fact>
    Public Sub FilletArcTouchesTheLineAndTheArc()
        ' Line along +X, circle of radius 1 at (0, 2); fillet radius 1, left of the line, outside
        ' the circle, the centre further back: (-sqrt3, 1).
        Dim trimLine As New Line(New Point(-10, 0, 0), New Point(0, 0, 0), False)
        Dim fillet As New Arc(trimLine, New Arc(New Point(0, 2, 0), 1, False), 1, 0, False)
        Near(-Math.Sqrt(3), 1, 0, fillet.Centre)
        Near(-Math.Sqrt(3), 0, 0, fillet.StartPoint)
        Near(-Math.Sqrt(3) / 2, 1.5, 0, fillet.EndPoint)
        Assert.Equal(2 * Math.PI / 3, fillet.SpanAngle, 6)
        ' The circle of radius 1 cannot be touched from inside by a fillet of radius 1.
        Assert.ThrowsAny(Of Exception)(Function() New Arc(trimLine, New Arc(New Point(0, 2, 0), 1, False), 1, 4, False))
    End Sub

    <Fact>
    Public Sub PolyLineOffsetAndTrimToBoxAndVector()
        Dim corner As New PolyLine(New Point() {New Point(0, 0, 0), New Point(10, 0, 0), New Point(10, 10, 0)})
        Dim offset As PolyLine = corner.Offset(1, New Point(0, 0, 0), New Point(10, 10, 0))
        Near(0, -1, 0, offset(0))
        Near(11, 10, 0, offset(2))
        ' Given from the far end, each distance still belongs to its own point.
        Dim taper As PolyLine = corner.Offset(2, 1, New Point(10, 10, 0), New Point(0, 0, 0))
        Near(0, -1, 0, taper(0))
        Near(12, 10, 0, taper(2))

        Dim across As New PolyLine(New Point2D() {New Point2D(-5, 5), New Point2D(5, 5), New Point2D(15, 5), New Point2D(20, 5)})
        Dim inside As PolyLine = across.TrimToBox(0, 10, 0, 10)
        Assert.Equal(3, inside.Points.Length)
        Near(0, 5, 0, inside(0))
        Near(5, 5, 0, inside(1))
        Near(10, 5, 0, inside(2))
        Assert.Null(across.TrimToBox(30, 40, 0, 10))
        ' The last point is tested too: the polyline leaves the box on its last span.
        Dim leaving As PolyLine = New PolyLine(New Point2D() {New Point2D(-5, 2), New Point2D(3, 2), New Point2D(3, 20)}).TrimToBox(0, 10, 0, 10)
        Assert.Equal(3, leaving.Points.Length)
        Near(0, 2, 0, leaving(0))
        Near(3, 10, 0, leaving(2))

        ' A V below the X axis, off the XY plane, trimmed to the axis: its first point is not doubled.
        Dim dip As New PolyLine(New Point() {New Point(0, 0, 1), New Point(5, -5, 1), New Point(10, 0, 1), New Point(15, 5, 1)})
        Dim below As PolyLine = dip.TrimToVector(New Point2D(0, 0), New Vector2D(1, 0), False)
        Assert.Equal(3, below.Points.Length)
        Near(0, 0, 1, below(0))
        Near(5, -5, 1, below(1))
        Near(10, 0, 1, below(2))
    End Sub

    <Fact>
    Public Sub PolyLineWrittenAsPointFileReadsBackAsPointArrayAndSections()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        Try
            Assert.True(New PolyLine(New Point() {New Point(1.5, -2, 3.25), New Point(4, 5, 6)}).WriteToASCIIFile(file))
            Dim points As New PointArray(file, " ")
            Assert.Equal(2, points.Count)
            Near(1.5, -2, 3.25, points(0))
            Near(4, 5, 6, points(1))
        Finally
            IO.File.Delete(file)
        End Try

        ' Sections along Z: each point that no section holds yet seeds the next one.
        Dim sections() As PointArray = New PointArray(New Point(0, 0, 3), New Point(1, 0, 6), New Point(2, 0, 0.5), New Point(3, 0, 0.5)).ExtractSections(GlobalEnumerations.Axis.ZAxis, 0.1)
        Assert.Equal({1, 1, 2}, Array.ConvertAll(sections, Function(s) s.Count))
        Near(1, 0, 6, sections(1)(0))
        Assert.Equal(2, New PointArray(New Point(0, 0, 0), New Point(0, 0, 5)).ExtractSections(GlobalEnumerations.Axis.ZAxis, 0.1).Length)
    End Sub
End Class
