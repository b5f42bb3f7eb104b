' Holds Point values in a CollectionBase list, filled from a point list or parsed from a delimited
' text file, and offers extents, bounding box, trimming, in-place transforms and splitting into
' sections along an axis. Items are stored as boxed Objects and unboxed by the Item property,
' which every method reads through. Move, TransformToWorkplane and RotateAboutOrigin overwrite
' items in place, while Clone, CreateTrimmedPointArray and ExtractSections return new PointArrays
' holding copies of the structures.
Imports VelroDor.GlobalEnumerations

Namespace GeometricEntities
Public Class PointArray
    Inherits System.Collections.CollectionBase

    ''' <summary> 
    ''' Creates a new instance of the <see cref="PointArray"/> class. 
    ''' </summary> 
    ''' <param name="inputPoints">The points in the array.</param> 
    Public Sub New(ByVal ParamArray inputPoints() As Point)
        ' Passing Nothing to the ParamArray, as CreateTrimmedPointArray does, yields a Nothing
        ' array, so this guard gives an empty list instead of an exception.
        If inputPoints Is Nothing = False Then
            Dim i As Int32
            With inputPoints
                For i = 0 To .Length - 1
                    List.Add(inputPoints(i))
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole file, strips tabs and carriage returns, then splits on line feeds. Each line
    ''' yields one point from its first three tokens that parse as numbers, so "P1,1.5,2,3,7" with a
    ''' comma separator gives (1.5, 2, 3), and lines with fewer than three numbers are dropped.
    ''' </summary>
    Public Sub New(ByVal pointsFile As String, ByVal separator As String)
        'Read the point file and populate the list with the points read
        Dim fs As New System.IO.FileStream(pointsFile, IO.FileMode.Open, IO.FileAccess.Read)
        Dim sr As New System.IO.StreamReader(fs)
        Dim tmpText As String = sr.ReadToEnd
        sr.Close()
        fs.Close()
        'Remove unwanted characters 
        tmpText = tmpText.Replace(Chr(9), "")
        tmpText = tmpText.Replace(Chr(13), "")
        Dim totalText As String = tmpText
        'Read the file line by line
        Dim lines() As String = totalText.Split(Chr(10)) 'Line Feed character separates the lines
        'If separator is not specified, try to guess one
        Dim sepToUse As Char = ""
        ' A Nothing separator compares equal to "" in VB, so it also falls through to guessing
        ' from the first line: comma first, then semicolon, otherwise space.
        If separator <> "" Then
            sepToUse = separator
        ElseIf lines(0).IndexOf(",") >= 0 Then
            sepToUse = ","
        ElseIf lines(0).IndexOf(";") >= 0 Then
            sepToUse = ";"
        Else
            sepToUse = " "
        End If
        Dim i As Integer, j As Integer, items() As String
        Dim X As Double, Y As Double, Z As Double, indx As Integer
        Dim coordinate As Double, tmpPoint As Point
        'Set Culture to English GB to ensure the decimal point in numbers is "."
        Dim myUICulture As String = My.Application.Culture.Name
        My.Application.ChangeUICulture("en-GB")
        'Populate the list of points
        For i = 0 To lines.Length - 1
            ' Any error on a line is swallowed so that one bad line is skipped rather than
            ' aborting the load.
            Try
                If lines(i) <> "" Then
                    items = lines(i).Split(sepToUse)
                    indx = 0
                    j = 0
                    ' Non-numeric tokens, including the empty tokens left by repeated spaces, fail
                    ' TryParse and are skipped without advancing indx.
                    While indx < 3 And j <= items.Length - 1
                        Try
                            If Double.TryParse(items(j), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, coordinate) Then
                                If indx = 0 Then
                                    X = coordinate : indx += 1
                                ElseIf indx = 1 Then
                                    Y = coordinate : indx += 1
                                ElseIf indx = 2 Then
                                    Z = coordinate : indx += 1
                                End If
                            End If
                        Catch
                        Finally
                            j += 1
                        End Try
                    End While
                    ' X, Y and Z still hold values from earlier lines, but they are only used when
                    ' all three were set on this line.
                    If indx = 3 Then 'a point has been constructed
                        tmpPoint = New Point(X, Y, Z)
                        List.Add(tmpPoint)
                    End If
                End If
            Catch
            End Try
        Next
        'Restore the original culture
        My.Application.ChangeUICulture(myUICulture)
    End Sub

    ''' <summary>
    ''' Point is a structure, so the array and the new list hold independent copies; an empty list
    ''' gives a zero-length array and an empty clone.
    ''' </summary>
    Public Function Clone() As PointArray
        Dim tmpData(List.Count - 1) As Point
        For X As Integer = 0 To List.Count - 1
            tmpData(X) = Me.Item(X)
        Next
        Dim PointArray1 As New PointArray(tmpData)
        Return PointArray1
    End Function
    ''' <summary>
    ''' A slot holding Nothing returns Nothing, which for this structure is a default Point at (0,
    ''' 0, 0).
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As Point
        Get
            Dim itemValue As Object = List.Item(index)
            If itemValue Is Nothing Then
                Return Nothing
            Else
                Return DirectCast(itemValue, Point)
            End If
        End Get
        Set(ByVal value As Point)
            List.Item(index) = value
        End Set
    End Property
    Public Sub Add(ByVal point As Point)
        List.Add(point)
    End Sub
    ''' <summary>
    ''' Out-of-range indexes are ignored silently, whereas List.RemoveAt would throw.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        If index > Count - 1 Or index < 0 Then Exit Sub
        List.RemoveAt(index)
    End Sub
    Public Sub Dispose()
        List.Clear()
    End Sub
    ''' <summary>
    ''' The read, add and write back are all needed because Item returns a copy. The Point + Vector
    ''' operator builds a new Point, so Invalid comes back False.
    ''' </summary>
    Public Sub Move(ByVal offset As Vector)
        For i As Integer = 0 To Count - 1
            Me.Item(i) += offset
        Next
    End Sub
    ''' <summary>
    ''' Starts from ±9E+99 sentinels and uses strict comparisons, so on ties the earliest point is
    ''' kept, and one point may fill several outputs. An empty list returns default Points.
    ''' </summary>
    Public Sub GetExtentPoints(ByRef minX As Point, ByRef maxX As Point, ByRef minY As Point, ByRef maxY As Point, ByRef minZ As Point, ByRef maxZ As Point)
        Dim tmpPoint As Point
        Dim xMin As Double = 9.0E+99
        Dim xMax As Double = -9.0E+99
        Dim yMin As Double = 9.0E+99
        Dim yMax As Double = -9.0E+99
        Dim zMin As Double = 9.0E+99
        Dim zMax As Double = -9.0E+99
        Dim tmpPointMaxX As New Point
        Dim tmpPointMaxY As New Point
        Dim tmpPointMaxZ As New Point
        Dim tmpPointMinX As New Point
        Dim tmpPointMinY As New Point
        Dim tmpPointMinZ As New Point
        For i As Integer = 0 To Count - 1
            tmpPoint = Me.Item(i)
            If tmpPoint.X < xMin Then
                xMin = tmpPoint.X
                tmpPointMinX = tmpPoint
            End If
            If tmpPoint.X > xMax Then
                xMax = tmpPoint.X
                tmpPointMaxX = tmpPoint
            End If

            If tmpPoint.Y < yMin Then
                yMin = tmpPoint.Y
                tmpPointMinY = tmpPoint
            End If
            If tmpPoint.Y > yMax Then
                yMax = tmpPoint.Y
                tmpPointMaxY = tmpPoint
            End If

            If tmpPoint.Z < zMin Then
                zMin = tmpPoint.Z
                tmpPointMinZ = tmpPoint
            End If
            If tmpPoint.Z > zMax Then
                zMax = tmpPoint.Z
                tmpPointMaxZ = tmpPoint
            End If
        Next
        minX = tmpPointMinX
        maxX = tmpPointMaxX

        minY = tmpPointMinY
        maxY = tmpPointMaxY

        minZ = tmpPointMinZ
        maxZ = tmpPointMaxZ
    End Sub

    Public Sub TransformToWorkplane(ByVal origin As Point, ByVal xAxis As Vector, ByVal yAxis As Vector, ByVal zAxis As Vector)
        For i As Integer = 0 To Me.Count - 1
            Me.Item(i) = Me.Item(i).TransformToWorkplane(origin, xAxis, yAxis, zAxis)
        Next
    End Sub
    ''' <summary>
    ''' Rotates about the Z axis through the origin and keeps Z; for example, π/2 maps (1, 0, z) to
    ''' roughly (0, 1, z), since Math.Cos(π/2) is not exactly zero.
    ''' </summary>
    Public Sub RotateAboutOrigin(ByVal angleRadians As Double)
        Dim x As Double, y As Double, z As Double, p As Point
        For i As Integer = 0 To Me.Count - 1
            p = Me.Item(i)
            x = (Math.Cos(angleRadians) * p.X - Math.Sin(angleRadians) * p.Y)
            y = (Math.Sin(angleRadians) * p.X + Math.Cos(angleRadians) * p.Y)
            z = p.Z
            Me.Item(i) = New Point(x, y, z)
        Next
    End Sub

    ''' <summary>
    ''' With no points the sentinels are returned unchanged, giving a box whose minimums (9E+99)
    ''' exceed its maximums (-9E+99).
    ''' </summary>
    Public Function GetBoundingBox() As BoundingBox
        Dim maxX As Double, maxY As Double, maxZ As Double
        Dim minX As Double = 9.0E+99
        Dim minY As Double = 9.0E+99
        Dim minZ As Double = 9.0E+99
        maxX = -9.0E+99
        maxY = -9.0E+99
        maxZ = -9.0E+99
        Dim p As Point
        For i As Integer = 0 To Count - 1
            p = Me.Item(i)
            If p.X < minX Then minX = p.X
            If p.Y < minY Then minY = p.Y
            If p.Z < minZ Then minZ = p.Z
            If p.X > maxX Then maxX = p.X
            If p.Y > maxY Then maxY = p.Y
            If p.Z > maxZ Then maxZ = p.Z
        Next
        Return New BoundingBox(minX, minY, minZ, maxX, maxY, maxZ)
    End Function

    ''' <summary>
    ''' Bounds are inclusive, so points lying on the box faces are kept.
    ''' </summary>
    Public Function CreateTrimmedPointArray(ByVal trimmingBox As BoundingBox) As PointArray
        Dim tmpPA As New PointArray(Nothing)
        Dim curPoint As Point
        For Each curPoint In List
            If curPoint.X >= trimmingBox.MinX AndAlso curPoint.X <= trimmingBox.MaxX Then
                If curPoint.Y >= trimmingBox.MinY AndAlso curPoint.Y <= trimmingBox.MaxY Then
                    If curPoint.Z >= trimmingBox.MinZ AndAlso curPoint.Z <= trimmingBox.MaxZ Then
                        tmpPA.Add(curPoint)
                    End If
                End If
            End If
        Next
        Return tmpPA
    End Function


    ''' <summary>
    ''' Groups points whose coordinate on the chosen axis lies within sectionTolerance (inclusive)
    ''' of a seed point, the first unassigned point in list order. Points are compared with the seed
    ''' rather than with each other, and each point lands in exactly one section. Example on X with
    ''' values 0, 5, 0.4, 5.2 and tolerance 0.5: the seed 0 takes 0.4, then the seed 5 takes 5.2,
    ''' giving [[0, 0.4], [5, 5.2]].
    ''' </summary>
    Public Function ExtractSections(ByVal axis As Axis, ByVal sectionTolerance As Double) As PointArray()
        Dim curSection As Integer = 0
        Dim pa() As PointArray = {}
        If Me.Count = 0 Then Return pa
        Dim curCoord As Double
        Select Case axis
            Case Axis.XAxis
                curCoord = Me.Item(0).X
            Case Axis.YAxis
                curCoord = Me.Item(0).Y
            Case Axis.ZAxis
                curCoord = Me.Item(0).Z
        End Select
        ReDim Preserve pa(curSection)
        pa(curSection) = New PointArray(Me.Item(0))
        ' Marks the points already placed in a section. Seeds are not marked, but the next scan
        ' starts after them, so they are never revisited.
        Dim foundPoints(-1) As Boolean 'List of points already considered
        ReDim Preserve foundPoints(Me.Count - 1)
        foundPoints(0) = True
        Dim i As Integer, nextIndex As Integer, newCoord As Double
        i = 1
        'Go through all the points
        Do While (i < Me.Count) 'Each pass through this do loop extracts one section
            'Search for points from position i onwards
            For index As Integer = i To Me.Count - 1
                If foundPoints(index) = False Then
                    Select Case axis
                        Case Axis.XAxis
                            newCoord = Math.Abs(curCoord - Me.Item(index).X)
                        Case Axis.YAxis
                            newCoord = Math.Abs(curCoord - Me.Item(index).Y)
                        Case Axis.ZAxis
                            newCoord = Math.Abs(curCoord - Me.Item(index).Z)
                    End Select
                    If newCoord <= sectionTolerance Then
                        'Add the point to the current section
                        pa(curSection).Add(Me.Item(index))
                        foundPoints(index) = True
                    End If
                End If
            Next
            ' Early exit once the last point has been placed; the seeding loop below would
            ' otherwise find nothing and end the loop anyway.
            If i = Me.Count - 1 And foundPoints(i) = True Then Exit Do
            'Set up the next current coordinate and increment i to point to the next coordinate to be retrieved
            For index As Integer = i To Me.Count - 1
                ' Advancing i here means the next scan starts just after the new seed, and indexes
                ' before it are already placed.
                i = index + 1
                If foundPoints(index) = False Then
                    Select Case axis
                        Case Axis.XAxis
                            curCoord = Me.Item(index).X
                        Case Axis.YAxis
                            curCoord = Me.Item(index).Y
                        Case Axis.ZAxis
                            curCoord = Me.Item(index).Z
                    End Select
                    'Prepare to add a new point array to pa
                    curSection += 1
                    ReDim Preserve pa(curSection)
                    pa(curSection) = New PointArray(Me.Item(index))
                    Exit For
                End If
            Next
        Loop
        Return pa
    End Function
End Class
End Namespace
