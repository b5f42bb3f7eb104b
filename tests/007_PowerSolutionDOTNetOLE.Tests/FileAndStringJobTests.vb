' P5: DMT triangle files and tokenised command strings.
Public Class FileAndStringJobTests

    <Fact>
    Public Sub DmtFileWrittenAndReadBackKeepsBlocksNodesAndTriangles()
        ' Four nodes with the shared edge from node 0 to node 2, so that the two triangles
        ' together cover the rectangle 10 by 5, with one corner lifted to Z 2.5.
        Dim nodes() As clsDMT.clsTriangleNode = {
            New clsDMT.clsTriangleNode(0, 0, 0), New clsDMT.clsTriangleNode(10, 0, 0),
            New clsDMT.clsTriangleNode(10, 5, 0), New clsDMT.clsTriangleNode(0, 5, 2.5)}
        ' Each row holds one triangle's three indexes into nodes: the first triangle is nodes 0,
        ' 1, 2 and the second is nodes 0, 2, 3.
        Dim indexes(,) As Integer = {{0, 1, 2}, {0, 2, 3}}
        Dim dmt As New clsDMT()
        dmt.AddTriangleBlock(New clsDMT.clsTriangleBlock(nodes, indexes))

        ' The writer refuses a file that already exists, so a fresh GUID name keeps the first
        ' write from failing.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dmt")
        Try
            dmt.WriteDMTFile(file)
            ' The file opens with the header text itself, with no length byte before it.
            Assert.StartsWith("PowerSolutionDOTNetOLE v1.2 ", Text.Encoding.ASCII.GetString(IO.File.ReadAllBytes(file)))
            Dim back As New clsDMT(file)
            Assert.Equal(1, CInt(back.NumberOfBlocks))
            Assert.Equal(4, back.TotalNumberOfNodes)
            Assert.Equal(2, back.TotalNumberOfTriangles)
            ' Corner 2 of triangle 1 is node index 3, which is (0, 5, 2.5). The three checks
            ' therefore test the index mapping and the non-integer Z in one step.
            Dim corner As clsDMT.clsTriangleNode = back.Block(0).TriangleNode(1, 2)
            Assert.Equal(0.0, corner.Location.X)
            Assert.Equal(5.0, corner.Location.Y)
            Assert.Equal(2.5, corner.Location.Z)
            ' An existing file is not overwritten.
            Assert.ThrowsAny(Of Exception)(Sub() dmt.WriteDMTFile(file))
        Finally
            ' The Finally block removes the file even when an assertion fails.
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub TokenisedStringTakesIntegersAndDoublesAndRefusesLeftoverTokens()
        ' The tokens take the arguments in order: %d takes 1.5 and %i takes 3. The text "X" around
        ' them is kept as it is.
        Assert.Equal("CREATE 1.5 3 X", clsStringFunctions.ParseTokenisedString("CREATE %d %i X", 1.5, 3))
        Assert.Equal("MOVE 2", clsStringFunctions.ParseTokenisedString("MOVE %I", 2))
        ' With two tokens and only one argument, %i is left without a value and the call must
        ' throw.
        Assert.ThrowsAny(Of Exception)(Function() clsStringFunctions.ParseTokenisedString("CREATE %d %i X", 1.5))
    End Sub
End Class
