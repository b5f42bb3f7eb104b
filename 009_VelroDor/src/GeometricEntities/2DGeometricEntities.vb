' Provides planar geometry: a 2D vector value type with arithmetic, normalization and angle
' helpers, a circular arc that caches its start, end and mid points and can create itself as an
' entity in the document through PowerSHAPEOLE, and an axis-aligned bounding box with per-axis
' limits, sizes and centre. Arc builds on Point, Vector and Line, turning a centre, radius and
' angles in radians into points, then passing start, centre, end and direction to PowerSHAPEOLE in
' UpdateEntity. The cached points are derived state: the Centre and Radius setters recompute them,
' but nothing refreshes the created entity, so UpdateEntity must run again for the document to
' show the change.
Imports VelroDor.MathLib

Namespace GeometricEntities

    Public Structure Vector2D
        Private mI As Double
        Private mJ As Double
        ''' <summary>
        ''' Flag callers can set by hand; the = operator ignores it, and every operator result is
        ''' built with the two-argument constructor, so results carry it as False.
        ''' </summary>
        Private mInvalid As Boolean

        Public Property Invalid() As Boolean
            Get
                Return mInvalid
            End Get
            Set(ByVal value As Boolean)
                mInvalid = value
            End Set
        End Property
        Public Sub New(ByVal i As Double, ByVal j As Double)
            mI = i
            mJ = j
            mInvalid = False
        End Sub

        Public Sub New(ByVal angle As Double)
            mI = Math.Cos(angle)
            mJ = Math.Sin(angle)
        End Sub

        Property I() As Double
            Get
                Return mI
            End Get
            Set(ByVal value As Double)
                mI = value
            End Set
        End Property

        Property J() As Double
            Get
                Return mJ
            End Get
            Set(ByVal value As Double)
                mJ = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a new unit vector and leaves this one unchanged. A zero length raises
        ''' DivideByZeroException inside the Try, and the Catch replaces any exception with a
        ''' generic one carrying the zero-length message. Example: (3, 4) has L = 5 and gives (0.6,
        ''' 0.8).
        ''' </summary>
        Function Normalize() As Vector2D
            Dim L2 = mI * mI + mJ * mJ
            Try
                Dim L = Math.Sqrt(L2)
                If L = 0 Then Throw New DivideByZeroException()
                Normalize = New Vector2D(mI / L, mJ / L)
            Catch ex As Exception
                Throw New Exception("Zero length vector cannot be converted to unit vector.")
            End Try
        End Function

        'Overload operators
        Public Shared Operator +(ByVal V1 As Vector2D, ByVal V2 As Vector2D) As Vector2D
            'Addition of V1  and V2 ie V1 + V2
            V1 = New Vector2D(V1.I + V2.I, V1.J + V2.J)
            Return V1
        End Operator

        Public Shared Operator -(ByVal V1 As Vector2D, ByVal V2 As Vector2D) As Vector2D
            'Subtraction of V1 and V2 ie V1 - V2
            V1 = New Vector2D(V1.I - V2.I, V1.J - V2.J)
            Return V1
        End Operator

        Public Shared Operator *(ByVal Vector As Vector2D, ByVal c As Double) As Vector2D
            'Scaling a Vector2D by constant: Vector * c
            Vector = New Vector2D(Vector.I * c, Vector.J * c)
            Return Vector
        End Operator
        Public Shared Operator *(ByVal c As Double, ByVal Vector As Vector2D) As Vector2D
            'Scaling a Vector2D by constant: c * Vector
            Vector = New Vector2D(Vector.I * c, Vector.J * c)
            Return Vector
        End Operator
        ''' <summary>
        ''' Uses Double division, so c = 0 yields infinite or NaN components instead of an
        ''' exception.
        ''' </summary>
        Public Shared Operator /(ByVal Vector As Vector2D, ByVal c As Double) As Vector2D
            'Scaling a Vector2D by constant: Vector / c
            Vector = New Vector2D(Vector.I / c, Vector.J / c)
            Return Vector
        End Operator
        ''' <summary>
        ''' With two Vector2D operands, * means the dot product and returns a scalar, not a vector.
        ''' Example: (3, 4) * (1, 2) = 3 + 8 = 11.
        ''' </summary>
        Public Shared Operator *(ByVal V1 As Vector2D, ByVal V2 As Vector2D) As Double
            'The dot product of V1 and V2 ie V1 * V2
            Return V1.I * V2.I + V1.J * V2.J
        End Operator
        ''' <summary>
        ''' Defined through = so the two operators can never disagree.
        ''' </summary>
        Public Shared Operator <>(ByVal V1 As Vector2D, ByVal V2 As Vector2D) As Boolean
            Return Not (V1 = V2)
        End Operator
        ''' <summary>
        ''' Components are compared exactly with no tolerance, so values that differ only by
        ''' rounding, such as 0.1 + 0.2 against 0.3, count as unequal.
        ''' </summary>
        Public Shared Operator =(ByVal V1 As Vector2D, ByVal V2 As Vector2D) As Boolean
            If Not (V1.I = V2.I AndAlso V1.J = V2.J) Then
                Return False
            End If
            Return True
        End Operator

        Public Shared Narrowing Operator CType(ByVal V As Vector) As Vector2D
            Return New Vector2D(V.I, V.J)
        End Operator

        ReadOnly Property Len() As Double
            Get
                Return Math.Sqrt(mI * mI + mJ * mJ)
            End Get
        End Property

        ''' <summary>
        ''' Squared length skips the square root, so comparing Len2 values orders vectors by length
        ''' more cheaply than Len.
        ''' </summary>
        ReadOnly Property Len2() As Double
            Get
                Return mI * mI + mJ * mJ
            End Get
        End Property

        ''' <summary>
        ''' Normalizes first, so a zero vector throws from Normalize; (-J, I) is the unit vector
        ''' turned 90 degrees counterclockwise. Example: (2, 0) becomes (1, 0) and then (0, 1).
        ''' </summary>
        Public Function PerpendicularVector() As Vector2D
            Dim lUnit As Vector2D = New Vector2D(mI, mJ)
            lUnit = lUnit.Normalize
            PerpendicularVector = New Vector2D(-lUnit.J, lUnit.I)
        End Function

        Public Overrides Function ToString() As String
            ' Prints up to six decimals without trailing zeros, with one space between components:
            ' (1.5, 2) gives "1.5 2".
            Return mI.ToString("0.######") & " " & mJ.ToString("0.######")
        End Function


        Public Function GetPolarAngle() As Double
            Dim lAngle = Math.Atan2(mJ, mI)
            ' Atan2 returns a value in (-π, π], so at most one addition of 2π brings it into [0,
            ' 2π); for example (0, -1) gives -π/2 and then 3π/2.
            While lAngle < 0
                lAngle += 2 * Math.PI
            End While
            Return lAngle
        End Function

    End Structure

    ''' <summary>
    ''' Arc in the XY plane, defined by centre, radius, start angle and signed span in radians, with
    ''' start, end and mid points cached from those values.
    ''' </summary>
    Public Class Arc

        Private mCentre As Point
        Private mRad As Double
        Private mStartAngle As Double
        Private mSpanAngle As Double
        Private mStartPoint As Point
        Private mEndPoint As Point
        Private mMidPoint As Point
        ''' <summary>
        ''' Set only by UpdateEntity; stays Nothing when the arc is built with createEntity False.
        ''' </summary>
        Private mArcEntity As PowershapeEntity = Nothing

        ReadOnly Property ArcEntity() As PowershapeEntity
            Get
                Return mArcEntity
            End Get

        End Property

        ReadOnly Property StartPoint() As Point
            Get
                Return mStartPoint
            End Get
        End Property

        ReadOnly Property EndPoint() As Point
            Get
                Return mEndPoint
            End Get
        End Property

        ReadOnly Property StartAngle() As Double
            Get
                Return mStartAngle
            End Get
        End Property

        ReadOnly Property SpanAngle() As Double
            Get
                Return mSpanAngle
            End Get
        End Property

        ''' <summary>
        ''' Full circle: a span of 2π puts the start and end at the same point at angle 0, and the
        ''' mid point at angle π.
        ''' </summary>
        Public Sub New(ByVal centre As Point, ByVal radius As Double, ByVal createEntity As Boolean)

            mCentre = centre
            mRad = radius
            mStartAngle = 0
            mSpanAngle = 2 * Math.PI
            mStartPoint = mCentre + New Vector(mStartAngle, mRad)
            mEndPoint = mCentre + New Vector(mStartAngle + mSpanAngle, mRad)
            mMidPoint = mCentre + New Vector(mStartAngle + mSpanAngle / 2, mRad)
            If createEntity Then UpdateEntity(True)
        End Sub
        Public Sub New(ByVal trimLine As Line, ByVal trimArc As Arc, ByVal radius As Double, ByVal solution As Integer, ByVal createEntity As Boolean)
            '
            ' This constructor forms an arc of given radius that joins the end of the trimLine with the 
            ' trimArc such that it ends tangentially to both.
            ' The 'solution' parameter defines the solution to be captured. Values from 0 to 3 are the two point homogeneous solutions that go through the
            ' end point of the line.  Values 4 to 7 define the heterogeneous solutions.
            '
            Dim solutions() As Point
            Try
                ' Any failure from the solver is replaced by a generic no-solution exception, and
                ' the original exception is dropped.
                solutions = GetFilletArcBetweenLineAndArc(trimLine, trimArc, radius)
            Catch ex As Exception
                Throw New Exception("No solution for fillet arc between line and arc.")
            End Try

            ' Checks the requested index only against the upper end of the returned solutions.
            If solution > solutions.Length - 1 Then Throw New Exception("Solution not found for fillet arc between line and arc.")

            ' The chosen solver result becomes the fillet centre; the two Select blocks below then
            ' place the tangent points around it.
            mCentre = solutions(solution)
            mRad = radius

            Dim startTangent, endTangent As Vector
            Dim startAngle, endAngle As Double

            'Calculate the centre and start points
            Select Case solution
                ' Tangent point with the line: the centre offset by the radius along the
                ' right-hand normal (J, -I) of the line direction. Solutions 1 and 4 use it as the
                ' end point; 0 and 5 use it as the start point.
                Case 0, 1, 4, 5
                    Dim normal As Vector = New Vector(trimLine.LineDirection.J, -trimLine.LineDirection.I, 0)
                    Dim unitNormal As Vector = normal.Normalize
                    Dim offset As Vector = radius * unitNormal
                    'Apply the offset to the end of the line
                    If solution = 1 Or solution = 4 Then
                        mEndPoint = mCentre + offset
                    Else
                        mStartPoint = mCentre + offset
                    End If
                Case 2, 3, 6, 7
                    ' The same offset along the left-hand normal (-J, I); solutions 2 and 7 use it
                    ' as the end point, 3 and 6 as the start point.
                    Dim normal As Vector = New Vector(-trimLine.LineDirection.J, trimLine.LineDirection.I, 0)
                    Dim unitNormal As Vector = normal.Normalize
                    Dim offset As Vector = radius * unitNormal
                    'Apply the offset to the end of the line
                    If solution = 2 Or solution = 7 Then
                        mEndPoint = mCentre + offset
                    Else
                        mStartPoint = mCentre + offset
                    End If
            End Select

            'Calculate the end point
            Select Case solution
                Case 4, 5, 6, 7
                    ' For solutions 4 to 7 the offset points away from trimArc's centre. Across
                    ' both blocks each solution fills the slot the line block left empty, e.g.
                    ' solution 5 takes its start from the line and its end from here.
                    Dim normal = mCentre - trimArc.mCentre
                    Dim unitNormal As Vector = normal.Normalize
                    Dim offset As Vector = radius * unitNormal
                    If solution = 5 Or solution = 6 Then
                        mEndPoint = mCentre + offset
                    Else
                        mStartPoint = mCentre + offset
                    End If
                Case 0, 1, 2, 3
                    ' For solutions 0 to 3 the offset points toward trimArc's centre; 0 and 3 set
                    ' the end point, 1 and 2 the start point. Reading trimArc.mCentre works
                    ' because private members are visible within the same class.
                    Dim normal = trimArc.mCentre - mCentre
                    Dim unitNormal As Vector = normal.Normalize
                    Dim offset As Vector = radius * unitNormal
                    If solution = 0 Or solution = 3 Then
                        mEndPoint = mCentre + offset
                    Else
                        mStartPoint = mCentre + offset
                    End If
            End Select

            ' Atan2 gives each tangent point's angle about the centre in (-π, π]; the start angle
            ' is stored without wrapping into [0, 2π).
            startTangent = (mStartPoint - mCentre).Normalize
            startAngle = Math.Atan2(startTangent.J, startTangent.I)

            endTangent = (mEndPoint - mCentre).Normalize
            endAngle = Math.Atan2(endTangent.J, endTangent.I)


            mStartAngle = startAngle
            ' GetAngularDifference works in degrees, so both angles are converted from radians and
            ' its result is converted back to radians.
            mSpanAngle = (Math.PI / 180) * GetAngularDifference((180 / Math.PI) * startAngle, (180 / Math.PI) * endAngle, True)

            ' Takes the mid point from the end of a Line drawn from the centre at the mid angle
            ' with the radius as its length, not from the Vector offset the other constructors
            ' use.
            mMidPoint = New Line(mCentre, mStartAngle + mSpanAngle / 2, mRad, False).EndPoint
            If createEntity Then UpdateEntity(True)
        End Sub

        ''' <summary>
        ''' General arc: angles are stored as given, so a negative span is kept and later makes
        ''' UpdateEntity pass False for the direction flag.
        ''' </summary>
        Public Sub New(ByVal centre As Point, ByVal radius As Double, ByVal startAngle As Double, ByVal span As Double, ByVal createEntity As Boolean)

            mCentre = centre
            mRad = radius
            mStartAngle = startAngle
            mSpanAngle = span
            mStartPoint = mCentre + New Vector(mStartAngle, mRad)
            mEndPoint = mCentre + New Vector(mStartAngle + mSpanAngle, mRad)
            mMidPoint = mCentre + New Vector(mStartAngle + mSpanAngle / 2, mRad)
            If createEntity Then UpdateEntity(True)
        End Sub

        ''' <summary>
        ''' Each call creates a new document arc from the start, centre and end points, with the
        ''' direction flag True only for a positive span, and replaces the stored ArcEntity
        ''' reference. With redraw set, the display is rebuilt for the new id.
        ''' </summary>
        Public Sub UpdateEntity(ByVal redraw As Boolean)
            'This type of circular arc is always in the XY plane
            Dim entityId = PowerSHAPEOLE.DOC_Create2DArc(mStartPoint, mCentre, mEndPoint, mSpanAngle > 0)
            mArcEntity = New PowershapeEntity(entityId)
            If redraw Then PowerSHAPEOLE.RebuildDisplay(entityId)
        End Sub

        Property Centre() As Point
            Get
                Return mCentre
            End Get
            Set(ByVal value As Point)
                ' Moving all three cached points by the same offset keeps radius and angles
                ' unchanged; ArcEntity is not updated.
                Dim offset As Vector = value - mCentre
                mCentre = value
                mStartPoint = mStartPoint + offset
                mEndPoint = mEndPoint + offset
                mMidPoint = mMidPoint + offset
            End Set
        End Property

        Property Radius() As Double
            Get
                Return mRad
            End Get
            Set(ByVal value As Double)
                ' Recomputes the cached points from the stored angles, so the arc scales about its
                ' centre; ArcEntity is again left as it was.
                mRad = value
                mStartPoint = mCentre + New Vector(mStartAngle, mRad)
                mEndPoint = mCentre + New Vector(mStartAngle + mSpanAngle, mRad)
                mMidPoint = mCentre + New Vector(mStartAngle + mSpanAngle / 2, mRad)
            End Set
        End Property

    End Class


    Public Structure Block
        Private mLeftFrontCornerPoint As Point
        Private mLength As Double
        Private mWidth As Double
        Private mHeight As Double
        Private mLowerBound As Point
        Private mUpperBound As Point

        ReadOnly Property LowerBound() As Point
            Get
                Return mLowerBound
            End Get
        End Property

        ReadOnly Property UpperBound() As Point
            Get
                Return mUpperBound
            End Get
        End Property
    End Structure

    <Serializable()> Public Class BoundingBox
        'A class defining an axially aligned box giving the ranges of values of x, y and z in an
        'entity.  Used to test quickly if two volumes of entities could possibly intersect.
        Private mMinBound As Point
        Private mMaxBound As Point

        ''' <summary>
        ''' Limits are stored as given with no ordering check, so swapped arguments give negative
        ''' results from XSize, YSize and ZSize.
        ''' </summary>
        Public Sub New(ByVal minX As Double, ByVal minY As Double, ByVal minZ As Double, ByVal maxX As Double, ByVal maxY As Double, ByVal maxZ As Double)
            mMinBound = New Point(minX, minY, minZ)
            mMaxBound = New Point(maxX, maxY, maxZ)
        End Sub

        Property MinX() As Double
            Get
                MinX = mMinBound.X
            End Get
            Set(ByVal Value As Double)
                ' Each setter changes one limit on its own, and nothing reorders min and max
                ' afterwards.
                mMinBound.X = Value

            End Set

        End Property

        Property MinY() As Double
            Get
                MinY = mMinBound.Y
            End Get
            Set(ByVal Value As Double)
                mMinBound.Y = Value
            End Set

        End Property

        Property MinZ() As Double
            Get
                MinZ = mMinBound.Z
            End Get
            Set(ByVal Value As Double)
                mMinBound.Z = Value
            End Set

        End Property

        Property MaxX() As Double
            Get
                MaxX = mMaxBound.X
            End Get
            Set(ByVal Value As Double)
                mMaxBound.X = Value
            End Set

        End Property

        Property MaxY() As Double
            Get
                MaxY = mMaxBound.Y
            End Get
            Set(ByVal Value As Double)
                mMaxBound.Y = Value

            End Set

        End Property

        Property MaxZ() As Double
            Get
                MaxZ = mMaxBound.Z
            End Get
            Set(ByVal Value As Double)
                mMaxBound.Z = Value
            End Set

        End Property

        ReadOnly Property XSize() As Double
            Get
                ' Extent along X is max minus min; a range from 1 to 4 gives 3.
                XSize = mMaxBound.X - mMinBound.X

            End Get

        End Property

        ReadOnly Property YSize() As Double
            Get
                YSize = mMaxBound.Y - mMinBound.Y
            End Get

        End Property

        ReadOnly Property ZSize() As Double
            Get
                ZSize = mMaxBound.Z - mMinBound.Z
            End Get

        End Property

        ReadOnly Property VolumeCentre() As Point
            Get
                ' Adds half the diagonal to the minimum corner: min (0, 0, 0) and max (4, 2, 6)
                ' give (2, 1, 3).
                VolumeCentre = mMinBound + (mMaxBound - mMinBound) / 2
            End Get

        End Property
    End Class

End Namespace
