Imports System.Runtime.InteropServices

Imports VelroDor.MathLib
Imports VelroDor.GeometricEntities
Imports System.Text

Namespace DMT
Partial Public Class DMTObject

    'The list of triangle blocks.
    Private mBlock() As clsTriangleBlock
    'The total number of triangle blocks in the file.
    Private mTOTBLK As Integer
    'The header string read from the file.
    Private mHeaderString As String
    'The version number of the file.
    Private mVersion As Short
    'The bit-relate flags that define properties of the file.
    Private mFileFlags As Short

    'The list of triangle zones.
    Private mZones() As TriangleZone
    'The total number of zones relating to the triangles.
    Private mTOTZONES As Integer
    'The square length of the x-y zones.
    Private mZoneLength As Double
    'The number of columns of zones.
    Private mNumZonesX As Integer
    'The number of rows of zones.
    Private mNumZonesY As Integer

    'The maximum X value in the file.
    Private mMaxX As Double
    'The minimum X value in the file.
    Private mMinX As Double
    'The maximum Y value in the file.
    Private mMaxY As Double
    'The minimum Y value in the file.
    Private mMinY As Double
    'The maximum Z value in the file.
    Private mMaxZ As Double
    'The minimum Z value in the file.
    Private mMinZ As Double
    Private mZProjection As Vector

    ''' <summary>
    ''' Reads the DMT file.
    ''' </summary>
    ''' <param name="BR">The binary reader</param>
    ''' <remarks></remarks>
    Private Sub Read(ByVal BR As IO.BinaryReader)
        Try
            'Read DMT file.

            Dim HL As Integer = 0
            Dim ATB As Integer
            Dim ATN As Integer
            Dim J As Integer
            Do
                J = BR.Read
                ' BR.Read returns -1 at end of stream. HL counts the header characters including
                ' the zero terminator, and stops at 256 if none is found.
                If J = -1 Then Throw New System.Exception("Invalid header in DMT file")
                If J = 0 Then
                    HL = HL + 1
                    Exit Do
                Else
                    HL = HL + 1
                    If HL = 256 Then Exit Do
                End If
            Loop

            ' Counting the header consumed it, so the stream goes back to the start and the header
            ' is read again as raw bytes.
            BR.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            BR.BaseStream.Position = 0

            Dim H() As Byte = BR.ReadBytes(HL)
            Dim ASCII As New System.Text.ASCIIEncoding()
            mHeaderString = ASCII.GetString(H)

            mVersion = ReadUInt16AsShort(BR)
            If mVersion <> 1000 Then
                Throw New System.Exception("Unsupport DMT file version")
            End If

            ' Only bit 0 is tested below.
            mFileFlags = CType(ReadUInt32AsInteger(BR), Short)

            mTOTBLK = ReadUInt32AsInteger(BR)
            ATN = ReadUInt32AsInteger(BR)  'Total number of nodes
            ATB = ReadUInt32AsInteger(BR)  'Total number of triangles

            'Check the total blocks, trinagles and points.
            If mTOTBLK = 0 Then Throw New System.Exception("No triangle blocks found in DMT file")
            If ATN = 0 Then Throw New System.Exception("No triangle nodes found in DMT file")
            If ATB = 0 Then Throw New System.Exception("No triangles found in DMT file")

            'Each block holds at least its header and its trailing version number.
            If mTOTBLK < 0 OrElse CLng(mTOTBLK) * 14L > BR.BaseStream.Length - BR.BaseStream.Position Then
                ' Fourteen bytes per block is three 32-bit counts plus the 2-byte trailing
                ' version. So 1000 blocks need at least 14000 bytes left. CLng keeps the product
                ' from overflowing Integer.
                Throw New System.Exception("Invalid number of triangle blocks in DMT file")
            End If

            Dim NT As Integer = ATN + ATB
            Dim N As Integer = 0
            Dim M As Short = 0
            ReDim mBlock(mTOTBLK - 1)

            Dim NodeSizeIsSingle As Boolean
            ' File flag bit 0 set means node values are stored as 4-byte Singles. Clear means
            ' 8-byte Doubles.
            If (mFileFlags And 1) > 0 Then NodeSizeIsSingle = True Else NodeSizeIsSingle = False

            For Loop1 As Integer = 0 To mTOTBLK - 1
                mBlock(Loop1) = New clsTriangleBlock

                mBlock(Loop1).mBLKFLAGS = ReadUInt32AsInteger(BR)
                mBlock(Loop1).mNUMNOD = ReadUInt32AsInteger(BR)
                mBlock(Loop1).mNUMTRI = ReadUInt32AsInteger(BR)

                Dim HaveBlkNrls As Boolean
                ' Block flag bit 0 set means each node holds three normal values after its three
                ' position values.
                If (mBlock(Loop1).mBLKFLAGS And 1) > 0 Then HaveBlkNrls = True Else HaveBlkNrls = False

                'Check that the block sizes fit within the remaining data.
                If mBlock(Loop1).mNUMNOD < 0 OrElse mBlock(Loop1).mNUMTRI < 0 Then
                    ' Counts of 2^31 or more come back negative from ReadUInt32AsInteger, and that
                    ' is caught here. The size check below then needs the counts to be
                    ' non-negative.
                    Throw New System.Exception("Invalid triangle block size in DMT file")
                End If
                ' The file flag gives 4 or 8 bytes per value, and the block flag gives 6 or 3
                ' values per node. Example: doubles with normals, 100 nodes and 50 triangles need
                ' 100*48 + 50*6 + 2 = 5102 bytes.
                Dim NodeBytes As Long = If(NodeSizeIsSingle, 4L, 8L) * If(HaveBlkNrls, 6L, 3L)
                Dim TriBytes As Long = If(mBlock(Loop1).mNUMNOD <= 65536, 6L, 12L)
                Dim BlockBytes As Long = CLng(mBlock(Loop1).mNUMNOD) * NodeBytes + _
                                         CLng(mBlock(Loop1).mNUMTRI) * TriBytes + 2L
                If BlockBytes > BR.BaseStream.Length - BR.BaseStream.Position Then
                    Throw New System.Exception("Invalid triangle block size in DMT file")
                End If

                ' A count of 0 gives ReDim an upper bound of -1, which makes an empty array.
                ReDim mBlock(Loop1).mNode(mBlock(Loop1).mNUMNOD - 1)
                ReDim mBlock(Loop1).mTriangle(mBlock(Loop1).mNUMTRI - 1)

                For K As Integer = 0 To mBlock(Loop1).NumberOfNodes - 1
                    If HaveBlkNrls Then
                        'The nodes contain normals.
                        If NodeSizeIsSingle Then
                            Dim L(5) As Single
                            Dim B4() As Byte = BR.ReadBytes(24)
                            For J = 0 To 5
                                L(J) = BitConverter.ToSingle(B4, J * 4)
                            Next J
                            mBlock(Loop1).mNode(K) = New clsTriangleNode(L(0), L(1), L(2), L(3), L(4), L(5))
                        Else
                            Dim L(5) As Double
                            Dim B8() As Byte = BR.ReadBytes(48)
                            For J = 0 To 5
                                L(J) = BitConverter.ToDouble(B8, J * 8)
                            Next J
                            mBlock(Loop1).mNode(K) = New clsTriangleNode(L(0), L(1), L(2), L(3), L(4), L(5))
                        End If
                    Else
                        'The nodes do not contain normals.
                        If NodeSizeIsSingle Then
                            Dim L(2) As Single
                            Dim B4() As Byte = BR.ReadBytes(12)
                            For J = 0 To 2
                                L(J) = BitConverter.ToSingle(B4, J * 4)
                            Next J
                            mBlock(Loop1).mNode(K) = New clsTriangleNode(L(0), L(1), L(2))
                        Else
                            Dim L(2) As Double
                            Dim B8() As Byte = BR.ReadBytes(24)
                            For J = 0 To 2
                                L(J) = BitConverter.ToDouble(B8, J * 8)
                            Next J
                            mBlock(Loop1).mNode(K) = New clsTriangleNode(L(0), L(1), L(2))
                        End If
                    End If
                    N = N + 1
                Next K

                For L As Integer = 0 To mBlock(Loop1).NumberOfTriangles - 1
                    ' Must match the threshold in WriteDMTFile. A block of 65536 nodes or fewer
                    ' stores 6 bytes per triangle, a larger block 12.
                    If mBlock(Loop1).NumberOfNodes <= 65536 Then
                        'Read the node indeces as 16bit integers.
                        Dim L2(2) As Integer
                        Dim B8() As Byte = BR.ReadBytes(6)
                        Dim B4(11) As Byte
                        For J = 0 To 2
                            B4(J * 4) = B8(J * 2)
                            B4((J * 4) + 1) = B8((J * 2) + 1)
                            ' The two high bytes are zeroed, so the 16-bit index reads as
                            ' unsigned, 0 to 65535, and never as negative.
                            B4((J * 4) + 2) = CByte(0)
                            B4((J * 4) + 3) = CByte(0)
                            L2(J) = BitConverter.ToInt32(B4, J * 4)
                        Next J
                        mBlock(Loop1).mTriangle(L) = New clsTriangleBlock.clsTriangle(L2(0), L2(1), L2(2))
                    Else
                        'Read the node indeces as 32bit integers.
                        Dim L2(2) As Integer
                        Dim B4() As Byte = BR.ReadBytes(12)
                        For J = 0 To 2
                            L2(J) = BitConverter.ToInt32(B4, J * 4)
                        Next J
                        mBlock(Loop1).mTriangle(L) = New clsTriangleBlock.clsTriangle(L2(0), L2(1), L2(2))
                    End If

                    With mBlock(Loop1).mTriangle(L)
                        ' Indices are checked before TriangleNode reads them below, because
                        ' TriangleNode indexes mNode with them directly.
                        If .Node1 < 0 OrElse .Node1 >= mBlock(Loop1).mNUMNOD OrElse _
                           .Node2 < 0 OrElse .Node2 >= mBlock(Loop1).mNUMNOD OrElse _
                           .Node3 < 0 OrElse .Node3 >= mBlock(Loop1).mNUMNOD Then
                            Throw New System.Exception("Triangle node index out of range in DMT file")
                        End If
                    End With

                    For J = 0 To 2
                        ' The limits are built from triangle corners only, so a node that no
                        ' triangle uses does not widen them. They only ever grow, so the limits
                        ' must have been reset, as ClearDMTFile does, before reading.
                        If mBlock(Loop1).TriangleNode(L, J).XYZ.X < mMinX Then mMinX = mBlock(Loop1).TriangleNode(L, J).XYZ.X
                        If mBlock(Loop1).TriangleNode(L, J).XYZ.X > mMaxX Then mMaxX = mBlock(Loop1).TriangleNode(L, J).XYZ.X
                        If mBlock(Loop1).TriangleNode(L, J).XYZ.Y < mMinY Then mMinY = mBlock(Loop1).TriangleNode(L, J).XYZ.Y
                        If mBlock(Loop1).TriangleNode(L, J).XYZ.Y > mMaxY Then mMaxY = mBlock(Loop1).TriangleNode(L, J).XYZ.Y
                        If mBlock(Loop1).TriangleNode(L, J).XYZ.Z < mMinZ Then mMinZ = mBlock(Loop1).TriangleNode(L, J).XYZ.Z
                        If mBlock(Loop1).TriangleNode(L, J).XYZ.Z > mMaxZ Then mMaxZ = mBlock(Loop1).TriangleNode(L, J).XYZ.Z
                    Next J

                    N = N + 1
                Next L

                'Just read the version number.
                M = ReadUInt16AsShort(BR)
                ' Every block ends with a copy of the file version, so a mismatch here means the
                ' block sizes and the data are out of step.
                If M <> mVersion Then Throw New Exception("Invalid DMT file: block version does not match file version.")
            Next Loop1

        Catch ex As System.Exception

            'Something went wrong whilst reading the file.  Ensure that no partially
            'read content is retained by the object.
            ClearDMTFile()

            ' ClearDMTFile has already emptied the blocks and reset the limits. Only the inner
            ' message survives in the new exception.
            Throw New System.Exception("Error reading DMT File..." & vbCrLf & ex.Message)
        Finally
            If BR IsNot Nothing Then
                ' Closing the reader also closes the stream it wraps, so the caller's stream is
                ' closed on success and on failure alike.
                BR.Close()
                BR = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Adds a new block to the DMT object.  The triangle nodes in the
    ''' block are copied.
    ''' </summary>
    ''' <param name="NewBlock"></param>
    ''' <remarks></remarks>
    Public Sub AddTriangleBlock(ByVal NewBlock As DMT.DMTObject.clsTriangleBlock)
        If NewBlock Is Nothing Then
            Throw New System.Exception("Triangle block not defined.")
        End If
        If NewBlock.mNUMTRI = 0 Then
            Throw New System.Exception("No triangles in the block.")
        End If

        'Add the block to the array
        ReDim Preserve mBlock(mTOTBLK)
        ' The block is copied, so later changes to NewBlock do not reach the stored block. The
        ' copy goes in at index mTOTBLK before the count is raised.
        mBlock(mTOTBLK) = NewBlock.Copy()
        mTOTBLK += 1

        'Now, go through all the nodes in the block and update
        'the bounding box of the file.
        For Loop1 As Integer = 0 To NewBlock.NumberOfNodes - 1
            ' Unlike Read, every node widens the limits here, including nodes that no triangle
            ' uses. The limits only grow.
            If mBlock(mTOTBLK - 1).Node(Loop1).XYZ.X < mMinX Then mMinX = mBlock(mTOTBLK - 1).Node(Loop1).XYZ.X
            If mBlock(mTOTBLK - 1).Node(Loop1).XYZ.X > mMaxX Then mMaxX = mBlock(mTOTBLK - 1).Node(Loop1).XYZ.X
            If mBlock(mTOTBLK - 1).Node(Loop1).XYZ.Y < mMinY Then mMinY = mBlock(mTOTBLK - 1).Node(Loop1).XYZ.Y
            If mBlock(mTOTBLK - 1).Node(Loop1).XYZ.Y > mMaxY Then mMaxY = mBlock(mTOTBLK - 1).Node(Loop1).XYZ.Y
            If mBlock(mTOTBLK - 1).Node(Loop1).XYZ.Z < mMinZ Then mMinZ = mBlock(mTOTBLK - 1).Node(Loop1).XYZ.Z
            If mBlock(mTOTBLK - 1).Node(Loop1).XYZ.Z > mMaxZ Then mMaxZ = mBlock(mTOTBLK - 1).Node(Loop1).XYZ.Z
        Next
    End Sub

    ''' <summary>
    ''' Clears the contents of the DMT file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearDMTFile()
        'Clears the current dmt file.
        mMinX = 9.0E+99
        ' The sentinels are chosen so the first coordinate compared replaces both the minimum and
        ' the maximum.
        mMaxX = -9.0E+99
        mMinY = 9.0E+99
        mMaxY = -9.0E+99
        mMinZ = 9.0E+99
        mMaxZ = -9.0E+99

        ' The zones, the header string and the version keep their previous values.
        mTOTBLK = 0 : mBlock = Nothing
    End Sub

    ''' <summary>
    ''' Gets the number of triangle blocks in the file.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberOfBlocks() As Integer
        Get
            Return mTOTBLK
        End Get
    End Property

    ''' <summary>
    ''' Gets the total number of triangles in the file.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TotalNumberOfTriangles() As Integer
        Get
            Dim n1 As Integer = 0
            For Loop1 As Integer = 0 To mTOTBLK - 1
                n1 += mBlock(Loop1).mNUMTRI
            Next Loop1
            Return n1
        End Get
    End Property

    ''' <summary>
    ''' Gets the total number of nodes in the file.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TotalNumberOfNodes() As Integer
        Get
            Dim N1 As Integer = 0
            For loop1 As Integer = 0 To mTOTBLK - 1
                N1 += mBlock(loop1).mNUMNOD
            Next loop1
            Return N1
        End Get
    End Property

    ''' <summary>
    ''' Gets a particular triangle block.
    ''' </summary>
    ''' <value>Triangle block index</value>
    ''' <returns>Triangle block</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Block(ByVal Index As Integer) As clsTriangleBlock
        Get
            If Index < 0 Or Index > mTOTBLK - 1 Then
                Throw New System.Exception("Triangle block index out of range.")
            End If
            'Return the block.
            Return mBlock(Index)
        End Get
    End Property

    ''' <summary>
    ''' Writes the current content of the DMT object to the file
    ''' specified.
    ''' </summary>
    ''' <param name="DMTFile">The filename of the file to write</param>
    ''' <remarks>The file, if it exists, is not overwritten by this
    ''' function but instead an exception is thrown.  This is to
    ''' prevent accidental deletion of an existing file.</remarks>
    Public Sub WriteDMTFile(ByVal DMTFile As String)
        ' File.OpenWrite does not truncate an existing file, so writing over a longer file would
        ' leave its old tail bytes after the new data.
        If IO.File.Exists(DMTFile) Then
            Throw New Exception("The dmt file already exists.  Ensure you delete it first.")
        End If

        Dim W As System.IO.BinaryWriter = Nothing
        Try
            W = New Global.System.IO.BinaryWriter(IO.File.OpenWrite(DMTFile))
        Catch ex As System.Exception
            If W IsNot Nothing Then
                W.Close()
                W = Nothing
            End If
            Throw New Exception("Unable to create DMT file.")
        End Try

        Try
            'Write dmt file.
            mHeaderString = "PowerSolutionDOTNetOLE v1.2 " & Date.Now.ToShortDateString
            If mHeaderString.Length > 256 Then mHeaderString = mHeaderString.Substring(0, 256)
            mHeaderString = mHeaderString + Chr(0)
            W.Write(System.Text.Encoding.ASCII.GetBytes(mHeaderString))

            'Version
            Dim Version As Short = 1000
            WriteShortAsUInt16(W, Version)

            'Extra flags
            Dim Flags As Integer = 0
            ' File flag bit 0 is written clear, so Read expects every position and normal value as
            ' an 8-byte Double.
            WriteLongAsUInt32(W, Flags)

            'Total number of blocks
            WriteLongAsUInt32(W, mTOTBLK)
            'Total number nodes and triangles
            WriteLongAsUInt32(W, TotalNumberOfNodes)
            WriteLongAsUInt32(W, TotalNumberOfTriangles)

            For loop1 As Integer = 0 To mTOTBLK - 1
                'Write the block heading.
                WriteLongAsUInt32(W, mBlock(loop1).mBLKFLAGS)
                WriteLongAsUInt32(W, mBlock(loop1).mNUMNOD)
                WriteLongAsUInt32(W, mBlock(loop1).mNUMTRI)

                'Write the node details.
                For loop2 As Integer = 0 To mBlock(loop1).NumberOfNodes - 1
                    W.Write(mBlock(loop1).mNode(loop2).XYZ.X)
                    W.Write(mBlock(loop1).mNode(loop2).XYZ.Y)
                    W.Write(mBlock(loop1).mNode(loop2).XYZ.Z)

                    ' The normals are written only when block flag bit 0 is set, which is the same
                    ' test Read uses. Every node of such a block then needs a valid IJK.
                    If (mBlock(loop1).mBLKFLAGS And 1) > 0 Then
                        'The nodes contain normal data.
                        W.Write(mBlock(loop1).mNode(loop2).IJK.I)
                        W.Write(mBlock(loop1).mNode(loop2).IJK.J)
                        W.Write(mBlock(loop1).mNode(loop2).IJK.K)
                    End If
                Next

                'Write the triangles.
                For Loop2 As Integer = 0 To mBlock(loop1).NumberOfTriangles - 1
                    ' Read picks the same 16 or 32-bit index width from the node count, so this
                    ' threshold must stay equal to the one there. With 65536 nodes the largest
                    ' index is 65535, which still fits in 16 bits.
                    If mBlock(loop1).NumberOfNodes <= 65536 Then
                        WriteLongAsUInt16(W, mBlock(loop1).mTriangle(Loop2).Node1)
                        WriteLongAsUInt16(W, mBlock(loop1).mTriangle(Loop2).Node2)
                        WriteLongAsUInt16(W, mBlock(loop1).mTriangle(Loop2).Node3)
                    Else
                        WriteLongAsUInt32(W, mBlock(loop1).mTriangle(Loop2).Node1)
                        WriteLongAsUInt32(W, mBlock(loop1).mTriangle(Loop2).Node2)
                        WriteLongAsUInt32(W, mBlock(loop1).mTriangle(Loop2).Node3)
                    End If
                Next

                'Write the version number at the end of each block.
                W.Write(Version)
            Next loop1
        Catch ex As System.Exception
            ' Only the message is kept. A partly written file stays on disk, so a retry with the
            ' same name fails the existence check above.
            Throw New System.Exception("Error writing DMT File..." & vbCrLf & ex.Message)
        Finally
            If W IsNot Nothing Then
                W.Close()
                W = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Scales the whole model by the scale ratio given.
    ''' </summary>
    ''' <param name="Factor">Scale factor</param>
    ''' <remarks></remarks>
    Public Sub ScaleDMT(ByVal Factor As Double)
        'Scale the DMT model
        For Loop1 As Integer = 0 To mBlock.Length - 1
            For Loop2 As Integer = 0 To Block(Loop1).mNode.Length - 1
                ' Scaling is about the origin. Unit normals keep their direction under a positive
                ' factor, so they are left as they are.
                Block(Loop1).mNode(Loop2).XYZ *= Factor
            Next
        Next

        'Update the bounding box by studying each triangle in turn.
        mMinX *= Factor
        ' For a positive factor the limits scale exactly with the nodes, so they need no
        ' recalculation.
        mMaxX *= Factor
        mMinY *= Factor
        mMaxY *= Factor
        mMinZ *= Factor
        mMaxZ *= Factor
        If Factor < 0 Then
            Dim T As Double = mMinX : mMinX = mMaxX : mMaxX = T
            T = mMinY : mMinY = mMaxY : mMaxY = T
            T = mMinZ : mMinZ = mMaxZ : mMaxZ = T
        End If
    End Sub

    ''' <summary>
    ''' Finds the point in the DMT object nearest to a given point.
    ''' </summary>
    ''' <param name="CheckPoint">The point to test</param>
    ''' <param name="NearBlock">The block containing the nearest node</param>
    ''' <param name="NearNode">The node index of the nearest node</param>
    ''' <returns>The nearest point in the model</returns>
    ''' <remarks></remarks>
    Public Function FindNearestNode(ByVal CheckPoint As Point, _
                                    ByRef NearBlock As Integer, _
                                    ByRef NearNode As Integer) As Point

        Dim MinDist As Double = 9.0E+99
        Dim CD As Double
        For Loop1 As Integer = 0 To mBlock.Length - 1
            For Loop2 As Integer = 0 To mBlock(Loop1).mNode.Length - 1
                ' Squared lengths give the same ordering as true distances without taking square
                ' roots.
                CD = (mBlock(Loop1).mNode(Loop2).XYZ - CheckPoint).Len2
                ' The strict comparison keeps the first of several equally near nodes.
                If CD < MinDist Then
                    MinDist = CD
                    NearBlock = Loop1
                    NearNode = Loop2
                End If
            Next
        Next

        ' With no nodes at all, NearBlock and NearNode keep the values the caller passed in.
        Return mBlock(NearBlock).mNode(NearNode).XYZ
    End Function

    ''' <summary>
    ''' Creates a PointArray of the nodes located with the given block.
    ''' </summary>
    ''' <param name="Block"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBlockNodePoints(ByVal Block As Integer) As PointArray
        If Block < 0 Or Block >= mTOTBLK Then
            Throw New System.Exception("Invalid block number")
        End If

        Dim PA As PointArray = New PointArray(Nothing)

        For Each Node As clsTriangleNode In mBlock(Block).mNode
            PA.Add(Node.XYZ)
        Next

        Return PA
    End Function

    ''' <summary>
    ''' Updates the node positions of the given block.
    ''' </summary>
    ''' <param name="Block"></param>
    ''' <param name="Points"></param>
    ''' <remarks></remarks>
    Public Sub SetBlockNodePoints(ByVal Block As Integer, _
                                  ByVal Points As PointArray)
        If Block < 0 Or Block >= mTOTBLK Then
            Throw New System.Exception("Invalid block number")
        End If

        If Points.Count <> mBlock(Block).NumberOfNodes Then
            Throw New System.Exception("The point array must have the same number " & _
                                       "of points as the block has triangle nodes.")
        End If

        ' SetBlockNodePoints clears the block flags after moving the nodes, so the writer stores
        ' no normals for this block. The IJK values stay on the nodes.
        For loop1 As Integer = 0 To mBlock(Block).mNode.Length - 1
            mBlock(Block).mNode(loop1).XYZ = Points(loop1)
        Next

        'Make sure no normals are present.
        mBlock(Block).mBLKFLAGS = 0

        'Finally, recalculate the bounding box of the data.
        RecalculateLimits()
    End Sub

    ''' <summary>
    ''' Updates the bounding box of the DMT object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RecalculateLimits()
        mMinX = 9.0E+99 : mMaxX = -9.0E+99
        mMinY = 9.0E+99 : mMaxY = -9.0E+99
        mMinZ = 9.0E+99 : mMaxZ = -9.0E+99

        ' Only triangle corners count, as in Read, while GetBoundingBox counts every node. The two
        ' can therefore differ. mBlock must not be Nothing.
        For Loop1 As Integer = 0 To mBlock.Length - 1
            For Loop2 As Integer = 0 To mBlock(Loop1).NumberOfTriangles - 1
                For Loop3 As Integer = 0 To 2
                    If mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.X < mMinX Then mMinX = mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.X
                    If mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.X > mMaxX Then mMaxX = mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.X
                    If mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.Y < mMinY Then mMinY = mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.Y
                    If mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.Y > mMaxY Then mMaxY = mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.Y
                    If mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.Z < mMinZ Then mMinZ = mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.Z
                    If mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.Z > mMaxZ Then mMaxZ = mBlock(Loop1).TriangleNode(Loop2, Loop3).XYZ.Z
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Translates the model the distance and direction given by 
    ''' the offset vector.
    ''' </summary>
    ''' <param name="Offset"></param>
    ''' <remarks></remarks>
    Public Sub Move(ByVal Offset As Vector)
        ' The stored limits move with the nodes. ZoneDMTFile and the zone lookups read those
        ' limits.
        For Loop1 As Integer = 0 To mBlock.Length - 1
            For Loop2 As Integer = 0 To mBlock(Loop1).mNode.Length - 1
                mBlock(Loop1).Node(Loop2).XYZ += Offset
            Next
        Next
        mMinX += Offset.I : mMaxX += Offset.I
        mMinY += Offset.J : mMaxY += Offset.J
        mMinZ += Offset.K : mMaxZ += Offset.K
    End Sub

    ''' <summary>
    ''' Calculates and returns the bounding box of the 
    ''' current dmt object.
    ''' </summary>
    ''' <returns>The bounding box of the dmt object</returns>
    ''' <remarks></remarks>
    Public Function GetBoundingBox() As BoundingBox
        ' This box is built fresh from every node and does not use or change the stored limits.
        ' With no nodes, the min values stay above the max values.
        Dim MinX As Double = 9.0E+99
        Dim MaxX As Double = -MinX
        Dim MinY As Double = MinX
        Dim MaxY As Double = MaxX
        Dim MinZ As Double = MinX
        Dim MaxZ As Double = MaxX

        For Loop1 As Integer = 0 To mBlock.Length - 1
            For Loop2 As Integer = 0 To mBlock(Loop1).mNode.Length - 1
                If mBlock(Loop1).Node(Loop2).XYZ.X < MinX Then MinX = mBlock(Loop1).Node(Loop2).XYZ.X
                If mBlock(Loop1).Node(Loop2).XYZ.X > MaxX Then MaxX = mBlock(Loop1).Node(Loop2).XYZ.X
                If mBlock(Loop1).Node(Loop2).XYZ.Y < MinY Then MinY = mBlock(Loop1).Node(Loop2).XYZ.Y
                If mBlock(Loop1).Node(Loop2).XYZ.Y > MaxY Then MaxY = mBlock(Loop1).Node(Loop2).XYZ.Y
                If mBlock(Loop1).Node(Loop2).XYZ.Z < MinZ Then MinZ = mBlock(Loop1).Node(Loop2).XYZ.Z
                If mBlock(Loop1).Node(Loop2).XYZ.Z > MaxZ Then MaxZ = mBlock(Loop1).Node(Loop2).XYZ.Z
            Next
        Next

        Return New BoundingBox(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
    End Function

    ''' <summary>
    ''' Rotates the triangle model about the Z axis through the 
    ''' origin point given.
    ''' </summary>
    ''' <param name="Origin">The point about which to rotate</param>
    ''' <param name="Angle">The angle through which to rotate the model in radians</param>
    ''' <remarks></remarks>
    Public Sub RotateAboutZAxis(ByVal Origin As Point, ByVal Angle As Double)
        ' The stored limits are recalculated once the nodes are rotated.
        For Loop1 As Integer = 0 To mBlock.Length - 1
            For Loop2 As Integer = 0 To mBlock(Loop1).mNode.Length - 1
                mBlock(Loop1).Node(Loop2).XYZ = mBlock(Loop1).Node(Loop2).XYZ.RotateAboutPoint(Origin, Angle)
            Next
        Next
        RecalculateLimits()
    End Sub

    ''' <summary>
    ''' Transforms the triangle model from the standard XYZ coord
    ''' system to the workplane defined by the given origin in the 
    ''' standard system, and the redefined X-Y-Z axes.
    ''' </summary>
    ''' <param name="Origin">The origin of the workplane</param>
    ''' <param name="XAxis">The new X-axis</param>
    ''' <param name="YAxis">The new Y-axis</param>
    ''' <param name="ZAxis">The new Z-axis</param>
    ''' <remarks></remarks>
    Public Sub TransformToWorkplane(ByVal Origin As Point, ByVal XAxis As Vector, _
                                    ByVal YAxis As Vector, ByVal ZAxis As Vector)

        For Loop1 As Integer = 0 To mBlock.Length - 1
            For Loop2 As Integer = 0 To mBlock(Loop1).mNode.Length - 1
                'Transform the XYZ offset
                mBlock(Loop1).Node(Loop2).XYZ = mBlock(Loop1).Node(Loop2).XYZ.TransformToWorkplane(Origin, XAxis, YAxis, ZAxis)

                'Now, transform the normal if  it exists.
                If Not mBlock(Loop1).Node(Loop2).IJK.Invalid Then
                    ' Normals are directions, so they take only the axes and no origin.
                    mBlock(Loop1).Node(Loop2).IJK = mBlock(Loop1).Node(Loop2).IJK.TransformToWorkplane(XAxis, YAxis, ZAxis)
                End If
            Next
        Next
        RecalculateLimits()
    End Sub

    ''' <summary>
    ''' Transforms the triangle model from the workplane defined by the given origin and XYZ axes, 
    ''' back to the standard world XYZ system.  This is the reverse of the transform to a workplane,
    ''' performed by the inline method.
    ''' </summary>
    ''' <param name="Origin">The origin of the workplane to transform from.</param>
    ''' <param name="XAxis">The X axis of the workplane to transform from.</param>
    ''' <param name="YAxis">The Y axis of the workplane to transform from.</param>
    ''' <param name="ZAxis">The Z axis of the workplane to transform from.</param>
    ''' <remarks></remarks>
    Public Sub TransformFromWorkplane(ByVal Origin As Point, ByVal XAxis As Vector, _
                                      ByVal YAxis As Vector, ByVal ZAxis As Vector)

        For Loop1 As Integer = 0 To mBlock.Length - 1
            For Loop2 As Integer = 0 To mBlock(Loop1).mNode.Length - 1
                'Transform the XYZ offset
                mBlock(Loop1).Node(Loop2).XYZ = mBlock(Loop1).Node(Loop2).XYZ.TransformFromWorkplane(Origin, XAxis, YAxis, ZAxis)

                'Now, transform the normal if  it exists.
                If Not mBlock(Loop1).Node(Loop2).IJK.Invalid Then
                    ' Normals are directions, so they take only the axes and no origin.
                    mBlock(Loop1).Node(Loop2).IJK = mBlock(Loop1).Node(Loop2).IJK.TransformFromWorkplane(XAxis, YAxis, ZAxis)
                End If
            Next
        Next
        RecalculateLimits()
    End Sub


    ''' <summary>
    ''' Writes a long integer to the file as 16bit integer
    ''' </summary>
    ''' <param name="BW"></param>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Private Sub WriteLongAsUInt16(ByRef BW As IO.BinaryWriter, _
                                               ByVal Value As Integer)
        ' Convert.ToUInt16 throws an OverflowException for negative values or values above 65535.
        Dim v As UInt16 = Convert.ToUInt16(Value)
        BW.Write(v)
    End Sub



    ''' <summary>
    ''' Writes a long integer to the file as 32bit integer
    ''' </summary>
    ''' <param name="BW"></param>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Private Sub WriteLongAsUInt32(ByRef BW As IO.BinaryWriter, _
                                   ByVal Value As Integer)
        ' Convert.ToUInt32 throws an OverflowException for negative values. Negative counts or
        ' flags cannot be written.
        Dim v As UInt32 = Convert.ToUInt32(Value)
        BW.Write(v)
    End Sub

    ''' <summary>
    ''' Writes a Short integer to the file as 16bit integer
    ''' </summary>
    ''' <param name="BW"></param>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Private Sub WriteShortAsUInt16(ByRef BW As IO.BinaryWriter, _
                                   ByVal Value As Short)
        ' Negative Short values throw an OverflowException here.
        Dim v As UInt16 = Convert.ToUInt16(Value)
        BW.Write(v)
    End Sub

    ''' <summary>
    ''' Reads an unsigned 16 bit integer from the file as a long integer.
    ''' </summary>
    ''' <param name="BR">The binary reader</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadUInt16AsLong(ByRef BR As IO.BinaryReader) As Integer
        ' Padding to 8 bytes and reading the first four widens the value without sign, giving 0 to
        ' 65535.
        Dim Us As UShort = BR.ReadUInt16
        Dim B1() As Byte = System.BitConverter.GetBytes(Us)
        ReDim Preserve B1(7)
        Dim L As Integer = System.BitConverter.ToInt32(B1, 0)
        Return L
    End Function

    ''' <summary>
    ''' Reads an unsigned 16 bit integer from the file as a short integer.
    ''' </summary>
    ''' <param name="BR">The binary reader</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadUInt16AsShort(ByRef BR As IO.BinaryReader) As Short
        ' Values above 32767 come back negative. Example: 40000 gives -25536. The expected version
        ' 1000 is unaffected.
        Dim Us As UShort = BR.ReadUInt16
        Dim B1() As Byte = System.BitConverter.GetBytes(Us)
        Dim S As Short = System.BitConverter.ToInt16(B1, 0)
        Return S
    End Function

    ''' <summary>
    ''' Reads an unsigned 32 bit integer from the file as a long integer.
    ''' </summary>
    ''' <param name="BR">The binary reader</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadUInt32AsInteger(ByRef BR As IO.BinaryReader) As Integer
        ' The bits are reinterpreted, not range-checked. Example: FF FF FF FF becomes -1, and 80
        ' 00 00 00 becomes Integer.MinValue.
        Dim Us As UInt32 = BR.ReadUInt32
        Dim B1() As Byte = System.BitConverter.GetBytes(Us)
        Dim L As Integer = System.BitConverter.ToInt32(B1, 0)
        Return L
    End Function

    ''' <summary>
    ''' Returns the Distance of P0 from the object. 
    ''' </summary>
    ''' <param name="P0"></param>
    ''' <returns>-ve = inside object</returns>
    ''' <remarks></remarks>
    Public Function GetDistanceFromObject(ByVal P0 As Point) As Double
        Dim Md As Double = 9.0E+99
        ' Pn stays 0 when no triangle gets tested, so the result is then 0.
        Dim Pn As Integer = 0

        'First go through all the node points and store the shortest distance
        'to possible PNs. Define a zone range as √MD. If the shortest distance
        'from P0 to a node is less than √MD then include that node.

        For Loop1 As Integer = 0 To mBlock.Length - 1
            For Loop2 As Integer = 0 To mBlock(Loop1).mNUMTRI - 1
                Dim L0 As Double = (Me(Loop1).TriangleNode(Loop2, 0).XYZ - P0).Len2
                Dim L1 As Double = (Me(Loop1).TriangleNode(Loop2, 1).XYZ - P0).Len2
                Dim L2 As Double = (Me(Loop1).TriangleNode(Loop2, 2).XYZ - P0).Len2
                ' RM is a squared distance, compared with squared corner distances. Before any hit
                ' it is 8.1E+199, still a finite Double, so the first triangle always gets tested.
                Dim RM As Double = Md * Md
                Dim PrevMd As Double = Md

                'If the node is within this range then project the point into the workplane defined
                'by the triangle.
                If Not (L0 < RM OrElse L1 < RM OrElse L2 < RM) Then Continue For

                'Calculate the workplane.
                Dim O As Point = Me(Loop1).TriangleNode(Loop2, 0).XYZ
                ' O is corner 0 and X runs along edge 0-1, so corner 0 maps to the workplane
                ' origin.
                Dim X As Vector = Me(Loop1).TriangleNode(Loop2, 1).XYZ - Me(Loop1).TriangleNode(Loop2, 0).XYZ
                X = X.Normalize
                Dim Y As Vector = Me(Loop1).TriangleNode(Loop2, 2).XYZ - Me(Loop1).TriangleNode(Loop2, 0).XYZ
                Y = Y.Normalize
                Dim Z As Vector = X ^ Y
                Z = Z.Normalize
                Y = Z ^ X

                'Transform all the points into the workplane.
                Dim L(2) As Point
                For Loop3 As Integer = 0 To 2
                    L(Loop3) = Me(Loop1).TriangleNode(Loop2, Loop3).XYZ.TransformToWorkplane(O, X, Y, Z)
                Next
                Dim P1 As Point = P0.TransformToWorkplane(O, X, Y, Z)

                'Find if point in triangle.
                Dim C01 As Integer = GeometryFunctions.G2SILP(P1.X, P1.Y, L(0).X, L(0).Y, L(1).X, L(1).Y)
                Dim C12 As Integer = GeometryFunctions.G2SILP(P1.X, P1.Y, L(1).X, L(1).Y, L(2).X, L(2).Y)
                Dim C23 As Integer = GeometryFunctions.G2SILP(P1.X, P1.Y, L(2).X, L(2).Y, L(0).X, L(0).Y)

                If C01 = 0 OrElse C12 = 0 OrElse C23 = 0 Then
                    ' The point lies on an edge of the triangle.  The distance
                    ' is defined by just the distance between the plane point
                    ' P1 and the projection in Z of that point onto the triangle
                    ' - basically just the distance of the plane point from the
                    ' workplane.
                    Dim D As Double = Math.Abs(P1.Z)
                    If D < Md Then Md = D
                ElseIf C01 = 1 And C12 = 1 And C23 = 1 Then
                    'If Z > 0 then the POINT is over the triangle so return
                    'the distance of the point from the workplane.
                    Dim D As Double = Math.Abs(P1.Z)
                    If D < Md Then Md = D
                Else
                    'Point outside triangle.  Get the distance to the edge lines and
                    'also the point in the triangle itself.
                    Dim D01, D12, D23 As Double
                    Dim D As Double
                    Dim L01, L12, L23 As Double
                    Dim T As Integer

                    'Calculate the closest point on the triangle edge lines.
                    GeometryFunctions.G2LINP(L(0).X, L(0).Y, L(1).X, L(1).Y, P1.X, P1.Y, L01)
                    ' Below 0.01 the first corner is used and above 0.99 the second. In between,
                    ' the in-plane line distance D is combined with the height P1.Z.
                    If L01 < 0.01 Then
                        D01 = (L(0) - P1).Len
                    ElseIf L01 > 0.99 Then
                        D01 = (L(1) - P1).Len
                    Else
                        D = GeometryFunctions.G2DIPL(P1.X, P1.Y, L(0).X, L(0).Y, L(1).X, L(1).Y, T)
                        If T = 0 Then
                            ' D and P1.Z are at right angles, so their squares add. Example: D 3
                            ' and height 4 give 5.
                            D01 = Math.Sqrt(((D * D) + (P1.Z * P1.Z)))
                        Else
                            ' An edge whose line test reports a non-zero T is left out by giving
                            ' it a distance no real value exceeds.
                            D01 = 9.0E+99
                        End If
                    End If
                    GeometryFunctions.G2LINP(L(1).X, L(1).Y, L(2).X, L(2).Y, P1.X, P1.Y, L12)
                    If L12 < 0.01 Then
                        D12 = (L(1) - P1).Len
                    ElseIf L12 > 0.99 Then
                        D12 = (L(2) - P1).Len
                    Else
                        D = GeometryFunctions.G2DIPL(P1.X, P1.Y, L(1).X, L(1).Y, L(2).X, L(2).Y, T)
                        If T = 0 Then
                            D12 = Math.Sqrt(((D * D) + (P1.Z * P1.Z)))
                        Else
                            D12 = 9.0E+99
                        End If
                    End If
                    GeometryFunctions.G2LINP(L(2).X, L(2).Y, L(0).X, L(0).Y, P1.X, P1.Y, L23)
                    If L23 < 0.01 Then
                        D23 = (L(2) - P1).Len
                    ElseIf L23 > 0.99 Then
                        D23 = (L(0) - P1).Len
                    Else
                        D = GeometryFunctions.G2DIPL(P1.X, P1.Y, L(2).X, L(2).Y, L(0).X, L(0).Y, T)
                        If T = 0 Then
                            D23 = Math.Sqrt(((D * D) + (P1.Z * P1.Z)))
                        Else
                            D23 = 9.0E+99
                        End If
                    End If

                    'Keep the shortest of the edge distances.
                    If D01 < Md Then Md = D01
                    If D12 < Md Then Md = D12
                    If D23 < Md Then Md = D23
                End If

                'Store the sign of the distance.  This can be determined by 
                'the Z value of P1 when projecting onto the workplane. 
                If Md < PrevMd OrElse Pn = 0 Then
                    If P1.Z >= 0.0 Then
                        Pn = 1
                    Else
                        Pn = -1
                    End If
                End If
            Next
        Next

        'Return the distance.
        Return Pn * Md
    End Function

    ''' <summary>
    ''' Projects the point given into the Z axis onto the DMT file.
    ''' </summary>
    ''' <param name="Point">The point to project.</param>
    ''' <param name="FindNearest">True to project into Z only.  False to find the nearest point on the triangle surface.</param>
    ''' <returns>The projected point or point invalid = true if no point found.</returns>
    ''' <remarks></remarks>
    Public Function ProjectPoint(ByRef Point As GeometricEntities.Point, Optional ByVal FindNearest As Boolean = False) As GeometricEntities.Point
        'Take a line in the Z direction and see if any of the faces
        'are intersected by the line.

        Dim TPA(0) As GeometricEntities.Point
        Dim TPAO(0) As GeometricEntities.Point

        'Get the projected points
        TPA(0) = Point
        ' This wraps the single point in a one-element array. An empty result becomes an Invalid
        ' point.
        TPAO = ProjectPoints(TPA, -9.0E+99, True, FindNearest, False, -1.0)

        'Get the first point on the array if it exists.  If not, then 
        'return an invalid point.
        If TPAO.Length = 0 Then Return New GeometricEntities.Point With {.Invalid = True} Else Return TPAO(0)
    End Function

    ''' <summary>
    ''' Checks a line intersecting with a triangle.
    ''' </summary>
    ''' <param name="lpoi">Start of line</param>
    ''' <param name="lvec">unit vector of line (must be unit!)</param>
    ''' <param name="tpt1">Triangle point 1</param>
    ''' <param name="tpt2">Triangle point 2</param>
    ''' <param name="tpt3">Triangle point 3</param>
    ''' <param name="int_poi">Intersection point returned</param>
    ''' <returns>True if lone intersects triangle</returns>
    ''' <remarks></remarks>
    Private Function CheckIntersectLineWithTri( _
                            ByVal lpoi As Point, _
                            ByVal lvec As Vector, _
                            ByVal tpt1 As Point, _
                            ByVal tpt2 As Point, _
                            ByVal tpt3 As Point, _
                            ByRef int_poi As Point) As Boolean

        Dim t2bk As Vector
        Dim tvec As Vector
        Dim twk1 As Vector
        Dim twk2 As Vector
        Dim tnrm As Vector
        Dim par As Double
        Dim sign1 As Integer = 0


        'Do a quick check to see if the point lies within the 
        'bounding rectangle of the triangle.
        If lpoi.X < tpt1.X AndAlso lpoi.X < tpt2.X AndAlso lpoi.X < tpt3.X Then Return False
        ' The rejection uses only the X and Y of lpoi, which holds for lines running along Z.
        If lpoi.X > tpt1.X AndAlso lpoi.X > tpt2.X AndAlso lpoi.X > tpt3.X Then Return False
        If lpoi.Y < tpt1.Y AndAlso lpoi.Y < tpt2.Y AndAlso lpoi.Y < tpt3.Y Then Return False
        If lpoi.Y > tpt1.Y AndAlso lpoi.Y > tpt2.Y AndAlso lpoi.Y > tpt3.Y Then Return False


        'Get inward pointing vector in plane of first point.
        t2bk = (tpt2 - tpt1).Normalize

        'Now, calculate the vector normal to (in the plane) of t2bk
        tvec = t2bk ^ lvec


        twk1 = lpoi - tpt2
        ' The sign of par tells which side of the edge lpoi lies on. A zero par means it lies on
        ' the edge, so sign1 stays 0 and the next edge sets it.
        par = (twk1 * tvec)
        If par < 0 Then sign1 = -1
        If par > 0 Then sign1 = 1

        twk2 = tpt3 - tpt2
        tvec = twk2 ^ lvec
        par = (twk1 * tvec)
        ' A different sign on any edge means the line passes outside the triangle.
        If sign1 <> 0 Then
            If par < 0 And sign1 > 0 Then Return False
            If par > 0 And sign1 < 0 Then Return False
        Else
            If par < 0 Then sign1 = -1
            If par > 0 Then sign1 = 1
        End If

        'Get inward pointing vector in plane of second point.
        twk2 = tpt1 - tpt3
        tvec = twk2 ^ lvec

        twk1 = lpoi - tpt1
        par = (twk1 * tvec)
        If sign1 <> 0 Then
            If par < 0 And sign1 > 0 Then Return False
            If par > 0 And sign1 < 0 Then Return False
        End If

        ' An Invalid normal counts as no hit.
        tnrm = (t2bk ^ (tpt3 - tpt2)).Normalize

        If tnrm.Invalid Then
            Return False
        Else
            Dim dist As Double
            Return LineIntersectPlane(lpoi, lvec, tpt1, tnrm, int_poi, dist)
        End If
    End Function


    ''' <summary>
    ''' Finds the intersection point of a line and a plane.
    ''' </summary>
    ''' <param name="lpoi">Start of Line</param>
    ''' <param name="lvec">Line's direction vector (must be unit)</param>
    ''' <param name="ppoi">A Point on the plane</param>
    ''' <param name="pvec">The Plane's normal (must be unit)</param>
    ''' <param name="intpoi">Intersection point</param>
    ''' <param name="par"></param>
    ''' <returns>True if line intersects plane</returns>
    ''' <remarks></remarks>
    Private Function LineIntersectPlane( _
                    ByVal lpoi As Point, _
                    ByVal lvec As Vector, _
                    ByVal ppoi As Point, _
                    ByVal pvec As Vector, _
                    ByRef intpoi As Point, _
                    ByRef par As Double) As Boolean
        Dim dir_pvec As Double
        dir_pvec = lvec * pvec
        ' Lines closer than 1e-6 to parallel with the plane give no intersection.
        If Math.Abs(dir_pvec) < 0.000001 Then Return False
        Dim normToLinePoi As Vector = ppoi - lpoi
        par = ((normToLinePoi) * pvec) / dir_pvec
        ' par is signed, so a point behind lpoi is also returned. Example: start (0,0,10),
        ' direction (0,0,-1), plane through (0,0,2) with normal (0,0,1) gives par 8 and the point
        ' (0,0,2).
        intpoi = lpoi + (lvec * par)
        Return True
    End Function

    ''' <summary>
    ''' Groups the triangles of the model into square x-y zones.
    ''' </summary>
    ''' <param name="ZoneDensity">The approximate number of triangles per zone, or 0 for a single zone</param>
    ''' <remarks></remarks>
    Public Sub ZoneDMTFile(ByVal ZoneDensity As Integer)
        ' The zones are square cells laid over the stored X-Y limits and numbered row by row. The
        ' limits must cover every node.
        Dim Col1, Col2, Col3 As Integer
        Dim Row1, Row2, Row3 As Integer
        Dim MinCol, MaxCol, MinRow, MaxRow As Integer
        Dim ZoneIndex As Integer
        Dim Area As Double

        ' A density of 0 puts every triangle in one zone sized to the total count.
        If ZoneDensity = 0 Then
            'Put all the triangles into a single zone.
            mTOTZONES = 1
            ReDim mZones(0)
            mZones(0) = New TriangleZone(TotalNumberOfTriangles)
            For Loop1 As Integer = 0 To mBlock.Length - 1
                For Loop2 As Integer = 0 To mBlock(Loop1).NumberOfTriangles - 1
                    mZones(0).AddTri(Loop1, Loop2)
                Next
            Next
            Exit Sub
        End If

        'Work out the size and number of the zones.
        mTOTZONES = CInt(Int(TotalNumberOfTriangles * 1.2 / ZoneDensity) + 1)
        ' A model with no X or no Y extent makes the area and zone length 0. The divisions below
        ' then cannot give a count and throw.
        Area = (mMaxX - mMinX) * (mMaxY - mMinY) / mTOTZONES
        mZoneLength = Math.Sqrt(Area)
        ' The +1 gives the node at the maximum X a column. Example: width 100 and length 20 give 6
        ' columns, and the node at the maximum lands in column 5. A 100 by 100 model gets 36 zones
        ' against the target of 25.
        mNumZonesX = CInt(Int((mMaxX - mMinX) / mZoneLength) + 1)
        mNumZonesY = CInt(Int((mMaxY - mMinY) / mZoneLength) + 1)
        mTOTZONES = mNumZonesX * mNumZonesY

        ReDim mZones(mTOTZONES - 1)
        For Loop1 As Integer = 0 To mTOTZONES - 1
            mZones(Loop1) = New TriangleZone(ZoneDensity)
        Next

        'Add each triangle to every zone that its x-y extent covers.
        For Loop1 As Integer = 0 To mTOTBLK - 1
            For Loop2 As Integer = 0 To mBlock(Loop1).NumberOfTriangles - 1
                ' The columns and rows come from the stored limits, so those must be current
                ' before zoning.
                GetNodeInZone(mBlock(Loop1).TriangleNode(Loop2, 0), Col1, Row1)
                GetNodeInZone(mBlock(Loop1).TriangleNode(Loop2, 1), Col2, Row2)
                GetNodeInZone(mBlock(Loop1).TriangleNode(Loop2, 2), Col3, Row3)

                MinCol = Math.Min(Col1, Col2)
                MinCol = Math.Min(MinCol, Col3)
                MaxCol = Math.Max(Col1, Col2)
                MaxCol = Math.Max(MaxCol, Col3)
                MinRow = Math.Min(Row1, Row2)
                MinRow = Math.Min(MinRow, Row3)
                MaxRow = Math.Max(Row1, Row2)
                MaxRow = Math.Max(MaxRow, Row3)

                ' A triangle goes into every zone of its corners' column and row range, so it can
                ' appear in several zones.
                For Column As Integer = MinCol To MaxCol
                    For Row As Integer = MinRow To MaxRow
                        ZoneIndex = GetZoneFromMatrix(Column, Row)
                        mZones(ZoneIndex).AddTri(Loop1, Loop2)
                    Next
                Next
            Next
        Next

        For Loop1 As Integer = 0 To mTOTZONES - 1
            ' Trimming drops the spare slots left by growing in steps of 20.
            mZones(Loop1).Rationalise()
        Next
    End Sub

    ''' <summary>
    ''' Gets the zone column and row in which the node lies.
    ''' </summary>
    ''' <param name="Node">The triangle node</param>
    ''' <param name="Column">The zone column returned</param>
    ''' <param name="Row">The zone row returned</param>
    ''' <remarks></remarks>
    Private Sub GetNodeInZone(ByRef Node As clsTriangleNode, ByRef Column As Integer, ByRef Row As Integer)
        Dim DX As Double = Node.XYZ.X - mMinX
        ' Example: X at mMinX + 45 with a zone length of 20 gives column 2. A point below the
        ' minimum gives a negative column.
        Column = CInt(Int(DX / mZoneLength))
        Dim DY As Double = Node.XYZ.Y - mMinY
        Row = CInt(Int(DY / mZoneLength))
    End Sub

    ''' <summary>
    ''' Gets the zone index from the zone column and row.
    ''' </summary>
    ''' <param name="Column">The zone column</param>
    ''' <param name="Row">The zone row</param>
    ''' <returns>The zone index</returns>
    ''' <remarks></remarks>
    Private Function GetZoneFromMatrix(ByVal Column As Integer, ByVal Row As Integer) As Integer
        ' Example: column 2, row 3 with 6 columns gives zone 20.
        Return Row * mNumZonesX + Column
    End Function

    ''' <summary>
    ''' Gets the index of the zone in which the point lies.
    ''' </summary>
    ''' <param name="Point">The point to locate</param>
    ''' <returns>The zone index</returns>
    ''' <remarks></remarks>
    Private Function FindPointZone(ByRef Point As GeometricEntities.Point) As Integer
        Dim Column, Row As Integer
        Dim DX As Double = Point.X - mMinX
        Dim DY As Double = Point.Y - mMinY
        Column = CInt(Int(DX / mZoneLength))
        Row = CInt(Int(DY / mZoneLength))
        ' There is no range check. A point outside the stored limits gives an index outside 0 to
        ' mTOTZONES - 1.
        Return GetZoneFromMatrix(Column, Row)
    End Function

    ''' <summary>
    ''' Used to allow sorting of triangles
    ''' </summary>
    ''' <remarks></remarks>
    Private Class TriggerItemComparer
        Implements IComparer
        Public Function Compare(ByVal object1 As Object, _
                                ByVal object2 As Object) As Integer Implements IComparer.Compare
            Dim cz1 As Double = CType(object1, TriListDrawingObject).CZ
            Dim cz2 As Double = CType(object2, TriListDrawingObject).CZ
            ' Sorts by CZ in ascending order.
            Return cz1.CompareTo(cz2)
        End Function
    End Class

    ''' <summary>
    ''' The class provides the ability to group triangles in the DMT object
    ''' based on their grid location.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class TriangleZone
        Private mTriangle(,) As Integer
        Private mNumTri As Integer
        Private mCurBound As Integer
        Public Sub New(ByVal InitialSize As Integer)
            ReDim mTriangle(1, InitialSize - 1)
            mNumTri = 0
            mCurBound = InitialSize - 1
        End Sub
        Public Sub AddTri(ByVal Block As Integer, ByVal Triangle As Integer)
            mTriangle(0, mNumTri) = Block
            mTriangle(1, mNumTri) = Triangle

            mNumTri += 1
            ' After each add, mNumTri stays at or below mCurBound, so the slot the next call
            ' writes always exists. Example: InitialSize 1 gives mCurBound 0, and the first add
            ' grows the bound to 20.
            If mNumTri > mCurBound Then
                mCurBound += 20
                ' ReDim Preserve can only resize the last dimension of a multi-dimensional array.
                ' That is why the triangle position is the second index and the first index only
                ' picks block (0) or triangle (1).
                ReDim Preserve mTriangle(1, mCurBound)
            End If
        End Sub
        Public Sub Rationalise()
            If mNumTri = 0 Then
                ' An empty zone keeps no array, so only NumberOfTriangles should be read for it.
                mTriangle = Nothing
            Else
                ReDim Preserve mTriangle(1, mNumTri - 1)
            End If
        End Sub
        Public ReadOnly Property NumberOfTriangles() As Integer
            Get
                Return mNumTri
            End Get
        End Property
        Public Sub GetTriangle(ByVal Index As Integer, ByRef Block As Integer, _
                               ByRef Triangle As Integer)
            Block = mTriangle(0, Index)
            Triangle = mTriangle(1, Index)
        End Sub
    End Class

    ''' <summary>
    ''' A triangle prepared for drawing, holding its screen points and its depth.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class TriListDrawingObject
        Public Nd() As System.Drawing.PointF
        Public K As Integer
        Public CZ As Double
    End Class

    ''' <summary>
    ''' The definition of a triangle node in the DMT model.
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class clsTriangleNode
        ''' <summary>The location of the node.</summary>
        Friend XYZ As Point
        ''' <summary>The normal at the node; invalid if not defined.</summary>
        Friend IJK As Vector

        Public Sub New(ByVal Position As GeometricEntities.Point, _
                       ByVal Normal As GeometricEntities.Point)
            ' The normal arrives as a Point, and only its X, Y and Z are used.
            Me.New(Position.X, Position.Y, Position.Z, Normal.X, Normal.Y, Normal.Z)
        End Sub

        Public Sub New(ByVal Position As GeometricEntities.Point)
            Me.New(Position.X, Position.Y, Position.Z)
        End Sub

        Public Property Location() As Point
            Get
                Return XYZ
            End Get
            Set(ByVal value As Point)
                XYZ = value
            End Set
        End Property

        Public Property Normal() As Vector
            Get
                ' Reading an undefined normal throws, so check IsNormalDefined first.
                If Not IJK.Invalid Then Return IJK
                Throw New Exception("The normal vector of the triangle node is not defined.")
            End Get
            Set(ByVal value As Vector)
                IJK = value
            End Set
        End Property

        Public Function IsNormalDefined() As Boolean
            If Not IJK.Invalid Then Return True Else Return False
        End Function
    End Class

    ''' <summary>
    ''' The definition of a triangle block within the DMT model.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsTriangleBlock
        ''' <summary>Number of nodes in block.</summary>
        Friend mNUMNOD As Integer
        ''' <summary>Nodes in block.</summary>
        Friend mNode() As clsTriangleNode
        ''' <summary>Number of triangles in block.</summary>
        Friend mNUMTRI As Integer
        ''' <summary>Triangles on block.</summary>
        Friend mTriangle() As clsTriangle
        ''' <summary>
        ''' Bit related flags.
        ''' </summary>
        ''' <remarks></remarks>
        Friend mBLKFLAGS As Integer

        Friend Function Copy() As clsTriangleBlock
            Dim copyTB As New clsTriangleBlock

            copyTB.mNUMNOD = Me.mNUMNOD
            copyTB.mNUMTRI = Me.mNUMTRI
            copyTB.mBLKFLAGS = Me.mBLKFLAGS

            ' A new node is made for each source node, so the copy shares no node objects with the
            ' source.
            If Me.mNUMNOD > 0 Then
                ReDim copyTB.mNode(Me.mNUMNOD - 1)

                For loop1 As Integer = 0 To Me.mNUMNOD - 1
                    If Me.mNode(loop1).IJK.Invalid Then
                        copyTB.mNode(loop1) = New clsTriangleNode(Me.mNode(loop1).XYZ)
                    Else
                        'Copy both the position and normal vectors.
                        copyTB.mNode(loop1) = New clsTriangleNode(Me.mNode(loop1).XYZ.X, _
                                                                  Me.mNode(loop1).XYZ.Y, _
                                                                  Me.mNode(loop1).XYZ.Z, _
                                                                  Me.mNode(loop1).IJK.I, _
                                                                  Me.mNode(loop1).IJK.J, _
                                                                  Me.mNode(loop1).IJK.K)
                    End If
                Next
            Else
                copyTB.mNode = Nothing
            End If

            ' With no triangles, mTriangle stays Nothing, as ClearTriangleBlock left it.
            If Me.mNUMTRI > 0 Then
                ReDim copyTB.mTriangle(Me.mNUMTRI - 1)

                For loop1 As Integer = 0 To Me.mNUMTRI - 1

                    copyTB.mTriangle(loop1) = New clsTriangle(Me.mTriangle(loop1).Node1, _
                                                              Me.mTriangle(loop1).Node2, _
                                                              Me.mTriangle(loop1).Node3)
                Next
            End If

            Return copyTB
        End Function

        Public Sub ClearTriangleBlock()
            mNUMNOD = 0
            mNUMTRI = 0

            mTriangle = Nothing
            mNode = Nothing
            mBLKFLAGS = 0
        End Sub

        ''' <summary>
        ''' Creates a new, blank triangle block.  Intended to be used by the
        ''' DMT class when writing.  This will be a read only object once it
        ''' has been assigned ro the DMT file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ClearTriangleBlock()
        End Sub

        ''' <summary>
        ''' Creates a new triangle block.  Intended to be used by the
        ''' DMT class when writing.  This will be a read only object once it
        ''' has been assigned ro the DMT file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal NodeList() As clsTriangleNode, _
                       ByVal TriangleNodeIndeces(,) As Integer)
            ClearTriangleBlock()

            'Create a new triangle block with the nodes and triangles provided.
            If NodeList Is Nothing Then
                Throw New Exception("NodeList not defined.")
            End If

            If TriangleNodeIndeces Is Nothing Then
                Throw New Exception("Node Indeces not defined.")
            End If

            Dim NN As Integer
            Try
                NN = NodeList.Length
            Catch ex As Exception
                Throw New Exception("Invalid node list.")
            End Try

            Dim TN As Integer
            Try
                ' The triangle count is the length of the first dimension.
                TN = TriangleNodeIndeces.GetUpperBound(0) + 1
            Catch ex As Exception
                Throw New Exception("Invalid triangle indeces specified.")
            End Try

            Dim NP As Integer
            Try
                NP = TriangleNodeIndeces.GetUpperBound(1)
            Catch ex As Exception
                Throw New Exception("Indeces list should be bound as (n, 2)")
            End Try

            'Check that the indeces for the triangles are not out of range.
            For Loop1 As Integer = 0 To TN - 1
                ' Reading column 2 needs the second dimension to be bound to at least 2.
                If (TriangleNodeIndeces(Loop1, 0) < 0) Or (TriangleNodeIndeces(Loop1, 0) > NN - 1) Or _
                   (TriangleNodeIndeces(Loop1, 1) < 0) Or (TriangleNodeIndeces(Loop1, 1) > NN - 1) Or _
                   (TriangleNodeIndeces(Loop1, 2) < 0) Or (TriangleNodeIndeces(Loop1, 2) > NN - 1) Then
                    Throw New Exception("Triangle indeces out of range.")
                End If

                'Also check that each node is only referenced once from any one triangle.
                'Otherwise, point location code fails.
                If TriangleNodeIndeces(Loop1, 0) = TriangleNodeIndeces(Loop1, 1) Or _
                   TriangleNodeIndeces(Loop1, 1) = TriangleNodeIndeces(Loop1, 2) Or _
                   TriangleNodeIndeces(Loop1, 0) = TriangleNodeIndeces(Loop1, 2) Then
                    ' A triangle with a repeated node has no area, so it is rejected.
                    Throw New Exception("Duplicate node defined for triangle.")
                End If
            Next

            'All seems to be okay, so store
            mNUMNOD = NN : mNUMTRI = TN

            '..note that the triangle array will be zero-based.
            ReDim mTriangle(TN - 1)
            For Loop2 As Integer = 0 To TN - 1
                mTriangle(Loop2) = New clsTriangle(TriangleNodeIndeces(Loop2, 0), _
                                                   TriangleNodeIndeces(Loop2, 1), _
                                                   TriangleNodeIndeces(Loop2, 2))
            Next

            '..store the nodes
            ReDim mNode(NN - 1)
            For Loop3 As Integer = 0 To NN - 1
                ' The caller's node objects are stored as they are, not copied. The block flags
                ' then follow node 0 alone, so all nodes should match it in having or lacking
                ' normals.
                mNode(Loop3) = NodeList(Loop3)
            Next

            'Finally, update the flags to ensure that they are consistent with the
            'data.
            If mNode(0).IsNormalDefined Then
                'Set the flag appropriately.
                mBLKFLAGS = 1
            Else
                'No normals defined...so clear the normal flags.
                mBLKFLAGS = 0
            End If
        End Sub

        ''' <summary>
        ''' Gets the number of nodes in the triangle block.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property NumberOfNodes() As Integer
            Get
                Return mNUMNOD
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of triangles in the triangle block
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property NumberOfTriangles() As Integer
            Get
                Return mNUMTRI
            End Get
        End Property

        ''' <summary>
        ''' Adds a new triangle to the triangle block.  The node location mNod must be defined,
        ''' and the structure must match the current value of BLKFLAGS.
        ''' </summary>
        ''' <param name="node1">First node defining the triangle</param>
        ''' <param name="node2">Second node defining the triangle</param>
        ''' <param name="node3">Third node defining the triangle.</param>
        ''' <remarks></remarks>
        Public Sub AddTriangle(ByVal node1 As clsTriangleNode, ByVal node2 As clsTriangleNode, ByVal node3 As clsTriangleNode)
            If node1 Is Nothing Then
                Throw New Exception("Node 1 object reference not defined.")
            End If

            If node2 Is Nothing Then
                Throw New Exception("Node 2 object reference not defined.")
            End If

            If node3 Is Nothing Then
                Throw New Exception("Node 3 object reference not defined.")
            End If

            'Check the block flag and make sure that the normals are included in
            'the nodes supplied.
            If mBLKFLAGS = &H1 Then
                'The block is defined using nodes containing normals.
                'So the normals must be provided.
                If Not node1.IsNormalDefined Or _
                   Not node2.IsNormalDefined Or _
                   Not node3.IsNormalDefined Then
                    ' For a block from the parameterless constructor, the flags are still 0 on the
                    ' first call, so this check applies only from the second triangle on.
                    Throw New Exception("The triangle block is defined using nodes containing normals." & vbCrLf & "The nodes supplied to add do not.")
                End If
            End If

            'Add the nodes
            ReDim Preserve mNode(mNUMNOD + 2)
            ' Each triangle gets three fresh nodes at the end. A block built this way therefore
            ' has three nodes per triangle and shares none between triangles.
            mNode(mNUMNOD) = node1
            mNode(mNUMNOD + 1) = node2
            mNode(mNUMNOD + 2) = node3

            'If first point then set the flags appropriately.
            If mNUMNOD = 0 Then
                ' Block flag bit 0 is set only when all three nodes of the first triangle have
                ' normals.
                If node1.IsNormalDefined And node2.IsNormalDefined And node3.IsNormalDefined Then
                    'The point has a normal.
                    mBLKFLAGS = &H1
                Else
                    'No normals.
                    mBLKFLAGS = &H0
                End If
            End If

            'Add the triangle.
            ReDim Preserve mTriangle(mNUMTRI)
            ' This uses the counts from before the increase below. Example: with 6 nodes, the new
            ' triangle is 6, 7, 8, and mNUMNOD becomes 9.
            mTriangle(mNUMTRI) = New clsTriangle(mNUMNOD, mNUMNOD + 1, mNUMNOD + 2)

            'Update the counters such that the next node and triangle can be
            'added correctly.
            mNUMNOD += 3 : mNUMTRI += 1
        End Sub

        ''' <summary>
        ''' Gets a triangle node to a specific index.
        ''' </summary>
        ''' <param name="index">Index of the node</param>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public ReadOnly Property Node(ByVal index As Integer) As clsTriangleNode
            Get
                ' This range check uses mNUMNOD, so mNode must hold at least that many entries.
                If index < 0 Or index > mNUMNOD - 1 Then
                    Throw New Exception("Index of node out of range.")
                End If
                Return mNode(index)
            End Get
        End Property

        ''' <summary>
        ''' Gets the triangle node from the triangle index and the node number
        ''' within the triangle.
        ''' </summary>
        ''' <param name="TriangleIndex">The triangle index</param>
        ''' <param name="Node">The node index within the triangle</param>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>If the index provided is out of range, then this method
        ''' will throw an excpetion.</remarks>
        Public ReadOnly Property TriangleNode(ByVal TriangleIndex As Integer, ByVal Node As Integer) As clsTriangleNode
            Get
                If TriangleIndex < 0 Or TriangleIndex > mNUMTRI - 1 Then
                    Throw New Exception("Triangle index out of range.")
                End If
                Select Case Node
                    Case 0
                        ' Only the triangle index is checked here. The node indices are trusted,
                        ' as Read and the constructor check them.
                        Return mNode(mTriangle(TriangleIndex).Node1)
                    Case 1
                        Return mNode(mTriangle(TriangleIndex).Node2)
                    Case 2
                        Return mNode(mTriangle(TriangleIndex).Node3)
                    Case Else
                        Throw New Exception("Node of triangle must be between 0 and 2")
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Gets the indeces of the nodes making up the current triangle.
        ''' </summary>
        ''' <param name="triangleIndex">Index of triangle in question</param>
        ''' <returns>Array containing the indeces of the nodes making up the triangle</returns>
        ''' <remarks>The array will be zero based and will always
        ''' contain three elements.</remarks>
        Public Function GetTriangleIndeces(ByVal triangleIndex As Integer) As Integer()
            ' There is no range check. A new array is returned, so changing it does not touch the
            ' triangle.
            Dim indeces(2) As Integer
            indeces(0) = mTriangle(triangleIndex).Node1
            indeces(1) = mTriangle(triangleIndex).Node2
            indeces(2) = mTriangle(triangleIndex).Node3

            Return indeces
        End Function

        ''' <summary>
        ''' Gets an array containing the indeces of the triangles that
        ''' contain the node defined by the index given.
        ''' </summary>
        ''' <param name="node">Node index of interest</param>
        ''' <returns>Array containing the indeces of triangles containing the given node.</returns>
        ''' <remarks>Empty array if no triangles found.  If not empty, 
        ''' the array is always zero bound.</remarks>
        Public Function GetTrianglesContainingNode(ByVal node As Integer) As Integer()
            ' A bound of -1 gives an empty array, which is returned when no triangle uses the
            ' node.
            Dim triangles(-1) As Integer

            For loop1 As Integer = 0 To mTriangle.Length - 1
                'Check if the triangle has the node specified as one of its nodes.
                If mTriangle(loop1).Node1 = node OrElse _
                   mTriangle(loop1).Node2 = node OrElse _
                   mTriangle(loop1).Node3 = node Then
                    'Found a triangle.  Add it to the list.
                    ReDim Preserve triangles(triangles.Length)
                    ' The array grows by one per match, so the result lists triangles in ascending
                    ' order.
                    triangles(triangles.Length - 1) = loop1
                End If
            Next

            Return triangles
        End Function

        ''' <summary>
        ''' The definition of a triangle in the triangle block, containing
        ''' the three node locations making up the triangle.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class clsTriangle
            ''' <summary>First node number making up the triangle.</summary>
            Friend Node1 As Integer
            ''' <summary>Second node number making up the triangle.</summary>
            Friend Node2 As Integer
            ''' <summary>Third node number making up the triangle.</summary>
            Friend Node3 As Integer

            Public Sub New(ByVal node1ID As Integer, ByVal node2ID As Integer, _
                           ByVal node3ID As Integer)
                Node1 = node1ID
                Node2 = node2ID
                Node3 = node3ID
            End Sub
        End Class
    End Class
End Class
End Namespace
