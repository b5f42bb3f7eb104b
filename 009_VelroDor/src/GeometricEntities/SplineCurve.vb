' Holds the points of a curve fitted through given points, with a tangent direction and a
' magnitude on each side of every point. The constructor copies the points and then runs
' FreeCurveDirections followed by FreeCurveMagnitudes; the order matters because the magnitudes
' are computed from the directions. FreeCurveDirections always sets the before and after
' directions of a point equal. The indexed properties read and write the arrays directly, so
' changing a point leaves its directions and magnitudes as they were until both methods are called
' again in that order.
Namespace GeometricEntities

    Public Class SplineCurve

#Region "Declarations"
        ''' <summary>
        ''' mNumPoints is the length of all five arrays, each indexed by point number.
        ''' </summary>
        Friend mNumPoints As Integer
        Friend mPoints() As Point
        Friend mDirBefore() As Vector
        Friend mMagBefore() As Double
        Friend mDirAfter() As Vector
        Friend mMagAfter() As Double
#End Region 'Declarations

#Region "New"
        ''' <summary>
        ''' At least two points are needed, because with one the first-point branch reads
        ''' mPoints(1). Two equal consecutive points give a zero chord, which Normalize rejects with
        ''' an exception.
        ''' </summary>
        Public Sub New(ByVal ParamArray bestFitPoints() As Point)
            mNumPoints = bestFitPoints.Length
            ReDim mPoints(0 To mNumPoints - 1)
            ReDim mDirBefore(0 To mNumPoints - 1)
            ReDim mMagBefore(0 To mNumPoints - 1)
            ReDim mDirAfter(0 To mNumPoints - 1)
            ReDim mMagAfter(0 To mNumPoints - 1)

            For lLoop As Integer = 0 To mNumPoints - 1
                mPoints(lLoop) = bestFitPoints(lLoop)
            Next lLoop

            FreeCurveDirections()
            FreeCurveMagnitudes()
        End Sub 'New
#End Region 'New

#Region "Properties"
        Default Public Property Point(ByVal Index As Integer) As Point
            Get
                Point = mPoints(Index)
            End Get
            Set(ByVal Value As Point)
                mPoints(Index) = Value
            End Set
        End Property

        Public Property DirBefore(ByVal Index As Integer) As Vector
            Get
                DirBefore = mDirBefore(Index)
            End Get
            Set(ByVal Value As Vector)
                mDirBefore(Index) = Value
            End Set
        End Property

        Public Property MagBefore(ByVal Index As Integer) As Double
            Get
                MagBefore = mMagBefore(Index)
            End Get
            Set(ByVal Value As Double)
                mMagBefore(Index) = Value
            End Set
        End Property

        Public Property DirAfter(ByVal Index As Integer) As Vector
            Get
                DirAfter = mDirAfter(Index)
            End Get
            Set(ByVal Value As Vector)
                mDirAfter(Index) = Value
            End Set
        End Property

        Public Property MagAfter(ByVal Index As Integer) As Double
            Get
                MagAfter = mMagAfter(Index)
            End Get
            Set(ByVal Value As Double)
                mMagAfter(Index) = Value
            End Set
        End Property
#End Region 'Properties

#Region "Methods"
        ''' <summary>
        ''' Builds each direction from unit chords between neighbouring points. The end points
        ''' reflect the neighbour's chord bisector across the end chord, and interior points blend
        ''' the incoming and outgoing chords by how sharply the neighbouring points bend.
        ''' </summary>
        Public Sub FreeCurveDirections()
            Dim lPrevTanBefore As Vector
            Dim lPrevTanAfter As Vector
            Dim lNextTanBefore As Vector
            Dim lNextTanAfter As Vector
            Dim lPrevDir As Vector
            Dim lNextDir As Vector
            Dim lLastPointIndex As Integer

            Dim lDirPrev As Double
            Dim lDirNext As Double
            Dim lDirCurve As Vector

            Dim lWeight As Double

            ' With two points both ends take the chord direction and magnitude 1, and
            ' FreeCurveMagnitudes later overwrites MagAfter(0) and MagBefore(1).
            If mNumPoints = 2 Then
                lDirCurve = (mPoints(1) - mPoints(0)).Normalize()
                mDirAfter(0) = lDirCurve : mDirBefore(0) = lDirCurve
                mMagAfter(0) = 1 : mMagBefore(0) = 1
                mDirAfter(1) = lDirCurve : mDirBefore(1) = lDirCurve
                mMagAfter(1) = 1 : mMagBefore(1) = 1
                Exit Sub
            End If

            lLastPointIndex = mNumPoints - 1

            For lLoop As Integer = 0 To lLastPointIndex
                If lLoop = 0 Then
                    lNextTanAfter = (mPoints(lLoop + 1) - mPoints(lLoop)).Normalize()
                    lNextTanBefore = (mPoints(lLoop + 2) - mPoints(lLoop + 1)).Normalize()
                    lNextDir = lNextTanAfter + lNextTanBefore
                    ' Reflects the bisector n at point 1 across the first chord a as 2a(n·a) - n.
                    ' For (0,0,0),(1,0,0),(1,1,0): a=(1,0,0), n=(1,1,0), n·a=1, giving (1,-1,0),
                    ' which normalizes to about (0.707,-0.707,0).
                    lDirCurve = lNextTanAfter * (lNextDir * lNextTanAfter) * 2 - lNextDir
                ElseIf lLoop = lLastPointIndex Then
                    lPrevTanBefore = (mPoints(lLoop) - mPoints(lLoop - 1)).Normalize()
                    lPrevTanAfter = (mPoints(lLoop - 1) - mPoints(lLoop - 2)).Normalize()
                    lPrevDir = lPrevTanAfter + lPrevTanBefore
                    ' The same reflection at the far end, using the last chord and the bisector at
                    ' the second-to-last point.
                    lDirCurve = lPrevTanBefore * (lPrevDir * lPrevTanBefore) * 2 - lPrevDir
                Else
                    ' PointIncrement wraps indices past either end. For interior points this only
                    ' happens with three points, where index 1 plus 2 wraps to 0, and that middle
                    ' direction is replaced after the loop.
                    lPrevTanBefore = (mPoints(lLoop) - mPoints(PointIncrement(lLoop, lLastPointIndex, -1))).Normalize()
                    lNextTanAfter = (mPoints(PointIncrement(lLoop, lLastPointIndex, 1)) - mPoints(lLoop)).Normalize()
                    lDirCurve = (lPrevTanBefore + lNextTanAfter).Normalize()

                    ' lDirPrev and lDirNext measure how far the neighbouring bisectors stray from
                    ' the shared chords, which is the bend there. Index 1 has no earlier bisector,
                    ' so it uses its own, and the second-to-last point does the same on its next
                    ' side.
                    If lLoop = 1 Then
                        lDirPrev = (lDirCurve - lPrevTanBefore).Len
                        lNextTanBefore = (mPoints(PointIncrement(lLoop, lLastPointIndex, 2)) - mPoints(PointIncrement(lLoop, lLastPointIndex, 1))).Normalize()
                        lNextDir = (lNextTanAfter + lNextTanBefore).Normalize()
                        lDirNext = (lNextDir - lNextTanAfter).Len
                    ElseIf lLoop = lLastPointIndex - 1 Then
                        lDirNext = (lDirCurve - lNextTanAfter).Len
                        lPrevTanAfter = (mPoints(PointIncrement(lLoop, lLastPointIndex, -1)) - mPoints(PointIncrement(lLoop, lLastPointIndex, -2))).Normalize()
                        lPrevDir = (lPrevTanAfter + lPrevTanBefore).Normalize()
                        lDirPrev = (lPrevDir - lPrevTanBefore).Len
                    Else
                        lPrevTanAfter = (mPoints(lLoop - 1) - mPoints(PointIncrement(lLoop, lLastPointIndex, -2))).Normalize()
                        lNextTanBefore = (mPoints(lLoop + 2) - mPoints(PointIncrement(lLoop, lLastPointIndex, 1))).Normalize()

                        lPrevDir = (lPrevTanAfter + lPrevTanBefore).Normalize()
                        lNextDir = (lNextTanAfter + lNextTanBefore).Normalize()
                        lDirPrev = (lPrevDir - lPrevTanBefore).Len
                        lDirNext = (lNextDir - lNextTanAfter).Len
                    End If

                    ' Each chord is weighted by the bend on the far side. When both measures are 0
                    ' (collinear neighbours), lWeight is 1 and the result is the sum of the two
                    ' chords; without that term the sum would be zero and Normalize would throw.
                    If (lDirPrev < 0.5) And (lDirNext < 0.5) Then
                        lWeight = System.Math.Exp(-200 * (lDirNext + lDirPrev))
                        lDirCurve = lPrevTanBefore * (lDirNext + lWeight) + lNextTanAfter * (lDirPrev + lWeight)
                    Else
                        lDirCurve = lPrevTanBefore * lDirNext + lNextTanAfter * lDirPrev
                    End If
                End If

                lDirCurve = lDirCurve.Normalize()
                mDirBefore(lLoop) = lDirCurve
                mDirAfter(lLoop) = lDirCurve
            Next lLoop

            If mNumPoints = 3 Then ' Middle point of only 3 points is centred on central point
                lDirCurve = (mDirAfter(0) + mDirAfter(2)).Normalize()
                mDirAfter(1) = lDirCurve : mDirBefore(1) = lDirCurve
            End If
        End Sub 'FreeCurveDirections

        ''' <summary>
        ''' Sets MagAfter(i) from segment i to i+1 and MagBefore(i) from segment i-1 to i, using the
        ''' angles between the chord and the tangents at its two ends. With more than two points,
        ''' MagBefore(0) and the last MagAfter are not set here and stay 0.
        ''' </summary>
        Public Sub FreeCurveMagnitudes()
            Dim lLastPointIndex As Integer

            Dim lTheta As Double
            Dim lAlpha As Double
            Dim lDelta As Double
            Dim lLen As Double

            Dim lMagCurve As Double
            Dim lDirPtPt As Vector
            Dim lDirPtPtN As Vector

            lLastPointIndex = mNumPoints - 1

            For lLoop As Integer = 0 To lLastPointIndex ' For each point in the curve - determine the curves magnitude before and after the point
                If lLoop < lLastPointIndex Then
                    lLen = (mPoints(lLoop + 1) - mPoints(lLoop)).Len
                    lDirPtPt = (mPoints(lLoop + 1) - mPoints(lLoop)).Normalize()

                    lTheta = mDirAfter(lLoop) * lDirPtPt
                    ' Clamping stops rounding from pushing the dot product outside the domain of
                    ' Acos, where it would return NaN.
                    If lTheta < -1 Then lTheta = -1
                    If lTheta > 1 Then lTheta = 1
                    lTheta = System.Math.Acos(lTheta)
                    lAlpha = lDirPtPt * mDirBefore(lLoop + 1)
                    If lAlpha < -1 Then lAlpha = -1
                    If lAlpha > 1 Then lAlpha = 1
                    lAlpha = System.Math.Acos(lAlpha)
                    lDelta = 2 - System.Math.Cos(lTheta - lAlpha)
                    ' A straight segment of length 2 with tangents along it gives theta = alpha =
                    ' 0 and delta = 1, so 2*2/(1+1) = 2, the chord length. Abs covers a negative
                    ' denominator, and the result is capped at twice the chord.
                    lMagCurve = 2 * lLen / (1 + lDelta * System.Math.Cos(lAlpha))
                    lMagCurve = System.Math.Abs(lMagCurve)
                    If lMagCurve > lLen * 2 Then lMagCurve = lLen * 2
                    mMagAfter(lLoop) = lMagCurve
                End If

                If lLoop > 0 Then
                    lLen = (mPoints(lLoop) - mPoints(lLoop - 1)).Len()
                    lDirPtPtN = (mPoints(lLoop) - mPoints(lLoop - 1)).Normalize()

                    lTheta = mDirBefore(lLoop) * lDirPtPtN
                    If lTheta < -1 Then lTheta = -1
                    If lTheta > 1 Then lTheta = 1
                    lTheta = System.Math.Acos(lTheta)
                    ' For the segment ending here, theta is measured at this point and alpha at
                    ' the previous point, mirroring the after case.
                    lAlpha = lDirPtPtN * mDirAfter(lLoop - 1)
                    If lAlpha < -1 Then lAlpha = -1
                    If lAlpha > 1 Then lAlpha = 1
                    lAlpha = System.Math.Acos(lAlpha)
                    lDelta = 2 - System.Math.Cos(lTheta - lAlpha)
                    lMagCurve = 2 * lLen / (1 + lDelta * System.Math.Cos(lAlpha))
                    lMagCurve = System.Math.Abs(lMagCurve)
                    If lMagCurve > lLen * 2 Then lMagCurve = lLen * 2
                    mMagBefore(lLoop) = lMagCurve
                End If
            Next lLoop
        End Sub 'FreeCurveMagnitudes
        ''' <summary>
        ''' Adds the increment and wraps once. For 5 points (last index 4), 0 - 1 gives 4 and 4 + 2
        ''' gives 1. Because only one wrap is applied, the increment must stay within the point
        ''' count.
        ''' </summary>
        Private Function PointIncrement(ByVal pointIndex As Integer, ByVal lastPointIndex As Integer, ByVal increment As Integer) As Integer
            PointIncrement = pointIndex + increment
            If PointIncrement < 0 Then
                PointIncrement = PointIncrement + (1 + lastPointIndex)
            End If
            If PointIncrement > lastPointIndex Then
                PointIncrement = PointIncrement - (lastPointIndex) - 1
            End If
        End Function
#End Region 'Methods

    End Class

End Namespace
