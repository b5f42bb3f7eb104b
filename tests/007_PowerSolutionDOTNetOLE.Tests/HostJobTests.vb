Imports Microsoft.Win32
Imports PowerSolutionStandIn

' The tests share one running stand-in session per host, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' P1-P4, P6: the host sessions (on the stand-ins of stubs/PowerSolution), INI files through the
' kernel32 stand-in, and the registry.
Public Class HostJobTests

    ''' <summary>
    ''' The PowerSHAPE session is shared by all the tests. Closing every model before opening one
    ''' gives each test an empty model, so entity names from earlier tests cannot clash.
    ''' </summary>
    Private Shared Sub NewPowerSHAPEModel()
        Assert.True(clsPowerSHAPEOLE.Connect())
        clsPowerSHAPEOLE.CloseAllModels()
        clsPowerSHAPEOLE.OpenModelIfNone()
    End Sub

    <Fact>
    Public Sub PowerMILLEntityListActiveEntitySizeAndParametersAreReadFromTheSession()
        Assert.True(clsPowerMILLOLE.Connect())
        clsPowerMILLOLE.Execute("CREATE TOOLPATH 'Rough'", "CREATE TOOLPATH 'Finish'", "ACTIVATE TOOLPATH 'Rough'",
                                "EDIT TOOLPATH 'Finish' LIMITS -5 0 1 20 30 4",
                                "EDIT TOOLPATH 'Finish' PARAMETER Tolerance Value 0.02",
                                "EDIT TOOLPATH 'Finish' PARAMETER Tolerance Thickness 0.5")
        Dim n, active As Integer
        Dim names() As String
        ' The count, the names and the active index are filled by reference. The names come in
        ' creation order, and Rough is active because of the ACTIVATE command, even though Finish
        ' was created after it.
        clsPowerMILLOLE.GetEntityList(clsPowerMILLOLE.enumPowerMILLEntityType.pmToolpath, n, names, active)
        Assert.Equal({"Rough", "Finish"}, names)
        Assert.Equal("Rough", clsPowerMILLOLE.GetActiveEntityName(clsPowerMILLOLE.enumPowerMILLEntityType.pmToolpath))

        Dim x0, x1, y0, y1, z0, z1 As Double
        Assert.True(clsPowerMILLOLE.GetEntitySize(clsPowerMILLOLE.enumPowerMILLEntityType.pmToolpath, "Finish", x0, x1, y0, y1, z0, z1))
        Assert.Equal({-5.0, 20, 0, 30, 1, 4}, {x0, x1, y0, y1, z0, z1})
        ' An unknown toolpath makes GetEntitySize return False instead of throwing, and the ByRef
        ' limits are not checked.
        Assert.False(clsPowerMILLOLE.GetEntitySize(clsPowerMILLOLE.enumPowerMILLEntityType.pmToolpath, "Missing", x0, x1, y0, y1, z0, z1))

        Dim info() As String = clsPowerMILLOLE.GetEntityParameterInfo(clsPowerMILLOLE.enumPowerMILLEntityType.pmToolpath, "Finish")
        ' The group was written as "Tolerance" but is looked up as "tolerance", so this assertion
        ' requires a match that ignores case.
        Assert.True(clsPowerMILLOLE.DoesGroupExistInInfoList(info, "tolerance"))
        Assert.Equal(0.5, clsPowerMILLOLE.ParseParameterInfoForSetting(info, "Tolerance", "Thickness", clsPowerMILLOLE.enumEntitySettingDataType.parDouble))
        Assert.Null(clsPowerMILLOLE.ParseParameterInfoForSetting(info, "Tolerance", "Stepover", clsPowerMILLOLE.enumEntitySettingDataType.parDouble))
        Assert.Null(clsPowerMILLOLE.GetEntityParameterInfo(clsPowerMILLOLE.enumPowerMILLEntityType.pmToolpath, "Missing"))
    End Sub

    <Fact>
    Public Sub PowerMILLInstanceOnANewSessionNestsDialogsOffAndOn()
        Dim pm As New clsPowerMILLInstance(clsPowerMILLInstance.StartupOptions.ConnectToNewOLEInstance, True)
        Dim session As PowerMILLDocument = pm.OLEObject
        Assert.True(session.Visible)
        ' The calls nest. After two Offs and one On the dialogs are still off, and only the second
        ' On turns them back on.
        pm.DialogsOff()
        pm.DialogsOff()
        pm.DialogsOn()
        Assert.False(session.MessageDialogs)
        pm.DialogsOn()
        Assert.True(session.MessageDialogs And session.ErrorDialogs)
        Assert.Equal(4, session.Commands.Count)
    End Sub

    <Fact>
    Public Sub PowerSHAPEEvaluatesSelectsMeasuresAndSetsUnits()
        NewPowerSHAPEModel()
        ' L1 runs along X from 0 to 10 and P1 sits at (5, 3). The distance is therefore the Y
        ' offset, 3.
        clsPowerSHAPEOLE.Execute("CREATE LINE 'L1'", "0 0 0", "10 0 0", "ACCEPT", "CREATE POINT 'P1'", "5 3 0", "ACCEPT")
        Dim line As New clsEntityType("L1", enum_EntityType.Line)
        Dim point As New clsEntityType("P1", enum_EntityType.Point)
        Assert.True(line.EntityExists())
        Assert.Equal(3.0, clsPowerSHAPEOLE.DistanceBetweenObjects(line, point), 9)
        ' The nearest point on L1 to (4, 7) is the foot of the perpendicular, (4, 0), so X is 4.
        ' The checks compare to 9 decimal places.
        Assert.Equal(4.0, clsPowerSHAPEOLE.FindNearestPoint(line, New clsPoint3D(4, 7, 0)).X, 9)
        Assert.Equal("L1", New clsEntityType(line.CompositeID).Name)

        clsPowerSHAPEOLE.SelectEntityList(True, line, point)
        Assert.Equal(2, clsPowerSHAPEOLE.GetSelectedEntities().Length)
        Assert.Equal("P1", clsPowerSHAPEOLE.GetSelectedEntities(enum_EntityType.Point).Single().Name)
        ' When no entity of the asked type is selected, the result is Nothing, not an empty array.
        Assert.Null(clsPowerSHAPEOLE.GetSelectedEntities(enum_EntityType.Surface))
        Dim session As PowerSHAPEApplication = AppDomain.CurrentDomain.GetData("PowerSHAPE.Application")
        session.ActiveDocument.Entities.Find(Function(e) e.Name = "P1").Level = 2
        clsPowerSHAPEOLE.SelectAllOnLevel(2)
        ' Only P1 remains selected, so SelectAllOnLevel replaces the earlier selection of two
        ' entities instead of adding to it.
        Assert.Equal("P1", clsPowerSHAPEOLE.GetSelectedEntities().Single().Name)
        Dim workplane As clsEntityType = clsPowerSHAPEOLE.CreateWorkplane(New clsPoint3D(1, 2, 3), New clsPoint3D(0, 0, 1), New clsPoint3D(0, 1, 0))
        Assert.Equal(enum_EntityType.Workplane, workplane.Type)
        Assert.Equal(3.0, New clsPoint3D(workplane, "POSITION").Z)

        clsPowerSHAPEOLE.SetUnits(clsGlobalEnumerations.enum_UnitsType.psINCH)
        Assert.Equal(clsGlobalEnumerations.enum_UnitsType.psINCH, clsPowerSHAPEOLE.GetCurrentUnits())
        ' Millimetres are restored because the tests that follow use the same session.
        clsPowerSHAPEOLE.SetUnits(clsGlobalEnumerations.enum_UnitsType.psMM)
    End Sub

    <Fact>
    Public Sub PowerSHAPEModelIsSavedClosedOpenedAndImported()
        NewPowerSHAPEModel()
        clsPowerSHAPEOLE.Execute("CREATE CURVE 'C1'", "0 0 0", "4 0 0", "ACCEPT")
        ' The file name contains a space, so the save, open and import commands must carry a path
        ' that includes spaces.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & " part one.psmodel")
        Try
            Assert.True(clsPowerSHAPEOLE.SaveModelAs(file))
            clsPowerSHAPEOLE.CloseAllModels()
            ' With no model open, MODEL.SELECTED evaluates to an empty string.
            Assert.Equal("", clsPowerSHAPEOLE.Evaluate("MODEL.SELECTED"))
            Assert.True(clsPowerSHAPEOLE.OpenModel(file))
            Assert.True(New clsEntityType("C1", enum_EntityType.Curve).EntityExists())
            Assert.True(clsPowerSHAPEOLE.ImportModel(file))
            ' The import goes into the model that already holds C1. The single created entity is
            ' the curve brought in from the file.
            Assert.Equal(1, clsPowerSHAPEOLE.GetCreatedEntities().Length)
            Assert.False(clsPowerSHAPEOLE.ImportModel(file & ".missing"))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub CompositeCurveIsReadEvaluatedAndWrittenBack()
        NewPowerSHAPEModel()
        ' CC is open, with three points. Square returns to its start point, which makes it closed
        ' with five points.
        clsPowerSHAPEOLE.Execute("CREATE COMPCURVE 'CC'", "0 0 0", "10 0 0", "10 10 0", "ACCEPT",
                                 "CREATE COMPCURVE 'Square'", "0 0 0", "10 0 0", "10 10 0", "0 10 0", "0 0 0", "ACCEPT")
        Dim curve As New clsCompositeCurve("CC")
        Assert.Equal(3, curve.NumberOfPoints)
        Assert.False(curve.IsCurveClosed())
        ' Parameters count from 1. The value 1.5 is halfway between (0, 0, 0) and (10, 0, 0),
        ' giving X 5.
        Assert.Equal(5.0, curve.GetCoordinateAtParameter(1.5).X, 9)
        Assert.Equal(1.0, curve.GetParameterAfterDir(2.5).Y, 9)
        ' The indexer counts from 0, so index 2 is the third point, (10, 10, 0), which moves to
        ' (10, 20, 0).
        curve(2) = New clsPoint3D(10, 20, 0)
        curve.KeyPointAfterDirectionFree(0) = True
        curve.ApplyChanges()
        ' The curve is read again from the session, to show that ApplyChanges wrote both edits
        ' back.
        Dim again As New clsCompositeCurve("CC")
        Assert.Equal(20.0, again(2).Y)
        Assert.True(again.KeyPointAfterDirectionFree(0))

        Dim square As New clsCompositeCurve("Square")
        Assert.True(square.IsCurveClosed())
        Assert.Equal(5, square.NumberOfPoints)
        ' The value 4.5 is halfway between point 4, (0, 10, 0), and point 5, (0, 0, 0), giving Y
        ' 5.
        Assert.Equal(5.0, square.GetCoordinateAtParameter(4.5).Y, 9)
        Assert.ThrowsAny(Of Exception)(Function() New clsCompositeCurve("Missing"))
    End Sub

    <Fact>
    Public Sub CopyCADCommandLineAnswersBehindStatusDuplicationAndRestoresDialogs()
        Assert.True(clsCopyCADOLE.Connect())
        Dim session As CopyCADDocument = AppDomain.CurrentDomain.GetData("CopyCAD.Document")
        Assert.Equal("AUTOSAVE = OFF", clsCopyCADOLE.ExecuteAndReturnCMDLine("PRINT AUTOSAVE"))
        ' After the call, the status duplication window is off again and the error window is back
        ' on.
        Assert.False(session.Windows("STATUSDUP"))
        Assert.True(session.Windows("ERROR"))
        clsCopyCADOLE.GUIDisplayed = False
        Assert.False(session.Gui)
    End Sub

    <Fact>
    Public Sub IniValuesAreWrittenAndReadBackThroughKernel32()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        Try
            Assert.True(clsIniFile.WriteIniValue(file, "Vise", "Width", 12.5))
            Assert.True(clsIniFile.WriteIniValue(file, "Vise", "Made", New Date(2025, 3, 4)))
            Assert.True(clsIniFile.WriteIniValue(file, "Other", "Width", 7))
            ' Writing Vise/Width a second time replaces 14.25 for 12.5. The Width under Other
            ' stays a separate value.
            Assert.True(clsIniFile.WriteIniValue(file, "Vise", "Width", 14.25))
            ' The section and key are given in a different case and still match. The type of the
            ' default value (Double here, then Date, Integer and String) sets the type of the
            ' value returned.
            Assert.Equal(14.25, clsIniFile.GetIniValue(file, "vise", "WIDTH", 0.0))
            Assert.Equal(New Date(2025, 3, 4), clsIniFile.GetIniValue(file, "Vise", "Made", Date.MinValue))
            Assert.Equal(7, clsIniFile.GetIniValue(file, "Other", "Width", 0))
            ' A key that is not in the file returns the default given.
            Assert.Equal("none", clsIniFile.GetIniValue(file, "Vise", "Missing", "none"))
        Finally
            IO.File.Delete(file)
        End Try
        Dim temp As String = clsFileFunctions.GetTemporaryFilename("dmt")
        Assert.EndsWith(".dmt", temp)
        ' Slashes are turned into backslashes and a trailing separator is cut off, so the prefix
        ' check holds on a platform whose temp path uses "/".
        Assert.StartsWith(Path.GetTempPath().Replace("/", "\").TrimEnd("\"c), temp)
    End Sub

    <Fact>
    Public Sub RegistryValueIsWrittenAndReadBack()
        Dim key As String = "Software\PowerSolutionDOTNetOLE.Tests"
        Try
            Assert.True(clsRegistry.WriteRegistry(Registry.CurrentUser, key, "Setting", "on"))
            Assert.Equal("on", clsRegistry.ReadRegistry(Registry.CurrentUser, key, "Setting"))
            ' Reading from a subkey that does not exist returns Nothing.
            Assert.Null(clsRegistry.ReadRegistry(Registry.CurrentUser, key & "\Missing", "Setting"))
        Finally
            ' With False as the second argument, the cleanup does not throw when the key was never
            ' created.
            Registry.CurrentUser.DeleteSubKeyTree(key, False)
        End Try
    End Sub
End Class
