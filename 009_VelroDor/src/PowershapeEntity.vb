''' <summary>
''' Represents one PowerSHAPE entity and keeps two ways of identifying it in step: a name with an
''' entity type, and a composite ID that packs a type number and an object ID as TypeNum * 20000000
''' + ObjectID. Each constructor fills only one side, and the property getters fill in the other
''' side the first time a missing value is read, by querying PowerSHAPE through
''' PowerSHAPEOLE.Evaluate. All queries and commands are built as text from ObjectTypeString (the
''' enum member name) and the entity name, so reading ObjectTypeString can itself trigger a lookup.
''' An empty name, the Unknown type and -1 mark values not yet resolved.
''' </summary>
Public Class PowershapeEntity

#Region "Enumerations"

    'This is the PowerSHAPE type number
    Enum EnumEntityType
        Surface = 1
        Curve = 2
        CompCurve = 3
        Line = 4
        Arc = 5
        Workplane = 6
        Solid = 7
        Point = 8
        Pcurve = 9
        Text = 10
        Symbol = 11
        'Not actually used as a type, so not needed...
        Unknown = 999
    End Enum

    ''' <summary>
    ''' Chooses which PowerSHAPE information list the list constructor reads from; the members map
    ''' to the list keywords SELECTION, CREATED and UPDATED.
    ''' </summary>
    Enum EnumObjectList

        Selection = 1
        Created = 2
        Updated = 3

    End Enum


#End Region

#Region "Private variables"

    ''' <summary>
    ''' An empty name and the Unknown type mean these are not yet resolved, and the getters test
    ''' exactly that to decide whether to query PowerSHAPE.
    ''' </summary>
    Private mEntityName As String = ""
    Private mEntityType As EnumEntityType = EnumEntityType.Unknown

    'This is the ID relating to PowerSHAPEs API's
    Private mCompositeID As Integer = -1
    'which get around to this number.
    Private mIDTypeNum As Integer = -1
    ''' <summary>
    ''' Per-type ID used in [id n] queries; -1 here and in the two fields above means not yet
    ''' resolved.
    ''' </summary>
    Private mObjectID As Integer = -1


#End Region

#Region "Private functions"

    ''' <summary>
    ''' Takes the name and type as given and resets every ID to -1, so CompositeID and ObjectID are
    ''' queried from the name on their first read.
    ''' </summary>
    Private Sub SetFromKnownEntity(ByVal ObjectName As String, ByVal ObjectType As EnumEntityType)
        mEntityName = ObjectName
        mEntityType = ObjectType
        mCompositeID = -1
        mIDTypeNum = -1
        mObjectID = -1
    End Sub

    ''' <summary>
    ''' Splits a composite ID by trying each type number from largest to smallest and keeping the
    ''' first whose remainder lies strictly between 0 and 20000000. Example: 420000005 leaves a
    ''' negative remainder for 61 down to 40, then 5 for 21, giving TypeNum 21, Surface and ObjectID
    ''' 5.
    ''' </summary>
    Private Sub GetEntityTypeFromCompositeID(ByVal CompositeID As Integer, ByRef TypeNum As Integer, ByRef Type As EnumEntityType, ByRef ObjectID As Integer)
        Dim Pos As Integer
        Dim i As Integer
        Dim CheckID As Integer
        Dim FoundType As EnumEntityType
        ' Parallel arrays: TypeList(i) is the composite type number for TypeListType(i);
        ' RefreshFromEntityName holds the same pair, and the two copies must match.
        Dim TypeList() As Integer = {61, 60, 59, 58, 54, 53, 52, 49, 40, 21}
        Dim TypeListType() As EnumEntityType = {EnumEntityType.Text, EnumEntityType.Symbol, _
                                                        EnumEntityType.CompCurve, EnumEntityType.Line, _
                                                        EnumEntityType.Workplane, EnumEntityType.Curve, _
                                                        EnumEntityType.Arc, EnumEntityType.Point, _
                                                        EnumEntityType.Solid, EnumEntityType.Surface}

        Pos = -1
        For i = 0 To TypeList.Length - 1
            CheckID = CompositeID - (TypeList(i) * 20000000)
            If CheckID > 0 And CheckID < 20000000 Then
                FoundType = TypeListType(i)
                Pos = i
                ObjectID = CheckID
                Exit For
            End If
        Next

        ' If no type number matched, Pos is still -1 and these lookups throw, so a composite ID
        ' outside the known ranges fails here.
        TypeNum = TypeList(Pos)
        Type = TypeListType(Pos)
    End Sub

    Private Sub RefreshFromEntityName()
        Dim TypeList() As Integer = {61, 60, 59, 58, 54, 53, 52, 49, 40, 21}
        Dim TypeListType() As EnumEntityType = {EnumEntityType.Text, EnumEntityType.Symbol, _
                                                        EnumEntityType.CompCurve, EnumEntityType.Line, _
                                                        EnumEntityType.Workplane, EnumEntityType.Curve, _
                                                        EnumEntityType.Arc, EnumEntityType.Point, _
                                                        EnumEntityType.Solid, EnumEntityType.Surface}
        Dim Pos As Integer
        Dim i As Integer
        Pos = -1
        ' Finds the type's slot in the parallel arrays; Unknown and Pcurve have no slot, so all
        ' IDs stay -1.
        For i = 0 To TypeListType.Length - 1
            If TypeListType(i) = mEntityType Then
                Pos = i
                Exit For
            End If
        Next
        If Pos <> -1 Then

            mIDTypeNum = TypeList(Pos)

            Try
                ' Asks for the object ID by name, for example Surface['name'].ID, then rebuilds
                ' the composite from it; any failure, including a non-numeric reply, is reported
                ' as not connected.
                mObjectID = CInt(PowerSHAPEOLE.Evaluate(ObjectTypeString & "['" & mEntityName & "'].ID"))
                mCompositeID = (mIDTypeNum * 20000000) + mObjectID
            Catch ex As Exception
                Throw New Exception("Not connected to PowerSHAPE.")
            End Try

        End If
    End Sub

    Private Sub RefreshFromCompositeID()

        ' The type is resolved first, so ObjectTypeString below sees a known type and does not
        ' re-enter this refresh through the EntityType getter.
        GetEntityTypeFromCompositeID(mCompositeID, mIDTypeNum, mEntityType, mObjectID)

        Try
            ' Fetches the name by object ID within its type, for example Surface[id 5].NAME.
            mEntityName = CStr(PowerSHAPEOLE.Evaluate(ObjectTypeString & "[id " & mObjectID.ToString & "].NAME"))
        Catch ex As Exception
            Throw New Exception("Not connected to PowerSHAPE.")
        End Try
    End Sub

#End Region

#Region "Constructors and destructors"

    Public Sub New(ByVal Name As String, ByVal Type As EnumEntityType)
        SetFromKnownEntity(Name, Type)
    End Sub

    ''' <summary>
    ''' Reads the name and type text of item Index in the chosen list; dialog mode is switched off
    ''' only around the two queries.
    ''' </summary>
    Public Sub New(ByVal FromList As EnumObjectList, ByVal Index As Integer)
        Dim ObjListName As String
        Dim Name As String
        Dim TypeString As String
        Dim Type As EnumEntityType
        Select Case FromList
            Case EnumObjectList.Created
                ObjListName = "CREATED"
            Case EnumObjectList.Updated
                ObjListName = "UPDATED"
            Case EnumObjectList.Selection
                ObjListName = "SELECTION"
            Case Else
                Throw New Exception("Invalid object information list.")
        End Select
        PowerSHAPEOLE.SetDialogMode(False)
        Name = CStr(PowerSHAPEOLE.Evaluate(ObjListName & ".NAME[" & Index.ToString & "]"))
        TypeString = CStr(PowerSHAPEOLE.Evaluate(ObjListName & ".TYPE[" & Index.ToString & "]"))
        ' Upper-casing lets the reply match the fixed names below in any case; a type not listed,
        ' such as a pcurve, raises an exception.
        TypeString = TypeString.ToUpper
        PowerSHAPEOLE.SetDialogMode(True)
        Select Case TypeString
            Case "SURFACE"
                Type = EnumEntityType.Surface
            Case "COMPOSITE CURVE"
                Type = EnumEntityType.CompCurve
            Case "CURVE"
                Type = EnumEntityType.Curve
            Case "WORKPLANE"
                Type = EnumEntityType.Workplane
            Case "ARC"
                Type = EnumEntityType.Arc
            Case "LINE"
                Type = EnumEntityType.Line
            Case "SOLID"
                Type = EnumEntityType.Solid
            Case "POINT"
                Type = EnumEntityType.Point
            Case "TEXT"
                Type = EnumEntityType.Text
            Case "SYMBOL"
                Type = EnumEntityType.Symbol
            Case Else
                Throw New Exception("Entity type not found")
        End Select
        SetFromKnownEntity(Name, Type)
    End Sub

    ''' <summary>
    ''' Stores only the composite ID; name and type are fetched on the first read of EntityName or
    ''' EntityType.
    ''' </summary>
    Public Sub New(ByVal CompositeID As Integer)
        mCompositeID = CompositeID
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property EntityName() As String
        Get
            ' Refreshes only when the name is empty and a composite ID exists; an entity known by
            ' name never queries again here.
            If mEntityName = "" And mCompositeID <> -1 Then
                RefreshFromCompositeID()
            End If
            EntityName = mEntityName
        End Get
    End Property

    Public ReadOnly Property EntityType() As EnumEntityType
        Get
            If mEntityType = EnumEntityType.Unknown And mCompositeID <> -1 Then
                RefreshFromCompositeID()
            End If
            EntityType = mEntityType
        End Get
    End Property

    ''' <summary>
    ''' The enum member name also serves as the PowerSHAPE object keyword in every query; reading it
    ''' goes through EntityType, so it may trigger a composite-ID lookup.
    ''' </summary>
    Public ReadOnly Property ObjectTypeString() As String
        Get
            ObjectTypeString = EntityType.ToString
        End Get
    End Property

    ''' <summary>
    ''' Evaluates a property path on this entity; for example, "MIN_SIZE" gives
    ''' Surface['name'].MIN_SIZE. ObjectTypeString is built first, so for an entity made from a
    ''' composite ID its lookup fills mEntityName before that field is read.
    ''' </summary>
    Public Function GetInformation(ByVal ObjectInformation As String) As Object
        '  Pick up some of the line information.
        GetInformation = PowerSHAPEOLE.Evaluate(ObjectTypeString & "['" & mEntityName & "']." & ObjectInformation)
    End Function

    Public ReadOnly Property CompositeID() As Integer
        Get
            If mCompositeID = -1 And mEntityName <> "" Then
                RefreshFromEntityName()
            End If
            CompositeID = mCompositeID
        End Get
    End Property

    Public ReadOnly Property ObjectID() As Integer
        Get
            ' For an entity made from a composite ID nothing is queried here, so this stays -1
            ' until EntityName or EntityType has been read, which sets mObjectID as well.
            If mObjectID = -1 And mEntityName <> "" Then
                RefreshFromEntityName()
            End If
            ObjectID = mObjectID
        End Get
    End Property

#End Region

#Region "Public functions and subs"

    ''' <summary>
    ''' Returns the selection fragment without the SELECT keyword, so callers can compose their own
    ''' command text.
    ''' </summary>
    Public Function ObjectSelectString() As String
        ObjectSelectString = "ADD " & ObjectTypeString & " '" & EntityName & "'"
    End Function

    Public Sub SelectObject()
        ' Clearing the list first leaves this entity as the only selected object, which
        ' DeleteObject and Duplicate rely on before sending DELETE or COPY.
        PowerSHAPEOLE.Execute(New String() {"SELECT CLEARLIST", "SELECT ADD " & ObjectTypeString & " '" & EntityName & "'"})
    End Sub

    Public Sub AddToSelection()
        PowerSHAPEOLE.Execute(New String() {"SELECT ADD " & ObjectTypeString & " '" & EntityName & "'"})
    End Sub

    Public Sub DeleteObject()
        ' With only a composite ID known, deletes by ID without fetching the name; otherwise
        ' selects by name and deletes; with neither known, does nothing.
        If mCompositeID <> -1 And mEntityName = "" Then
            PowerSHAPEOLE.DeleteObject(mCompositeID)
        ElseIf mEntityName <> "" Then
            SelectObject()
            PowerSHAPEOLE.Execute(New String() {"DELETE"})
        End If
    End Sub

    Public Overrides Function ToString() As String
        ToString = ObjectTypeString & "['" & EntityName & "']"
    End Function

    ''' <summary>
    ''' Copies and pastes this entity, then wraps item 0 of the selection list as the new entity.
    ''' </summary>
    Public Function Duplicate() As PowershapeEntity
        SelectObject()
        PowerSHAPEOLE.Execute(New String() {"COPY", "PASTE"})
        'This should be selected
        Duplicate = New PowershapeEntity(EnumObjectList.Selection, 0)
    End Function

    Public Function GetBounds() As GeometricEntities.BoundingBox
        Dim MinString As String = ""
        Dim MaxString As String = ""
        ' Curves report extents as MIN_RANGE/MAX_RANGE, and surfaces and solids as
        ' MIN_SIZE/MAX_SIZE; any other type leaves MinString empty and throws.
        Select Case EntityType
            Case EnumEntityType.Curve, EnumEntityType.CompCurve
                MinString = "MIN_RANGE"
                MaxString = "MAX_RANGE"
            Case EnumEntityType.Surface, EnumEntityType.Solid
                MinString = "MIN_SIZE"
                MaxString = "MAX_SIZE"
        End Select
        If MinString = "" Then
            Throw New Exception("Invalid entity to size")
        End If
        Dim MinCoords As Object = GetInformation(MinString)
        Dim MaxCoords As Object = GetInformation(MaxString)
        ' Each reply is indexed late-bound, and its elements 0 to 2 are converted with CDbl as the
        ' box corners.
        Return New GeometricEntities.BoundingBox(CDbl(MinCoords(0)), CDbl(MinCoords(1)), CDbl(MinCoords(2)), CDbl(MaxCoords(0)), CDbl(MaxCoords(1)), CDbl(MaxCoords(2)))

    End Function

#End Region

End Class
