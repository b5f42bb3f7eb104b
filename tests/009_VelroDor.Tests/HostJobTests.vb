Imports PowerSolutionDOTNetOLE

' V1: the wrappers on the host stand-ins of stubs/PowerSolution (one session per host, shared by
' these tests, which run one after another in this class).
Public Class HostJobTests

    <Fact>
    Public Sub PowerSHAPELineCreatedAndListedCurveReadAndBlockSized()
        ' Connect must succeed first, since each Line built with True is then expected to exist in
        ' PowerSHAPE. Item 0 of the Created list must be this line, so the assertion depends on
        ' what the shared session has created before this point.
        Assert.True(PowerSHAPEOLE.Connect())
        Dim first As New Line(New Point(0, 0, 0), New Point(10, 0, 0), True)
        Dim listed As New PowershapeEntity(PowershapeEntity.EnumObjectList.Created, 0)
        Assert.Equal(PowershapeEntity.EnumEntityType.Line, listed.EntityType)
        Assert.Equal(first.LineEntity.EntityName, listed.EntityName)

        Dim second As New Line(New Point(10, 0, 0), New Point(10, 5, 0), True)
        ' The two lines are joined through their composite IDs into one closed curve of four
        ' points: (0,0,0), (10,0,0), (10,5,0), then the start again. Index 3 repeats index 0,
        ' which is how closure shows in the point list.
        Dim curve As New CompositeCurve(New Profile(first.LineEntity.CompositeID, second.LineEntity.CompositeID).Entity)
        Assert.True(curve.IsCurveClosed)
        Assert.Equal(4, curve.NumberOfPoints)
        Assert.Equal(New Point(10, 5, 0), curve(2))
        Assert.Equal(New Point(0, 0, 0), curve(3))

        ' The expected bounds are the origin plus the three sizes: X 1+10=11, Y 2+20=22, Z 3+5=8.
        Dim block As New PowershapeEntity(PowerSHAPEOLE.DOC_CreateBlock(New Point(1, 2, 3), New Vector(0, 0, 1), New Vector(0, 1, 0), 10, 20, 5))
        Dim bounds As BoundingBox = block.GetBounds()
        Assert.Equal({1.0, 2, 3, 11, 22, 8}, {bounds.MinX, bounds.MinY, bounds.MinZ, bounds.MaxX, bounds.MaxY, bounds.MaxZ})
    End Sub

    <Fact>
    Public Sub PowerSHAPEEntitySelectedDuplicatedJoinedAndDeletedByName()
        Assert.True(PowerSHAPEOLE.Connect())
        Dim first As PowershapeEntity = New Line(New Point(0, 0, 0), New Point(10, 0, 0), True).LineEntity
        Dim second As PowershapeEntity = New Line(New Point(10, 0, 0), New Point(10, 5, 0), True).LineEntity
        ' Selecting the first line must make it item 0 of the Selection list.
        first.SelectObject()
        Assert.Equal(first.EntityName, New PowershapeEntity(PowershapeEntity.EnumObjectList.Selection, 0).EntityName)

        ' The duplicate gets a new name. Its EntityName can still be read after DeleteObject, so
        ' the EXISTS query on that name returning 0 shows the deletion reached the host.
        Dim copy As PowershapeEntity = first.Duplicate()
        Assert.Equal(PowershapeEntity.EnumEntityType.Line, copy.EntityType)
        Assert.NotEqual(first.EntityName, copy.EntityName)
        copy.DeleteObject()
        Assert.Equal(0, PowerSHAPEOLE.Evaluate("LINE['" & copy.EntityName & "'].EXISTS"))

        ' Here Profile takes the entities themselves rather than composite IDs. The result is an
        ' open composite curve of three points, with no closing repeat.
        Dim joined As PowershapeEntity = New Profile(first, second).Entity
        Assert.Equal(PowershapeEntity.EnumEntityType.CompCurve, joined.EntityType)
        Dim curve As New CompositeCurve(joined)
        Assert.Equal(3, curve.NumberOfPoints)
        Assert.Equal(New Point(10, 5, 0), curve(2))
    End Sub

    <Fact>
    Public Sub PowerMILLBoundaryListedAndSized()
        Dim pm As New PowerMILLInstance()
        Assert.True(pm.Connect())
        ' The commands run in the given order. The LIMITS values come back from SizeBoundary as
        ' min X, Y, Z then max X, Y, Z. The list follows creation order, and the boundary created
        ' last is the active one.
        pm.Execute("CREATE BOUNDARY 'Outer'", "EDIT BOUNDARY 'Outer' LIMITS -5 0 1 20 30 4", "CREATE BOUNDARY 'Inner'")
        Dim boundary = clsPowerMILLOLE.enumPowerMILLEntityType.pmBoundary
        Assert.Equal({"Outer", "Inner"}, pm.GetEntityList(boundary))
        Assert.Equal("Inner", pm.GetActiveEntityName(boundary))

        Dim size As BoundingBox = pm.SizeBoundary("Outer")
        Assert.Equal({-5.0, 0, 1, 20, 30, 4}, {size.MinX, size.MinY, size.MinZ, size.MaxX, size.MaxY, size.MaxZ})
        ' An unknown boundary throws instead of returning an empty box.
        Assert.ThrowsAny(Of Exception)(Function() pm.SizeBoundary("Missing"))
    End Sub

    <Fact>
    Public Sub CopyCADAnswersOnTheCommandLineAndTakesAndGivesBackAMesh()
        Assert.True(CopyCADOLE.Connect())
        ' The host's command-line answer comes back as plain text.
        Assert.Equal("AUTOSAVE = OFF", CopyCADOLE.ExecuteAndReturnCMDLine("PRINT AUTOSAVE"))

        Dim mesh As New DMT.DMTObject()
        mesh.AddTriangleBlock(New DMT.DMTObject.clsTriangleBlock(
            {New DMT.DMTObject.clsTriangleNode(0, 0, 0), New DMT.DMTObject.clsTriangleNode(4, 0, 0), New DMT.DMTObject.clsTriangleNode(0, 3, 1)},
            New Integer(,) {{0, 1, 2}}))
        ' The returned model name is the handle for reading the mesh back. Max Z of 1 comes from
        ' the node (0,3,1).
        Dim model As String = CopyCADOLE.CreateModelFromDMTObject(mesh)
        Assert.Equal({model}, CopyCADOLE.GetModelList())
        Dim back As DMT.DMTObject = CopyCADOLE.GetDMTObjectFromModel(model)
        Assert.Equal(1, back.TotalNumberOfTriangles)
        Assert.Equal(1.0, back.GetBoundingBox().MaxZ)
        ' An unknown model gives Nothing here rather than an exception, unlike SizeBoundary above.
        Assert.Null(CopyCADOLE.GetDMTObjectFromModel("Missing"))

        ' The point cloud keeps its order on the way back, so points(1) is the second point given.
        Dim cloud As String = CopyCADOLE.CreateModelFromPointCloud(New PointArray(New Point(0, 0, 2), New Point(4, 1.5, 3)))
        Dim points As PointArray = CopyCADOLE.GetPointCloudFromModel(cloud)
        Assert.Equal(2, points.Count)
        Assert.Equal(New Point(4, 1.5, 3), points(1))
        ' SelectModel reports success as a Boolean instead of throwing for an unknown model.
        Assert.True(CopyCADOLE.SelectModel(model))
        Assert.False(CopyCADOLE.SelectModel("Missing"))
    End Sub
End Class
