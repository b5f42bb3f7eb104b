''' <summary>
''' Holds one 3D point or vector. Most operations return new instances; ConvertToUnitVector and
''' TransformFromWkpl change the objects they are called on or given.
''' </summary>
Public Class clsPoint3D
  Private mX, mY, mZ As Double

  Private Const EPS As Double = 0.000001
  Private Const RAD_TO_DEG As Double = 180 / Math.PI

  Public Sub New()
    Me.X = 0.0#
    Me.Y = 0.0#
    Me.Z = 0.0#
  End Sub

  Public Sub New(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double)
    mX = pX
    mY = pY
    mZ = pZ
  End Sub

  Public Sub New(ByVal ObjectInfo As String)
    Try
      ' Create a 3-d point from the object info string
      Dim Temp As Object = clsPowerSHAPEOLE.Evaluate(ObjectInfo)
      ' Any failure, such as a bad string or fewer than three elements, falls to the Catch and
      ' leaves the point at the origin.
      Me.X = Temp(0)
      Me.Y = Temp(1)
      Me.Z = Temp(2)
    Catch
      Me.X = 0
      Me.Y = 0
      Me.Z = 0
    End Try

  End Sub

  Public Sub New(ByVal Entity As clsEntityType, ByVal ObjectInfo As String)
    ' Goes through the string constructor, so a failed evaluation also gives the origin.
    Dim T As clsPoint3D = New clsPoint3D(Entity.ObjectInfoString(ObjectInfo))
    mX = T.X : mY = T.Y : mZ = T.Z
  End Sub

  Public Property X() As Double
    Get
      Return mX
    End Get
    Set(ByVal Value As Double)
      mX = Value
    End Set
  End Property

  Public Property Y() As Double
    Get
      Return mY
    End Get
    Set(ByVal Value As Double)
      mY = Value
    End Set
  End Property

  Public Property Z() As Double
    Get
      Return mZ
    End Get
    Set(ByVal Value As Double)
      mZ = Value
    End Set
  End Property

  ''' <summary>
  ''' Works in the XY plane only and ignores Z. Angle is in degrees and ends in the range 0 to below
  ''' 360.
  ''' </summary>
  Public Sub GetPolar(ByRef Radius As Double, ByRef Angle As Double)
    ' Get polar coordinates for point
    Dim tX, tY As Double

    tX = Me.X : tY = Me.Y
    Radius = Math.Sqrt(tX * tX + tY * tY)

    ' X within EPS of zero counts as lying on the Y axis, which avoids dividing by a near-zero X.
    ' The origin gives radius 0 and angle 0.
    If Math.Abs(tX) < EPS Then
      If tY > 0 Then
        Angle = 90
      ElseIf tY < 0 Then
        Angle = 270
      Else
        Angle = 0
      End If
    Else
      ' Get the angle between the XAxis and this point(r,M)
      If tX > 0 Then
        ' Atan gives -90..90 here, and negatives are wrapped below. Example: (1,-1) gives -45,
        ' then 315.
        Angle = RAD_TO_DEG * Math.Atan(tY / tX)
      ElseIf tX < 0 Then
        If tY >= 0 Then
          ' Atan is in (-90,0] here. Example: (-1,1) gives -45 + 180 = 135.
          Angle = RAD_TO_DEG * Math.Atan(tY / tX) + 180
        ElseIf tY < 0 Then
          ' Atan is in (0,90) here, so the result is below -90 and gets +360 below. Example:
          ' (-1,-1) gives 45 - 180 = -135, then 225.
          Angle = RAD_TO_DEG * Math.Atan(tY / tX) - 180
        End If
      End If

      ' Get a positive always
      If Angle < 0 Then
        Angle = Angle + 360
      End If
    End If
  End Sub

  Public Function SerialisedString( _
          Optional ByVal Absolute As Boolean = False, _
          Optional ByVal Separator As String = " ", _
          Optional ByVal DecimalPlaces As Integer = 6) As String
    Dim tString As String
    Dim FormatStr As String = "0." & StrDup(DecimalPlaces, "#")

    ' Components are joined with "*" first, so the comma-to-dot swap happens before Separator is
    ' inserted. A Separator of "," therefore survives.
    If Absolute Then
      tString = "ABS " & X.ToString(FormatStr) & "*" & Y.ToString(FormatStr) & "*" & Z.ToString(FormatStr)
    Else
      tString = X.ToString(FormatStr) & "*" & Y.ToString(FormatStr) & "*" & Z.ToString(FormatStr)
    End If

    ' Fix culture info separator
    tString = tString.Replace(",", ".")
    ' Replace the default x-y-z separator "*" with the desired one
    tString = tString.Replace("*", Separator)
    Return tString
  End Function

  Public Function Copy() As clsPoint3D
    ' Return a new instance of this class
    Dim ReturnValue As clsPoint3D = New clsPoint3D(mX, mY, mZ)
    Return ReturnValue
  End Function

  ''' <summary>
  ''' Each component is rounded to 6 decimal places and the result is a boxed Double() of length 3.
  ''' </summary>
  Public Function PowerSHAPEVariantObject() As Object
    ' Return an array of three doubles as a COM-visible variant
    Dim ReturnValue() As Double = {Math.Round(Me.X, 6), Math.Round(Me.Y, 6), Math.Round(Me.Z, 6)}
    Return ReturnValue
  End Function

  Public Function ConvertToUnitVector() As Boolean
    ' Convert this vector to a unit vector. This will return true for success,
    ' false otherwise (e.g. this is a zero vector).
    Try
      Dim Magnitude As Double = Math.Sqrt(X * X + Y * Y + Z * Z)

      ' On failure the vector is set to (0,0,0) and False is returned. Callers that ignore the
      ' result get a zero vector, not the original.
      If Magnitude < EPS Then
        Throw New Exception("Zero vector")
      End If

      X = X / Magnitude
      Y = Y / Magnitude
      Z = Z / Magnitude
      Return True
    Catch
      Me.X = 0.0#
      Me.Y = 0.0#
      Me.Z = 0.0#
      Return False
    End Try
  End Function

  Public Function VectorAddition(ByVal Vector As clsPoint3D) As clsPoint3D
    ' Returns the sum of this vector and the specified vector
    Dim NewVector As New clsPoint3D(Me.mX + Vector.mX, Me.mY + Vector.mY, Me.mZ + Vector.mZ)
    Return NewVector
  End Function

  Public Function VectorSubtraction(ByVal Vector As clsPoint3D) As clsPoint3D
    ' Returns the difference of this vector and the specified vector
    Dim NewVector As New clsPoint3D(Me.mX - Vector.mX, Me.mY - Vector.mY, Me.mZ - Vector.mZ)
    Return NewVector
  End Function

  Public Function VectorMagnitude() As Double
    Return VectorMagnitude(Me)
  End Function

  Public Shared Function VectorMagnitude(ByVal Vector As clsPoint3D) As Double
    ' Returns the magnitude of the specified vector
    Dim Magnitude As Double = Math.Sqrt(Vector.X * Vector.X + Vector.Y * Vector.Y + Vector.Z * Vector.Z)
    Return Magnitude
  End Function


  Public Shared Function VectorAddition(ByVal Vector1 As clsPoint3D, ByVal Vector2 As clsPoint3D) As clsPoint3D
    ' Returns the sum of the two specified vectors
    Dim NewVector As New clsPoint3D(Vector1.mX + Vector2.mX, Vector1.mY + Vector2.mY, Vector1.mZ + Vector2.mZ)
    Return NewVector
  End Function

  Public Shared Function VectorSubtraction(ByVal Vector1 As clsPoint3D, ByVal Vector2 As clsPoint3D) As clsPoint3D
    ' Returns the difference of the two specified vector (Vector1-Vector2)
    Dim NewVector As New clsPoint3D(Vector1.X - Vector2.X, Vector1.Y - Vector2.Y, Vector1.Z - Vector2.Z)
    Return NewVector
  End Function

  Public Shared Function ScalarVector(ByVal Vector As clsPoint3D, ByVal Scalar As Double) As clsPoint3D
    ' Scalar multiplication of vector
    Return New clsPoint3D(Vector.X * Scalar, Vector.Y * Scalar, Vector.Z * Scalar)
  End Function

  Public Function ScalarVector(ByVal Scalar As Double) As clsPoint3D
    ' Scalar multiplication of vector
    Return ScalarVector(Me, Scalar)
  End Function

  ''' <summary>
  ''' Order matters: V1 x V2 = -(V2 x V1). Example: (1,0,0) x (0,1,0) = (0,0,1).
  ''' </summary>
  Public Shared Function VectorCrossProduct(ByVal Vector1 As clsPoint3D, ByVal Vector2 As clsPoint3D) As clsPoint3D
    ' Returns the cross product of the first vector with the second vector.
    ' V1 x V2 = (y1*z2-y2*z1, z1*x2-z2*x1, x1*y2-x2*y1)
    Dim X1 As Double = Vector1.X
    Dim Y1 As Double = Vector1.Y
    Dim Z1 As Double = Vector1.Z
    Dim X2 As Double = Vector2.X
    Dim Y2 As Double = Vector2.Y
    Dim Z2 As Double = Vector2.Z

    Dim xComponent As Double = Y1 * Z2 - Y2 * Z1
    Dim yComponent As Double = Z1 * X2 - Z2 * X1
    Dim zComponent As Double = X1 * Y2 - X2 * Y1

    Return New clsPoint3D(xComponent, yComponent, zComponent)
  End Function

  Public Function VectorCrossProduct(ByVal Vector As clsPoint3D) As clsPoint3D
    ' Returns the cross product of this vector and the specified vector
    Return VectorCrossProduct(Me, Vector)
  End Function

  Public Shared Function DotProduct(ByVal Vector1 As clsPoint3D, ByVal Vector2 As clsPoint3D) As Double
    ' Returns the dot product of the first vector with the second vector.
    ' V1 . V2 = x1*x2 + y1*y2 + z1*z2
    Dim ReturnValue As Double = (Vector1.X * Vector2.X) + (Vector1.Y * Vector2.Y) + (Vector1.Z * Vector2.Z)
    Return ReturnValue
  End Function

  Public Function DotProduct(ByVal Vector As clsPoint3D) As Double
    ' Returns the dot product of this vector with the specified vector
    Return DotProduct(Me, Vector)
  End Function

  Public Sub GetXYVectors( _
      ByRef XAxis As clsPoint3D, _
      ByRef YAxis As clsPoint3D)
    ' Get the X and Y direction vectors for this point, assuming it is a Z-axis vector
    GetXYVectors(Me, XAxis, YAxis)
  End Sub

  Public Shared Sub GetXYVectors( _
      ByVal ZAxis As clsPoint3D, _
      ByRef XAxis As clsPoint3D, _
      ByRef YAxis As clsPoint3D)
    ' Get the X and Y direction vectors for the specified Z-axis vector
    Dim lAxis_Z As clsPoint3D = ZAxis.Copy
    ' Works on a copy so the caller's Z vector is not normalised.
    lAxis_Z.ConvertToUnitVector()

    Dim lAxis_X, lAxis_Y As clsPoint3D

    ' Calculate X-Direction vector
    If Math.Abs(lAxis_Z.Z) >= Math.Abs(lAxis_Z.X) And _
      Math.Abs(lAxis_Z.Z) >= Math.Abs(lAxis_Z.Y) Then
      '========================================
      ' Z component is dominant
      '========================================
      lAxis_X = New clsPoint3D(1.0#, 0.0#, (-lAxis_Z.Y / lAxis_Z.Z))
    ElseIf Math.Abs(lAxis_Z.Y) >= Math.Abs(lAxis_Z.X) And _
      Math.Abs(lAxis_Z.Y) >= Math.Abs(lAxis_Z.Z) Then
      '========================================
      ' Y component is dominant
      '========================================
      lAxis_X = New clsPoint3D(1.0#, (-lAxis_Z.Z / lAxis_Z.Y), 0.0#)
    ElseIf lAxis_Z.X <> 0 Then
      '========================================
      ' X component is dominant
      '========================================
      lAxis_X = New clsPoint3D((-lAxis_Z.Z / lAxis_Z.X), 0.0#, 1.0#)
    End If
    lAxis_X.ConvertToUnitVector()

    ' Y is perpendicular to both Z and the first X candidate.
    lAxis_Y = VectorCrossProduct(lAxis_Z, lAxis_X)
    lAxis_Y.ConvertToUnitVector()

    ' Recomputing X as Y x Z makes it exactly perpendicular to Z, even where the first candidate
    ' was not. Because Y and Z are unit and perpendicular, X is already unit length. X, Y, Z form
    ' a right-handed set.
    lAxis_X = VectorCrossProduct(lAxis_Y, lAxis_Z)

    XAxis = lAxis_X.Copy
    YAxis = lAxis_Y.Copy
  End Sub

  ''' <summary>
  ''' The caller's three axis objects are normalised in place. IsPoint False treats Point as a
  ''' direction, so no origin is added. Example: origin (10,0,0), X=(0,1,0), Y=(-1,0,0), Z=(0,0,1),
  ''' point (1,0,0) gives (10,1,0).
  ''' </summary>
  Public Shared Function TransformFromWkpl( _
      ByVal Point As clsPoint3D, _
      ByVal IsPoint As Boolean, _
      ByVal Origin As clsPoint3D, _
      ByVal XAxis As clsPoint3D, ByVal YAxis As clsPoint3D, ByVal ZAxis As clsPoint3D) As clsPoint3D
    ' Transform from the wkpl coordinate system into the world coordinate system.
    ' The wkpl coordinate system is defined by its origin and X, Y and Z axes.
    XAxis.ConvertToUnitVector()
    YAxis.ConvertToUnitVector()
    ZAxis.ConvertToUnitVector()

    Dim WorldPoint As New clsPoint3D

    ' ############################################################
    ' Poor Man's Matrix Transformation
    WorldPoint.X = Point.X * XAxis.X + Point.Y * YAxis.X + Point.Z * ZAxis.X
    WorldPoint.Y = Point.X * XAxis.Y + Point.Y * YAxis.Y + Point.Z * ZAxis.Y
    WorldPoint.Z = Point.X * XAxis.Z + Point.Y * YAxis.Z + Point.Z * ZAxis.Z
    ' ############################################################

    If IsPoint Then
      WorldPoint.X += Origin.X
      WorldPoint.Y += Origin.Y
      WorldPoint.Z += Origin.Z
    End If

    Return WorldPoint
  End Function

  Public Function TransformFromWkpl( _
      ByVal IsPoint As Boolean, _
      ByVal Origin As clsPoint3D, _
      ByVal XAxis As clsPoint3D, ByVal YAxis As clsPoint3D, ByVal ZAxis As clsPoint3D) As clsPoint3D
    ' Transform from the wkpl coordinate system into the world coordinate system.
    ' This is simply a wrapper for the shared function above.
    Return TransformFromWkpl(Me, IsPoint, Origin, XAxis, YAxis, ZAxis)
  End Function

  ''' <summary>
  ''' Axes are not normalised here, so they must be unit length and mutually perpendicular for this
  ''' to undo TransformFromWkpl. With the example above, (10,1,0) returns to (1,0,0).
  ''' </summary>
  Public Shared Function TransformToWkpl( _
   ByVal Point As clsPoint3D, _
   ByVal IsPoint As Boolean, _
   ByVal Origin As clsPoint3D, _
   ByVal XAxis As clsPoint3D, ByVal YAxis As clsPoint3D, ByVal ZAxis As clsPoint3D) As clsPoint3D
    ' Transform from the world coordinate system into the wkpl coordinate system.
    ' The wkpl coordinate system is defined by its origin and X, Y and Z axes.
    Dim XPoint, WorldPoint As clsPoint3D

    If IsPoint Then
      WorldPoint = VectorSubtraction(Point, Origin)
    Else
      WorldPoint = Point.Copy
    End If

    XPoint = New clsPoint3D
    XPoint.X = DotProduct(WorldPoint, XAxis)
    XPoint.Y = DotProduct(WorldPoint, YAxis)
    XPoint.Z = DotProduct(WorldPoint, ZAxis)

    Return XPoint
  End Function

  Public Function TransformToWkpl( _
      ByVal IsPoint As Boolean, _
      ByVal Origin As clsPoint3D, _
      ByVal XAxis As clsPoint3D, _
      ByVal YAxis As clsPoint3D, _
      ByVal ZAxis As clsPoint3D) As clsPoint3D
    Return TransformToWkpl(Me, IsPoint, Origin, XAxis, YAxis, ZAxis)
  End Function

  ''' <summary>
  ''' Coincident or collinear points give a zero cross product, so the result is (0,0,0). A normal
  ''' with Z exactly 0 is not flipped, so its sign depends on point order.
  ''' </summary>
  Public Shared Function ZAxisNormalFrom3Points( _
      ByVal P1 As clsPoint3D, ByVal P2 As clsPoint3D, ByVal P3 As clsPoint3D) As clsPoint3D
    ' Returns the normal to the plane of the three specified points in the positive Z direction
    Dim X1 As clsPoint3D = VectorSubtraction(P1, P2)
    X1.ConvertToUnitVector()
    Dim X3 As clsPoint3D = VectorSubtraction(P1, P3)
    X3.ConvertToUnitVector()

    Dim Axis_Z As clsPoint3D = VectorCrossProduct(X1, X3)
    Axis_Z.ConvertToUnitVector()
    ' Change the sign of the normal if necessary
    If Axis_Z.Z < 0 Then
      Axis_Z.X = -Axis_Z.X
      Axis_Z.Y = -Axis_Z.Y
      Axis_Z.Z = -Axis_Z.Z
    End If

    Return Axis_Z
  End Function

  Public Shared Function DistanceBetweenPoints(ByVal Point1 As clsPoint3D, ByVal Point2 As clsPoint3D) As Double
    ' Find the distance between the two specified points
    Dim X12, Y12, Z12, Distance As Double
    Dim Point3 As clsPoint3D = New clsPoint3D
    X12 = Point1.X - Point2.X
    Y12 = Point1.Y - Point2.Y
    Z12 = Point1.Z - Point2.Z
    Distance = Math.Sqrt(X12 * X12 + Y12 * Y12 + Z12 * Z12)
    Return Distance
  End Function

  Public Function DistanceBetweenPoints(ByVal Point As clsPoint3D) As Double
    ' Returns the distance between this point and the specified point
    Return DistanceBetweenPoints(Me, Point)
  End Function

  ''' <summary>
  ''' Computes P1 + 0.5*(P2-P1). Neither ByRef argument is reassigned.
  ''' </summary>
  Public Shared Function MidPoint(ByRef Point1 As clsPoint3D, ByRef Point2 As clsPoint3D) As clsPoint3D
    ' Returns the mid point of the specified points
    Return VectorAddition(Point1, ScalarVector(VectorSubtraction(Point2, Point1), 0.5))
  End Function

  Public Function MidPoint(ByVal Point As clsPoint3D) As clsPoint3D
    ' Returns the mid point of this point and the specified point
    Return MidPoint(Me, Point)
  End Function

End Class
