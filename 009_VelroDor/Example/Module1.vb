' Example of the library: joins a PowerSHAPE line and arc into a composite curve and measures it,
' writes a DMT file of two triangles (the file named on the command line), reads it back, moves it,
' projects a point onto it, and passes it through a CopyCAD model and back.
Module Module1

    Function Main(ByVal Args() As String) As Integer
        If Args.Length < 1 Then
            Console.WriteLine("usage: VelroDorExample.exe <new DMT file>")
            Return 2
        End If

        If Not PowerSHAPEOLE.Connect() Then Return 1
        Dim Straight As New Line(New Point(0, 0, 0), New Point(10, 0, 0), True)
        Dim Bend As New Arc(New Point(10, 5, 0), 5, -Math.PI / 2, Math.PI, True)
        Dim Curve As New CompositeCurve(New Profile(Straight.LineEntity, Bend.ArcEntity).Entity)
        ' The length along the curve's spans, each sampled at tenths of its parameter.
        Dim Samples As New List(Of Point)
        For Step10 As Integer = 0 To (Curve.NumberOfPoints - 1) * 10
            Samples.Add(Curve.GetCoordinateAtParameter(1 + Step10 / 10))
        Next
        Console.WriteLine("Composite curve of the line and the arc: " & Curve.NumberOfPoints & " points, length " &
                          New PolyLine(Samples.ToArray()).GetTotalLength().ToString("0.###"))

        Dim Nodes() As DMTObject.clsTriangleNode = {New DMTObject.clsTriangleNode(0, 0, 0), New DMTObject.clsTriangleNode(10, 0, 0),
                                                    New DMTObject.clsTriangleNode(10, 10, 10), New DMTObject.clsTriangleNode(0, 10, 10)}
        Dim Mesh As New DMTObject()
        Mesh.AddTriangleBlock(New DMTObject.clsTriangleBlock(Nodes, New Integer(,) {{0, 1, 2}, {0, 2, 3}}))
        IO.File.Delete(Args(0)) ' The writer refuses a file that is already there.
        Mesh.WriteDMTFile(Args(0))
        Dim ReadBack As New DMTObject(Args(0))
        Console.WriteLine("DMT file " & Args(0) & ": " & ReadBack.TotalNumberOfNodes & " nodes, " & ReadBack.TotalNumberOfTriangles & " triangles")
        ReadBack.Move(New Vector(0, 0, 5))
        Console.WriteLine("Moved 5 up, (3, 4) projects onto it at " & ReadBack.ProjectPoint(New Point(3, 4, 100)).ToString())

        If Not CopyCADOLE.Connect() Then Return 1
        Dim Model As String = CopyCADOLE.CreateModelFromDMTObject(ReadBack)
        Dim Back As DMTObject = CopyCADOLE.GetDMTObjectFromModel(Model)
        Dim Extents As BoundingBox = Back.GetBoundingBox()
        Console.WriteLine("Back from CopyCAD model " & Model & ": " & Back.TotalNumberOfTriangles & " triangles, extents " &
                          New Point(Extents.MinX, Extents.MinY, Extents.MinZ).ToString() & " to " & New Point(Extents.MaxX, Extents.MaxY, Extents.MaxZ).ToString())
        Return 0
    End Function

End Module
