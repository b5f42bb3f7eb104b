Namespace GeometricEntities
''' <summary>
''' A point in the XY plane. A value type like Point, which widens it to a Point with Z = 0; a Point
''' narrows to it by dropping Z.
''' </summary>
<Serializable()> Public Structure Point2D
    Private pX As Double, pY As Double
    ''' <summary>
    ''' Set by the geometry functions when a result does not exist (no intersection, no tangent).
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
    Public Sub New(ByVal x As Double, ByVal y As Double)
        pX = x : pY = y : mInvalid = False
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

    Shared Operator -(ByVal P1 As Point2D, ByVal P2 As Point2D) As Vector2D
        Return New Vector2D(P1.X - P2.X, P1.Y - P2.Y)
    End Operator
    Shared Operator +(ByVal P1 As Point2D, ByVal V1 As Vector2D) As Point2D
        Return New Point2D(P1.X + V1.I, P1.Y + V1.J)
    End Operator
    Shared Operator -(ByVal P1 As Point2D, ByVal V1 As Vector2D) As Point2D
        Return New Point2D(P1.X - V1.I, P1.Y - V1.J)
    End Operator

    ''' <summary>
    ''' Drops Z; the Invalid flag is carried over.
    ''' </summary>
    Shared Narrowing Operator CType(ByVal p As Point) As Point2D
        Return New Point2D(p.X, p.Y) With {.Invalid = p.Invalid}
    End Operator

    Public Overrides Function ToString() As String
        Return pX.ToString("0.######") & " " & pY.ToString("0.######")
    End Function

End Structure
End Namespace
