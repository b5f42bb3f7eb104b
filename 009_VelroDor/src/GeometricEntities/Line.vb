' Models a straight line by start and end point, keeping a unit direction that is recomputed from
' end minus start whenever either point is set. Lines can be built from two points, from a start
' point and an angle trimmed where it meets another line in 2D, or from a start point to a tangent
' point on an arc. Each of these constructors ends in CreateBaseLine. UpdateEntity and
' UpdateEntity2DOnly create a drawn entity through PowerSHAPEOLE and keep it in mLineEntity.
Option Strict On

Imports VelroDor.DirectVBNETHelperClass
Imports VelroDor.GeometricEntities
Imports VelroDor.GeometricEntities.PowershapeEntity
Imports VelroDor.GeometricEntities.EnumsAndConstants
Imports VelroDor.GeometricEntities.GeomConstants
Imports VelroDor.MathLib.GeometryFunctions
Imports VelroDor.MathLib


Namespace GeometricEntities
Partial Public Class Line

    Private mStartPoint As Point
    Private mEndPoint As Point
    Private mLineDirection As Vector
    Private mLineEntity As PowershapeEntity = Nothing

    ''############################################
    Public Function MidPoint() As Point
        Return Point.MidPoint(mStartPoint, mEndPoint)

    End Function
    '############################################
    Public Sub Reverse()
        Dim tempPoint As Point

        tempPoint = mStartPoint
        mStartPoint = mEndPoint
        mEndPoint = tempPoint
        ' Negating rather than recomputing keeps the direction equal to the normalised end minus
        ' start after the swap. The drawn entity is not changed.
        mLineDirection = mLineDirection * -1
    End Sub

    Public Sub New(ByVal startPoint As Point, ByVal endPoint As Point, ByVal createEntity As Boolean)

        Me.CreateBaseLine(startPoint, endPoint, createEntity)

    End Sub

    Private Sub CreateBaseLine(ByVal startPoint As Point, ByVal endPoint As Point, ByVal createEntity As Boolean)

        mStartPoint = startPoint
        mEndPoint = endPoint
        mLineDirection = (endPoint - startPoint).Normalize

        ' With createEntity False the line exists only in memory until UpdateEntity or
        ' UpdateEntity2DOnly is called.
        If createEntity Then
            Me.UpdateEntity(True)
        End If

    End Sub

    Public Sub New(ByVal startPoint As Point, ByVal angleRadians As Double, ByVal trimToLine As Line, ByVal createEntity As Boolean)

        ' This helper line comes from the angle constructor and is not drawn. It only supplies the
        ' second point of the ray, and the intersection is found on the Point2D casts of both
        ' lines.
        Dim baseLine As Line = New Line(startPoint, angleRadians, 1, False)

        Dim endPoint As Point = CType(IntersectLines(CType(baseLine.mStartPoint, Point2D), CType(baseLine.mEndPoint, Point2D), CType(trimToLine.mStartPoint, Point2D), CType(trimToLine.mEndPoint, Point2D)), Point)

        If endPoint.Invalid Then Throw New Exception("The line is parallel to the trim line.")

        Me.CreateBaseLine(startPoint, endPoint, createEntity)

    End Sub


    Public Sub New(ByVal startPoint As Point, ByVal tangentArc As Arc, ByVal solution As Integer, ByVal createEntity As Boolean)

        Dim tangentPoint As Point2D() = GetTangentPointToArc(CType(startPoint, Point2D), CType(tangentArc.Centre, Point2D), tangentArc.Radius)

        If tangentPoint(0).Invalid Then Throw New Exception("No tangent point found for the start point and arc.")

        ' solution picks which returned tangent point to use; only entry 0 is checked for Invalid,
        ' and solution must index the returned array.
        Me.CreateBaseLine(startPoint, CType(tangentPoint(solution), Point), createEntity)

    End Sub


    Public Sub UpdateEntity(ByVal redraw As Boolean)

        ' Each call creates a new entity from the current points and replaces mLineEntity with it;
        ' the earlier entity is dropped from this reference but not deleted here.
        Dim entityID As Integer = PowerSHAPEOLE.DOC_CreateLine(mStartPoint, mEndPoint)
        mLineEntity = New PowershapeEntity(entityID)

        If redraw Then
            PowerSHAPEOLE.RebuildDisplay(mLineEntity.CompositeID)
        End If

    End Sub

    Public Sub UpdateEntity2DOnly(ByVal redraw As Boolean)

        Dim entityID As Integer = PowerSHAPEOLE.DOC_Create2DLine(CType(mStartPoint, Point2D), CType(mEndPoint, Point2D))
        mLineEntity = New PowershapeEntity(entityID)

        If redraw Then
            PowerSHAPEOLE.RebuildDisplay(mLineEntity.CompositeID)
        End If

    End Sub
    '############################################
    Public ReadOnly Property LineEntity() As PowershapeEntity
        Get
            Return mLineEntity
        End Get
    End Property

    Public Property StartPoint() As Point
        Get
            Return mStartPoint
        End Get

        Set(ByVal value As Point)
            mStartPoint = value
            ' Keeps mLineDirection in step with the new start point; the EndPoint setter does the
            ' same for the end.
            mLineDirection = (mEndPoint - mStartPoint).Normalize()
        End Set

    End Property

    Public Property EndPoint() As Point
        Get
            Return mEndPoint
        End Get

        Set(ByVal value As Point)
            mEndPoint = value
            mLineDirection = (mEndPoint - mStartPoint).Normalize()
        End Set

    End Property

    Public ReadOnly Property LineDirection() As Vector
        Get
            Return mLineDirection
        End Get
    End Property

End Class

End Namespace
