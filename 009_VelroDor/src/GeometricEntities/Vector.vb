' A three-component value type with operators for adding, subtracting, scaling, dot product
' (Vector * Vector returns a Double) and cross product (^). Normalize throws on a zero vector, so
' AngleBetween, PerpendicularVector and GetXYVectors fail the same way on zero input. GetXYVectors
' builds an orthonormal frame around this vector, and the two Transform functions convert
' components between such a frame and world axes.
Namespace GeometricEntities
    Public Structure Vector
#Region "Privates"
        Private mI As Double
        Private mJ As Double
        Private mK As Double
        ''' <summary>
        ''' Only the three-value constructor and the Invalid property assign this, and no operator
        ''' or comparison here reads it.
        ''' </summary>
        Private mInvalid As Boolean
#End Region 'Privates

#Region "Publics"
        Public Property Invalid() As Boolean
            Get
                Invalid = mInvalid
            End Get
            Set(ByVal Value As Boolean)
                mInvalid = Value
            End Set
        End Property
#End Region 'Publics

#Region "New"
        Public Sub New(ByVal i As Double, ByVal j As Double, ByVal k As Double)
            mI = i
            mJ = j
            mK = k
            mInvalid = False
        End Sub

        ''' <summary>
        ''' The angle is in radians and lies in the XY plane. For example, angle π/2 with radius 2
        ''' gives roughly (0,2,0).
        ''' </summary>
        Public Sub New(ByVal angle As Double, ByVal radius As Double)
            mI = radius * System.Math.Cos(angle)
            mJ = radius * System.Math.Sin(angle)
            mK = 0
        End Sub

#End Region 'New

#Region "Properties"
        Public Property I() As Double
            Get
                I = mI
            End Get
            Set(ByVal Value As Double)
                mI = Value
            End Set
        End Property

        Public Property J() As Double
            Get
                J = mJ
            End Get
            Set(ByVal Value As Double)
                mJ = Value
            End Set
        End Property

        Public Property K() As Double
            Get
                K = mK
            End Get
            Set(ByVal Value As Double)
                mK = Value
            End Set
        End Property
#End Region 'Properties

#Region "Methods"
#Region "Procedures"
        Public Function Normalize() As Vector
            Dim lLen2 As Double

            lLen2 = mI * mI + mJ * mJ + mK * mK

            ' Only an exactly zero squared length is rejected, so tiny vectors still normalize.
            ' Any exception inside is replaced by one carrying the same message.
            Try
                If lLen2 = 0 Then
                    Throw New System.Exception("Zero length vector cannot be converted to unit vector.")
                End If
                Dim lLen As Double = Math.Sqrt(lLen2)
                Return New Vector(mI / lLen, mJ / lLen, mK / lLen)
            Catch ex As System.Exception
                Throw New System.Exception("Zero length vector cannot be converted to unit vector.")
            End Try

        End Function
#End Region 'Procedures

#Region "Operators"
#Region "Addition And Subtraction"
        Public Shared Operator +(ByVal V1 As Vector, ByVal V2 As Vector) As Vector
            Return (New Vector(V1.I + V2.I, V1.J + V2.J, V1.K + V2.K))
        End Operator

        Public Shared Operator -(ByVal V1 As Vector, ByVal V2 As Vector) As Vector
            Return (New Vector(V1.I - V2.I, V1.J - V2.J, V1.K - V2.K))
        End Operator
#End Region 'Addition And Subtraction

#Region "Multiplication And Division"
        Public Shared Operator *(ByVal Vector As Vector, ByVal c As Double) As Vector
            Return (New Vector(Vector.I * c, Vector.J * c, Vector.K * c))
        End Operator

        Public Shared Operator *(ByVal c As Double, ByVal Vector As Vector) As Vector
            Return (New Vector(Vector.I * c, Vector.J * c, Vector.K * c))
        End Operator

        Public Shared Operator /(ByVal Vector As Vector, ByVal c As Double) As Vector
            Return (New Vector(Vector.I / c, Vector.J / c, Vector.K / c))
        End Operator

        Public Shared Operator *(ByVal V1 As Vector, ByVal V2 As Vector) As Double
            Return (V1.I * V2.I + V1.J * V2.J + V1.K * V2.K)
        End Operator

        ''' <summary>
        ''' This is the cross product. In VB, ^ binds tighter than * and +, so a + b ^ c means a +
        ''' (b ^ c).
        ''' </summary>
        Public Shared Operator ^(ByVal V1 As Vector, ByVal V2 As Vector) As Vector
            Dim i1 As Double = V1.I
            Dim j1 As Double = V1.J
            Dim k1 As Double = V1.K
            Dim i2 As Double = V2.I
            Dim j2 As Double = V2.J
            Dim k2 As Double = V2.K

            Dim i3 As Double = j1 * k2 - j2 * k1
            Dim j3 As Double = k1 * i2 - k2 * i1
            Dim k3 As Double = i1 * j2 - i2 * j1

            Return (New Vector(i3, j3, k3))
        End Operator

#End Region 'Multiplication And Division

#Region "Logical Tests"
        Public Shared Operator <>(ByVal V1 As Vector, ByVal V2 As Vector) As Boolean
            Return Not V1 = V2
        End Operator

        ''' <summary>
        ''' Components are compared exactly, with no tolerance, and Invalid is ignored.
        ''' </summary>
        Public Shared Operator =(ByVal V1 As Vector, ByVal V2 As Vector) As Boolean
            If V1.I <> V2.I OrElse V1.J <> V2.J OrElse V1.K <> V2.K Then
                Return False
            End If

            Return True
        End Operator
#End Region 'Logical Tests

#Region "Injectors And Extractors"
        ''' <summary>
        ''' The converted vector gets K = 0.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal V As Vector2D) As Vector
            Dim lVec As New Vector(V.I, V.J, 0)
            Return lVec
        End Operator
#End Region 'Injectors And Extractors
#End Region 'Operators

#Region "Functions"
        ''' <summary>
        ''' The result lies in [0, π]. For example, (1,0,0) and (0,2,0) give π/2. Clamping keeps
        ''' rounding from making Acos return NaN.
        ''' </summary>
        Public Function AngleBetween(ByVal otherVector As Vector) As Double

            'Returns the angle between the two vectors in radians
            Dim lVector1 As Vector = Me.Normalize
            Dim lVector2 As Vector = otherVector.Normalize
            Dim lDotProduct As Double

            lDotProduct = lVector1 * lVector2
            If lDotProduct < -1 Then
                lDotProduct = -1
            ElseIf lDotProduct > 1 Then
                lDotProduct = 1
            End If
            Return System.Math.Acos(lDotProduct)

        End Function

        ReadOnly Property Len() As Double
            Get
                Return System.Math.Sqrt(mI * mI + mJ * mJ + mK * mK)
            End Get
        End Property

        ''' <summary>
        ''' This avoids a square root when only comparing lengths.
        ''' </summary>
        ReadOnly Property Len2() As Double
            Get
                Return (mI * mI + mJ * mJ + mK * mK)
            End Get
        End Property

        ''' <summary>
        ''' Drops K, normalizes in XY and rotates +90° about Z: (3,4,5) becomes (0.6,0.8), then
        ''' (-0.8,0.6,0). A vector along Z has zero XY length and throws.
        ''' </summary>
        Public Function PerpendicularVector() As Vector
            Dim lWorkVector As New Vector(mI, mJ, 0)

            lWorkVector = lWorkVector.Normalize
            PerpendicularVector = New Vector(-lWorkVector.J, lWorkVector.I, 0)

        End Function

        Public Overrides Function ToString() As String
            ' Prints up to six decimals with trailing zeros dropped, separated by spaces, in the
            ' current culture's number format.
            Return mI.ToString("0.######") & " " & mJ.ToString("0.######") & " " & mK.ToString("0.######")
        End Function

#End Region 'Functions

#Region "Subroutines"
        ''' <summary>
        ''' Returns unit X and Y axes that form a right-handed frame with this vector as Z. For the
        ''' axis (0,0,1), the candidate is (1,0,0), Y = (0,1,0) and X = (1,0,0).
        ''' </summary>
        Public Sub GetXYVectors(ByRef xAxis As Vector, ByRef yAxis As Vector)
            Dim lAxisPerp As Vector
            Dim lXAxis As Vector
            Dim lYaxis As Vector
            Dim lAxis As Vector

            lAxis = Me.Normalize

            If System.Math.Abs(lAxis.K) >= System.Math.Abs(lAxis.I) And System.Math.Abs(lAxis.K) >= System.Math.Abs(lAxis.J) Then
                ' Dividing by the largest component keeps the denominator away from zero. The
                ' candidate need not be perpendicular to the axis, because the two cross products
                ' that follow make the frame orthogonal.
                lAxisPerp = New Vector(1, 0, -lAxis.J / lAxis.K)
            ElseIf System.Math.Abs(lAxis.J) >= System.Math.Abs(lAxis.I) And System.Math.Abs(lAxis.J) >= System.Math.Abs(lAxis.K) Then
                lAxisPerp = New Vector(1, -lAxis.K / lAxis.J, 0)
            ElseIf lAxis.I <> 0 Then
                lAxisPerp = New Vector(-lAxis.K / lAxis.I, 0, 1)
            End If
            lAxisPerp = lAxisPerp.Normalize

            lYaxis = lAxis ^ lAxisPerp
            lYaxis = lYaxis.Normalize

            ' Y and the axis are unit length and perpendicular, so their cross product is already
            ' a unit X.
            lAxisPerp = lYaxis ^ lAxis
            lXAxis = lAxisPerp

            xAxis = lXAxis
            yAxis = lYaxis
        End Sub

        ''' <summary>
        ''' Treats this vector's components as coordinates along the given axes and returns the
        ''' world vector. For example, (1,2,0) with x=(0,1,0) and y=(-1,0,0) gives (-2,1,0).
        ''' </summary>
        Public Function TransformFromWorkplane(ByVal xAxis As Vector, ByVal yAxis As Vector, ByVal zAxis As Vector) As Vector
            Dim lVector As New Vector

            lVector.I = mI * xAxis.I + mJ * yAxis.I + mK * zAxis.I
            lVector.J = mI * xAxis.J + mJ * yAxis.J + mK * zAxis.J
            lVector.K = mI * xAxis.K + mJ * yAxis.K + mK * zAxis.K

            Return lVector
        End Function

        ''' <summary>
        ''' Projects onto each axis with dot products, which undoes TransformFromWorkplane when the
        ''' axes are orthonormal. For example, (-2,1,0) with the same axes gives (1,2,0).
        ''' </summary>
        Public Function TransformToWorkplane(ByVal xAxis As Vector, ByVal yAxis As Vector, ByVal zAxis As Vector) As Vector
            Dim lVector As New Vector

            lVector.I = Me * xAxis
            lVector.J = Me * yAxis
            lVector.K = Me * zAxis

            Return lVector
        End Function
#End Region 'Subroutines
#End Region 'Methods
    End Structure
End Namespace
