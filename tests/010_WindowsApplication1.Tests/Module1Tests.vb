Imports PowerSolutionStandIn

' The tests share the running PowerSHAPE stand-in session and Module1's globals: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' W2-W4: Module1's jobs on the PowerSHAPE stand-in (stubs/PowerSolution) and the FeatureCAM
' stand-in (stubs/FeatureCAM).
Public Class Module1Tests

    ''' <summary>
    ''' Every test reconnects, closes all models and opens a fresh one before running its commands,
    ''' so no entity from an earlier test is left. PSOLE is returned so tests can inspect the
    ''' document's entities directly.
    ''' </summary>
    Private Shared Function NewPowerSHAPEModel(ByVal ParamArray Commands() As String) As PowerSHAPEApplication
        Assert.True(clsPowerSHAPEOLE.Connect())
        clsPowerSHAPEOLE.CloseAllModels()
        clsPowerSHAPEOLE.OpenModelIfNone()
        clsPowerSHAPEOLE.Execute(Commands)
        Return clsPowerSHAPEOLE.PSOLE
    End Function

    ' A closed square marker curve of side 2 around (x, y).
    Private Shared Function Marker(ByVal Name As String, ByVal X As Double, ByVal Y As Double) As String
        ' {1} {2} is the lower-left corner and {3} {4} the upper-right, with five points so the
        ' last closes the square. Marker("A", 10, 20) walks (9,19), (11,19), (11,21), (9,21),
        ' (9,19). InvariantCulture keeps a decimal point whatever the locale.
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "CREATE CURVE '{0}'{5}{1} {2} 0{5}{3} {2} 0{5}{3} {4} 0{5}{1} {4} 0{5}{1} {2} 0{5}ACCEPT",
                             Name, X - 1, Y - 1, X + 1, Y + 1, vbCrLf)
    End Function

    <Fact>
    Public Sub StartFormConnectsToBothHostsAndItsButtonsRunTheJobs()
        ' The connection is closed first so that Btn_Connect has to make it again. Btn_Turning
        ' stays disabled until that is done.
        NewPowerSHAPEModel()
        clsPowerSHAPEOLE.CloseOLEConnections()
        Dim start As Form1 = Global.WindowsApplication1.My.MyProject.Forms.Form1
        start.Show()
        Assert.False(start.Btn_Turning.Enabled)
        start.Btn_Connect.PerformClick()
        Assert.Equal("PowerSHAPE: connected" & vbCrLf & "FeatureCAM: Part1", start.Lbl_Result.Text)
        start.Btn_Turning.PerformClick()
        Assert.Equal("Turning document Part1 activated.", start.Lbl_Result.Text)
        start.Hide()
    End Sub

    <Fact>
    Public Sub NestingResultGivesTheSheetUsage()
        ' The 100 by 50 part covers 5000 of the 200 by 100 sheet's 20000, giving 25%. Sheets_Usage
        ' is read from index 1.
        NewPowerSHAPEModel("CREATE CURVE 'Part_1'", "0 0 0", "100 0 0", "100 50 0", "0 50 0", "0 0 0", "ACCEPT",
                           "NESTINGEX SHEET 200 100", "NESTINGEX PART 'Part_1'")
        Extract_Nesting_Result()
        Assert.Equal("25%", Sheets_Usage(1))
    End Sub

    <Fact>
    Public Sub PartPositionsComeFromMarkerPairsGroupedByNameAndTheMarkersAreDeleted()
        ' Markers named "part-tag" pair up by name. Plate_1-ac1 and ac2 at (10,20) and (30,20)
        ' make one part, and Plate_1-2c1 and 2c2 make another. Both Plate_1 parts come before
        ' Bolt_2, although Bolt_2's markers were created between them. The open Outline curve is
        ' not a marker and must survive.
        Dim ps As PowerSHAPEApplication = NewPowerSHAPEModel(
            Marker("Plate_1-ac1", 10, 20), Marker("Bolt_2-ac1", 50, 60), Marker("Bolt_2-ac2", 70, 60),
            Marker("Plate_1-ac2", 30, 20), Marker("Plate_1-2c1", 100, 5), Marker("Plate_1-2c2", 120, 5),
            "CREATE CURVE 'Outline'", "0 0 0", "5 0 0", "ACCEPT")
        Extract_Parts_Positions()
        Assert.Equal(3, PartQty)
        Assert.Equal({"Plate_1", "Plate_1", "Bolt_2"}, {Part_List(0, 1), Part_List(1, 1), Part_List(2, 1)})
        ' Columns 2 and 3 hold the first marker's centre, and columns 5 and 6 the second's.
        Assert.Equal({10.0, 20, 30, 20}, {CDbl(Part_List(0, 2)), CDbl(Part_List(0, 3)), CDbl(Part_List(0, 5)), CDbl(Part_List(0, 6))})
        Assert.Equal(-100.0, CDbl(Part_List(1, 2)))   ' "2c1": mirrored
        Assert.Equal(50.0, CDbl(Part_List(2, 2)))
        Assert.Equal("Outline", ps.ActiveDocument.Entities.Single().Name)
        Assert.False(Global.WindowsApplication1.My.MyProject.Forms.Form2.Visible)

        ' An empty model resets PartQty to 0 instead of keeping the previous count.
        NewPowerSHAPEModel()
        Extract_Parts_Positions()   ' no wire curves: ends with none
        Assert.Equal(0, PartQty)
    End Sub

    <Fact>
    Public Sub PartNameLabelIsWrittenAtTheTextHeightAndCentredOnTheOrigin()
        ' The curve is added to the selection, which is where the 300 by 80 extent is read from.
        ' Parts_Max_X is zeroed first so its new value must come from that curve.
        Dim ps As PowerSHAPEApplication = NewPowerSHAPEModel("CREATE CURVE 'Part'", "0 0 0", "300 0 0", "300 80 0", "ACCEPT", "ADD CURVE 'Part'")
        Parts_Max_X = 0
        Global.WindowsApplication1.My.MyProject.Forms.Form1.Txt_height.Text = "4"
        Write_Part_Name("AB12")
        Assert.Equal(300.0, Parts_Max_X)
        Assert.Equal(80.0, Parts_Max_Y)
        ' A text box value of 4 gives Text_Height 2, half of it.
        Assert.Equal(2.0, Text_Height)
        ' The label is the last entity created: a composite curve reaching from X -8 up to Y 2
        ' around the origin. The selection is left empty afterwards.
        Dim label As PSEntity = ps.ActiveDocument.Entities.Last()
        Assert.Equal("composite curve", CStr(clsPowerSHAPEOLE.Evaluate("COMPCURVE[ID " & label.Id & "].TYPE")))
        Assert.Equal(-8.0, clsPowerSHAPEOLE.Evaluate("COMPCURVE[ID " & label.Id & "].MIN_RANGE.X"))
        Assert.Equal(2.0, clsPowerSHAPEOLE.Evaluate("COMPCURVE[ID " & label.Id & "].MAX_RANGE.Y"))
        Assert.Equal(0, clsPowerSHAPEOLE.Evaluate("SELECTION.NUMBER"))
    End Sub

    <Fact>
    Public Sub MarkerCirclesBecomeAPointListPatternOfTheirCentresInShortestPathOrder()
        ' The FeatureCAM objects are built directly here, with no running host.
        Dim app As New StandInApplication()
        Dim doc As StandInDocument = app.ActiveDocument
        Dim hole As New StandInFeature("Hole")
        ' Create_Curve makes a closed circle 0.01 across at each given centre.
        Create_Curve(doc, 10, 20, 0, "Hole_1")
        Create_Curve(doc, 30, 5, 0, "Hole_2")
        Create_Curve(doc, 0, 0, 0, "Hole_3")
        Create_Curve(doc, 50, 50, 0, "Pocket_1")
        Dim circle As StandInCurve = doc.AllCurves(0)
        Assert.True(circle.Closed)
        Dim x0, y0, z0, x1, y1, z1 As Double
        circle.BoundingBox(x0, y0, z0, x1, y1, z1)
        Assert.Equal(0.01, x1 - x0, 9)

        ' The pattern points run (10,20), (0,0), (30,5). From (10,20), (0,0) is nearer (about
        ' 22.4) than (30,5) (25), so it is visited second. The Hole curves are used up, and only
        ' Pocket_1 remains.
        Create_Point_List_Pattern(doc, hole)
        Dim pattern As StandInPointListPattern = CType(doc.Features, StandInFeatures).Patterns.Single()
        Assert.Same(hole, pattern.Feature)
        Assert.Equal({10.0, 0, 30}, pattern.Points.Select(Function(p) Math.Round(p(0), 9)).ToArray())
        Assert.Equal({20.0, 0, 5}, pattern.Points.Select(Function(p) Math.Round(p(1), 9)).ToArray())
        Assert.Equal("Pocket_1", doc.AllCurves.Single().Name)

        ' Passing the same document twice gives one document activation and one activation of
        ' setup 0.
        Import_Turning_Doc(doc, doc, 10)
        Assert.Equal(1, doc.Activations)
        Assert.Equal(1, CType(CType(doc.Setups, StandInSetups)(0), StandInSetup).Activations)
    End Sub
End Class
