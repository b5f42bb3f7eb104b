' Automates a CAD session through clsPowerSHAPEOLE macro commands and FeatureCAM documents. It
' turns marker curves into a point-list pattern, reads the nesting report into a sheet usage
' figure and per-part counts, writes a part name as centred wireframe text, and recovers each
' part's position from pairs of c1/c2 curves. Results pass between routines and forms through the
' module-level arrays and counters, since none of the Functions returns a value. Write_Part_Name
' and Extract_Parts_Positions read and change the session's current selection, and
' Extract_Parts_Positions deletes the curves it reads.
Option Explicit On
Imports FeatureCAM
Imports PowerSolutionDOTNetOLE

Module Module1

    ''' <summary>
    ''' Column 1 holds the name prefix cut from a c1 curve and column 2 a count kept as text, which
    ''' Extract_Parts_Positions increments; column 0 is not used in the shown code.
    ''' </summary>
    Public Part_Row(9999, 2) As String
    ''' <summary>
    ''' Filled by Extract_Parts_Positions from row 0, grouped by name: column 1 is the name, columns
    ''' 2 to 4 the c1 curve centre, and 5 and 6 the X and Y of the c2 curve.
    ''' </summary>
    Public Part_List(9999, 7) As String
    ''' <summary>
    ''' Only index 1 is written, by Extract_Nesting_Result, as a percentage string such as "25%".
    ''' </summary>
    Public Sheets_Usage(9999) As String
    Public File_Name, File_Index As String
    Public Stock_Name As String
    Public Import_List(100) As String
    Public Part_Qty(1000, 4) As String
    Public Nested_files As Integer
    Public Text_Height As Double
    Public Turn_Import_List(1000, 3) As String
    ''' <summary>
    ''' Write_Part_Name only ever raises these, so they hold the largest selection X and Y seen
    ''' across all its calls.
    ''' </summary>
    Public Parts_Max_X As Double
    Public Parts_Max_Y As Double
    Public Export_Stock As Boolean
    ''' <summary>
    ''' Number of c1/c2 pairs read by the last Extract_Parts_Positions call; during that call it is
    ''' also the next free row.
    ''' </summary>
    Public PartQty As Integer
    Public Date_Name As String

    ''' <summary>
    ''' Collects the centre of every curve whose name starts with the feature's name, deletes those
    ''' curves, and feeds the centres to a new point-list pattern on the feature.
    ''' </summary>
    Public Function Create_Point_List_Pattern(ByVal Doc As FMDocument, ByVal Feature As FMFeature)
        Dim Point_List_Pattern As FMPointListPattern
        Dim Point_List As FMCurvePtList
        Dim Curve As FMCurve
        Dim Points_Name As String = vbNullString
        Point_List_Pattern = Doc.Features.AddPointListPattern(Feature)
        Point_List = Doc.CreateCurvePtList
        For Each Curve In Doc.curves
            ' Names are matched by prefix, so a feature named "F1" takes curves "F1_a" and also
            ' "F10".
            If Feature.Name = Mid(Curve.Name, 1, Len(Feature.Name)) Then

                Dim xMin As Double
                Dim yMin As Double
                Dim zMin As Double
                Dim xmax As Double
                Dim ymax As Double
                Dim zmax As Double

                ' The box is taken in current-setup coordinates, and its centre is the marker
                ' position. For example, a Create_Curve circle around (10, 5, 0) spans 9.995 to
                ' 10.005 in X and gives back 10.
                Curve.BoundingBox(xMin, yMin, zMin, xmax, ymax, zmax, tagFMCoordinateSpace.eCS_CurrentSetup)
                Dim XCenter, YCenter, ZCenter As Double
                XCenter = (xmax + xMin) / 2
                YCenter = (ymax + yMin) / 2
                ZCenter = (zmax + zMin) / 2

                Point_List.AddPt(XCenter, YCenter, ZCenter)
                ' Each marker is deleted once read, so a second call on the same feature finds
                ' none.
                Curve.Delete(True)
            End If
        Next
        ' The centres become a temporary open curve because the pattern takes its points from a
        ' curve; it is deleted once its points are copied.
        Curve = Point_List.AddCurveFromPtList(False)
        Point_List_Pattern.AddPointsFromCurve(Curve)
        Curve.Delete(True)
        Point_List_Pattern.SortPoints(tagFMPointListSortType.ePLST_ShortestPath)
    End Function

    ''' <summary>
    ''' Draws a closed circle of radius 0.005 as two half arcs around the centre, from the left
    ''' point to the right and back, and names it. Its bounding-box centre is the given centre,
    ''' which is what Create_Point_List_Pattern reads back.
    ''' </summary>
    Public Function Create_Curve(ByVal Doc As FMDocument, ByVal XCenter As Double, ByVal YCenter As Double, ByVal ZCenter As Double, ByVal Curve_Name As String)
        Dim Radius As Double = 0.005

        Dim Point_List As FMCurvePtList

        Point_List = Doc.CreateCurvePtList
        Point_List.AddPt(XCenter - Radius, YCenter, ZCenter)
        Point_List.AddArc(XCenter + Radius, YCenter, ZCenter, XCenter, YCenter, ZCenter, True)
        Point_List.AddArc(XCenter - Radius, YCenter, ZCenter, XCenter, YCenter, ZCenter, True)
        Point_List.AddCurveFromPtList(True).Name = Curve_Name
    End Function

    ''' <summary>
    ''' Splits the nesting report into lines, turns the first line into a usage percentage in
    ''' Sheets_Usage(1), and counts how often each part key appears in the lines that mention
    ''' "Part".
    ''' </summary>
    Public Function Extract_Nesting_Result()

        Dim Found As Boolean
        Dim Nested_Parts(9999, 4) As String
        Dim Total_Nested_Parts As Integer = 1

        Dim info As String = clsPowerSHAPEOLE.Evaluate("nestingex.info")
        Dim nesting_info() As String
        Dim i As Integer
        Dim j As Integer

        ' Both CR and LF become ";", so a CRLF pair leaves an empty entry between lines; such
        ' entries contain no "Part" and are passed over.
        info = Replace(info, vbCr, ";")
        info = Replace(info, vbLf, ";")
        nesting_info = Split(info, ";")
        ' The usage text starts at the 20th character of the whole report.
        Sheets_Usage(1) = Mid(info, 20)
        Dim Status As String
        Dim Size As Double
        Dim Occupied_Space As Double
        ' Skip the first word, read the sheet size, skip it and one word more, then read the
        ' occupied space. For "x 1000 a 250 ..." this gives 250 / 1000 * 100 = "25%". Each number
        ' must be followed by a space, or CDbl gets an empty string and throws.
        Status = Mid(Sheets_Usage(1), InStr(Sheets_Usage(1), " ") + 1)
        Size = CDbl(Mid(Status, 1, InStr(Status, " ")))
        Status = Mid(Status, InStr(Status, " ") + 1)
        Status = Mid(Status, InStr(Status, " ") + 1)
        Occupied_Space = CDbl(Mid(Status, 1, InStr(Status, " ")))
        ' A zero size does not throw here, because the floating-point division gives infinity or
        ' NaN.
        Sheets_Usage(1) = Math.Round(Val(Occupied_Space) / Val(Size) * 100, 2) & "%"

        Total_Nested_Parts = 0
        ' Entry 0, the first report line, is never scanned for parts.
        For i = 1 To UBound(nesting_info)
            Found = False
            If InStr(nesting_info(i), "Part") > 0 Then 'A part is nested
                nesting_info(i) = Replace(nesting_info(i), "*", "")
                nesting_info(i) = Replace(nesting_info(i), "", "")
                nesting_info(i) = Trim(nesting_info(i))
                For j = 0 To UBound(Nested_Parts)
                    ' The key is the 9 characters from position 7 of the trimmed line; for
                    ' example, "Part: ABCDEFGHI" gives "ABCDEFGHI". The search stops at the first
                    ' row holding that key.
                    If Nested_Parts(j, 1) = Mid(nesting_info(i), 7, 9) Then
                        Found = True
                        Exit For
                    End If
                Next
                If Found Then
                    Nested_Parts(j, 2) = CDbl(Nested_Parts(j, 2)) + 1
                Else
                    ' New keys go to rows 1, 2 and so on in order of first appearance, so row 0
                    ' stays empty, and counts are stored as text.
                    Total_Nested_Parts = Total_Nested_Parts + 1
                    Nested_Parts(Total_Nested_Parts, 1) = Mid(nesting_info(i), 7, 9)
                    Nested_Parts(Total_Nested_Parts, 2) = CDbl(Nested_Parts(Total_Nested_Parts, 2)) + 1
                End If

            ElseIf InStr(nesting_info(i), "Sheet") > 0 Then           'A new Sheet
            Else
            End If
        Next

    End Function

    ''' <summary>
    ''' Records the extent of the current selection, creates the part name as text at the origin,
    ''' measures it, shifts it by half its size, and converts it to wireframe.
    ''' </summary>
    Public Function Write_Part_Name(ByVal Part_Name As String)
        Dim Center_X, Center_Y As Double
        Dim xmin_value, xmax_value As Double
        Dim ymin_value, ymax_value As Double
        ' Val yields 0 for a non-numeric entry.
        Text_Height = Val(Form1.Txt_height.Text)

        xmin_value = clsPowerSHAPEOLE.Evaluate("selection.min_range.x")
        xmax_value = clsPowerSHAPEOLE.Evaluate("selection.max_range.x")
        ymin_value = clsPowerSHAPEOLE.Evaluate("selection.min_range.y")
        ymax_value = clsPowerSHAPEOLE.Evaluate("selection.max_range.y")

        Center_X = 0
        Center_Y = 0

        If Parts_Max_X < xmax_value Then Parts_Max_X = xmax_value
        If Parts_Max_Y < ymax_value Then Parts_Max_Y = ymax_value

        clsPowerSHAPEOLE.Execute("TOOLS PREFERENCES")
        clsPowerSHAPEOLE.Execute("UNITPREFS")
        clsPowerSHAPEOLE.Execute("TEXTPREFS")
        clsPowerSHAPEOLE.Execute("TEXT LIVETEXT OFF")
        clsPowerSHAPEOLE.Execute("ACCEPT")
        ' Part_Name is placed between single quotes in the macro, so a name containing a quote
        ' breaks the command.
        clsPowerSHAPEOLE.Execute("STRING name = '" & Part_Name & "'")
        clsPowerSHAPEOLE.Execute("LET MYTEXT = 'name'")
        clsPowerSHAPEOLE.Execute("CREATE TEXT TEXT HORIZONTAL YES")
        clsPowerSHAPEOLE.Execute(Center_X & " " & Center_Y & " 0")
        clsPowerSHAPEOLE.Execute("ScrolledText $name")
        clsPowerSHAPEOLE.Execute("Accept")
        clsPowerSHAPEOLE.Execute("TEXT FONT Arial")
        clsPowerSHAPEOLE.Execute("TEXT HEIGHT " & Text_Height)
        clsPowerSHAPEOLE.Execute("TEXT PITCH 0")
        clsPowerSHAPEOLE.Execute("SELECT")

        ' After SELECT, these ranges are those of the new text.
        xmin_value = clsPowerSHAPEOLE.Evaluate("selection.min_range.x")
        xmax_value = clsPowerSHAPEOLE.Evaluate("selection.max_range.x")
        ymin_value = clsPowerSHAPEOLE.Evaluate("selection.min_range.y")
        ymax_value = clsPowerSHAPEOLE.Evaluate("selection.max_range.y")

        ' These offsets are half the text's width and height. For a box from 0 to 40 by 0 to 6,
        ' the move is -20 and -3, which centres it on the origin. Text_Height is overwritten here
        ' with half the measured height.
        Center_X = (xmax_value - xmin_value) / 2
        Text_Height = (ymax_value - ymin_value) / 2
        clsPowerSHAPEOLE.Execute("EDIT MOVE")
        clsPowerSHAPEOLE.Execute("X " & Center_X * -1)      'Move the text to the center of the square
        clsPowerSHAPEOLE.Execute("Y " & Text_Height * -1)
        clsPowerSHAPEOLE.Execute("APPLY")
        clsPowerSHAPEOLE.Execute("DISMISS")
        clsPowerSHAPEOLE.Execute("CONVERT WIREFRAME")
        clsPowerSHAPEOLE.Execute("select clearlist")
    End Function

    ''' <summary>
    ''' Repeatedly scans the wireframe selection for curves named with "c1", stores the centres of
    ''' each such curve and its "c2" partner, deletes both, and finally groups the stored rows by
    ''' name into Part_List.
    ''' </summary>
    Public Function Extract_Parts_Positions()
        Dim Tmp_Part_List(9999, 7) As String
        Dim x1, x2, y1, y2, z1, z2 As Double
        Dim i, j, k, Fast_Search As Integer
        Dim Total_Selection As Integer
        Dim Index As Integer
        Dim Curve_Name, Original_Curve As String
        Dim Second_Time As Boolean
        Dim Reverse_X As Boolean
        Dim Removed_index As Integer
        PartQty = 0
        k = 0
        Fast_Search = 0

        clsPowerSHAPEOLE.Execute("QUICK QUICKSELECTWIRE")
        Total_Selection = clsPowerSHAPEOLE.Evaluate("selection.number")
        Nested_files = 0
        Removed_index = 0
        Index = 0
        Dim Total_Curves As Integer
        Do
            ' At k = 0 the wireframe selection is rebuilt and recounted, because deleting curves
            ' changes it; if no curves remain, the loop ends.
            If k = 0 Then
                clsPowerSHAPEOLE.Execute("QUICK QUICKSELECTWIRE")
                Total_Curves = clsPowerSHAPEOLE.Evaluate("selection.number")
                If Total_Curves = 0 Then Exit Do
            End If
            Original_Curve = clsPowerSHAPEOLE.Evaluate("selection.object[" & k & "].name")
            ' A name containing "c1" marks a part. Setting k to -1 makes the k + 1 below restart
            ' the scan at 0 on a fresh selection.
            If InStr(Original_Curve, "c1") > 0 Then
                k = -1
                clsPowerSHAPEOLE.Execute("Select Clearlist")                                                        'Add the original curve
                clsPowerSHAPEOLE.Execute("add Curve '" & Original_Curve & "'")
                ' The prefix runs through one character past the first "_", so "plate_Ac1" gives
                ' "plate_A".
                Curve_Name = Mid(Original_Curve, 1, InStr(Original_Curve, "_", CompareMethod.Text) + 1)
                Part_Row(PartQty, 1) = Curve_Name
                Part_Row(PartQty, 2) = CDbl(Part_Row(PartQty, 2)) + 1
                x1 = clsPowerSHAPEOLE.Evaluate("selection.object[0].min_range.x")
                x2 = clsPowerSHAPEOLE.Evaluate("selection.object[0].max_range.x")
                y1 = clsPowerSHAPEOLE.Evaluate("selection.object[0].min_range.y")
                y2 = clsPowerSHAPEOLE.Evaluate("selection.object[0].max_range.y")
                z1 = clsPowerSHAPEOLE.Evaluate("selection.object[0].min_range.z")
                z2 = clsPowerSHAPEOLE.Evaluate("selection.object[0].max_range.z")
                Dim Location_X, Location_Y, Location_Z As Double
                Location_X = (x2 + x1) / 2
                ' For example, a name holding "2c1" turns a centre X of 30 into -30.
                If InStr(Original_Curve, "2c1") <> 0 Then
                    Location_X = Location_X * -1
                End If
                Location_Y = (y2 + y1) / 2
                Location_Z = (z2 + z1) / 2
                Tmp_Part_List(PartQty, 1) = Curve_Name
                Tmp_Part_List(PartQty, 2) = Location_X
                Tmp_Part_List(PartQty, 3) = Location_Y
                Tmp_Part_List(PartQty, 4) = Location_Z

                clsPowerSHAPEOLE.Execute("DELETE")
                ' The partner name replaces every "c1" with "c2", and its range is read as
                ' selection object 0, so the partner must exist.
                clsPowerSHAPEOLE.Execute("add Curve '" & Replace(Original_Curve, "c1", "c2") & "'")
                x1 = clsPowerSHAPEOLE.Evaluate("selection.object[0].min_range.x")
                x2 = clsPowerSHAPEOLE.Evaluate("selection.object[0].max_range.x")
                y1 = clsPowerSHAPEOLE.Evaluate("selection.object[0].min_range.y")
                y2 = clsPowerSHAPEOLE.Evaluate("selection.object[0].max_range.y")
                z1 = clsPowerSHAPEOLE.Evaluate("selection.object[0].min_range.z")
                z2 = clsPowerSHAPEOLE.Evaluate("selection.object[0].max_range.z")

                Location_X = (x2 + x1) / 2
                If InStr(Original_Curve, "2c1") <> 0 Then  'Part is mirrored
                    Location_X = Location_X * -1
                End If
                Location_Y = (y2 + y1) / 2
                Location_Z = (z2 + z1) / 2
                Tmp_Part_List(PartQty, 5) = Location_X
                Tmp_Part_List(PartQty, 6) = Location_Y
                Tmp_Part_List(PartQty, 7) = Location_Z

                clsPowerSHAPEOLE.Execute("DELETE")
                PartQty = PartQty + 1
                Removed_index = Removed_index + 1
            End If
            ' The loop ends only after a full pass over Total_Curves objects finds no further c1
            ' curve.
            k = k + 1
        Loop Until k = Total_Curves

        'sort Parts
        Dim h As Integer
        Dim A, B, C, D, E, F As String
        k = 0
        ' Groups rows by name in order of first appearance, so names A, B, A become A, A, B; each
        ' copied row is blanked so that it is taken only once. Row PartQty is empty and is
        ' skipped.
        For h = 0 To PartQty 'Save the First Part without Sort
            If Tmp_Part_List(h, 1) <> "" Then
                Part_List(k, 1) = Tmp_Part_List(h, 1)
                Part_List(k, 2) = Tmp_Part_List(h, 2)
                Part_List(k, 3) = Tmp_Part_List(h, 3)
                Part_List(k, 4) = Tmp_Part_List(h, 4)
                Part_List(k, 5) = Tmp_Part_List(h, 5)
                Part_List(k, 6) = Tmp_Part_List(h, 6)
                A = Tmp_Part_List(h, 1)
                k = k + 1
                Tmp_Part_List(h, 1) = ""
                Tmp_Part_List(h, 2) = ""
                Tmp_Part_List(h, 3) = ""
                Tmp_Part_List(h, 4) = ""
                Tmp_Part_List(h, 5) = ""
                Tmp_Part_List(h, 6) = ""
                For i = 0 To PartQty 'Save High Part
                    B = Tmp_Part_List(i, 1)
                    C = Part_List(k - 1, 1)
                    ' Blanked rows never match, because the last copied name is non-empty.
                    If Tmp_Part_List(i, 1) = Part_List(k - 1, 1) Then

                        Part_List(k, 1) = Tmp_Part_List(i, 1)
                        Part_List(k, 2) = Tmp_Part_List(i, 2)
                        Part_List(k, 3) = Tmp_Part_List(i, 3)
                        Part_List(k, 4) = Tmp_Part_List(i, 4)
                        Part_List(k, 5) = Tmp_Part_List(i, 5)
                        Part_List(k, 6) = Tmp_Part_List(i, 6)
                        B = Tmp_Part_List(i, 1)
                        Tmp_Part_List(i, 1) = ""
                        Tmp_Part_List(i, 2) = ""
                        Tmp_Part_List(i, 3) = ""
                        Tmp_Part_List(i, 4) = ""
                        Tmp_Part_List(i, 5) = ""
                        Tmp_Part_List(i, 6) = ""
                        k = k + 1
                    End If
                Next

            End If
        Next

        Form2.Visible = False
    End Function

    ''' <summary>
    ''' Makes Doc the active document and its first setup, index 0, the active setup.
    ''' </summary>
    Public Function Import_Turning_Doc(ByVal Doc As FMDocument, ByVal Nested_Doc As FMDocument, ByVal Distance_Between_Setups As Double)
        Doc.Activate()
        Doc.Setups(0).Activate()
    End Function

End Module
