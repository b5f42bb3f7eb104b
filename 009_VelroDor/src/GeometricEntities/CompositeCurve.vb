' Holds a composite curve as per-point arrays: positions, tangent directions and magnitudes on the
' before and after side, and flags marking each of those free. Each pair of neighbouring points
' bounds one cubic Bezier span. Its inner control points sit a third of the tangent magnitude
' along the first point's after direction, and back along the second point's before direction. The
' interrogate functions evaluate that span. For a closed curve the last entry mirrors the first,
' and RefreshClosedCurveData restores that before each evaluation. ApplyChanges copies the arrays
' into mPointObject and sends them through PowerSHAPEOLE.DOCOLE, while GetSerializedCurveData
' packs the same arrays into bytes.
Namespace GeometricEntities
Partial Public Class CompositeCurve

    ''' <summary>
    ''' Name handed to SetCompCurvePointData to pick the curve being updated.
    ''' </summary>
    Friend CurveName As String
    ''' <summary>
    ''' Sent to SetCompCurvePointData as 1 when True and 0 when False.
    ''' </summary>
    Friend UsingWorld As Boolean
    ''' <summary>
    ''' Point count; parameters run from 1 to this value, and for a closed curve it includes the
    ''' final entry that repeats the first point.
    ''' </summary>
    Friend mNumPoints As Integer
    ''' <summary>
    ''' All nine per-point arrays below are indexed from 0, so the parameter value p at a point
    ''' reads entry p - 1.
    ''' </summary>
    Friend mPoints() As Point
    Friend mDirBefore() As Vector
    Friend mMagBefore() As Double
    Friend mDirBeforeFree() As Boolean
    Friend mMagBeforeFree() As Boolean
    Friend mDirAfter() As Vector
    Friend mMagAfter() As Double
    Friend mDirAfterFree() As Boolean
    Friend mMagAfterFree() As Boolean
    ''' <summary>
    ''' Late-bound container whose slots 2 to 10 hold the arrays passed to SetCompCurvePointData:
    ''' positions, before direction, before magnitude and the two before free flags, then the same
    ''' four for after. Each slot is written from index 1, so entry i of a field array lands at i +
    ''' 1.
    ''' </summary>
    Friend mPointObject As Object
    Friend mIsClosed As Boolean


    ''' <summary>
    ''' Throws if the entity is not a composite curve; useWorld is passed on unchanged.
    ''' </summary>
    Public Sub New(ByRef entity As PowershapeEntity, Optional ByVal useWorld As Boolean = True)

        DefineFromEntity(entity, useWorld)

    End Sub

    ''' <summary>
    ''' Layout: mNumPoints, then every point's X, Y, Z, then the before directions as I, J, K
    ''' triples, the before magnitudes, the before direction and magnitude free flags, the four
    ''' after arrays in the same order, and finally the closed flag. Only the leading count gives
    ''' sizes, so a reader can split the stream only while each array holds mNumPoints entries.
    ''' </summary>
    Public Function GetSerializedCurveData() As Byte()

        Dim serBufferArray() As Byte

        Using serStream As New IO.MemoryStream

            Using bWriter As New IO.BinaryWriter(serStream)

                bWriter.Write(mNumPoints)
                For i As Integer = 0 To mPoints.Length - 1
                    bWriter.Write(mPoints(i).X)
                    bWriter.Write(mPoints(i).Y)
                    bWriter.Write(mPoints(i).Z)
                Next
                For i As Integer = 0 To mDirBefore.Length - 1
                    bWriter.Write(mDirBefore(i).I)
                    bWriter.Write(mDirBefore(i).J)
                    bWriter.Write(mDirBefore(i).K)
                Next
                For i As Integer = 0 To mMagBefore.Length - 1
                    bWriter.Write(mMagBefore(i))
                Next
                For i As Integer = 0 To mDirBeforeFree.Length - 1
                    bWriter.Write(mDirBeforeFree(i))
                Next
                For i As Integer = 0 To mMagBeforeFree.Length - 1
                    bWriter.Write(mMagBeforeFree(i))
                Next
                For i As Integer = 0 To mDirAfter.Length - 1
                    bWriter.Write(mDirAfter(i).I)
                    bWriter.Write(mDirAfter(i).J)
                    bWriter.Write(mDirAfter(i).K)
                Next
                For i As Integer = 0 To mMagAfter.Length - 1
                    bWriter.Write(mMagAfter(i))
                Next
                For i As Integer = 0 To mDirAfterFree.Length - 1
                    bWriter.Write(mDirAfterFree(i))
                Next
                For i As Integer = 0 To mMagAfterFree.Length - 1
                    bWriter.Write(mMagAfterFree(i))
                Next
                bWriter.Write(mIsClosed)

            End Using


            ' Read after the writer's Using block has ended, so disposing the writer has already
            ' flushed everything into the stream; MemoryStream.ToArray still works once the stream
            ' is closed.
            serBufferArray = serStream.ToArray

        End Using

        GetSerializedCurveData = serBufferArray


    End Function

    '#############################################################
    'Private sub to get entity data.
    'Only expects composite curve entity.
    Private Sub DefineFromEntity(ByRef entity As PowershapeEntity, ByVal useWorld As Boolean)

        'Make sure entity is a composite curve.
        If entity.EntityType <> PowershapeEntity.EnumEntityType.CompCurve Then
            Throw New Exception("Entity type is not a composite curve")
        End If

        StoreCompCurveInfo(entity, useWorld)

    End Sub

    ''' <summary>
    ''' When closed, the last entry of all nine arrays is overwritten with the first. The final span
    ''' then ends on the start point with its tangent data, and edits made through index 0 reach it.
    ''' Open curves are left untouched.
    ''' </summary>
    Private Sub RefreshClosedCurveData()

        If mIsClosed Then
            mPoints(mNumPoints - 1) = mPoints(0)
            mDirBefore(mNumPoints - 1) = mDirBefore(0)
            mMagBefore(mNumPoints - 1) = mMagBefore(0)
            mDirBeforeFree(mNumPoints - 1) = mDirBeforeFree(0)
            mMagBeforeFree(mNumPoints - 1) = mMagBeforeFree(0)
            mDirAfter(mNumPoints - 1) = mDirAfter(0)
            mMagAfter(mNumPoints - 1) = mMagAfter(0)
            mDirAfterFree(mNumPoints - 1) = mDirAfterFree(0)
            mMagAfterFree(mNumPoints - 1) = mMagAfterFree(0)
        End If

    End Sub

    ''' <summary>
    ''' Runs the SELECT CLEARLIST command first, then copies the field arrays into mPointObject. For
    ''' a closed curve the count sent is mNumPoints - 1, so the repeated last entry is not passed.
    ''' Any nonzero return code becomes an exception, raised after mPointObject has already been
    ''' overwritten.
    ''' </summary>
    Public Sub ApplyChanges()

        PowerSHAPEOLE.Execute({"SELECT CLEARLIST"})
        SetCoordinateObjectFromArray()
        Dim objReturn As Integer = PowerSHAPEOLE.DOCOLE.SetCompCurvePointData(CurveName, 1, IIf(Not mIsClosed, mNumPoints, mNumPoints - 1), _
                                                                   IIf(UsingWorld, 1, 0), mPointObject(2), mPointObject(3), _
                                                                   mPointObject(4), mPointObject(5), mPointObject(6), _
                                                                   mPointObject(7), mPointObject(8), mPointObject(9), _
                                                                   mPointObject(10))
        If objReturn <> 0 Then Throw New Exception("Unable to apply composite curve changes.")

    End Sub

    ''' <summary>
    ''' Copies the arrays into mPointObject, with entry i going to slot i + 1 and directions filling
    ''' columns 1 to 3. A free flag is forced on only when freeDir or freeMag is passed; ApplyChanges
    ''' passes neither, so each flag is sent as its property set it.
    ''' </summary>
    Private Sub SetCoordinateObjectFromArray(Optional ByVal freeDir As Boolean = False, Optional ByVal freeMag As Boolean = False)

        Dim endCentreElem As Integer

        ' Closed curves stop one entry early because the last entry duplicates the first and is
        ' not sent.
        If Not mIsClosed Then
            endCentreElem = mNumPoints - 1
        Else
            endCentreElem = mNumPoints - 2
        End If

        For i As Integer = 0 To endCentreElem
            mPointObject(2)(i + 1, 1) = mPoints(i).X
            mPointObject(2)(i + 1, 2) = mPoints(i).Y
            mPointObject(2)(i + 1, 3) = mPoints(i).Z
            mPointObject(3)(i + 1, 1) = mDirBefore(i).I
            mPointObject(3)(i + 1, 2) = mDirBefore(i).J
            mPointObject(3)(i + 1, 3) = mDirBefore(i).K
            mPointObject(4)(i + 1) = mMagBefore(i)
            ' The Or result is stored back into the field, so a flag forced on here stays on for
            ' later calls and for GetSerializedCurveData.
            mDirBeforeFree(i) = mDirBeforeFree(i) Or freeDir
            mPointObject(5)(i + 1) = mDirBeforeFree(i)
            mMagBeforeFree(i) = mMagBeforeFree(i) Or freeMag
            mPointObject(6)(i + 1) = mMagBeforeFree(i)
            mPointObject(7)(i + 1, 1) = mDirAfter(i).I
            mPointObject(7)(i + 1, 2) = mDirAfter(i).J
            mPointObject(7)(i + 1, 3) = mDirAfter(i).K
            mPointObject(8)(i + 1) = mMagAfter(i)
            mDirAfterFree(i) = mDirAfterFree(i) Or freeDir
            mPointObject(9)(i + 1) = mDirAfterFree(i)
            mMagAfterFree(i) = mMagAfterFree(i) Or freeMag
            mPointObject(10)(i + 1) = mMagAfterFree(i)
        Next

    End Sub


#Region "Interrogate Functions"
    '############################################
    Public Function GetCoordinateAtParameter(ByVal param As Double) As Point

        ' Parameter p picks the span from entry Int(p) - 1 to entry Int(p), and its fractional
        ' part t is the position within that span.
        Dim cubicCoefX, cubicCoefY, cubicCoefZ As Double
        Dim quadCoefX, quadCoefY, quadCoefZ As Double
        Dim linCoefX, linCoefY, linCoefZ As Double
        Dim tempExtPoint As Point
        Dim tempEndPoint As Point
        Dim tempIntPoint1, tempIntPoint2, tempIntPoint3 As Point
        Dim StartCentreElem, EndCentreElem As Integer


        ' Valid parameters run from 1 to mNumPoints inclusive; anything outside throws before any
        ' array is read.
        If param < 1 Or param > mNumPoints Then
            Throw New Exception("Parameter out of range")
        End If

        ' Needed first so that, on a closed curve, the span ending at the last parameter uses the
        ' current first-point data.
        RefreshClosedCurveData()

        tempExtPoint = New Point
        'Null point
        GetCoordinateAtParameter = tempExtPoint

        'Find if parameter is integerish
        If Math.Abs(param - Math.Round(param, 0)) < 0.00001 Then

            ' A parameter within 0.00001 of a whole number returns the stored point itself, e.g.
            ' 2.000004 returns mPoints(1). This also covers p = mNumPoints, where no following
            ' span exists.
            tempExtPoint = mPoints(Math.Round(param - 1))
            GetCoordinateAtParameter = tempExtPoint
            Exit Function
        End If

        tempIntPoint1 = New Point
        tempIntPoint2 = New Point
        tempIntPoint3 = New Point
        tempEndPoint = New Point

        ' Example: p = 2.5 gives StartCentreElem 1 and EndCentreElem 2, with t = 0.5 after the
        ' fraction step below.
        StartCentreElem = CInt(Int(param)) - 1
        EndCentreElem = StartCentreElem + 1

        tempIntPoint1 = mPoints(StartCentreElem)
        ' Second control point: a third of the after magnitude along the after direction from the
        ' start point.
        tempIntPoint2 = New Point(tempIntPoint1.X + mDirAfter(StartCentreElem).I * mMagAfter(StartCentreElem) / 3, _
                                  tempIntPoint1.Y + mDirAfter(StartCentreElem).J * mMagAfter(StartCentreElem) / 3, _
                                  tempIntPoint1.Z + mDirAfter(StartCentreElem).K * mMagAfter(StartCentreElem) / 3)
        tempEndPoint = mPoints(EndCentreElem)

        ' Third control point: a third of the before magnitude back against the before direction
        ' from the end point.
        tempIntPoint3 = New Point(tempEndPoint.X - mDirBefore(EndCentreElem).I * mMagBefore(EndCentreElem) / 3, _
                                  tempEndPoint.Y - mDirBefore(EndCentreElem).J * mMagBefore(EndCentreElem) / 3, _
                                  tempEndPoint.Z - mDirBefore(EndCentreElem).K * mMagBefore(EndCentreElem) / 3)

        param = param - Int(param)

        ' Power-basis form of the cubic Bezier on control points P0..P3: c = 3(P1 - P0), b = 3(P2
        ' - P1) - c, a = P3 - P0 - c - b, giving a*t^3 + b*t^2 + c*t + P0. Example in X: P0 = 0,
        ' P1 = 1, P2 = 2, P3 = 3 gives c = 3, b = 0, a = 0, so t = 0.5 yields 1.5.
        linCoefX = 3 * (tempIntPoint2.X - tempIntPoint1.X)
        quadCoefX = 3 * (tempIntPoint3.X - tempIntPoint2.X) - linCoefX
        cubicCoefX = tempEndPoint.X - tempIntPoint1.X - linCoefX - quadCoefX

        linCoefY = 3 * (tempIntPoint2.Y - tempIntPoint1.Y)
        quadCoefY = 3 * (tempIntPoint3.Y - tempIntPoint2.Y) - linCoefY
        cubicCoefY = tempEndPoint.Y - tempIntPoint1.Y - linCoefY - quadCoefY

        linCoefZ = 3 * (tempIntPoint2.Z - tempIntPoint1.Z)
        quadCoefZ = 3 * (tempIntPoint3.Z - tempIntPoint2.Z) - linCoefZ
        cubicCoefZ = tempEndPoint.Z - tempIntPoint1.Z - linCoefZ - quadCoefZ

        tempExtPoint.X = cubicCoefX * (param ^ 3) + quadCoefX * (param ^ 2) + linCoefX * param + tempIntPoint1.X
        tempExtPoint.Y = cubicCoefY * (param ^ 3) + quadCoefY * (param ^ 2) + linCoefY * param + tempIntPoint1.Y
        tempExtPoint.Z = cubicCoefZ * (param ^ 3) + quadCoefZ * (param ^ 2) + linCoefZ * param + tempIntPoint1.Z

        GetCoordinateAtParameter = tempExtPoint


    End Function

    ''' <summary>
    ''' Returns the unit tangent at a parameter, using the same span and coefficients as
    ''' GetCoordinateAtParameter. At a whole parameter it returns the stored after direction
    ''' normalised, not the span derivative.
    ''' </summary>
    Public Function GetParameterAfterDir(ByVal param As Double) As Vector

        Dim cubicCoefX, cubicCoefY, cubicCoefZ As Double
        Dim quadCoefX, quadCoefY, quadCoefZ As Double
        Dim linCoefX, linCoefY, linCoefZ As Double
        Dim tempExtPoint As Point
        Dim tempIntPoint1, tempIntPoint2, tempIntPoint3 As Point
        Dim StartCentreElem, EndCentreElem As Integer
        Dim returnVector As New Vector

        If param < 1 Or param > mNumPoints Then
            Throw New Exception("Parameter out of range")
        End If

        RefreshClosedCurveData()

        'Find if parameter is integerish
        If Math.Abs(param - Math.Round(param, 0)) < 0.00001 Then
            returnVector = mDirAfter(Math.Round(param - 1)).Normalize
            Return returnVector
        End If

        tempIntPoint1 = New Point
        tempIntPoint2 = New Point
        tempIntPoint3 = New Point

        tempExtPoint = New Point

        StartCentreElem = CInt(Int(param)) - 1
        EndCentreElem = StartCentreElem + 1

        tempIntPoint1 = mPoints(StartCentreElem)
        tempIntPoint2 = New Point(tempIntPoint1.X + mDirAfter(StartCentreElem).I * mMagAfter(StartCentreElem) / 3, _
                                  tempIntPoint1.Y + mDirAfter(StartCentreElem).J * mMagAfter(StartCentreElem) / 3, _
                                  tempIntPoint1.Z + mDirAfter(StartCentreElem).K * mMagAfter(StartCentreElem) / 3)
        tempExtPoint = mPoints(EndCentreElem)
        tempIntPoint3 = New Point(tempExtPoint.X - mDirBefore(EndCentreElem).I * mMagBefore(EndCentreElem) / 3, _
                                  tempExtPoint.Y - mDirBefore(EndCentreElem).J * mMagBefore(EndCentreElem) / 3, _
                                  tempExtPoint.Z - mDirBefore(EndCentreElem).K * mMagBefore(EndCentreElem) / 3)

        param = param - Int(param)

        linCoefX = 3 * (tempIntPoint2.X - tempIntPoint1.X)
        quadCoefX = 3 * (tempIntPoint3.X - tempIntPoint2.X) - linCoefX
        cubicCoefX = tempExtPoint.X - tempIntPoint1.X - linCoefX - quadCoefX

        linCoefY = 3 * (tempIntPoint2.Y - tempIntPoint1.Y)
        quadCoefY = 3 * (tempIntPoint3.Y - tempIntPoint2.Y) - linCoefY
        cubicCoefY = tempExtPoint.Y - tempIntPoint1.Y - linCoefY - quadCoefY

        linCoefZ = 3 * (tempIntPoint2.Z - tempIntPoint1.Z)
        quadCoefZ = 3 * (tempIntPoint3.Z - tempIntPoint2.Z) - linCoefZ
        cubicCoefZ = tempExtPoint.Z - tempIntPoint1.Z - linCoefZ - quadCoefZ

        ' Derivative of the cubic: 3a*t^2 + 2b*t + c. In the straight example above it is 3 in X
        ' and 0 elsewhere before normalising, so the result is (1, 0, 0).
        returnVector.I = 3 * cubicCoefX * (param ^ 2) + 2 * quadCoefX * param + linCoefX
        returnVector.J = 3 * cubicCoefY * (param ^ 2) + 2 * quadCoefY * param + linCoefY
        returnVector.K = 3 * cubicCoefZ * (param ^ 2) + 2 * quadCoefZ * param + linCoefZ

        returnVector = returnVector.Normalize
        Return returnVector


    End Function

    ''' <summary>
    ''' Only whole parameters can differ from GetParameterAfterDir, since there the stored before
    ''' direction is used. Inside a span the curve has a single tangent, so the after result is
    ''' returned.
    ''' </summary>
    Public Function GetParameterBeforeDir(ByVal param As Double) As Vector

        Dim returnVector As New Vector

        If param < 1 Or param > mNumPoints Then
            Throw New Exception("Parameter out of range")
        End If

        RefreshClosedCurveData()

        'Find if parameter is integerish
        If Math.Abs(param - Math.Round(param, 0)) < 0.00001 Then
            returnVector = mDirBefore(Math.Round(param - 1)).Normalize
            Return returnVector
        End If

        returnVector = GetParameterAfterDir(param)
        Return returnVector

    End Function

    Public ReadOnly Property NumberOfPoints() As Integer
        Get
            Return mNumPoints
        End Get
    End Property

    Public Function IsCurveClosed() As Boolean
        Return mIsClosed
    End Function

    ''' <summary>
    ''' Default property, so curve(i) reads or writes mPoints(i) with a 0-based index. This and the
    ''' properties below change only the local arrays, and ApplyChanges is what sends them.
    ''' </summary>
    Default Public Property Points(ByVal Index As Integer) As Point
        Get
            Return mPoints(Index)
        End Get
        Set(ByVal value As Point)
            mPoints(Index) = value
        End Set
    End Property

#Region "Before Data"
    Public Property DirBefore(ByVal Index As Integer) As Vector
        Get
            Return mDirBefore(Index)
        End Get
        Set(ByVal value As Vector)
            mDirBefore(Index) = value
        End Set
    End Property

    Public Property MagBefore(ByVal Index As Integer) As Double
        Get
            Return mMagBefore(Index)
        End Get
        Set(ByVal value As Double)
            mMagBefore(Index) = value
        End Set
    End Property

    Public Property DirBeforeFree(ByVal Index As Integer) As Boolean
        Get
            Return mDirBeforeFree(Index)
        End Get
        Set(ByVal value As Boolean)
            mDirBeforeFree(Index) = value
        End Set
    End Property

    Public Property MagBeforeFree(ByVal Index As Integer) As Boolean
        Get
            Return mMagBeforeFree(Index)
        End Get
        Set(ByVal value As Boolean)
            mMagBeforeFree(Index) = value
        End Set
    End Property
#End Region

#Region "After Data"
    Public Property DirAfter(ByVal Index As Integer) As Vector
        Get
            Return mDirAfter(Index)
        End Get
        Set(ByVal value As Vector)
            mDirAfter(Index) = value
        End Set
    End Property

    Public Property MagAfter(ByVal Index As Integer) As Double
        Get
            Return mMagAfter(Index)
        End Get
        Set(ByVal value As Double)
            mMagAfter(Index) = value
        End Set
    End Property

    Public Property DirAfterFree(ByVal Index As Integer) As Boolean
        Get
            Return mDirAfterFree(Index)
        End Get
        Set(ByVal value As Boolean)
            mDirAfterFree(Index) = value
        End Set
    End Property

    Public Property MagAfterFree(ByVal Index As Integer) As Boolean
        Get
            Return mMagAfterFree(Index)
        End Get
        Set(ByVal value As Boolean)
            mMagAfterFree(Index) = value
        End Set
    End Property
#End Region

#End Region

End Class
End Namespace
