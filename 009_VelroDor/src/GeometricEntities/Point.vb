Namespace GeometricEntities
''' <summary>
''' A value type, so assignment and return make copies.
''' </summary>
<Serializable()> Public Structure Point
    Private pX As Double, pY As Double, pZ As Double
    ''' <summary>
    ''' Invalid is not read by the operators or by equality, and points built with New(x, y, z)
    ''' start with it False.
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
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        pX = x : pY = y : pZ = z : mInvalid = False
    End Sub
    ''' <summary>
    ''' 2D constructor
    ''' </summary>
    Public Sub New(ByVal angle As Double, ByVal radius As Double)
        pX = radius * Math.Cos(angle)
        pY = radius * Math.Sin(angle)
        pZ = 0
    End Sub

    Public Property X() As Double
        Get
            Return pX
        End Get
        Set(ByVal value As Double)
            pX = value
        End Set
    End Property
    Public Property Y() As Double
        Get
            Return pY
        End Get
        Set(ByVal value As Double)
            pY = value
        End Set
    End Property
    Public Property Z() As Double
        Get
            Return pZ
        End Get
        Set(ByVal value As Double)
            pZ = value
        End Set
    End Property

    Shared Operator +(ByVal P1 As Point, ByVal V1 As Vector) As Point
        Return New Point(P1.X + V1.I, P1.Y + V1.J, P1.Z + V1.K)
    End Operator
    Shared Operator -(ByVal P1 As Point, ByVal P2 As Point) As Vector
        Return New Vector(P1.X - P2.X, P1.Y - P2.Y, P1.Z - P2.Z)
    End Operator
    Shared Operator -(ByVal P1 As Point, ByVal V1 As Vector) As Point
        Return New Point(P1.X - V1.I, P1.Y - V1.J, P1.Z - V1.K)
    End Operator
    Shared Operator *(ByVal P1 As Point, ByVal Scalar As Double) As Point
        Return New Point(P1.X * Scalar, P1.Y * Scalar, P1.Z * Scalar)
    End Operator
    Shared Operator *(ByVal Scalar As Double, ByVal P1 As Point) As Point
        Return New Point(P1.X * Scalar, P1.Y * Scalar, P1.Z * Scalar)
    End Operator

    Shared Operator <>(ByVal P1 As Point, ByVal P2 As Point) As Boolean
        Return Not (P1 = P2)
    End Operator
    ''' <summary>
    ''' Exact comparison with no tolerance, so a point with X = 0.1 + 0.2 is not equal to one with X
    ''' = 0.3.
    ''' </summary>
    Shared Operator =(ByVal P1 As Point, ByVal P2 As Point) As Boolean
        If P1.X <> P2.X Then Return False
        If P1.Y <> P2.Y Then Return False
        If P1.Z <> P2.Z Then Return False
        Return True
    End Operator
    Shared Function MidPoint(ByVal p1 As Point, ByVal p2 As Point) As Point
        ' For example, (0, 0, 0) and (2, 4, 6) give (1, 2, 3).
        Return p1 + (p2 - p1) / 2.0
    End Function

    Shared Widening Operator CType(ByVal p As Point2D) As Point
        'Use this for possible future expansion to 2D files
        ' Invalid is carried over, so a failed 2D result (such as no intersection) stays invalid.
        Return New Point(p.X, p.Y, 0) With {.Invalid = p.Invalid}
    End Operator

#Region " Output to Powershape "
    Public Overrides Function ToString() As String
        ' Up to six decimals with trailing zeros dropped, e.g. (1.5, 0, -2.1234567) gives "ABS 1.5
        ' 0 -2.123457". Formatting uses the invariant culture, so the decimal separator is always
        ' a point.
        Return "ABS " & pX.ToString("0.######", System.Globalization.CultureInfo.InvariantCulture) & " " & pY.ToString("0.######", System.Globalization.CultureInfo.InvariantCulture) & " " & pZ.ToString("0.######", System.Globalization.CultureInfo.InvariantCulture)
    End Function
    Public Function ToStringRelative() As String
        Return pX.ToString("0.######", System.Globalization.CultureInfo.InvariantCulture) & " " & pY.ToString("0.######", System.Globalization.CultureInfo.InvariantCulture) & " " & pZ.ToString("0.######", System.Globalization.CultureInfo.InvariantCulture)
    End Function
#End Region

#Region " Transformations "
    ''' <summary>
    ''' This inverts TransformToWorkplane when the axes are unit length and mutually perpendicular.
    ''' For example, with origin (10, 0, 0), xAxis (0, 1, 0), yAxis (-1, 0, 0) and zAxis (0, 0, 1),
    ''' the point (1, 0, 0) maps to (10, 1, 0).
    ''' </summary>
    Public Function TransformFromWorkplane(ByVal origin As Point, ByVal xAxis As Vector, ByVal yAxis As Vector, ByVal zAxis As Vector) As Point
        'Transforms a point from a workplane (of the specified origin and axes) into the Global Coordinate System
        'Returns the point transformed in the Global Coordinate System and its value is expressed w.r.t. to the origin of GCS
        Dim tmpPoint As New Point
        tmpPoint.X = Me.pX * xAxis.I + Me.pY * yAxis.I + Me.pZ * zAxis.I
        tmpPoint.Y = Me.pX * xAxis.J + Me.pY * yAxis.J + Me.pZ * zAxis.J
        tmpPoint.Z = Me.pX * xAxis.K + Me.pY * yAxis.K + Me.pZ * zAxis.K
        tmpPoint.X += origin.X
        tmpPoint.Y += origin.Y
        tmpPoint.Z += origin.Z
        Return tmpPoint
    End Function
    Public Function TransformToWorkplane(ByVal origin As Point, ByVal xAxis As Vector, ByVal yAxis As Vector, ByVal zAxis As Vector) As Point
        'Transforms a point from the Global Coordinate System into the specified workplane, which origin is expressed w.r.t. the origin of GCS 
        'Returns the point transformed in the workplane and its value is expressed w.r.t. the origin of the workplane
        Dim vbasic As Vector = (Me - origin)
        ' Each coordinate is the projection of the offset from origin onto one axis, so non-unit
        ' axes scale the result.
        Return New Point With {.X = vbasic * xAxis, .Y = vbasic * yAxis, .Z = vbasic * zAxis}
    End Function
#End Region

#Region " Rotation "
    ''' <summary>
    ''' The axis passes through the global origin, not through this point. It is normalised first,
    ''' so its length does not affect the angle.
    ''' </summary>
    Public Function RotateAboutAxis(ByVal axis As Vector, ByVal angleRadians As Double) As Point
        ' Based on Euler-Rodrigues formula
        ' Shows significant speed increase over OpenGL rotate, but need to jet a good performance
        ' baseline to compare rotate algorithms against

        Dim InputVector As New Vector(Me.X, Me.Y, Me.Z)
        ' normalize axis
        axis = axis.Normalize
        ' calculate parallel component
        Dim ParallelComponent As Vector
        ' calculate perpendicular component
        Dim PerpendicularComponent As Vector
        ' calculate perpendicular cross component
        Dim PerpendicularCrossComponent As Vector
        ' OUTPUT:
        Dim ReturnVector As Vector

        ' scalar multiple (P.A)
        Dim ScalarMultiple As Double = InputVector * axis
        ' Parallel component is scalar multiple multiplied by axis
        Dim ConstI As Vector = axis * ScalarMultiple
        ' perpendicular component is vector minus the parallel component
        Dim PerpV As Vector = InputVector - ConstI
        ' Perperndicular multiplied by cosine angle
        ' multiply vector by cosine theta
        Dim ConstII As Vector = PerpV * Math.Cos(angleRadians)
        ' set perpendicular component value
        ' get crossproduct of axis and input vector
        Dim ConstIII As Vector = (axis ^ PerpV)
        ' Perpendicular cross component is equal to the cross product of axis 
        ' and input vector multiplied by sine theta
        PerpendicularCrossComponent = ConstIII * Math.Sin(angleRadians)

        ' add components together
        ReturnVector = ConstI + ConstII
        ReturnVector += PerpendicularCrossComponent
        Return New Point(ReturnVector.I, ReturnVector.J, ReturnVector.K)
    End Function
    ''' <summary>
    ''' Rotates in the XY plane about a vertical line through rotatePoint. Its Z is ignored and this
    ''' point's Z is kept. For example, rotatePoint (1, 1, 0) with angle Pi / 2 takes (2, 1, 5) to
    ''' about (1, 2, 5).
    ''' </summary>
    Public Function RotateAboutPoint(ByVal rotatePoint As Point, ByVal angleRadians As Double) As Point
        Dim cosTheta As Double = Math.Cos(angleRadians)
        Dim sinTheta As Double = Math.Sin(angleRadians)
        Dim tmpX As Double = Me.pX - rotatePoint.X
        Dim tmpY As Double = Me.pY - rotatePoint.Y
        Dim newX As Double = tmpX * cosTheta - tmpY * sinTheta
        Dim newY As Double = tmpX * sinTheta + tmpY * cosTheta
        Return New Point(newX + rotatePoint.X, newY + rotatePoint.Y, Me.pZ)
    End Function
#End Region

End Structure
End Namespace
