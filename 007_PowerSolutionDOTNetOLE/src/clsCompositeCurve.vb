' Wraps one composite curve of the open PowerSHAPE model. A constructor finds the curve,
' DefineFromEntity checks the connection, and StoreCompCurveInfo reads each key point's position,
' before and after directions, magnitudes and free flags into parallel zero-based arrays. Callers
' read or edit those arrays through the indexed properties and evaluate points and tangents
' between key points as cubic Bezier segments. ApplyChanges then writes the arrays back into the
' same data object the model returned and sends it. A closed curve holds an extra copy of its
' first key point at the end, so the last segment wraps back to the start.
Option Explicit On

Public Class clsCompositeCurve
    Private mCurveName As String
    Private mUsingWorld As Boolean
    Private mNumPoints As Integer
    ''' <summary>
    ''' Zero-based key point positions, one per model key point plus the repeated first point when
    ''' the curve is closed; the eight arrays below use the same indexing and length.
    ''' </summary>
    Private mPoints() As clsPoint3D
    Private mDirBefore() As clsPoint3D, mMagBefore() As Double, mDirBeforeFree() As Boolean, mMagBeforeFree() As Boolean
    Private mDirAfter() As clsPoint3D, mMagAfter() As Double, mDirAfterFree() As Boolean, mMagAfterFree() As Boolean
    ''' <summary>
    ''' The array set returned by GetCompCurvePointData. It is kept so that ApplyChanges can
    ''' overwrite its slots 2 to 10 and send them back without building new arrays.
    ''' </summary>
    Private PointObject As Object
    Private IsClosed As Boolean


    Sub New(ByRef Entity As clsEntityType, Optional ByVal UseWorld As Boolean = True)
        DefineFromEntity(Entity, UseWorld)
    End Sub
    ''' <summary>
    ''' Any failure while looking up the name, including a curve that is not found, is rethrown as
    ''' "The composite curve does not exist."
    ''' </summary>
    Sub New(ByVal CurveName As String, Optional ByVal UseWorld As Boolean = True)
        Dim Entity As clsEntityType
        Try
            Entity = New clsEntityType(CurveName, enum_EntityType.CompCurve)
            If Entity.EntityExists = False Then
                Throw New Exception("Not found")
            End If
        Catch
            Throw New Exception("The composite curve does not exist.")
        End Try
        DefineFromEntity(Entity, UseWorld)
    End Sub
    ''' <summary>
    ''' The order matters: the type is checked first, then the PowerSHAPE connection, then the
    ''' active document is reattached before the document check, and the data is read only after
    ''' that.
    ''' </summary>
    Private Sub DefineFromEntity(ByRef Entity As clsEntityType, ByVal UseWorld As Boolean)
        If Entity.Type <> enum_EntityType.CompCurve Then Throw New Exception("Entity type is not a composite curve")
        If clsPowerSHAPEOLE.IsPSConnected = False Then Throw New Exception("clsPowerSHAPEOLE.Connect must have been initialised first.")
        clsPowerSHAPEOLE.ReconnectToActiveDocument()
        If clsPowerSHAPEOLE.IsDOCConnected = False Then Throw New Exception("A model must be open in PowerSHAPE")
        StoreCompCurveInfo(Entity, UseWorld)
    End Sub
    ''' <summary>
    ''' The returned object is indexed from 1. Slot 1 is a status that must be 0, slot 2 holds
    ''' positions, slots 3 to 6 hold the before direction, magnitude and two free flags, and slots 7
    ''' to 10 hold the same for after. Rows inside each slot start at 1, so row i+1 is stored at
    ''' index i.
    ''' </summary>
    Private Sub StoreCompCurveInfo(ByRef Entity As clsEntityType, Optional ByVal UseWorld As Boolean = True)
        Dim i As Integer
        Dim SelectedInfo As Object
        Dim NumPoints As Integer
        clsPowerSHAPEOLE.Execute("SELECT CLEARLIST")
        NumPoints = CType(Entity.GetObjectInfo("POINT.NUMBER"), Integer)
        ' The last argument is 1 for world coordinates and 0 otherwise, and it is sent again on
        ' write because mUsingWorld keeps it.
        SelectedInfo = clsPowerSHAPEOLE.DOCOLE.GetCompCurvePointData(Entity.Name, 1, NumPoints, IIf(UseWorld = True, 1, 0))
        mUsingWorld = UseWorld
        If SelectedInfo(1) <> 0 Then Throw New Exception("Unable to extract composite curve information.")
        ' Closure is read before the arrays are sized, because a closed curve grows them by one
        ' slot below.
        If Entity.GetObjectInfo("CLOSED") = 1 Then
            IsClosed = True
        Else
            IsClosed = False
        End If
        mNumPoints = NumPoints
        mCurveName = Entity.Name
        ReDim mPoints(mNumPoints - 1)
        ReDim mDirBefore(mNumPoints - 1), mMagBefore(mNumPoints - 1), mDirBeforeFree(mNumPoints - 1), mMagBeforeFree(mNumPoints - 1)
        ReDim mDirAfter(mNumPoints - 1), mMagAfter(mNumPoints - 1), mDirAfterFree(mNumPoints - 1), mMagAfterFree(mNumPoints - 1)
        For i = 0 To NumPoints - 1
            mPoints(i) = New clsPoint3D(CDbl(SelectedInfo(2)(i + 1, 1)), CDbl(SelectedInfo(2)(i + 1, 2)), CDbl(SelectedInfo(2)(i + 1, 3)))
            mDirBefore(i) = New clsPoint3D(CDbl(SelectedInfo(3)(i + 1, 1)), CDbl(SelectedInfo(3)(i + 1, 2)), CDbl(SelectedInfo(3)(i + 1, 3)))
            mMagBefore(i) = CDbl(SelectedInfo(4)(i + 1))
            mDirBeforeFree(i) = CBool(SelectedInfo(5)(i + 1))
            mMagBeforeFree(i) = CBool(SelectedInfo(6)(i + 1))
            mDirAfter(i) = New clsPoint3D(CDbl(SelectedInfo(7)(i + 1, 1)), CDbl(SelectedInfo(7)(i + 1, 2)), CDbl(SelectedInfo(7)(i + 1, 3)))
            mMagAfter(i) = CDbl(SelectedInfo(8)(i + 1))
            mDirAfterFree(i) = CBool(SelectedInfo(9)(i + 1))
            mMagAfterFree(i) = CBool(SelectedInfo(10)(i + 1))
        Next
        ' The repeat makes parameter values up to the real count plus one reach the segment from
        ' the last real key point back to the first. For example, 4 real points become mNumPoints
        ' = 5, and Param 4.5 falls between the fourth point and the copy of the first.
        If IsClosed Then
            mNumPoints = mNumPoints + 1  ' add in repeat for last point
            ReDim Preserve mPoints(mNumPoints - 1)
            ReDim Preserve mDirBefore(mNumPoints - 1), mMagBefore(mNumPoints - 1), mDirBeforeFree(mNumPoints - 1), mMagBeforeFree(mNumPoints - 1)
            ReDim Preserve mDirAfter(mNumPoints - 1), mMagAfter(mNumPoints - 1), mDirAfterFree(mNumPoints - 1), mMagAfterFree(mNumPoints - 1)
            mPoints(mNumPoints - 1) = mPoints(0).Copy
            mDirBefore(mNumPoints - 1) = mDirBefore(0).Copy
            mMagBefore(mNumPoints - 1) = mMagBefore(0)
            mDirBeforeFree(mNumPoints - 1) = mDirBeforeFree(0)
            mMagBeforeFree(mNumPoints - 1) = mMagBeforeFree(0)
            mDirAfter(mNumPoints - 1) = mDirAfter(0).Copy
            mMagAfter(mNumPoints - 1) = mMagAfter(0)
            mDirAfterFree(mNumPoints - 1) = mDirAfterFree(0)
            mMagAfterFree(mNumPoints - 1) = mMagAfterFree(0)
        End If
        PointObject = SelectedInfo
    End Sub
    ''' <summary>
    ''' Edits made through the properties go to index 0, so each evaluation first copies index 0
    ''' into the final slot again. Anything written directly to the last index of a closed curve is
    ''' overwritten here.
    ''' </summary>
    Private Sub RefreshClosedCurveData()
        If IsClosed Then
            mPoints(mNumPoints - 1) = mPoints(0).Copy
            mDirBefore(mNumPoints - 1) = mDirBefore(0).Copy
            mMagBefore(mNumPoints - 1) = mMagBefore(0)
            mDirBeforeFree(mNumPoints - 1) = mDirBeforeFree(0)
            mMagBeforeFree(mNumPoints - 1) = mMagBeforeFree(0)
            mDirAfter(mNumPoints - 1) = mDirAfter(0).Copy
            mMagAfter(mNumPoints - 1) = mMagAfter(0)
            mDirAfterFree(mNumPoints - 1) = mDirAfterFree(0)
            mMagAfterFree(mNumPoints - 1) = mMagAfterFree(0)
        End If
    End Sub
    ''' <summary>
    ''' The count sent leaves out the repeated point of a closed curve, matching the range that
    ''' SetCoordinateObjectFromArray fills.
    ''' </summary>
    Public Sub ApplyChanges()
        Dim RetVal As Integer
        clsPowerSHAPEOLE.Execute("SELECT CLEARLIST")
        SetCoordinateObjectFromArray()
        RetVal = clsPowerSHAPEOLE.DOCOLE.SetCompCurvePointData(mCurveName, 1, IIf(IsClosed = False, mNumPoints, mNumPoints - 1), IIf(mUsingWorld = True, 1, 0), PointObject(2), PointObject(3), PointObject(4), PointObject(5), PointObject(6), PointObject(7), PointObject(8), PointObject(9), PointObject(10))
        ' A nonzero return from the model is turned into an exception. The local arrays keep the
        ' edits either way.
        If RetVal <> 0 Then Throw New Exception("Unable to apply composite curve changes.")
    End Sub
    Private Sub SetCoordinateObjectFromArray(Optional ByVal FreeDir As Boolean = False, Optional ByVal FreeMag As Boolean = False)
        Dim i As Integer
        ' The arrays are written in place in PointObject, which ApplyChanges then sends.
        ' A closed curve stops before the repeated point, because the model stores only the real
        ' key points.
        For i = 0 To CInt(IIf(IsClosed = False, mNumPoints - 1, mNumPoints - 2))
            PointObject(2)(i + 1, 1) = mPoints(i).X
            PointObject(2)(i + 1, 2) = mPoints(i).Y
            PointObject(2)(i + 1, 3) = mPoints(i).Z
            PointObject(3)(i + 1, 1) = mDirBefore(i).X
            PointObject(3)(i + 1, 2) = mDirBefore(i).Y
            PointObject(3)(i + 1, 3) = mDirBefore(i).Z
            PointObject(4)(i + 1) = mMagBefore(i)
            ' A free flag is forced on only when FreeDir or FreeMag is passed. ApplyChanges passes
            ' neither, so each flag is sent as the free-flag properties set it.
            mDirBeforeFree(i) = mDirBeforeFree(i) Or FreeDir
            PointObject(5)(i + 1) = mDirBeforeFree(i)
            mMagBeforeFree(i) = mMagBeforeFree(i) Or FreeMag
            PointObject(6)(i + 1) = mMagBeforeFree(i)
            PointObject(7)(i + 1, 1) = mDirAfter(i).X
            PointObject(7)(i + 1, 2) = mDirAfter(i).Y
            PointObject(7)(i + 1, 3) = mDirAfter(i).Z
            PointObject(8)(i + 1) = mMagAfter(i)
            mDirAfterFree(i) = mDirAfterFree(i) Or FreeDir
            PointObject(9)(i + 1) = mDirAfterFree(i)
            mMagAfterFree(i) = mMagAfterFree(i) Or FreeMag
            PointObject(10)(i + 1) = mMagAfterFree(i)
        Next
    End Sub
    ''' <summary>
    ''' Param is one-based: its whole part selects the segment and its fraction is the position
    ''' inside it. For example, 2.4 gives Index1 = 1, Index2 = 2 and t = 0.4.
    ''' </summary>
    Public Function GetCoordinateAtParameter(ByVal Param As Double) As clsPoint3D
        Dim dx As Double, cx As Double, ax As Double
        Dim dy As Double, cy As Double, ay As Double
        Dim dz As Double, cz As Double, az As Double
        Dim ContPoint1 As clsPoint3D
        Dim ContPoint2 As clsPoint3D

        Dim Point1 As clsPoint3D
        Dim Point3 As clsPoint3D

        ' Every value from 1 to the point count is accepted, including the repeated end point of a
        ' closed curve.
        If Param < 1 Or Param > mNumPoints Then Throw New Exception("Parameter out of range")
        RefreshClosedCurveData()
        GetCoordinateAtParameter = New clsPoint3D
        ' Within 0.001 of a whole number, the stored key point is returned, so Param = mNumPoints
        ' never reaches Index2 past the end of the arrays.
        If Math.Abs(Param - Math.Round(Param, 0)) < 0.001 Then ' ie = or nearly = a whole number
            GetCoordinateAtParameter = mPoints(CInt(Param - 1)).Copy
            Exit Function
        End If
        Dim Index1 As Integer, Index2 As Integer
        Point1 = New clsPoint3D
        ContPoint1 = New clsPoint3D
        ContPoint2 = New clsPoint3D
        Point3 = New clsPoint3D
        Index1 = CInt(Microsoft.VisualBasic.Int(Param) - 1)
        Index2 = Index1 + 1
        Point1 = mPoints(Index1).Copy
        ' The inner control points lie a third of the stored magnitude along the after direction
        ' of the start point and back along the before direction of the end point.
        ContPoint1 = New clsPoint3D(Point1.X + (mDirAfter(Index1).X * mMagAfter(Index1) / 3), Point1.Y + (mDirAfter(Index1).Y * mMagAfter(Index1) / 3), Point1.Z + (mDirAfter(Index1).Z * mMagAfter(Index1) / 3))
        Point3 = mPoints(Index2).Copy
        ContPoint2 = New clsPoint3D(Point3.X - (mDirBefore(Index2).X * mMagBefore(Index2) / 3), Point3.Y - (mDirBefore(Index2).Y * mMagBefore(Index2) / 3), Point3.Z - (mDirBefore(Index2).Z * mMagBefore(Index2) / 3))

        Param = Param - Microsoft.VisualBasic.Int(Param)
        ' These are power-form coefficients of the cubic Bezier. Example in x: start 0, end 3,
        ' both directions 1 with magnitude 3 give control points 1 and 2, so cx = 3, dx = 0, ax =
        ' 0. At t = 0.5 this gives x = 1.5.
        cx = 3 * (ContPoint1.X - Point1.X)
        dx = 3 * (ContPoint2.X - ContPoint1.X) - cx
        ax = Point3.X - Point1.X - cx - dx
        cy = 3 * (ContPoint1.Y - Point1.Y)
        dy = 3 * (ContPoint2.Y - ContPoint1.Y) - cy
        ay = Point3.Y - Point1.Y - cy - dy
        cz = 3 * (ContPoint1.Z - Point1.Z)
        dz = 3 * (ContPoint2.Z - ContPoint1.Z) - cz
        az = Point3.Z - Point1.Z - cz - dz
        ' Bezier type x,y,z fit
        GetCoordinateAtParameter.X = (ax * (Param ^ 3)) + (dx * (Param ^ 2)) + (cx * (Param)) + Point1.X
        GetCoordinateAtParameter.Y = (ay * (Param ^ 3)) + (dy * (Param ^ 2)) + (cy * (Param)) + Point1.Y
        GetCoordinateAtParameter.Z = (az * (Param ^ 3)) + (dz * (Param ^ 2)) + (cz * (Param)) + Point1.Z
    End Function
    ''' <summary>
    ''' Returns the unit tangent at Param. The segment setup matches GetCoordinateAtParameter; the
    ''' result is the derivative of that cubic, normalised.
    ''' </summary>
    Public Function GetParameterAfterDir(ByVal Param As Double) As clsPoint3D
        Dim Dx As Double, Cx As Double, Ax As Double, Dy As Double, Cy As Double, Ay As Double, Dz As Double, Cz As Double, Az As Double
        Dim ContPoint1 As clsPoint3D, ContPoint2 As clsPoint3D, Point1 As clsPoint3D, Point3 As clsPoint3D
        Dim Index1 As Integer, Index2 As Integer

        If Param < 1 Or Param > mNumPoints Then Throw New Exception("Parameter out of range")
        RefreshClosedCurveData()
        GetParameterAfterDir = New clsPoint3D
        ' At a key point, the stored after direction is returned instead of the derivative.
        If Math.Abs(Param - Math.Round(Param, 0)) < 0.001 Then ' ie = or nearly = a whole number
            GetParameterAfterDir = mDirAfter(CInt(Param - 1)).Copy
            GetParameterAfterDir.ConvertToUnitVector()
            Exit Function
        End If
        Point1 = New clsPoint3D
        ContPoint1 = New clsPoint3D
        ContPoint2 = New clsPoint3D
        Point3 = New clsPoint3D
        Index1 = CInt(Microsoft.VisualBasic.Int(Param) - 1)
        Index2 = Index1 + 1
        Point1 = mPoints(Index1).Copy
        ContPoint1 = New clsPoint3D(Point1.X + (mDirAfter(Index1).X * mMagAfter(Index1) / 3), Point1.Y + (mDirAfter(Index1).Y * mMagAfter(Index1) / 3), Point1.Z + (mDirAfter(Index1).Z * mMagAfter(Index1) / 3))
        Point3 = mPoints(Index2).Copy
        ContPoint2 = New clsPoint3D(Point3.X - (mDirBefore(Index2).X * mMagBefore(Index2) / 3), Point3.Y - (mDirBefore(Index2).Y * mMagBefore(Index2) / 3), Point3.Z - (mDirBefore(Index2).Z * mMagBefore(Index2) / 3))

        Param = Param - Int(Param)
        Cx = 3 * (ContPoint1.X - Point1.X)
        Dx = 3 * (ContPoint2.X - ContPoint1.X) - Cx
        Ax = Point3.X - Point1.X - Cx - Dx
        Cy = 3 * (ContPoint1.Y - Point1.Y)
        Dy = 3 * (ContPoint2.Y - ContPoint1.Y) - Cy
        Ay = Point3.Y - Point1.Y - Cy - Dy
        Cz = 3 * (ContPoint1.Z - Point1.Z)
        Dz = 3 * (ContPoint2.Z - ContPoint1.Z) - Cz
        Az = Point3.Z - Point1.Z - Cz - Dz
        ' derivitive
        GetParameterAfterDir.X = 3 * Ax * (Param ^ 2) + 2 * Dx * Param + Cx
        GetParameterAfterDir.Y = 3 * Ay * (Param ^ 2) + 2 * Dy * Param + Cy
        GetParameterAfterDir.Z = 3 * Az * (Param ^ 2) + 2 * Dz * Param + Cz
        GetParameterAfterDir.ConvertToUnitVector()
    End Function
    ''' <summary>
    ''' Differs from GetParameterAfterDir only at key points, where the stored before direction is
    ''' used.
    ''' </summary>
    Public Function GetParameterBeforeDir(ByVal Param As Double) As clsPoint3D
        If Param < 1 Or Param > mNumPoints Then Throw New Exception("Parameter out of range")
        RefreshClosedCurveData()
        GetParameterBeforeDir = New clsPoint3D
        If Math.Abs(Param - Math.Round(Param, 0)) < 0.001 Then ' ie = or nearly = a whole number
            GetParameterBeforeDir = mDirBefore(CInt(Param - 1)).Copy
            GetParameterBeforeDir.ConvertToUnitVector()
            Exit Function
        End If
        ' Inside a segment the curve has a single tangent, so the after-direction calculation
        ' gives the result.
        GetParameterBeforeDir = GetParameterAfterDir(Param)
    End Function
    ''' <summary>
    ''' For a closed curve the count includes the repeated first point, so it is one more than the
    ''' model's count.
    ''' </summary>
    Public ReadOnly Property NumberOfPoints()
        Get
            Return mNumPoints
        End Get
    End Property

    ''' <summary>
    ''' Index is zero-based, while the evaluation methods take one-based parameters, so Param =
    ''' Index + 1 gives the same key point. The getter returns the stored object itself, and the
    ''' setter stores Value.Copy.
    ''' </summary>
    Default Public Property KeyPointPosition(ByVal Index As Integer) As clsPoint3D
        Get
            Return mPoints(Index)
        End Get
        Set(ByVal Value As clsPoint3D)
            mPoints(Index) = Value.Copy
        End Set
    End Property
    ''' <summary>
    ''' The setter calls ConvertToUnitVector on Value before a copy is stored, so the stored
    ''' direction is the result of that call on the caller's object.
    ''' </summary>
    Public Property KeyPointBeforeDirection(ByVal Index As Integer) As clsPoint3D
        Get
            Return mDirBefore(Index)
        End Get
        Set(ByVal Value As clsPoint3D)
            Value.ConvertToUnitVector()
            mDirBefore(Index) = Value.Copy
        End Set
    End Property
    Public Property KeyPointAfterDirection(ByVal Index As Integer) As clsPoint3D
        Get
            Return mDirAfter(Index)
        End Get
        Set(ByVal Value As clsPoint3D)
            Value.ConvertToUnitVector()
            mDirAfter(Index) = Value.Copy
        End Set
    End Property
    ''' <summary>
    ''' Magnitudes are stored as given. Between key points a third of this value sets how far the
    ''' control point lies from its key point.
    ''' </summary>
    Public Property KeyPointAfterMagnitude(ByVal Index As Integer) As Double
        Get
            Return mMagAfter(Index)
        End Get
        Set(ByVal Value As Double)
            mMagAfter(Index) = Value
        End Set
    End Property

    Public Property KeyPointBeforeMagnitude(ByVal Index As Integer) As Double
        Get
            Return mMagBefore(Index)
        End Get
        Set(ByVal Value As Double)
            mMagBefore(Index) = Value
        End Set
    End Property
    ''' <summary>
    ''' Free flags are only stored here. ApplyChanges writes them to the model without changing
    ''' them.
    ''' </summary>
    Public Property KeyPointAfterDirectionFree(ByVal Index As Integer) As Boolean
        Get
            Return mDirAfterFree(Index)
        End Get
        Set(ByVal Value As Boolean)
            mDirAfterFree(Index) = Value
        End Set
    End Property
    Public Property KeyPointBeforeDirectionFree(ByVal Index As Integer) As Boolean
        Get
            Return mDirBeforeFree(Index)
        End Get
        Set(ByVal Value As Boolean)
            mDirBeforeFree(Index) = Value
        End Set
    End Property
    Public Property KeyPointAfterMagnitudeFree(ByVal Index As Integer) As Boolean
        Get
            Return mMagAfterFree(Index)
        End Get
        Set(ByVal Value As Boolean)
            mMagAfterFree(Index) = Value
        End Set
    End Property

    Public Property KeyPointBeforeMagnitudeFree(ByVal Index As Integer) As Boolean
        Get
            Return mMagBeforeFree(Index)
        End Get
        Set(ByVal Value As Boolean)
            mMagBeforeFree(Index) = Value
        End Set
    End Property
    ''' <summary>
    ''' Closure is set when the curve is read, and nothing else in this class changes it.
    ''' </summary>
    Public Function IsCurveClosed() As Boolean
        Return IsClosed
    End Function
End Class
