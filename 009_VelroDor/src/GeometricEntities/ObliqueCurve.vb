Namespace GeometricEntities
Public Class ObliqueCurve
    Private mCurve As PowershapeEntity = Nothing
    Sub New(ByVal part As PowershapeEntity, ByVal origin As Point, ByVal plane As Vector, ByVal tolerance As Double)
        Dim parameters() As Object, result As Object 'For late bound call to DLL
        Dim factor As Double = 1
        ' Scales the origin to millimetres when the session reports inches, e.g. X = 2 becomes
        ' 50.8. Point is a structure passed ByVal, so the caller's point keeps its values.
        If CStr(PowerSHAPEOLE.DOCOLE.Get_Current_Units()).ToLower = "inches" Then factor = 25.4
        'format origin
        origin.X *= factor
        origin.Y *= factor
        origin.Z *= factor
        'create workplane
        Dim xAxis As Vector, yAxis As Vector
        Dim wp As Integer, partParameters As Object, newDimension As Object 'For Late Bound Call To DLL
        plane.GetXYVectors(xAxis, yAxis)
        PowerSHAPEOLE.Execute("PRINCIPALPLANE XY")
        newDimension = PowerSHAPEOLE.GetPowerSHAPEVariantWorkplane(origin, plane, yAxis)
        PowerSHAPEOLE.DOCOLE.SetUndoMarker(1, "Dummy")
        wp = PowerSHAPEOLE.DOCOLE.CreateWorkplane(newDimension)
        PowerSHAPEOLE.DOCOLE.SetUndoMarker(1, "Dummy")
        PowerSHAPEOLE.DOCOLE.ActiveWorkplane = wp
        'create array of parameters required by DLL function
        ReDim parameters(0)
        parameters(0) = part.CompositeID() 'part is first entry in array
        partParameters = parameters
        'create the Object
        PowerSHAPEOLE.DOCOLE.SetUndoMarker(1, "Dummy")
        result = PowerSHAPEOLE.DOCOLE.ObliquePart(1, partParameters, tolerance, 0)
        'check that single oblique curve is returned
        PowerSHAPEOLE.DOCOLE.SetUndoMarker(1, "Dummy")
        ' The temporary workplane is deactivated and deleted before the result is checked, so it
        ' is removed even when the oblique fails.
        PowerSHAPEOLE.DOCOLE.ActiveWorkplane() = 0
        PowerSHAPEOLE.DOCOLE.SetUndoMarker(1, "Dummy")
        PowerSHAPEOLE.DOCOLE.DeleteObject(wp)
        PowerSHAPEOLE.DOCOLE.SetUndoMarker(1, "Dummy")
        ' Only a result flag of exactly 1 is accepted, and the curve is then built from result(1).
        If (result(0) <> 1) Then
            Throw New Exception("Unable to oblique the part")
        Else
            mCurve = New PowershapeEntity(result(1))
        End If
    End Sub
    ReadOnly Property Curve() As PowershapeEntity
        Get
            Return mCurve
        End Get
    End Property
End Class
End Namespace
