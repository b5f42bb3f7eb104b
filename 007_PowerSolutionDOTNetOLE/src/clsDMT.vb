Imports System.IO

Public Class clsDMT

    ''' <summary>
    ''' A node always has a position. IJK being Nothing means the node carries no normal, and
    ''' the block flags follow from that.
    ''' </summary>
    Public Class clsTriangleNode
        'a class to contain a triangle node

        Friend XYZ As clsPoint3D
        Friend IJK As clsPoint3D

        Public Sub New(ByVal nX As Double, ByVal nY As Double, ByVal nZ As Double)
            'a triangle node always has XYZ coordinates
            XYZ = New clsPoint3D(nX, nY, nZ)
            'the cartesian unit normal is only defined during certain DMT file versions
            IJK = Nothing
        End Sub

        Public Sub New(ByVal nX As Double, ByVal nY As Double, ByVal nZ As Double, ByVal nI As Double, ByVal nJ As Double, ByVal nK As Double)
            'a triangle node always has XYZ coordinates
            XYZ = New clsPoint3D(nX, nY, nZ)
            'the cartesian unit normal is only defined during certain DMT file versions
            IJK = New clsPoint3D(nI, nJ, nK)
        End Sub

        Public Sub New(ByVal Position As clsPoint3D, ByVal Normal As clsPoint3D)
            Me.New(Position.X, Position.Y, Position.Z, Normal.X, Normal.Y, Normal.Z)
        End Sub

        Public Sub New(ByVal Position As clsPoint3D)
            Me.New(Position.X, Position.Y, Position.Z)
        End Sub

        ''' <summary>
        ''' The new node gets new points built from the coordinates, so it shares no point
        ''' object with this one.
        ''' </summary>
        Public Function Copy() As clsTriangleNode
            Dim NewNode As clsTriangleNode
            'object to contain the copied node

            'make sure the node is defined
            If XYZ Is Nothing Then
                Throw New Exception("Triangle node not defined.")
            End If

            'make the new node
            If (IJK Is Nothing) Then
                NewNode = New clsTriangleNode(XYZ.X, XYZ.Y, XYZ.Z)
            Else
                NewNode = New clsTriangleNode(XYZ.X, XYZ.Y, XYZ.Z, IJK.X, IJK.Y, IJK.Z)
            End If

            'return the new node
            Return NewNode
        End Function

        ''' <summary>
        ''' The getter hands out the stored point itself, so changes made through it alter this
        ''' node.
        ''' </summary>
        Public Property Location() As clsPoint3D
            Get
                'make sure the location is defined
                If (XYZ Is Nothing) Then
                    Throw New Exception("Location of triangle node not defined.")
                Else
                    Location = XYZ
                End If
            End Get
            Set(ByVal Value As clsPoint3D)
                'make a copy of the point
                XYZ = Value.Copy
            End Set
        End Property

        ''' <summary>
        ''' Reading this on a node without a normal throws. Check IsNormalDefined first.
        ''' </summary>
        Public Property Normal() As clsPoint3D
            Get
                'make sure the normal is defined
                If (IJK Is Nothing) Then
                    Throw New Exception("The normal vector of the triangle node is not defined.")
                Else
                    Normal = IJK
                End If
            End Get
            Set(ByVal Value As clsPoint3D)
                'make a copy of the point
                IJK = Value.Copy
            End Set
        End Property

        Public Function IsNormalDefined() As Boolean
            'is the normal vector defined?
            If IJK Is Nothing Then
                'not defined
                IsNormalDefined = False
            Else
                'defined
                IsNormalDefined = True
            End If
        End Function

    End Class

    ''' <summary>
    ''' The nodes and triangles of one block. Triangles refer to nodes by position in mNode, so
    ''' the two arrays must stay in step.
    ''' </summary>
    Public Class clsTriangleBlock

        ''' <summary>
        ''' mNUMNOD and mNUMTRI are the counts used by every loop and bounds check. They must
        ''' equal the lengths of mNode and mTriangle.
        ''' </summary>
        Friend mNUMNOD As Integer
        'integer containing the number of nodes in the block 

        Friend mNode() As clsTriangleNode
        'array containing the nodes in the block

        Friend mNUMTRI As Integer
        'integer containing the number of triangles in the block

        Friend Class clsTriangle
            ''' <summary>
            ''' Node1 to Node3 are zero-based positions in the owning block's mNode array.
            ''' </summary>
            Friend Node1 As Integer
            'integer containing the first node of the triangle as an index to the array of nodes

            Friend Node2 As Integer
            'integer containing the second node of the triangle as an index to the array of nodes

            Friend Node3 As Integer
            'integer containing the third node of the triangle as an index to the array of nodes

            Public Sub New(ByVal I1 As Integer, ByVal I2 As Integer, ByVal I3 As Integer)
                'triangles are simple objects that simply contain 3 indeces to the nodes that compose the triangle
                Node1 = I1
                Node2 = I2
                Node3 = I3
            End Sub
        End Class

        Friend mTriangle() As clsTriangle
        'array of triangles in the block

        Friend mBLKFLAGS As Integer
        'block flags

        Friend Function Copy() As clsTriangleBlock
            ' This is a deep copy: nodes are copied one by one, and triangles get new index
            ' objects. With no triangles, mTriangle stays Nothing from the constructor.
            Dim NewTriangleBlock As New clsTriangleBlock
            Dim I As Integer

            'copy member variables
            NewTriangleBlock.mNUMNOD = mNUMNOD
            NewTriangleBlock.mNUMTRI = mNUMTRI
            NewTriangleBlock.mBLKFLAGS = mBLKFLAGS

            'copy nodes
            If mNUMNOD > 0 Then
                'allocate memory
                ReDim NewTriangleBlock.mNode(mNUMNOD - 1)
                'cycle through and copy each node
                For I = 0 To mNUMNOD - 1
                    NewTriangleBlock.mNode(I) = mNode(I).Copy
                Next I
            Else
                NewTriangleBlock.mNode = Nothing
            End If

            'copy triangles
            If mNUMTRI > 0 Then
                'allocate memory
                ReDim NewTriangleBlock.mTriangle(mNUMTRI - 1)
                'cycle through and copy each triangle
                For I = 0 To mNUMTRI - 1
                    NewTriangleBlock.mTriangle(I) = New clsTriangleBlock.clsTriangle(mTriangle(I).Node1, mTriangle(I).Node2, mTriangle(I).Node3)
                Next I
            End If

            'return the copied block
            Return NewTriangleBlock

        End Function

        ''' <summary>
        ''' Resets the block to the empty state the rest of the class expects, with both arrays
        ''' Nothing and both counts zero.
        ''' </summary>
        Public Sub ClearTriangleBlock()
            'Allows users to re-use this object after it is completed
            mNUMNOD = 0
            mNUMTRI = 0
            mTriangle = Nothing
            mNode = Nothing
            mBLKFLAGS = 0
        End Sub

        Public Sub New()
            ClearTriangleBlock()
        End Sub

        ''' <summary>
        ''' Every index is checked before any field is set, so bad input throws while the block
        ''' is still empty. Indices must lie in 0 to node count minus 1, and the three corners
        ''' of a triangle must differ.
        ''' </summary>
        Public Sub New(ByVal NodeList() As clsTriangleNode, ByVal TriangleNodeIndeces(,) As Integer)
            Dim NumberOfNodes As Integer
            Dim NumberOfTriangles As Integer
            Dim IndexLimit As Integer
            Dim I As Integer

            ClearTriangleBlock()

            'protect against missing nodes
            If NodeList Is Nothing Then
                Throw New Exception("NodeList not defined.")
            End If

            'protect against missing indeces
            If TriangleNodeIndeces Is Nothing Then
                Throw New Exception("Node Indeces not defined.")
            End If

            'create the triangle block
            'first get the number of nodes
            Try
                NumberOfNodes = NodeList.Length
            Catch Ex As Exception
                Throw New Exception("Invalid node list.")
            End Try
            'Now the number of triangles
            Try
                NumberOfTriangles = TriangleNodeIndeces.GetUpperBound(0) + 1
            Catch Ex As Exception
                Throw New Exception("Invalid triangle indeces specified.")
            End Try
            '...and make sure the indeces are bound to an x,2 array
            Try
                IndexLimit = TriangleNodeIndeces.GetUpperBound(1)
            Catch Ex As Exception
                Throw New Exception("Indeces list should be bound as (x, 2)")
            End Try

            'Make sure the indeces are in range
            For I = 0 To NumberOfTriangles - 1
                If TriangleNodeIndeces(I, 0) < 0 Or TriangleNodeIndeces(I, 0) > NumberOfNodes - 1 Or _
                   TriangleNodeIndeces(I, 1) < 0 Or TriangleNodeIndeces(I, 1) > NumberOfNodes - 1 Or _
                   TriangleNodeIndeces(I, 2) < 0 Or TriangleNodeIndeces(I, 2) > NumberOfNodes - 1 Then
                    Throw New Exception("Triangle indeces out of range.")
                End If
                'make sure that we are not defining the same node index twice
                If TriangleNodeIndeces(I, 0) = TriangleNodeIndeces(I, 1) Or _
                    TriangleNodeIndeces(I, 1) = TriangleNodeIndeces(I, 2) Or _
                    TriangleNodeIndeces(I, 0) = TriangleNodeIndeces(I, 2) Then
                    ' A triangle with two equal corners has no area.
                    Throw New Exception("Duplicate node defined for triangle.")
                End If
            Next I

            'make a block large enough to contain that information
            mNUMNOD = NumberOfNodes
            mNUMTRI = NumberOfTriangles

            'create the triangle array
            ReDim mTriangle(NumberOfTriangles - 1)

            'fill the triangle structures
            For I = 0 To NumberOfTriangles - 1
                mTriangle(I) = New clsTriangleBlock.clsTriangle(TriangleNodeIndeces(I, 0), TriangleNodeIndeces(I, 1), TriangleNodeIndeces(I, 2))
            Next I

            'make room for the nodes
            ReDim mNode(NumberOfNodes - 1)

            'fill the node structures
            For I = 0 To NumberOfNodes - 1
                ' Nodes are copied, so later changes to the caller's list do not reach this
                ' block.
                mNode(I) = NodeList(I).Copy
            Next I

            'figure out the block flag
            If mNode(0).IsNormalDefined Then
                ' Only the first node decides whether the block carries normals. The others
                ' are expected to match it, or writing will need normals they lack.
                mBLKFLAGS = 1
            Else
                mBLKFLAGS = 0
            End If

        End Sub

        Public ReadOnly Property NumberOfNodes() As Integer
            Get
                NumberOfNodes = mNUMNOD
            End Get
        End Property

        Public ReadOnly Property NumberOfTriangles() As Integer
            Get
                NumberOfTriangles = mNUMTRI
            End Get
        End Property

        ''' <summary>
        ''' Every call appends three new nodes and never reuses existing ones. For example,
        ''' after two calls the block holds 6 nodes and the triangles (0,1,2) and (3,4,5).
        ''' </summary>
        Public Sub AddTriangle(ByVal Node1 As clsTriangleNode, ByVal Node2 As clsTriangleNode, ByVal Node3 As clsTriangleNode)

            If Node1 Is Nothing Then
                Throw New Exception("Node 1 object reference not defined.")
            End If
            If Node2 Is Nothing Then
                Throw New Exception("Node 2 object reference not defined.")
            End If
            If Node3 Is Nothing Then
                Throw New Exception("Node 3 object reference not defined.")
            End If

            'make sure that if we need to add normals that the nodes contain them
            If mBLKFLAGS = 1 Then
                ' This check runs before any array grows, so a rejected triangle leaves the
                ' block unchanged.
                If Not Node1.IsNormalDefined Or Not Node2.IsNormalDefined Or Not Node3.IsNormalDefined Then
                    Throw New Exception("The triangle block is defined using nodes containing normals." & vbNewLine & "The nodes supplied to add do not.")
                End If
            End If

            'add node definitions
            ReDim Preserve mNode(mNUMNOD + 3 - 1)
            mNode(mNUMNOD) = Node1.Copy
            mNode(mNUMNOD + 1) = Node2.Copy
            mNode(mNUMNOD + 2) = Node3.Copy

            'assign normal flag if needed
            If mNUMNOD = 0 Then
                ' Only the first triangle added decides the flag. This test must come before
                ' mNUMNOD is increased below.
                If Node1.IsNormalDefined And Node2.IsNormalDefined And Node3.IsNormalDefined Then
                    mBLKFLAGS = 1
                Else
                    mBLKFLAGS = 0
                End If
            End If

            'add triangle
            ReDim Preserve mTriangle(mNUMTRI)
            mTriangle(mNUMTRI) = New clsTriangleBlock.clsTriangle(mNUMNOD, mNUMNOD + 1, mNUMNOD + 2)
            ' The counts are raised only after both arrays have grown and been filled.
            mNUMNOD = mNUMNOD + 3
            mNUMTRI = mNUMTRI + 1

        End Sub

        ''' <summary>
        ''' This returns the stored node itself, so changes to it alter the block.
        ''' </summary>
        Default Public ReadOnly Property Node(ByVal Index As Integer) As clsTriangleNode
            Get
                'parameter check for node index
                If Index < 0 Or Index > mNUMNOD - 1 Then
                    Throw New Exception("Index of node out of range.")
                End If

                'return node
                Return mNode(Index)
            End Get
        End Property

        ''' <summary>
        ''' Node selects the corner: 0, 1 or 2.
        ''' </summary>
        Public ReadOnly Property TriangleNode(ByVal TriangleIndex As Integer, ByVal Node As Integer) As clsTriangleNode
            Get

                'parameter check for triangle index
                If TriangleIndex < 0 Or TriangleIndex > mNUMTRI - 1 Then
                    Throw New Exception("Triangle index out of range.")
                End If

                'return node
                If Node = 0 Then
                    Return mNode(mTriangle(TriangleIndex).Node1)
                ElseIf Node = 1 Then
                    Return mNode(mTriangle(TriangleIndex).Node2)
                ElseIf Node = 2 Then
                    Return mNode(mTriangle(TriangleIndex).Node3)
                Else
                    Throw New Exception("Node of triangle must be between 0 and 2")
                End If

            End Get
        End Property

    End Class

    Public Event FileProgress(ByVal Percent As Short)
    Public Event ReportStatus(ByVal Status As String)
    'incomming events from methods that load/write to file


    Private mBlock() As clsTriangleBlock
    '-- a dynamic size array of triangle blocks

    Private mTOTBLK As Integer
    '-- number of triangle blocks in the file

    Private mHeaderString As String
    Private mVersion As Short
    Private mFileFlags As Short

    ''' <summary>
    ''' Set by CancelDMTFileOperation and read only while a file is being loaded. It is cleared
    ''' again once a load honours it.
    ''' </summary>
    Private mUserCancelled As Boolean

    Public Sub CancelDMTFileOperation()
        'Let's be a bit paranoid and set the cancel flag if the user
        'feels that they should decide to cancel the file load.
        'We'll only honour the request if it arrives at the next
        'progress update.

        mUserCancelled = True

    End Sub

    Public Sub New()
        ClearDMTFile()
    End Sub

    ''' <summary>
    ''' Reads a DMT file. On any error the object is emptied and a new exception carries the
    ''' original message. A cancelled load returns with the data cleared or only partly read.
    ''' </summary>
    Public Sub New(ByVal DMTFile As String)
        Dim BR As BinaryReader
        Dim TOTNOD As Integer
        Dim TOTTRI As Integer
        'a binary reader to get triangle data from the file

        ClearDMTFile()
        'clear the information in the DMT object

        If (Not File.Exists(DMTFile)) Then
            Throw New Exception("The DMT file does not exist.")
        End If

        'open the DMTFile
        Try
            BR = New BinaryReader(File.OpenRead(DMTFile))
        Catch Ex As Exception
            'something went terribly wrong!
            If Not BR Is Nothing Then
                'ensure the file is closed before we go!
                BR.Close()
                BR = Nothing
            End If
            'let the user know that we've got an error
            Throw New Exception("Unable to read DMT File.")
        End Try

        Try

            Dim iY As Integer
            Dim IGUIB As Integer
            Dim I As Integer
            Dim J As Integer
            Dim HeaderEndFound As Boolean
            Dim HeaderSize As Integer
            Dim ascii As System.Text.ASCIIEncoding
            Dim NodesProcessed As Integer
            Dim ReportThisPercentage As Short
            Dim NodeSizeIsSingle As Boolean
            Dim NodesHaveNormals As Boolean
            Dim NodeBytes As Long
            Dim IndexBytes As Long

            ' The arrays start empty and are redimensioned for each node or triangle before
            ' use.
            Dim FLTAry(0 To -1) As Single
            Dim DblAry(0 To -1) As Double
            Dim TriNodAryShort(0 To -1) As Int32
            Dim TriNodAryLong(0 To -1) As Int32

            Dim BlockVersion As Int16
            Dim Bytes() As Byte


            'get the size of the header
            HeaderEndFound = False
            ' The header is a text string ended by a null byte. Each Read returns one
            ' character, which is one byte for an ASCII header. The scan stops at the null or
            ' after 256 characters. HeaderSize counts the null too, so re-reading HeaderSize
            ' bytes leaves the stream at the version field.
            Do Until HeaderEndFound = True

                'get next byte value
                iY = BR.Read()

                If iY = -1 Then
                    'error reading file
                    Throw New Exception("Invalid header in DMT file")
                End If

                If iY = 0 Then
                    'end of string found
                    HeaderSize = HeaderSize + 1
                    HeaderEndFound = True

                Else
                    'add step
                    HeaderSize = HeaderSize + 1

                    'make sure that we don't jump out of the string
                    If HeaderSize = 256 Then
                        HeaderEndFound = True
                    End If

                End If

            Loop

            'clear the file position back to the start of the file
            BR.BaseStream.Seek(0, SeekOrigin.Begin)
            ' Reading the header consumed the bytes it counted. The stream has to go back to
            ' the start so ReadBytes can take the header again as raw bytes.
            BR.BaseStream.Position = 0

            'read in the header
            Bytes = BR.ReadBytes(HeaderSize)

            'get the header in a format we can deal with
            ascii = New System.Text.ASCIIEncoding
            ' mHeaderString keeps the trailing null when one was found, because HeaderSize
            ' includes it.
            mHeaderString = ascii.GetString(Bytes)

            'get and check the file version
            mVersion = ReadUInt16AsShort(BR)

            ' Only version 1000 is laid out the way the code below reads it.
            If mVersion <> 1000 Then
                Throw New Exception("Unsupport DMT file version")
            End If

            'get and store the file flags
            'for version 1000, the file flags are 4 bytes, but we're only going to treat it as 2
            mFileFlags = (CType(ReadUInt32AsInteger(BR), Int16))

            'get the number of triangle blocks
            mTOTBLK = ReadUInt32AsInteger(BR)
            'get the number of nodes in the blocks
            TOTNOD = ReadUInt32AsInteger(BR)
            'get the number of triangles in the blocks
            TOTTRI = ReadUInt32AsInteger(BR)

            'check to see that we have nodes, triangles
            If mTOTBLK = 0 Then
                ' Zero in any of the three totals ends the load. MaxNodesAndTriangles below is
                ' used as a divisor.
                Throw New Exception("No triangle blocks found in DMT file")
            End If
            If TOTNOD = 0 Then
                Throw New Exception("No triangle nodes found in DMT file")
            End If
            If TOTTRI = 0 Then
                Throw New Exception("No triangles found in DMT file")
            End If

            'each block needs at least its 12 byte header and 2 byte version
            If mTOTBLK < 0 OrElse CLng(mTOTBLK) * 14 > BR.BaseStream.Length - BR.BaseStream.Position Then
                ' Each block needs at least 14 bytes: three 4-byte values (flags, node count,
                ' triangle count) plus the 2-byte block version. For example, 3 blocks need 42
                ' bytes left after the file header. A block count read as negative is also
                ' rejected, before ReDim can use it.
                Throw New Exception("Invalid DMT file: triangle block count does not match file size.")
            End If

            'used to report the progress back to the user
            Dim MaxNodesAndTriangles As Integer
            ' These totals come from the file header. They are used only for progress, not for
            ' sizing the blocks.
            MaxNodesAndTriangles = TOTNOD + TOTTRI
            NodesProcessed = 0
            ReportThisPercentage = 0

            'make some space in the array to hold the triangle blocks
            ReDim mBlock(mTOTBLK - 1)

            'now check to see if the node values are stored as singles
            If (mFileFlags And &H1) Then
                ' Bit 0 of the file flags set means coordinates are 4-byte singles. Clear
                ' means 8-byte doubles.
                NodeSizeIsSingle = True
            Else
                NodeSizeIsSingle = False
            End If

            'cycle through each block of the array
            For I = 0 To mTOTBLK - 1

                'load the details for this block
                mBlock(I) = New clsTriangleBlock
                ' Values are read as unsigned 4-byte fields but kept as Integer. Values of
                ' 2^31 or more therefore come back negative, which the size check below
                ' rejects for the counts.
                mBlock(I).mBLKFLAGS = ReadUInt32AsInteger(BR)
                mBlock(I).mNUMNOD = ReadUInt32AsInteger(BR)
                mBlock(I).mNUMTRI = ReadUInt32AsInteger(BR)

                'check to see if all of the nodes have normals attached
                If (mBlock(I).mBLKFLAGS And &H1) Then
                    'they do
                    NodesHaveNormals = True
                Else
                    'they don't
                    NodesHaveNormals = False
                End If

                'make sure the file holds as much data as the block claims
                NodeBytes = If(NodeSizeIsSingle, 4, 8) * If(NodesHaveNormals, 6, 3)
                ' This threshold must match the one in the triangle loop and in WriteDMTFile.
                ' A block with exactly 65536 nodes has a highest index of 65535, which still
                ' fits in 2 unsigned bytes.
                IndexBytes = If(mBlock(I).mNUMNOD <= 65536, 2, 4)
                ' NodeBytes is coordinate size times values per node. Doubles with normals are
                ' 8 * 6 = 48 bytes, singles without normals are 4 * 3 = 12. For example, 100
                ' double nodes with no normals and 50 short-indexed triangles need 100 * 24 +
                ' 50 * 2 * 3 + 2 = 2702 bytes. The final 2 is the block version. CLng keeps
                ' the product from overflowing Integer. Counts read as negative (stored values
                ' of 2^31 or more) are rejected here.
                If mBlock(I).mNUMNOD < 0 OrElse mBlock(I).mNUMTRI < 0 OrElse _
                   CLng(mBlock(I).mNUMNOD) * NodeBytes + CLng(mBlock(I).mNUMTRI) * IndexBytes * 3 + 2 > BR.BaseStream.Length - BR.BaseStream.Position Then
                    Throw New Exception("Invalid DMT file: block sizes do not match file size.")
                End If

                'create space in this block for the nodes and triangles
                ReDim mBlock(I).mNode(mBlock(I).mNUMNOD - 1)
                ' ReDim with a count of zero gives an empty array (upper bound -1), so a block
                ' with no nodes or triangles skips its loop.
                ReDim mBlock(I).mTriangle(mBlock(I).mNUMTRI - 1)

                'cycle through each node of the block in the array
                For J = 0 To mBlock(I).NumberOfNodes - 1

                    'read in this node
                    If NodesHaveNormals = True Then
                        If NodeSizeIsSingle = True Then
                            'the node is stored as 6 singles for the position, normal
                            'XYZ followed by IJK
                            'create space for the values
                            ReDim FLTAry(5)
                            'get the next 6 single values from the file
                            Bytes = BR.ReadBytes(4 * 6)
                            'cycle through and extract the values as singles
                            For IGUIB = 0 To 5
                                FLTAry(IGUIB) = System.BitConverter.ToSingle(Bytes, IGUIB * 4)
                            Next IGUIB
                            'copy the values as a node
                            mBlock(I).mNode(J) = New clsTriangleNode(FLTAry(0), FLTAry(1), FLTAry(2), FLTAry(3), FLTAry(4), FLTAry(5))
                        Else
                            'the node is stored as 6 doubles for the position, normal
                            'XYZ followed by IJK
                            'create space for the values
                            ReDim DblAry(5)
                            'get the next 6 double values from the file
                            Bytes = BR.ReadBytes(8 * 6)
                            'cycle through and extract the values as doubles
                            For IGUIB = 0 To 5
                                DblAry(IGUIB) = System.BitConverter.ToDouble(Bytes, IGUIB * 8)
                            Next IGUIB
                            'copy the values as a node
                            mBlock(I).mNode(J) = New clsTriangleNode(DblAry(0), DblAry(1), DblAry(2), DblAry(3), DblAry(4), DblAry(5))
                        End If
                    ElseIf NodeSizeIsSingle = True Then
                        'The XYZ point is stored as 3 single members
                        'create space for the values
                        ReDim FLTAry(2)
                        'get the next 3 single values from the file
                        Bytes = BR.ReadBytes(4 * 3)
                        'cycle through and extract the values as singles
                        For IGUIB = 0 To 2
                            FLTAry(IGUIB) = System.BitConverter.ToSingle(Bytes, IGUIB * 4)
                        Next IGUIB
                        'copy the values as a node
                        mBlock(I).mNode(J) = New clsTriangleNode(FLTAry(0), FLTAry(1), FLTAry(2))
                    Else
                        'The XYZ point is stored as 3 double members
                        'create space for the values
                        ReDim DblAry(2)
                        'get the next 3 double values from the file
                        Bytes = BR.ReadBytes(8 * 3)
                        'cycle through and extract the values as doubles
                        For IGUIB = 0 To 2
                            DblAry(IGUIB) = System.BitConverter.ToDouble(Bytes, IGUIB * 8)
                        Next IGUIB
                        'copy the values as a node
                        mBlock(I).mNode(J) = New clsTriangleNode(DblAry(0), DblAry(1), DblAry(2))
                    End If

                    'Update the user with how we're doing
                    NodesProcessed = NodesProcessed + 1
                    ' The percentage is the count of nodes and triangles read so far, over the
                    ' header totals. FileProgress is raised only when the whole-number
                    ' percentage goes up, so there are at most about 100 events per load. The
                    ' cancel flag is looked at only at those moments.
                    If ((CType((100 * NodesProcessed / MaxNodesAndTriangles), Int16)) > ReportThisPercentage) Then
                        'update the percentage to report
                        ReportThisPercentage = CType((100 * NodesProcessed / MaxNodesAndTriangles), Int16)
                        'clobber the user with the information
                        RaiseEvent FileProgress(ReportThisPercentage)
                        'check to see if the user wants out
                        If (mUserCancelled) Then
                            'reset the flag
                            mUserCancelled = False
                            ' A cancelled load during the node pass leaves the object empty,
                            ' not holding a partly filled block.
                            ClearDMTFile()
                            ' Exit Sub still runs the Finally block, so the reader gets
                            ' closed.
                            Exit Sub
                        Else
                            'keep plugging...
                        End If
                    Else
                        'keep plugging...
                    End If

                Next J

                'cycle through each triangle of the block in the array
                For J = 0 To mBlock(I).NumberOfTriangles - 1

                    'read in this triangle
                    'figure out if we've got to read indexes with 2 or 4 bytes
                    'if we have less than 65536 nodes in the block, we can
                    'save a few bytes by only storing triangle indexes as Short
                    If (mBlock(I).NumberOfNodes <= 65536) Then
                        'read the vertex index values as shorts
                        'create space for the values
                        ReDim TriNodAryShort(2)
                        'get the next 3 short values from the file
                        Bytes = BR.ReadBytes(2 * 3)
                        'cycle through and clone the index values as longs
                        Dim ShortBytes(11) As Byte
                        ' Each 2-byte little-endian index is widened to 4 bytes with zero high
                        ' bytes, so it reads as unsigned. For example, bytes FF FF give 65535,
                        ' not -1.
                        For IGUIB = 0 To 2
                            ShortBytes(IGUIB * 4) = Bytes(IGUIB * 2)
                            ShortBytes(IGUIB * 4 + 1) = Bytes(IGUIB * 2 + 1)
                            ShortBytes(IGUIB * 4 + 2) = 0
                            ShortBytes(IGUIB * 4 + 3) = 0
                            TriNodAryShort(IGUIB) = System.BitConverter.ToInt32(ShortBytes, IGUIB * 4)
                        Next IGUIB
                        'insert the triangle's node indexes
                        mBlock(I).mTriangle(J) = New clsTriangleBlock.clsTriangle(TriNodAryShort(0), TriNodAryShort(1), TriNodAryShort(2))
                    Else
                        'read the vertex index values as longs
                        'create space for the values
                        ReDim TriNodAryLong(2)
                        'get the next 3 long values from the file
                        Bytes = BR.ReadBytes(4 * 3)
                        'cycle through and extract the values as longs
                        For IGUIB = 0 To 2
                            TriNodAryLong(IGUIB) = System.BitConverter.ToInt32(Bytes, IGUIB * 4)
                        Next IGUIB
                        'copy the values as a triangle node allocation
                        mBlock(I).mTriangle(J) = New clsTriangleBlock.clsTriangle(TriNodAryLong(0), TriNodAryLong(1), TriNodAryLong(2))
                    End If

                    'make sure the triangle refers to nodes of this block
                    With mBlock(I).mTriangle(J)
                        ' The file's indices are checked against this block's node count, so
                        ' later lookups through TriangleNode stay inside mNode.
                        If .Node1 < 0 OrElse .Node1 >= mBlock(I).mNUMNOD OrElse _
                           .Node2 < 0 OrElse .Node2 >= mBlock(I).mNUMNOD OrElse _
                           .Node3 < 0 OrElse .Node3 >= mBlock(I).mNUMNOD Then
                            Throw New Exception("Invalid DMT file: triangle node index out of range.")
                        End If
                    End With

                    'Update the user with how we're doing
                    NodesProcessed = NodesProcessed + 1
                    If ((CType((100 * NodesProcessed / MaxNodesAndTriangles), Int16)) > ReportThisPercentage) Then
                        'update the percentage to report
                        ReportThisPercentage = CType((100 * NodesProcessed / MaxNodesAndTriangles), Int16)
                        'clobber the user with the information
                        RaiseEvent FileProgress(ReportThisPercentage)
                        'check to see if the user wants out
                        If (mUserCancelled) Then
                            'reset the flag
                            mUserCancelled = False
                            ' Exit Sub still runs the Finally block, so the reader gets
                            ' closed.
                            Exit Sub
                        Else
                            'keep plugging...
                        End If
                    Else
                        'keep plugging...
                    End If

                Next J

                'Get the block version and check it
                BlockVersion = ReadUInt16AsShort(BR)
                ' Every block ends with a 2-byte version. It must equal the file version
                ' (1000), or the byte counts above are out of step with the file.
                If BlockVersion <> mVersion Then
                    Throw New Exception("Invalid DMT file: block version does not match file version.")
                End If

            Next I

        Catch Ex As Exception
            'something went terribly wrong!
            'clean out the data in the object - flushing the buffer
            ClearDMTFile()
            'let the user know that we've got an error
            Throw New Exception("Error reading DMT File..." & vbNewLine & Ex.Message)
        Finally
            ' This runs on success, on failure and on cancellation, so the file is never left
            ' open.
            If Not BR Is Nothing Then
                'ensure the file is closed before we go!
                BR.Close()
                BR = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Stores a copy, so later changes to the caller's block are not seen here. Blocks with no
    ''' triangles are refused.
    ''' </summary>
    Public Sub AddTriangleBlock(ByVal NewBlock As clsTriangleBlock)
        'adds a copy of the triangle block to the dmt object

        If NewBlock Is Nothing Then
            Throw New Exception("Triangle block not defined.")
        End If

        'make sure we have at least 1 triangle in the block
        If NewBlock.mNUMTRI = 0 Then
            Throw New Exception("No triangles in the block.")
        End If

        'make room for the new triangular block
        ReDim Preserve mBlock(mTOTBLK)

        'make a copy of the triangle block object
        mBlock(mTOTBLK) = NewBlock.Copy

        'set the number of blocks
        mTOTBLK = mTOTBLK + 1

    End Sub

    Public Sub ClearDMTFile()
        'removes any data in the object

        mTOTBLK = 0
        mBlock = Nothing

    End Sub

    Public ReadOnly Property NumberOfBlocks()
        Get
            Return mTOTBLK
        End Get
    End Property

    ''' <summary>
    ''' The sum of the per-block counts, which is also what WriteDMTFile puts in the file
    ''' header.
    ''' </summary>
    Public ReadOnly Property TotalNumberOfTriangles() As Integer
        Get
            Dim I As Integer
            TotalNumberOfTriangles = 0
            For I = 0 To mTOTBLK - 1
                TotalNumberOfTriangles = TotalNumberOfTriangles + mBlock(I).mNUMTRI
            Next I
        End Get
    End Property

    Public ReadOnly Property TotalNumberOfNodes() As Integer
        Get
            Dim I As Integer
            TotalNumberOfNodes = 0
            For I = 0 To mTOTBLK - 1
                TotalNumberOfNodes = TotalNumberOfNodes + mBlock(I).mNUMNOD
            Next I
        End Get
    End Property

    ''' <summary>
    ''' This returns the stored block itself, not a copy. Changes made through it go straight
    ''' into this object.
    ''' </summary>
    Default Public ReadOnly Property Block(ByVal Index As Integer) As clsTriangleBlock
        Get
            'ensure the index is within range
            'make sure that we're trying to access a valid block
            If Index < 0 Or Index > mTOTBLK - 1 Then
                Throw New Exception("Triangle block index out of range.")
            End If
            'return the block
            Return mBlock(Index)
        End Get
    End Property

    ''' <summary>
    ''' Convert.ToUInt16 throws OverflowException for values below 0 or above 65535. The writer
    ''' uses this only for blocks of at most 65536 nodes, whose indices fit.
    ''' </summary>
    Private Sub WriteLongAsUInt16(ByRef BW As BinaryWriter, ByVal Value As Integer)
        'the purpose of this procedure is to ensure streams on Intel-based machine are
        'not 4 bytes when a 2 byte unsigned value was written, as it would be by
        'VB longs (which write a 4 byte data type)

        'purpose-built BinaryWriter for DMT routines (wasted a lot of time already...)
        Dim UInt16Value As UInt16

        UInt16Value = Convert.ToUInt16(Value)
        BW.Write(UInt16Value)

    End Sub

    ''' <summary>
    ''' Convert.ToUInt32 throws OverflowException for negative values, so every count and index
    ''' written through here must be zero or more.
    ''' </summary>
    Private Sub WriteLongAsUInt32(ByRef BW As BinaryWriter, ByVal Value As Integer)
        'provided to make the character and byte writes all the same,
        'and not be confusing at other points of the coding

        'purpose-built BinaryWriter for DMT routines (wasted a lot of time already...)
        Dim UInt32Value As UInt32

        UInt32Value = Convert.ToUInt32(Value)
        BW.Write(UInt32Value)

    End Sub

    ''' <summary>
    ''' Convert.ToUInt16 throws for negative values, so the version written through here must be
    ''' between 0 and 32767.
    ''' </summary>
    Private Sub WriteShortAsUInt16(ByRef BW As BinaryWriter, ByVal Value As Short)
        'the purpose of this procedure is to ensure streams on Intel-based machine are
        'not 4 bytes when a 2 byte unsigned value was written, as it would be by
        'VB longs (which write a 4 byte data type)

        'purpose-built BinaryWriter for DMT routines (wasted a lot of time already...)
        Dim UInt16Value As UInt16

        UInt16Value = Convert.ToUInt16(Value)
        BW.Write(UInt16Value)

    End Sub


    ''' <summary>
    ''' The 2 bytes are padded with zero bytes before conversion, so the result is always
    ''' between 0 and 65535.
    ''' </summary>
    Private Function ReadUInt16AsLong(ByRef BR As BinaryReader) As Integer

        'the purpose of this procedure is to ensure streams on Intel-based machine are
        'not 4 bytes when a 2 byte unsigned value was written, as it would be by
        'VB longs (which write a 4 byte data type)

        Dim UInt16Value As UInt16
        Dim TestBytes() As Byte
        Dim Solution As Integer

        UInt16Value = BR.ReadUInt16()
        TestBytes = BitConverter.GetBytes(UInt16Value)

        'System.Convert.ToInt32() can't handle unsigned 4 byte values, and
        'when the first 2 bytes are blank, they're converted blank.
        'First, make some virtual space for the extra bytes, which are left clear.
        ReDim Preserve TestBytes(7)
        Solution = System.BitConverter.ToInt32(TestBytes, 0)

        ReadUInt16AsLong = Solution

    End Function

    ''' <summary>
    ''' The 2 bytes are reinterpreted as signed. For example, 65535 reads as -1. The version
    ''' value 1000 is unaffected.
    ''' </summary>
    Private Function ReadUInt16AsShort(ByRef BR As BinaryReader) As Int16

        'the purpose of this procedure is to ensure streams on Intel-based machine are
        'not 4 bytes when a 2 byte unsigned value was written, as it would be by
        'VB longs (which write a 4 byte data type)

        Dim UInt16Value As UInt16
        Dim TestBytes() As Byte
        Dim Solution As Int16

        UInt16Value = BR.ReadUInt16
        TestBytes = BitConverter.GetBytes(UInt16Value)

        'System.Convert.ToInt16() can't handle unsigned 2+ byte values, and
        'when the first byte is blank, they're converted blank (big-endian).
        Solution = System.BitConverter.ToInt16(TestBytes, 0)

        ReadUInt16AsShort = Solution

    End Function

    ''' <summary>
    ''' This reinterprets the 4 bytes without range checking. For example, FF FF FF FF reads as
    ''' -1, not 4294967295.
    ''' </summary>
    Private Function ReadUInt32AsInteger(ByRef BR As BinaryReader) As Integer

        'the purpose of this procedure is to ensure streams on Intel-based machine are
        'not 4 bytes when a 2 byte unsigned value was written, as it would be by
        'VB longs (which write a 4 byte data type)

        Dim UInt32Value As UInt32
        Dim TestBytes() As Byte
        Dim Solution As Integer

        UInt32Value = BR.ReadUInt32
        TestBytes = BitConverter.GetBytes(UInt32Value)

        'System.Convert.ToInt32() can't handle unsigned 4 byte values, and
        'when the first byte is blank, they're converted blank (big-endian).
        Solution = System.BitConverter.ToInt32(TestBytes, 0)

        ReadUInt32AsInteger = Solution

    End Function

    ''' <summary>
    ''' Writes the file version, the flags, the totals, and then each block. Every block holds
    ''' its flags, its counts, its nodes, its triangle indices and a 2-byte version. The file
    ''' must not already exist.
    ''' </summary>
    Public Sub WriteDMTFile(ByVal DMTFile As String)

        Dim BW As BinaryWriter
        'a binary writer to save triangle data

        Dim I As Integer
        Dim J As Integer
        'loop indeces
        Dim EDGSCA As Short
        'DMT version number: 1000

        If mTOTBLK = 0 Then
            'no blocks loaded
            Throw New Exception("No triangle blocks defined to write.")
        End If

        If (Me.TotalNumberOfNodes = 0) Then
            Throw New Exception("No triangle nodes defined to write.")
        End If

        If Me.TotalNumberOfTriangles = 0 Then
            Throw New Exception("No triangles defined to write.")
        End If

        ' File.OpenWrite does not truncate an existing file. Writing over a longer file would
        ' leave its old trailing bytes in place, so existing files are refused.
        If (File.Exists(DMTFile)) Then
            Throw New Exception("The dmt file already exists.  Ensure you delete it first.")
        End If

        'open the dmt file
        Try
            BW = New BinaryWriter(File.OpenWrite(DMTFile))
        Catch Ex As Exception
            'something went terribly wrong!
            If Not BW Is Nothing Then
                'ensure the file is closed before we go!
                BW.Close()
                BW = Nothing
            End If
            'let the user know that we've got an error
            Throw New Exception("Unable to create DMT file.")
        End Try


        Try

            'write the header
            'The header starts with a string giving information about the program
            'and version that created the file, terminated by a NULL byte.
            mHeaderString = "PowerSolutionDOTNetOLE v1.2 " & Date.Now.ToShortDateString
            ' ToShortDateString follows the current culture, so the header text varies by
            ' machine. Any text limit here is kept within the reader's 256-character header
            ' scan.
            If mHeaderString.Length > 256 Then
                mHeaderString = mHeaderString.Substring(0, 256)
            End If

            'ensure that the string ends with a NULL
            mHeaderString = mHeaderString & vbNullChar

            'write the string to file
            BW.Write(System.Text.Encoding.ASCII.GetBytes(mHeaderString))

            'write DMT file version number (2 bytes)
            EDGSCA = 1000
            ' 1000 is the only version the reader accepts. The same value ends every block.
            WriteShortAsUInt16(BW, EDGSCA)

            'write 4 bytes dmt file flags (0 for DMT version 1000)
            I = 0
            ' Flags of 0 leave bit 0 clear, which the reader takes to mean 8-byte doubles. The
            ' node values below must therefore be 8 bytes each.
            WriteLongAsUInt32(BW, I)

            'write no. of triangular blocks in file (4 bytes)
            WriteLongAsUInt32(BW, mTOTBLK)

            'write triangular node count in file (4 bytes)
            WriteLongAsUInt32(BW, Me.TotalNumberOfNodes)

            'write the triangle count in file (4 bytes, optional)
            WriteLongAsUInt32(BW, Me.TotalNumberOfTriangles)


            'cycle through each triangle block - note that the latest version of the dmt file has
            'the same block structure as version 1.0, so even though the first block is 
            'technically block 1, if we're writing it to the stream, it infact comes first in the stream
            'Switching between 0-base and 1-base is a PITA, so let's use 0 to start, as that's quick to
            'change all the references to it.
            For I = 0 To mTOTBLK - 1

                'write block flags (4 bytes)
                WriteLongAsUInt32(BW, mBlock(I).mBLKFLAGS)

                'write the node count (4 bytes)
                WriteLongAsUInt32(BW, mBlock(I).mNUMNOD)

                'write the triangle count (4 bytes, optional)
                WriteLongAsUInt32(BW, mBlock(I).mNUMTRI)


                'access each node
                For J = 0 To mBlock(I).NumberOfNodes - 1
                    'write X, Y and Z coordinates (8 bytes each)
                    BW.Write(mBlock(I).mNode(J).XYZ.X)
                    BW.Write(mBlock(I).mNode(J).XYZ.Y)
                    BW.Write(mBlock(I).mNode(J).XYZ.Z)

                    'write I,J,K unit normals (8 bytes each, optional)
                    If ((mBlock(I).mBLKFLAGS And &H1) <> 0) Then
                        ' These are written only for blocks with bit 0 set. Every node of such
                        ' a block needs a defined normal, and the reader expects 6 values per
                        ' node for it.
                        BW.Write(mBlock(I).mNode(J).IJK.X)
                        BW.Write(mBlock(I).mNode(J).IJK.Y)
                        BW.Write(mBlock(I).mNode(J).IJK.Z)
                    End If
                Next J

                'access each triangle
                For J = 0 To mBlock(I).NumberOfTriangles - 1
                    'write triangle node indeces
                    If mBlock(I).NumberOfNodes <= 65536 Then
                        'if we have no more than 65536 nodes in the block, we can
                        'save a few bytes by only storing triangle indexes as Short
                        WriteLongAsUInt16(BW, mBlock(I).mTriangle(J).Node1)
                        ' These writes happen only when the block has at most 65536 nodes, so
                        ' each index is at most 65535. Reader and writer must use the same
                        ' threshold, or the reader takes the wrong byte count per index.
                        WriteLongAsUInt16(BW, mBlock(I).mTriangle(J).Node2)
                        WriteLongAsUInt16(BW, mBlock(I).mTriangle(J).Node3)
                    Else
                        'more than 65536 vertexes are stored as long
                        WriteLongAsUInt32(BW, mBlock(I).mTriangle(J).Node1)
                        WriteLongAsUInt32(BW, mBlock(I).mTriangle(J).Node2)
                        WriteLongAsUInt32(BW, mBlock(I).mTriangle(J).Node3)
                    End If
                Next J

                'write the DMT version number of the block (2 bytes, constant)
                'at the moment, all blocks are version 1000
                BW.Write(EDGSCA)

            Next I

        Catch Ex As Exception
            'something went terribly wrong!
            Throw New Exception("Error writing DMT File..." & vbNewLine & Ex.Message)
        Finally
            ' The writer is closed on failure too, but a partly written file stays on disk and
            ' blocks the next write to the same path.
            If Not BW Is Nothing Then
                'ensure the file is closed before we go!
                BW.Close()
                BW = Nothing
            End If
        End Try

    End Sub


End Class
