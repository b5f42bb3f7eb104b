Namespace GeometricEntities
Partial Public Class CompositeCurve

    ''' <summary>
    ''' Reads the curve's points and tangent data from the model. The model returns 1-based arrays:
    ''' element 1 the status (nonzero means failure), 2 the points, 3 to 6 the before data, 7 to 10
    ''' the after data. A closed curve gets a copy of its first entry at the end.
    ''' </summary>
    Private Sub StoreCompCurveInfo(ByVal entity As PowershapeEntity, ByVal useWorld As Boolean)

        PowerSHAPEOLE.Execute("SELECT CLEARLIST")
        Dim numPoints As Integer = CInt(entity.GetInformation("POINT.NUMBER"))
        Dim info As Object = PowerSHAPEOLE.DOCOLE.GetCompCurvePointData(entity.EntityName, 1, numPoints, If(useWorld, 1, 0))
        If info(1) <> 0 Then Throw New Exception("Unable to extract composite curve information.")

        CurveName = entity.EntityName
        UsingWorld = useWorld
        mIsClosed = (CInt(entity.GetInformation("CLOSED")) = 1)
        mNumPoints = If(mIsClosed, numPoints + 1, numPoints)
        ReDim mPoints(mNumPoints - 1)
        ReDim mDirBefore(mNumPoints - 1), mMagBefore(mNumPoints - 1), mDirBeforeFree(mNumPoints - 1), mMagBeforeFree(mNumPoints - 1)
        ReDim mDirAfter(mNumPoints - 1), mMagAfter(mNumPoints - 1), mDirAfterFree(mNumPoints - 1), mMagAfterFree(mNumPoints - 1)
        For i As Integer = 0 To numPoints - 1
            mPoints(i) = New Point(CDbl(info(2)(i + 1, 1)), CDbl(info(2)(i + 1, 2)), CDbl(info(2)(i + 1, 3)))
            mDirBefore(i) = New Vector(CDbl(info(3)(i + 1, 1)), CDbl(info(3)(i + 1, 2)), CDbl(info(3)(i + 1, 3)))
            mMagBefore(i) = CDbl(info(4)(i + 1))
            mDirBeforeFree(i) = CBool(info(5)(i + 1))
            mMagBeforeFree(i) = CBool(info(6)(i + 1))
            mDirAfter(i) = New Vector(CDbl(info(7)(i + 1, 1)), CDbl(info(7)(i + 1, 2)), CDbl(info(7)(i + 1, 3)))
            mMagAfter(i) = CDbl(info(8)(i + 1))
            mDirAfterFree(i) = CBool(info(9)(i + 1))
            mMagAfterFree(i) = CBool(info(10)(i + 1))
        Next
        ' Kept so that ApplyChanges writes the edits back through the same arrays.
        mPointObject = info
        RefreshClosedCurveData()

    End Sub

End Class
End Namespace
