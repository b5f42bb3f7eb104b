Imports VelroDor.GeometricEntities

Namespace DMT
Partial Public Class DMTObject

    ''' <summary>
    ''' An empty model; blocks are added with AddTriangleBlock.
    ''' </summary>
    Public Sub New()
        ClearDMTFile()
        mZProjection = New Vector(0, 0, 1)
    End Sub

    ''' <summary>
    ''' Reads the given DMT file.
    ''' </summary>
    Public Sub New(ByVal DMTFile As String)
        Me.New()
        If Not IO.File.Exists(DMTFile) Then Throw New Exception("The DMT file does not exist.")
        Read(New IO.BinaryReader(IO.File.OpenRead(DMTFile)))
    End Sub

    ''' <summary>
    ''' Projects each point along Z onto the triangles. Of the hits at or above LowestZ (and, when
    ''' ProjectionZone is above 0, no further than it from the point), FindNearest takes the one
    ''' nearest the point, else TakeHighest the highest, else the lowest. A point with no hit is left
    ''' out when IgnoreFailed, otherwise the result is empty. When the model has been zoned
    ''' (ZoneDMTFile), only the triangles of the point's zone are tried.
    ''' </summary>
    Public Function ProjectPoints(ByVal Points() As Point, ByVal LowestZ As Double, ByVal TakeHighest As Boolean, _
                                  ByVal FindNearest As Boolean, ByVal IgnoreFailed As Boolean, _
                                  ByVal ProjectionZone As Double) As Point()
        Dim Result As New List(Of Point)
        For Each P As Point In Points
            Dim Best As New Point With {.Invalid = True}
            Dim Candidates As New List(Of Integer())
            If mTOTZONES > 0 Then
                ' Outside the model's XY limits no triangle lies under or over the point.
                If P.X >= mMinX AndAlso P.X <= mMaxX AndAlso P.Y >= mMinY AndAlso P.Y <= mMaxY Then
                    Dim Zone As Integer = FindPointZone(P)
                    For Index As Integer = 0 To mZones(Zone).NumberOfTriangles - 1
                        Dim B, T As Integer
                        mZones(Zone).GetTriangle(Index, B, T)
                        Candidates.Add({B, T})
                    Next
                End If
            Else
                For B As Integer = 0 To mTOTBLK - 1
                    For T As Integer = 0 To mBlock(B).NumberOfTriangles - 1
                        Candidates.Add({B, T})
                    Next
                Next
            End If
            For Each BT As Integer() In Candidates
                Dim Hit As Point
                With mBlock(BT(0))
                    If Not CheckIntersectLineWithTri(P, mZProjection, .TriangleNode(BT(1), 0).XYZ, .TriangleNode(BT(1), 1).XYZ, _
                                                     .TriangleNode(BT(1), 2).XYZ, Hit) Then Continue For
                End With
                If Hit.Z < LowestZ Then Continue For
                If ProjectionZone > 0 AndAlso Math.Abs(Hit.Z - P.Z) > ProjectionZone Then Continue For
                If Best.Invalid OrElse (FindNearest AndAlso Math.Abs(Hit.Z - P.Z) < Math.Abs(Best.Z - P.Z)) OrElse _
                   (Not FindNearest AndAlso TakeHighest = (Hit.Z > Best.Z)) Then Best = Hit
            Next
            If Not Best.Invalid Then
                Result.Add(Best)
            ElseIf Not IgnoreFailed Then
                Return New Point() {}
            End If
        Next
        Return Result.ToArray
    End Function

    Partial Public Class clsTriangleNode
        ''' <summary>A node without a normal: IJK stays Invalid.</summary>
        Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
            XYZ = New Point(X, Y, Z)
            IJK = New Vector With {.Invalid = True}
        End Sub

        Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal I As Double, ByVal J As Double, ByVal K As Double)
            XYZ = New Point(X, Y, Z)
            IJK = New Vector(I, J, K)
        End Sub
    End Class

End Class
End Namespace
