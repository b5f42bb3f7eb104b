Imports VelroDor.DMT
Imports VelroDor.MathLib

Namespace GeometricEntities
	''' <summary>
	''' A PolyLine is a curve defined by a set of points
	''' </summary>
	Public Class PolyLine
		''' <summary>
		''' Starts as an empty array rather than Nothing, so the joining constructor, Add and
		''' AddRange can read Length before anything is stored.
		''' </summary>
		Friend mPoints() As Point = {}

#Region "Constructors"

		''' <summary>
		''' Create a polyline from a series of points in the XY plane.
		''' </summary>
		''' <param name="inputPoints">The input points</param>
		Public Sub New(ByVal inputPoints() As Point2D)
			ReDim mPoints(inputPoints.Length - 1)
			Dim nPoints As Integer = 0
            For ptLoop As Integer = 0 To inputPoints.Length - 1
                If Not inputPoints(ptLoop).Invalid Then
                    mPoints(nPoints) = inputPoints(ptLoop)
                    nPoints += 1
                End If
			Next
			' Shrinks to the valid points that were kept. If every input point is invalid, this
			' leaves an empty array.
			ReDim Preserve mPoints(nPoints - 1)
		End Sub


		''' <summary>
		''' Create a new polyline from a series of points in 3D
		''' </summary>
		''' <param name="inputPoints">The points</param>
		Public Sub New(ByVal inputPoints() As Point)
			ReDim mPoints(inputPoints.Length - 1)
			Dim nPoints As Integer = 0
            For ptLoop As Integer = 0 To inputPoints.Length - 1
                If Not inputPoints(ptLoop).Invalid Then
                    mPoints(nPoints) = inputPoints(ptLoop)
                    nPoints += 1
                End If
			Next
			' As above, invalid points are dropped, and an all-invalid input leaves an empty
			' array.
			ReDim Preserve mPoints(nPoints - 1)
		End Sub

		''' <summary>
		''' Create a polyline from a line
		''' </summary>
		''' <param name="inputLine">The line</param>
		Public Sub New(ByVal inputLine As Line)
			ReDim mPoints(1)
			mPoints(0) = inputLine.StartPoint
			mPoints(1) = inputLine.EndPoint
		End Sub

		''' <summary>
		''' Create a polyline segmentation of an arc
		''' </summary>
		''' <param name="inputArc">The arc to segment</param>
		''' <param name="tolerance">The tolerance to use</param>
		Public Sub New(ByVal inputArc As Arc, ByVal tolerance As Double)
			' Chord angle whose sagitta equals the tolerance. A chord spanning angle a leaves the
			' arc by r(1 - cos(a/2)). For r = 10 and tolerance 0.1, a = 2·acos(0.99) ≈ 0.283 rad.
			' The tolerance must be above zero and at most twice the radius, or the division or
			' the Acos has no usable result.
			Dim angle As Double = 2 * Math.Acos((inputArc.Radius - tolerance) / inputArc.Radius)
			Dim curAngle As Double
			' Adding one to the rounded count keeps every chord angle below the limit and always
			' gives at least one segment. A quarter circle (1.571 rad) with a = 0.283 gives 1 +
			' CInt(5.55) = 7 segments of 0.224 rad, so 8 points.
			Dim nSegs As Integer = 1 + CInt(inputArc.SpanAngle / angle)
			Dim spanAngle As Double = inputArc.SpanAngle / nSegs
			ReDim mPoints(nSegs)
			For count As Integer = 0 To nSegs
				curAngle = inputArc.StartAngle + spanAngle * count
				Dim curVector As New Vector2D(curAngle)
				mPoints(count) = inputArc.Centre + inputArc.Radius * curVector
			Next

		End Sub


		''' <summary>
		''' Create a new polyline by joining together a bunch of other polylines
		''' </summary>
		''' <param name="polylines">The polylines that make the new line</param>
		Public Sub New(ByVal ParamArray polylines() As PolyLine)
			Dim nStart As Integer
			Dim nPointsThisPl As Integer
			For polyLoop As Integer = 0 To polylines.Length - 1
				nStart = mPoints.Length
				If polyLoop <> 0 Then
					' A join point shared within 1e-6 is stored only once. A 3-point line followed
					' by a 4-point line that starts at its end gives 6 points; if the ends do not
					' meet, it gives 7. Every polyline after the first needs at least one point,
					' and the result so far must not be empty, or this comparison indexes out of
					' range.
					If (polylines(polyLoop).mPoints(0) - mPoints(mPoints.Length - 1)).Len < 0.000001 Then
						ReDim Preserve mPoints(mPoints.Length + polylines(polyLoop).mPoints.Length - 2)
						nPointsThisPl = 1
						' Start one slot earlier and copy from the second point, so the next
						' line's point 1 lands in the first new slot.
						nStart -= 1
					Else
						ReDim Preserve mPoints(mPoints.Length + polylines(polyLoop).mPoints.Length - 1)
						nPointsThisPl = 0
					End If
				Else
					ReDim Preserve mPoints(mPoints.Length + polylines(polyLoop).mPoints.Length - 1)
					nPointsThisPl = 0
				End If
				For pointLoop As Integer = nPointsThisPl To polylines(polyLoop).mPoints.Length - 1
					mPoints(nStart + pointLoop) = polylines(polyLoop).mPoints(pointLoop)
				Next
			Next
		End Sub


		''' <summary>
		''' Create a polyline from some of the points of another polyline
		''' </summary>
		''' <param name="polyLine">The polyline to take the points from</param>
		''' <param name="startPointIndex">The index of the first point to take</param>
		''' <param name="endPointIndex">The index of the last point to take</param>
		Public Sub New(ByVal polyLine As PolyLine, ByVal startPointIndex As Integer, ByVal endPointIndex As Integer)
			' Both indices are inclusive, so indices 2 to 5 give 4 points.
			ReDim mPoints(endPointIndex - startPointIndex)
			Dim newPtIndex As Integer = 0
			For pointLoop As Integer = startPointIndex To endPointIndex
				mPoints(newPtIndex) = polyLine.mPoints(pointLoop)
				newPtIndex += 1
			Next
		End Sub

#End Region

#Region "Variables"

		Default Public Property Point(ByVal Index As Integer) As Point
			Get
				Return mPoints(Index)
			End Get
			Set(ByVal Value As Point)
				mPoints(Index) = Value
			End Set
		End Property

		Public Property Points() As Point()
			Get
				' This is the internal array itself, so writes through it change this polyline.
				Return mPoints
			End Get
			Set(ByVal value As Point())
				mPoints = value
			End Set
		End Property

#End Region

#Region "Methods to set/modify the data"

		Public Sub Add(ByVal point As Point)
			Dim newPtPos As Integer = mPoints.Length
			' Each call reallocates the array. AddRange grows it only once for many points.
			ReDim Preserve mPoints(newPtPos)
			mPoints(newPtPos) = point
		End Sub

		Public Sub AddRange(ByVal points() As Point)
			Dim startPos As Integer = mPoints.Length
			ReDim Preserve mPoints(startPos + points.Length - 1)
			' An empty array leaves the polyline unchanged.
			points.CopyTo(mPoints, startPos)
		End Sub


		''' <summary>
		''' Project the polyline onto a DMT
		''' </summary>
		''' <param name="model">The DMT to project onto.</param>
		''' <param name="repointDensity">The maximum distance between projected points</param>
		''' <param name="ignoreFailedProjectedPoints">Do we keep the points that do
		''' not project onto the DMT</param>
		''' <returns>The projected polyline</returns>
		''' <remarks>If <paramref name="ignoreFailedProjectedPoints"/> is true,
		''' then any points that do not project get removed and the line is 
		''' split into 2. 
		''' 
		''' If it is false, and one of the points does not project, then a 
		''' null object is returned.
		''' </remarks>
		Public Function Project(ByVal model As DMTObject,
								ByVal repointDensity As Double,
								Optional ByVal ignoreFailedProjectedPoints As Boolean = False,
								Optional ByVal projectionZone As Double = 0) As PolyLine

			' Firstly, reduce the number of points that need to be projected, 
			' by repointing the curve appropriately
			Dim tempPoly As PolyLine = Me.Densified(repointDensity)

			' Set up the projected points array.
			Dim projectedPoints(-1) As Point
            projectedPoints = model.ProjectPoints(tempPoly.mPoints, -9.0E+99, True, False, ignoreFailedProjectedPoints, projectionZone)
			tempPoly = Nothing

			' Projection didn't go well... return a nothing object
			If Not ignoreFailedProjectedPoints AndAlso projectedPoints.Length = 0 Then Return Nothing

			' Projection all ok... Create the new polyline.
			Return New PolyLine(projectedPoints)


		End Function

#End Region

#Region "Messing with Z-values"

        ''' <summary>
        ''' Set the height of all the points 
        ''' </summary>
        ''' <param name="z">The Z value to set</param>
        Public Sub SetZValue(ByVal z As Double)
            For index As Integer = 0 To mPoints.Length - 1
                mPoints(index).Z = z
            Next
        End Sub

        ''' <summary>
        ''' Write the polyline points to an ASCII file
        ''' </summary>
        ''' <param name="filename">The file to write to</param>
        ''' <returns>True is all goes well, false otherwise</returns>
        Public Function WriteToASCIIFile(filename As String) As Boolean
            Dim fs As IO.FileStream = Nothing
            Dim returnCode As Boolean
            Try
                Dim output As New IO.FileInfo(filename)
                ' OpenWrite does not truncate an existing file, so a shorter output would leave
                ' stale bytes after it. Deleting the file first avoids that.
                If output.Exists Then
                    output.Delete()
                End If
                fs = output.OpenWrite()
                ' GetBytes never emits the byte-order mark, so the file has none even with True
                ' here.
                Dim encoding As New System.Text.UTF8Encoding(True)
                For index As Integer = 0 To Me.mPoints.Length - 1
                    Dim info As Byte() = encoding.GetBytes(Me.mPoints(index).ToStringRelative & vbCrLf)
                    fs.Write(info, 0, info.Length)
                Next
                returnCode = True
            Catch ex As Exception
                ' Error in the write. Return false to indicate this.
                returnCode = False
            Finally
                ' This runs on success and on failure, so the stream is always closed. A failed
                ' write may still leave a partial file behind.
                If Not fs Is Nothing Then
                    fs.Close()
                    fs.Dispose()
                End If
            End Try
            Return returnCode
        End Function

#End Region

#Region "Build new polylines based on this polyline"

        ''' <summary>
        ''' Return a densified version of this polyline
        ''' </summary>
        ''' <param name="maximumSpanLength">The maximum distance between any 2 points</param>
        ''' <returns>The densified curve</returns>
        ''' <remarks>This does not change the original curve</remarks>
        Public Function Densified(ByVal maximumSpanLength As Double) As PolyLine
            Dim numPoints As Integer
            Dim newPoints(-1) As Point
            ReDim newPoints(mPoints.Length - 1)
            numPoints = mPoints.Length - 1
            ' An empty polyline fails here.
            newPoints(0) = mPoints(0)
            Dim newPointLoop As Integer = 1
            For pointLoop As Integer = 1 To mPoints.Length - 1
                Dim seg As Vector = mPoints(pointLoop) - mPoints(pointLoop - 1)
                Dim length As Double = seg.Len
                ' Segments no longer than the limit are copied unchanged.
                If length > maximumSpanLength Then
                    Dim vecSeg As Vector = seg.Normalize()

                    ' Add the points that are needed
                    Dim numSegs As Integer = Int(length / maximumSpanLength)
                    ' Int(length / limit) extra points split the segment into 1 + that many equal
                    ' spans, each strictly below the limit. Length 10 with limit 3 gives 3 extra
                    ' points and spans of 2.5. Exact multiples are still split: length 6 with
                    ' limit 3 gives spans of 2. The limit must be above zero.
                    Dim newSpanLength As Double = length / (1 + numSegs)
                    Dim curPoint As Point
                    For segloop As Integer = 1 To numSegs
                        curPoint = mPoints(pointLoop - 1) + vecSeg * (segloop * newSpanLength)
                        ' numPoints is the highest usable index, not a count. The array grows 200
                        ' slots at a time to avoid a resize for every point.
                        If newPointLoop > numPoints Then
                            ReDim Preserve newPoints(numPoints + 200)
                            numPoints += 200
                        End If
                        newPoints(newPointLoop) = curPoint
                        newPointLoop += 1
                    Next segloop
                End If
                If newPointLoop > numPoints Then
                    ReDim Preserve newPoints(numPoints + 200)
                    numPoints += 200
                End If
                newPoints(newPointLoop) = mPoints(pointLoop)
                newPointLoop += 1
            Next
            ' Drops the spare slots left over from the 200-slot growth.
            ReDim Preserve newPoints(newPointLoop - 1)

            ' OK, return a new line.
            Return New PolyLine(newPoints)
        End Function

		''' <summary>
		''' Get a copy of this polyline entity
		''' </summary>
		''' <returns>The copy polyline</returns>
		Public Function Clone() As PolyLine
			' The Point() constructor drops invalid points, so the clone can be shorter than this
			' polyline.
			Return New PolyLine(mPoints)
		End Function


#End Region

#Region "Stuff to get properties of our line / points"

		Public Function GetBoundingBox() As BoundingBox
			' With no points, the minimums stay above the maximums in the returned box.
			Dim minX As Double = 9.0E+99
			Dim maxX As Double = -9.0E+99
			Dim minY As Double = 9.0E+99
			Dim maxY As Double = -9.0E+99
			Dim minZ As Double = 9.0E+99
			Dim maxZ As Double = -9.0E+99
			For loop1 As Integer = 0 To mPoints.Length - 1
				If mPoints(loop1).X < minX Then minX = mPoints(loop1).X
				If mPoints(loop1).X > maxX Then maxX = mPoints(loop1).X
				If mPoints(loop1).Y < minY Then minY = mPoints(loop1).Y
				If mPoints(loop1).Y > maxY Then maxY = mPoints(loop1).Y
				If mPoints(loop1).Z < minZ Then minZ = mPoints(loop1).Z
				If mPoints(loop1).Z > maxZ Then maxZ = mPoints(loop1).Z
			Next
			Dim ret As New BoundingBox(minX, minY, minZ, maxX, maxY, maxZ)
			Return ret
		End Function

        Public Function MinX() As Point
            Dim minXValue As Double = 9.0E+99
            Dim indexMinX As Integer
            For loop1 As Integer = 0 To mPoints.Length - 1
                ' Strict comparison keeps the first of equal extremes. An empty polyline indexes
                ' out of range on return.
                If mPoints(loop1).X < minXValue Then
                    minXValue = mPoints(loop1).X
                    indexMinX = loop1
                End If
            Next
            Return mPoints(indexMinX)
        End Function
        Public Function MaxX() As Point
            Dim maxXValue As Double = -9.0E+99
            Dim indexMaxX As Integer
            For loop1 As Integer = 0 To mPoints.Length - 1
                If mPoints(loop1).X > maxXValue Then
                    maxXValue = mPoints(loop1).X
                    indexMaxX = loop1
                End If
            Next
            Return mPoints(indexMaxX)
        End Function
        Public Function MinY() As Point
            Dim minYValue As Double = 9.0E+99
            Dim indexMinY As Integer
            For loop1 As Integer = 0 To mPoints.Length - 1
                If mPoints(loop1).Y < minYValue Then
                    minYValue = mPoints(loop1).Y
                    indexMinY = loop1
                End If
            Next
            Return mPoints(indexMinY)
        End Function
        Public Function MaxY() As Point
            Dim maxYValue As Double = -9.0E+99
            Dim indexMaxY As Integer
            For loop1 As Integer = 0 To mPoints.Length - 1
                If mPoints(loop1).Y > maxYValue Then
                    maxYValue = mPoints(loop1).Y
                    indexMaxY = loop1
                End If
            Next
            Return mPoints(indexMaxY)
        End Function
        Public Function MinZ() As Point
            Dim minZValue As Double = 9.0E+99
            Dim indexMinZ As Integer
            For loop1 As Integer = 0 To mPoints.Length - 1
                If mPoints(loop1).Z < minZValue Then
                    minZValue = mPoints(loop1).Z
                    indexMinZ = loop1
                End If
            Next
            Return mPoints(indexMinZ)
        End Function
        Public Function MaxZ() As Point
            Dim maxZValue As Double = -9.0E+99
            Dim indexMaxZ As Integer
            For loop1 As Integer = 0 To mPoints.Length - 1
                If mPoints(loop1).Z > maxZValue Then
                    maxZValue = mPoints(loop1).Z
                    indexMaxZ = loop1
                End If
            Next
            Return mPoints(indexMaxZ)
        End Function

#End Region

#Region "Modification Functions"

#Region "Offsetting"

		''' <summary>
		''' Offset a portion of this polyline in the plane of the polyline
		''' </summary>
		''' <param name="startDistance">left of line</param>
		''' <param name="endDistance">right of line</param>
		''' <param name="startPointIndex">point at which to start offset</param>
		''' <param name="endPointIndex">point at which to end offset</param>
		''' <returns>The offset curve</returns>
		Private Function Offset(ByVal startDistance As Double,
								ByVal endDistance As Double,
								ByVal startPointIndex As Integer,
								ByVal endPointIndex As Integer) As PolyLine
			' Set up aray to hold the offset points
			Dim newPoints(-1) As Point
			ReDim newPoints(mPoints.Length - 1)

			' Check to see if this line is a loop - will adjust vector calculations as appropriate
			'		later if it is
			Dim offsetLoop As Boolean = False
			' A loop is recognised only when the whole line is offset and its ends coincide within
			' 1e-6.
			If startPointIndex = 0 AndAlso endPointIndex = mPoints.Length - 1 Then
				If (mPoints(startPointIndex) - mPoints(endPointIndex)).Len < 0.000001 Then
					offsetLoop = True
				End If
			End If
			Dim normalPointEnd As Integer
			If offsetLoop Then
				' In a loop the closing point duplicates point 0. It is skipped here and set from
				' the first offset point at the end.
				normalPointEnd = mPoints.Length - 2
			Else
				normalPointEnd = endPointIndex
			End If

			' set up loops and use repointing factor
			Dim vec1, vec2 As Vector2D
			Dim numOffsetPts As Integer = 0
			Dim lengthMap() As Double = Me.GetLengthMap

			' The offset distance is interpolated linearly by length along the line, from
			' startDistance to endDistance. With 1 and 3, a point halfway along is offset by 2.
			Dim startAdj As Double = endDistance - startDistance
			' This must be above zero. A single-point range or a zero-length range makes the
			' division below divide by zero.
			Dim absAdjust As Double = lengthMap(endPointIndex) - lengthMap(startPointIndex)

			' Fix all the points
			Dim pointLoop As Integer
			Dim offsetDist As Double
			For pointLoop = startPointIndex To normalPointEnd
				' Work out the direction 
                If pointLoop = startPointIndex Then
                    If offsetLoop Then
                        ' For point 0 the previous point is the last distinct point, so the
                        ' direction wraps round the loop.
                        vec1 = mPoints(1) - mPoints(0) + (mPoints(0) - mPoints(normalPointEnd))
                    Else
                        vec1 = mPoints(pointLoop + 1) - mPoints(pointLoop)
                    End If
                ElseIf pointLoop = normalPointEnd AndAlso Not offsetLoop Then
                    vec1 = mPoints(pointLoop) - mPoints(pointLoop - 1)
                Else
                    ' The sum reduces to the chord from the previous point to the next, so the
                    ' offset is perpendicular to that chord. In a loop, the last distinct point's
                    ' next point is the closing duplicate of point 0, so no special case is
                    ' needed.
                    vec1 = mPoints(pointLoop + 1) - mPoints(pointLoop) + (mPoints(pointLoop) - mPoints(pointLoop - 1))
                End If
				vec1 = vec1.Normalize
				vec2 = vec1.PerpendicularVector

				' Work out how much to move this point by
				offsetDist = startDistance + startAdj * ((lengthMap(pointLoop) - lengthMap(startPointIndex)) _
				/ absAdjust)

				' Finally, set the offset point
				newPoints(numOffsetPts) = mPoints(pointLoop) + vec2 * -offsetDist
				numOffsetPts += 1
			Next
			If offsetLoop Then
				' Makes the closed offset line end exactly where it begins. The indices line up
				' only because a loop always starts at index 0.
				newPoints(endPointIndex) = newPoints(startPointIndex)
			Else
				ReDim Preserve newPoints(numOffsetPts - 1)
			End If

			' Finally, return everything
			Return New PolyLine(newPoints)
		End Function

		''' <summary>
		''' Offset a portion of this polyline in the plane of the polyline
		''' </summary>
		''' <param name="distance">The offset distance</param>
		''' <param name="startPointIndex">point at which to start offset</param>
		''' <param name="endPointIndex">point at which to end offset</param>
		''' <returns>The offset curve</returns>
		Private Function Offset(ByVal distance As Double,
								ByVal startPointIndex As Integer,
								ByVal endPointIndex As Integer) As PolyLine
			Return Offset(distance, distance, startPointIndex, endPointIndex)

		End Function
		''' <summary>
		''' Set the offset distance of the line by a certain amount
		''' </summary>
		''' <param name="distance">The distance to offset the line by</param>
		''' <returns>An offset polyline</returns>
		Private Function Offset(ByVal distance As Double) As PolyLine

			' Offsets the whole line by a constant distance.
			Return Offset(distance, 0, mPoints.Length - 1)

		End Function

		''' <summary>
		''' Offset a portion of this polyline in the plane of the polyline. If the
		''' Points specified here do not lie exactly on the PolyLine, then the
		''' nearest points are used.
		''' </summary>
		''' <param name="startDistance">left of line</param>
		''' <param name="endDistance">right of line</param>
		''' <param name="startPoint">point at which to start offset</param>
		''' <param name="endPoint">point at which to end offset</param>
		''' <returns>The offset curve</returns>
		Public Function Offset(ByVal startDistance As Double,
							   ByVal endDistance As Double,
							   ByVal startPoint As Point,
							   ByVal endPoint As Point,
							   Optional ByVal numPts As Integer = -1) As PolyLine

			' Get the indices of the points to trim to
			Dim index1, index2 As Integer
			' Nearest vertices are found in XY only, ignoring Z.
			index1 = Me.GetNearestPointIDX2D(startPoint)
			index2 = Me.GetNearestPointIDX2D(endPoint)

			' Go to the version above. With the points in reverse order, the distances swap with
			' them, so each distance stays at its own point.
			Dim firstIndex As Integer = Math.Min(index1, index2)
			Dim secondIndex As Integer = Math.Max(index1, index2)

			Dim offsetLine As PolyLine = Offset(If(index1 <= index2, startDistance, endDistance), If(index1 <= index2, endDistance, startDistance), firstIndex, secondIndex)
			' Repointing happens only for a positive count. The default of -1 keeps the raw offset
			' points.
			If numPts > 0 Then
				Return offsetLine.Repoint(numPts)
			Else
				Return offsetLine
			End If
		End Function


		''' <summary>
		''' Offset a portion of this polyline in the plane of the polyline
		''' </summary>
		''' <param name="distance">The offset distance</param>
		''' <param name="startPoint">point at which to start offset</param>
		''' <param name="endPoint">point at which to end offset</param>
		''' <returns>The offset curve</returns>
		Public Function Offset(ByVal distance As Double,
							   ByVal startPoint As Point,
							   ByVal endPoint As Point,
							   Optional ByVal numPts As Integer = -1) As PolyLine

			Return Offset(distance, distance, startPoint, endPoint, numPts)

		End Function

#End Region

#Region "Simple Movements"
		''' <summary>
		''' Move a polyline by a certain distance
		''' </summary>
		''' <param name="offset">The amount of translation</param>
		Public Sub Move(ByVal offset As Vector2D)
			For index As Integer = 0 To mPoints.Length - 1
				mPoints(index) += offset
			Next
		End Sub
		Public Sub Move(ByVal offset As Vector)
            For index As Integer = 0 To mPoints.Length - 1
                mPoints(index) += offset
            Next
		End Sub

		''' <summary>
		''' Rotate a polyline about a point
		''' </summary>
		''' <param name="point">The point to rotate about</param>
		''' <param name="angleRadians">The angle to rotate through</param>
		Public Sub RotateAboutPoint(ByVal point As Point, ByVal angleRadians As Double)
			For index As Integer = 0 To mPoints.Length - 1
                mPoints(index) = mPoints(index).RotateAboutPoint(point, angleRadians)
			Next
		End Sub


		''' <summary>
		''' Scale the polyline by a given amount.
		''' </summary>
		''' <param name="scaleFactor">The scale factor to apply</param>
		Public Sub Scale(ByVal scaleFactor As Double)
			For index As Integer = 0 To mPoints.Length - 1
				mPoints(index) *= scaleFactor
			Next
		End Sub
#End Region

#Region "Other modifications"

		''' <summary>
		''' This function points the curve in a number of equal
		''' lengths
		''' </summary>
		''' <param name="numPts">The number of points in the repointed line,
		''' including the start and the end points</param>
		''' <returns>A polyline with numPts points</returns>
		''' <remarks>For the moment, this is the returned points only, 
		''' used for projection.</remarks>
		Public Function Repoint(ByVal numPts As Integer) As PolyLine
			' Arrays to store repointed points
			Dim RepointedPoints(-1) As Point
			ReDim RepointedPoints(numPts - 1)

			Dim lengthMap() As Double
			lengthMap = Me.GetLengthMap
			Dim totLength As Double

			totLength = lengthMap(lengthMap.Length - 1)
			Dim curDistAlongLine As Double
			Dim curAdjust As Double
			' numPts must be at least 2, because 1 divides by zero. Points are equally spaced by
			' length: a total of 10 with 5 points gives targets of 2.5, 5 and 7.5.
			Dim segLength As Double = totLength / (numPts - 1)

			' The ends are copied directly, so rounding never moves them.
			RepointedPoints(0) = mPoints(0)
			RepointedPoints(RepointedPoints.Length - 1) = mPoints(mPoints.Length - 1)
			For pointLoop As Integer = 1 To numPts - 2
				curDistAlongLine = segLength * pointLoop
				For index As Integer = 0 To lengthMap.Length - 1
					' The first vertex at or past the target bounds the segment that holds it.
					' Index is above 0 here because targets are above 0 whenever the line has
					' length.
					If lengthMap(index) >= curDistAlongLine Then
						' Lengths match. Set the repointed values
						If Math.Abs(curDistAlongLine - lengthMap(index)) < 0.000001 Then
							' Don't bother with all the adjusting here... 
							' this is the best we can do.
							RepointedPoints(pointLoop) = mPoints(index)
						Else
							' Fraction of the way along that segment. A target of 2.5 between map
							' values 2 and 4 gives 0.25.
							curAdjust = (curDistAlongLine - lengthMap(index - 1)) _
							/ (lengthMap(index) - lengthMap(index - 1))
							' Adjust back to this point.
							RepointedPoints(pointLoop) = mPoints(index - 1) + _
								curAdjust * (mPoints(index) - mPoints(index - 1))
						End If
						Exit For
					End If
				Next
			Next

			' OK, return a new line.
			Dim retPoly As New PolyLine(RepointedPoints)
			Return retPoly
		End Function

#End Region

#End Region

#Region "Getters/Setters for individual properties"

		Public Function GetLengthMap() As Double()
			Dim dist() As Double = {}
			ReDim dist(mPoints.Length - 1)
			Dim totalLength As Double = 0
			' Entry i is the length from the start to point i. The points (0,0), (3,4), (3,10)
			' give 0, 5, 11. An empty polyline gives an empty array.
			For loop1 As Integer = 0 To mPoints.Length - 1
				If loop1 = 0 Then
					dist(0) = 0.0
				Else
					totalLength += (mPoints(loop1) - mPoints(loop1 - 1)).Len
					dist(loop1) = totalLength
				End If
			Next
			Return dist
		End Function

		''' <summary>
		''' Get the total length of this entity
		''' </summary>
		''' <returns>The length of the entity</returns>
		Public Function GetTotalLength() As Double

			Dim totalLength As Double = 0
			For loop1 As Integer = 1 To mPoints.Length - 1
				totalLength += (mPoints(loop1) - mPoints(loop1 - 1)).Len
			Next
			Return totalLength
		End Function


		''' <summary>
		''' Return the point at the specified distance along the polyline
		''' </summary>
		''' <param name="distance">The distance along the curve.</param>
		''' <returns>The point on the curve.</returns>
		Public Function GetPointAlongCurve(ByVal distance As Double) As Point
			Dim lengthMap() As Double = Me.GetLengthMap
			Dim indexUse As Integer = -1
			For index As Integer = 0 To mPoints.Length - 1
				' Strictly greater means the bracketing segment's length is never zero, so the
				' division below has a nonzero divisor even with repeated points.
				If lengthMap(index) > distance Then
					indexUse = index
					Exit For
				End If
			Next
			' A distance at or beyond the total length returns the last point. A negative distance
			' stops at index 0 and the lookup below goes out of range, so distances must be zero
			' or more.
			If indexUse = -1 Then Return mPoints(mPoints.Length - 1)
			Dim curAdjust As Double = (distance - lengthMap(indexUse - 1)) _
			/ (lengthMap(indexUse) - lengthMap(indexUse - 1))
			Return mPoints(indexUse - 1) + _
				curAdjust * (mPoints(indexUse) - mPoints(indexUse - 1))
		End Function

		Public Function GetNearestPointIDX(ByVal pt As Point) As Integer
			Dim Diff As Double
			Dim MinVal As Double = 9.0E+99
			Dim IndexMin As Integer
			For loop1 As Integer = 0 To mPoints.Length - 1
				' Squared length orders the same way as length, without a square root. Ties keep
				' the lower index, and an empty polyline returns 0.
				Diff = (mPoints(loop1) - pt).Len2
				If Diff < MinVal Then
					MinVal = Diff
					IndexMin = loop1
				End If
			Next
			Return IndexMin
		End Function
		Public Function GetNearestPointIDX2D(ByVal pt As Point) As Integer
			Dim Diff As Double
			Dim MinVal As Double = 9.0E+99
			Dim IndexMin As Integer
			For loop1 As Integer = 0 To mPoints.Length - 1
				' Z is dropped before comparing.
				Diff = ((CType(mPoints(loop1), Point2D) - CType(pt, Point2D)).Len2)
				If Diff < MinVal Then
					MinVal = Diff
					IndexMin = loop1
				End If
			Next
			Return IndexMin
		End Function
		Public Function GetNearestPoint(ByVal pt As Point) As Point
			Return mPoints(GetNearestPointIDX(pt))
		End Function


		Public Function Reverse() As PolyLine
			' The constructor fills a new array, so reversing it leaves this polyline's order
			' alone. Invalid points are dropped along the way.
			Dim pl As New PolyLine(mPoints)
			Array.Reverse(pl.mPoints)
			Return pl
		End Function

#End Region

#Region "Debug interface functions"
		''' <summary>
		''' Send the entity to an active instance of CopyCAD
		''' </summary>
		Public Sub DebugSendToCopyCad()
			Dim copyCad As Object
			' Attaches to an already running instance of that document class, and raises an error
			' if none is running.
			copyCad = GetObject(, "CopyCAD.Document")
			Dim tempFile As String = FileSystem.FileIO.GetTempFile("asc")
			WriteToASCIIFile(tempFile)
			copyCad.DoCommand("GET FILE '" & tempFile & "'")
			My.Computer.FileSystem.DeleteFile(tempFile)
		End Sub


		''' <summary>
		''' Send the entity to an active instance of PowerSHAPE
		''' </summary>
		Public Sub DebugSendToPowerSHAPE()
			Dim copyCad As Object
			copyCad = GetObject(, "CopyCAD.Document")
			Dim tempFile As String = FileSystem.FileIO.GetTempFile("asc")
			WriteToASCIIFile(tempFile)
			copyCad.DoCommand("GET FILE '" & tempFile & "'")
			My.Computer.FileSystem.DeleteFile(tempFile)
			tempFile = FileSystem.FileIO.GetTempFile("pic")
			copyCad.DoCommand("SAVE PICTURE '" & tempFile & "'")
			' The picture saved by the first application is what gets imported here.
			PowerSHAPEOLE.Execute("FILE IMPORT '" & tempFile & "'")
			My.Computer.FileSystem.DeleteFile(tempFile)

		End Sub
#End Region

#Region "Function to trim a polyline to a vector"

		''' <summary>
		''' Trim the polyline to a line specified by the origin point and
		''' direction vector. If keepOutside is set to true the section of 
		''' curve outside the trim line is returned. Otherwise the curve 
		''' inside the trim line is returned.
		''' </summary>
		''' <param name="origin">The origin of the trimming vector</param>
		''' <param name="direc">The direction of the trimming vector</param>
		''' <param name="keepOutside">Keep the outside portion?</param>
		''' <returns>Polyline if all goes well, otherwise nothing</returns>
		Public Function TrimToVector(ByVal origin As Point2D, ByVal direc As Vector2D, ByVal keepOutside As Boolean) As PolyLine

			' All the work here is in XY. The result takes the first point's Z everywhere.
			Dim zVal As Double = mPoints(0).Z

			' The trimming line is represented by the two points 1000 units either side of origin.
			direc = direc.Normalize * 1000
			Dim pt1 As Point2D = origin - direc
			Dim pt2 As Point2D = origin + direc

			' Arrays to store the intersections of the curve with the vector
			Dim intersections(-1) As Integer
			Dim intersectingPoint(-1) As Point2D

			' Deal with equal-on cases.
			' There is an intersection if the point is inside the polyline and the line AB is 
			' equal to 0
			' hmmm - pretty nasty... but works.
			For loop1 As Integer = 0 To mPoints.Length - 1
				' 2D cross product of the line direction with the vector to the vertex. Near zero
				' means the vertex lies on the line. These hits record the vertex index.
				Dim check As Double = (pt2.X - pt1.X) * (mPoints(loop1).Y - pt1.Y) _
				 - (pt2.Y - pt1.Y) * (mPoints(loop1).X - pt1.X)
				If Math.Abs(check) < 0.000001 Then
					ReDim Preserve intersections(intersections.Length)
					intersections(intersections.Length - 1) = loop1
					ReDim Preserve intersectingPoint(intersectingPoint.Length)
					intersectingPoint(intersectingPoint.Length - 1) = CType(mPoints(loop1), Point2D)
				End If
			Next

			' Get the true intersections
			For loop1 As Integer = 1 To mPoints.Length - 1
				Dim intersectPt As Point2D = GeometryFunctions.IntersectLinesNoProjection(pt1, pt2, CType(mPoints(loop1 - 1), Point2D), CType(mPoints(loop1), Point2D))
				If Not intersectPt.Invalid Then
					ReDim Preserve intersections(intersections.Length)
					' Segment hits record the index of the segment's end vertex.
					intersections(intersections.Length - 1) = loop1
					ReDim Preserve intersectingPoint(intersectingPoint.Length)
					intersectingPoint(intersectingPoint.Length - 1) = intersectPt
				End If
			Next

			' OK, if We still haven't found an intersection then exit now
			If intersectingPoint.Length = 0 Then Return Nothing

			' Otherwise, sort them out so that we basically have two intersections
			Dim Ints(-1) As Integer
			Dim IntsPts(-1) As Point2D
			ReDim Ints(0)
			ReDim IntsPts(0)
			Ints(0) = intersections(0)
			IntsPts(0) = intersectingPoint(0)
			For loop1 As Integer = 1 To intersectingPoint.Length - 1
				Dim isDuplicate As Boolean = False
				For loop2 As Integer = 0 To IntsPts.Length - 1
					' A hit within 1e-6 of one already kept is dropped. A vertex on the line that
					' also shows up as a segment hit therefore counts only once.
					If (intersectingPoint(loop1) - IntsPts(loop2)).Len < 0.000001 Then
						isDuplicate = True
						Exit For
					End If
				Next
				If Not isDuplicate Then
					ReDim Preserve Ints(Ints.Length)
					ReDim Preserve IntsPts(IntsPts.Length)
					Ints(Ints.Length - 1) = intersections(loop1)
					IntsPts(IntsPts.Length - 1) = intersectingPoint(loop1)
				End If
			Next

			' If we haven't got two intersections now, then it's messed up.
			If IntsPts.Length = 1 Then
				' With only one hit, the other end of the kept piece is the last point when
				' keeping outside, otherwise the first point.
				ReDim Preserve Ints(Ints.Length)
				ReDim Preserve IntsPts(IntsPts.Length)
				If keepOutside Then
					Ints(Ints.Length - 1) = mPoints.Length - 1
					IntsPts(IntsPts.Length - 1) = mPoints(mPoints.Length - 1)
				Else
					Ints(Ints.Length - 1) = 0
					IntsPts(IntsPts.Length - 1) = mPoints(0)
				End If
			ElseIf IntsPts.Length <> 2 Then
				' Three or more distinct hits give Nothing.
				ReDim Preserve Ints(Ints.Length)
				ReDim Preserve IntsPts(IntsPts.Length)
				If keepOutside Then
					Ints(Ints.Length - 1) = mPoints.Length - 1
					IntsPts(IntsPts.Length - 1) = mPoints(mPoints.Length - 1)
				Else
					Ints(Ints.Length - 1) = 0
					IntsPts(IntsPts.Length - 1) = mPoints(0)
				End If
				Return Nothing
			End If

			Dim firstIntSegment As Integer
			Dim secondIntSegment As Integer
			Dim firstIntPt As Point2D
			Dim secondIntPt As Point2D
			' Ordering by index makes the output follow the polyline's own direction.
			If Ints(0) < Ints(1) Then
				firstIntSegment = Ints(0)
				secondIntSegment = Ints(1)
				firstIntPt = IntsPts(0)
				secondIntPt = IntsPts(1)
			Else
				firstIntSegment = Ints(1)
				secondIntSegment = Ints(0)
				firstIntPt = IntsPts(1)
				secondIntPt = IntsPts(0)
			End If

			' Get the trimmed points.
			Dim numPoints As Integer = 0
			Dim outputPoints(-1) As Point2D
			ReDim outputPoints(mPoints.Length - 1)
			' The first hit is added only when it is not the vertex that starts the copy, so it is
			' not doubled.
			If (firstIntPt - CType(mPoints(firstIntSegment), Point2D)).Len > 0.000001 Then
				outputPoints(numPoints) = firstIntPt
				numPoints += 1
			End If
			For loop1 As Integer = firstIntSegment To secondIntSegment - 1
				outputPoints(numPoints) = mPoints(loop1)
				numPoints += 1
			Next
			outputPoints(numPoints) = secondIntPt
			numPoints += 1
			ReDim Preserve outputPoints(numPoints - 1)

			Dim returnLine As PolyLine = New PolyLine(outputPoints)
			returnLine.SetZValue(zVal)
			Return returnLine
		End Function
#End Region

#Region "Simple trim to box routine"

        ''' <summary>
        ''' Trim the polyline to a box passed in as four values, returning the section
        ''' inside the box.
        ''' </summary>
        ''' <param name="minX">The minimum X value</param>
        ''' <param name="maxX">The maximum X value</param>
        ''' <param name="minY">The minimum Y value</param>
        ''' <param name="maxY">The maximum Y value</param>
        ''' <returns>The trimmed polyline, or nothing if it could not be trimmed.</returns>
        Public Function TrimToBox(ByVal minX As Double, ByVal maxX As Double, ByVal minY As Double, ByVal maxY As Double) As PolyLine
            ' The bounds may be given in either order.
            Dim minPX As Double = Math.Min(minX, maxX)
            Dim maxPX As Double = Math.Max(minX, maxX)
            Dim minPY As Double = Math.Min(minY, maxY)
            Dim maxPY As Double = Math.Max(minY, maxY)

            ' Create 4 corners and the box
            Dim c1 As New Point2D(minPX, maxPY)
            ' c1 top-left, c2 top-right, c3 bottom-left, c4 bottom-right. Edges are tried in the
            ' order top, left, bottom, right.
            Dim c2 As New Point2D(maxPX, maxPY)
            Dim c3 As New Point2D(minPX, minPY)
            Dim c4 As New Point2D(maxPX, minPY)

            ' Set up loops to find the first and last bits of line inside the trim box.
            Dim first As Integer
            Dim last As Integer
            Dim foundFirst As Boolean
            Dim foundLast As Boolean
            Dim trimmedPoints As Point2D
            Dim newPoints() As Point
            Dim numPoints As Integer = 0
            ' Room for every point plus a trimmed entry point and a trimmed exit point.
            ReDim newPoints(2 + mPoints.Length)

            ' Are we starting inside the box or not?
            first = -1
            ' Points on an edge count as inside.
            If mPoints(0).X >= minPX AndAlso mPoints(0).X <= maxPX AndAlso _
                mPoints(0).Y >= minPY AndAlso mPoints(0).Y <= maxPY Then
                numPoints = 1
                newPoints(0) = mPoints(0)
                ' Point 0 is already stored, so copying continues from point 1.
                first = 1
            End If

            If first = -1 Then
                ' OK - we are outside... find out if there are any inside points.
                foundFirst = False
                first = 1
                ' The last point is never tested as an entry point.
                While foundFirst = False And first < mPoints.Length - 1 ' don't check the last point - don't care.
                    If mPoints(first).X >= minPX AndAlso mPoints(first).X <= maxPX AndAlso _
                        mPoints(first).Y >= minPY AndAlso mPoints(first).Y <= maxPY Then
                        foundFirst = True
                    Else
                        first += 1
                    End If
                End While

                ' If we found an inside point, then set the first index
                ' appropriately.
                If foundFirst Then
                    ' Trim to corners, etc. 
                    If Math.Abs(mPoints(first).X - minPX) < 0.000001 OrElse _
                            Math.Abs(mPoints(first).X - maxPX) < 0.000001 OrElse _
                            Math.Abs(mPoints(first).Y - minPY) < 0.000001 OrElse _
                            Math.Abs(mPoints(first).Y - maxPY) < 0.000001 Then
                        ' An entry point lying on an edge serves as the boundary itself, and
                        ' copying starts after it.
                        numPoints = 1
                        newPoints(0) = mPoints(first)
                        first = first + 1
                    Else
                        ' Otherwise, the entering segment is cut at the first edge it meets, in
                        ' the order above.
                        trimmedPoints = GeometryFunctions.IntersectLinesNoProjection( _
                         CType(mPoints(first), Point2D), _
                         CType(mPoints(first - 1), Point2D), c1, c2)
                        If trimmedPoints.Invalid Then trimmedPoints = GeometryFunctions.IntersectLinesNoProjection( _
                         CType(mPoints(first), Point2D), _
                         CType(mPoints(first - 1), Point2D), c1, c3)
                        If trimmedPoints.Invalid Then trimmedPoints = GeometryFunctions.IntersectLinesNoProjection( _
                         CType(mPoints(first), Point2D), _
                         CType(mPoints(first - 1), Point2D), c3, c4)
                        If trimmedPoints.Invalid Then trimmedPoints = GeometryFunctions.IntersectLinesNoProjection( _
                         CType(mPoints(first), Point2D), _
                         CType(mPoints(first - 1), Point2D), c2, c4)

                        If trimmedPoints.Invalid Then
                            foundFirst = False
                        Else
                            numPoints = 1
                            newPoints(0) = trimmedPoints
                            first = first
                        End If
                    End If
                End If

                ' Do we still not have a trimmed first point?
                If Not foundFirst Then Return Nothing
            End If

            ' Find the last index in the set.
            foundLast = False

            last = first
            ' Only the first inside run is kept. Anything after the first exit is dropped, even if
            ' the curve comes back in. When no outside point is found, the curve is kept to its end.
            While foundLast = False And last < mPoints.Length
                If mPoints(last).X < minPX OrElse mPoints(last).X > maxPX OrElse _
                        mPoints(last).Y < minPY OrElse mPoints(last).Y > maxPY Then
                    foundLast = True
                Else
                    last += 1
                End If
            End While

            If foundLast Then
                last = last - 1
            Else
                last = mPoints.Length - 1
            End If

            For count As Integer = first To last
                newPoints(numPoints) = mPoints(count)
                numPoints += 1
            Next
            If foundLast Then
                ' Check to see if we need to trim to the last point or intersect
                ' with a vector.
                If Math.Abs(mPoints(last).X - minPX) < 0.000001 OrElse _
                        Math.Abs(mPoints(last).X - maxPX) < 0.000001 OrElse _
                        Math.Abs(mPoints(last).Y - minPY) < 0.000001 OrElse _
                        Math.Abs(mPoints(last).Y - maxPY) < 0.000001 Then
                    newPoints(numPoints) = mPoints(last)
                    numPoints += 1
                Else
                    ' The exiting segment is cut the same way as the entering one.
                    trimmedPoints = GeometryFunctions.IntersectLinesNoProjection( _
                        CType(mPoints(last + 1), Point2D), _
                        CType(mPoints(last), Point2D), c1, c2)
                    If trimmedPoints.Invalid Then trimmedPoints = GeometryFunctions.IntersectLinesNoProjection( _
                        CType(mPoints(last + 1), Point2D), _
                        CType(mPoints(last), Point2D), c1, c3)
                    If trimmedPoints.Invalid Then trimmedPoints = GeometryFunctions.IntersectLinesNoProjection( _
                        CType(mPoints(last + 1), Point2D), _
                        CType(mPoints(last), Point2D), c3, c4)
                    If trimmedPoints.Invalid Then trimmedPoints = GeometryFunctions.IntersectLinesNoProjection( _
                        CType(mPoints(last + 1), Point2D), _
                        CType(mPoints(last), Point2D), c2, c4)
                    If trimmedPoints.Invalid Then
                        foundLast = False
                    Else
                        newPoints(numPoints) = trimmedPoints
                        numPoints += 1
                    End If
                End If
                If Not foundLast Then Return Nothing
            End If

            ReDim Preserve newPoints(numPoints - 1)
            Dim retline As New PolyLine(newPoints)
            Return retline
        End Function

#End Region

#Region "Point containment"

        ''' <summary>
        ''' Given a point, determine if it is inside the lines created by this 
        ''' polyline or not.
        ''' </summary>
        ''' <param name="pt">The point to test</param>
        ''' <returns>True if the point is inside, false otherwise</returns>
        Public Function IsPointInside(ByVal pt As Point2D) As Boolean
            Dim j As Integer
            Dim oddNodes As Boolean = False
            ' Only consecutive pairs are tested, with no edge from the last point back to the
            ' first. The polyline should therefore end on its first point.
            For i As Integer = 0 To mPoints.Length - 2
                j = i + 1
                ' Even-odd test on a ray toward -X. An edge counts when one end is strictly below
                ' pt.Y and the other is at or above it. This counts a vertex on the ray only once
                ' and keeps the two Y values in the division below different.
                If (mPoints(i).Y < pt.Y AndAlso mPoints(j).Y >= pt.Y) OrElse _
                    (mPoints(j).Y < pt.Y AndAlso mPoints(i).Y >= pt.Y) Then

                    If (mPoints(i).X + (pt.Y - mPoints(i).Y) / (mPoints(j).Y - mPoints(i).Y) * (mPoints(j).X - mPoints(i).X) < pt.X) Then
                        oddNodes = Not oddNodes

                    End If
                End If
            Next


            Return oddNodes
        End Function


#End Region

	End Class

End Namespace
