Imports VelroDor.DMT

' V3: DMT objects written, read, moved and projected onto.
Public Class DmtJobTests

    <Fact>
    Public Sub DmtWrittenReadMovedAndAPointProjectedOntoIt()
        ' Two triangles over the square 0..10 on the plane Z = Y.
        Dim nodes() As DMTObject.clsTriangleNode = {
            New DMTObject.clsTriangleNode(0, 0, 0), New DMTObject.clsTriangleNode(10, 0, 0),
            New DMTObject.clsTriangleNode(10, 10, 10), New DMTObject.clsTriangleNode(0, 10, 10)}
        Dim dmt As New DMTObject()
        dmt.AddTriangleBlock(New DMTObject.clsTriangleBlock(nodes, New Integer(,) {{0, 1, 2}, {0, 2, 3}}))

        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dmt")
        Try
            dmt.WriteDMTFile(file)
            ' The file opens with the header text itself, with no length byte before it.
            Assert.StartsWith("PowerSolutionDOTNetOLE v1.2 ", Text.Encoding.ASCII.GetString(IO.File.ReadAllBytes(file)))
            Dim back As New DMTObject(file)
            Assert.Equal(4, back.TotalNumberOfNodes)
            Assert.Equal(2, back.TotalNumberOfTriangles)

            back.Move(New Vector(0, 0, 5))
            Dim projected As Point = back.ProjectPoint(New Point(3, 4, 100))
            Assert.False(projected.Invalid)
            Assert.Equal(9.0, projected.Z, 6)
            ' The same through the XY zones.
            back.ZoneDMTFile(1)
            Assert.Equal(9.0, back.ProjectPoint(New Point(3, 4, 100)).Z, 6)
            Assert.True(back.ProjectPoint(New Point(30, 4, 100)).Invalid)
            ' Moved along X, the model is found where it now lies.
            back.Move(New Vector(20, 0, 0))
            Assert.Equal(9.0, back.ProjectPoint(New Point(23, 4, 100)).Z, 6)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
