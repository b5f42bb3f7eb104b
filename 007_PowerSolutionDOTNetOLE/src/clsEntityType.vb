' Wraps one PowerSHAPE entity, reached through clsPowerSHAPEOLE, as an entity type plus two
' command strings. One is an object reference such as ARC['name'], used in Evaluate expressions;
' the other is a selection command such as ADD ARC "name", used in Execute scripts. The
' constructors differ in how they find the name and type: decoding a composite ID, taking both
' directly, or reading an entry from the selection, created or updated list. The last two share
' the mapping in SetFromKnownEntity. After construction, queries append a property to the object
' reference, while select, delete and duplicate send scripts built around the selection command.
Option Explicit On 
Public Class clsEntityType
    'IDs and Identification number constants
    '49 = points
    '52 = arcs
    '53 = curves
    '54 = planes
    '58 = lines
    '59 = compcurves
    '60 = Symbols
    '61 = Text
    '21 = surfaces
    '40 = solids
    Private entName As String
    Private entType As enum_EntityType
    ''' <summary>
    ''' Object reference string, for example ARC['name'] after construction; every query in the
    ''' class is this text plus a dot and a property name.
    ''' </summary>
    Private entObject As String
    ''' <summary>
    ''' Selection command text, for example ADD ARC "name"; left empty for pcurves, which is why
    ''' SelectObject, DeleteEntity and DuplicateEntity refuse that type.
    ''' </summary>
    Private entSelect As String
    ''' <summary>
    ''' Type number from the table above, used to build the composite ID; -1 for pcurves.
    ''' </summary>
    Private entIDTypeNum As Integer

    ''' <summary>
    ''' Cached composite ID where -1 means not yet obtained, so CompositeID keeps retrying the
    ''' lookup while it stays -1.
    ''' </summary>
    Private mCompID As Integer = -1

    Public Sub New(ByVal CompositeID As Integer)
        'This constructor builds the information for a currently selected object.

        Dim CurrentTypeID As Integer = -1
        Dim CurrentID As Integer

        ' PSTypes and PSEnums are parallel arrays: the type number at each index belongs to the
        ' entity kind at the same index.
        Dim PSTypes() As Integer = New Integer() {61, 60, 59, 58, 54, 53, 52, 49, 40, 21}
        Dim PSEnums() As enum_EntityType = New enum_EntityType() {enum_EntityType.Text, enum_EntityType.Symbol, enum_EntityType.CompCurve, enum_EntityType.Line, enum_EntityType.Workplane, _
                    enum_EntityType.Curve, enum_EntityType.Arc, enum_EntityType.Point, enum_EntityType.Solid, enum_EntityType.Surface}
        Dim CurrentType As enum_EntityType

        For i As Integer = 0 To PSTypes.Length - 1
            ' Example: CompositeID 1040000007 minus 61 times 20000000 is negative, as it is for
            ' every type down to 53, but minus 52 times 20000000 leaves 7, so the entity is an arc
            ' with ID 7.
            CurrentID = CompositeID - (PSTypes(i) * 20000000)
            ' Each type owns the open range between its type times 20000000 and the next multiple,
            ' so at most one index can match; an exact multiple leaves zero and is rejected.
            If CurrentID > 0 And CurrentID < 20000000 Then
                CurrentType = PSEnums(i)
                CurrentTypeID = i
                Exit For
            End If
        Next

        ' No type range contained the ID, so the composite ID cannot be decoded.
        If CurrentTypeID = -1 Then
            Throw New Exception("Entity does not exist")
        End If

        ' Dialog mode is turned off before the name lookup below and turned back on once the
        ' strings are built.
        clsPowerSHAPEOLE.SetDialogMode(False)
        With Me
            .entType = CurrentType
            ' The entity type alone picks the object keyword, the selection prefix and the type
            ' number; the same mapping is repeated in SetFromKnownEntity.
            Select Case .entType
                Case enum_EntityType.Arc
                    .entObject = "ARC"
                    .entSelect = "ADD ARC "
                    .entIDTypeNum = 52
                Case enum_EntityType.CompCurve
                    .entObject = "COMPCURVE"
                    .entSelect = "ADD COMPCURVE "
                    .entIDTypeNum = 59
                Case enum_EntityType.Curve
                    .entObject = "CURVE"
                    .entSelect = "ADD CURVE "
                    .entIDTypeNum = 53
                Case enum_EntityType.Line
                    .entObject = "LINE"
                    .entSelect = "ADD LINE "
                    .entIDTypeNum = 58
                Case enum_EntityType.Point
                    .entObject = "POINT"
                    .entSelect = "ADD POINT "
                    .entIDTypeNum = 49
                Case enum_EntityType.Solid
                    .entObject = "SOLID"
                    .entSelect = "ADD SOLID "
                    .entIDTypeNum = 40
                Case enum_EntityType.Surface
                    .entObject = "SURFACE"
                    .entSelect = "ADD SURFACE "
                    .entIDTypeNum = 21
                Case enum_EntityType.Workplane
                    .entObject = "WORKPLANE"
                    .entSelect = "ADD WORKPLANE "
                    .entIDTypeNum = 54
                Case enum_EntityType.Pcurve
                    .entObject = "PCURVE"
                    .entSelect = ""
                    .entIDTypeNum = -1
                Case enum_EntityType.Text
                    .entObject = "TEXT"
                    .entSelect = "ADD TEXT "
                    .entIDTypeNum = 61
                Case enum_EntityType.Symbol
                    .entObject = "SYMBOL"
                    .entSelect = "ADD SYMBOL "
                    .entIDTypeNum = 60
            End Select

            ' The name is read by numeric ID, and both strings are then completed with that name,
            ' so later queries address the entity by name rather than by ID.
            .entName = CStr(clsPowerSHAPEOLE.Evaluate(.entObject & "[id " & CurrentID.ToString & "].NAME"))
            .entObject &= "['" & .entName & "']"
            .entSelect &= """" & .entName & """"
        End With

        clsPowerSHAPEOLE.SetDialogMode(True)

    End Sub

    Public Sub New(ByVal ObjectName As String, ByVal ObjectType As enum_EntityType)

        SetFromKnownEntity(ObjectName, ObjectType)

    End Sub

    ''' <summary>
    ''' Fills every field from a name and type without asking PowerSHAPE whether such an entity
    ''' exists, and the name is embedded exactly as given.
    ''' </summary>
    Private Sub SetFromKnownEntity(ByVal ObjectName As String, ByVal ObjectType As enum_EntityType)
        clsPowerSHAPEOLE.SetDialogMode(False)

        With Me
            .entName = ObjectName
            .entType = ObjectType
            Select Case .entType
                Case enum_EntityType.Arc
                    .entObject = "ARC"
                    .entSelect = "ADD ARC "
                    .entIDTypeNum = 52
                Case enum_EntityType.CompCurve
                    .entObject = "COMPCURVE"
                    .entSelect = "ADD COMPCURVE "
                    .entIDTypeNum = 59
                Case enum_EntityType.Curve
                    .entObject = "CURVE"
                    .entSelect = "ADD CURVE "
                    .entIDTypeNum = 53
                Case enum_EntityType.Line
                    .entObject = "LINE"
                    .entSelect = "ADD LINE "
                    .entIDTypeNum = 58
                Case enum_EntityType.Point
                    .entObject = "POINT"
                    .entSelect = "ADD POINT "
                    .entIDTypeNum = 49
                Case enum_EntityType.Solid
                    .entObject = "SOLID"
                    .entSelect = "ADD SOLID "
                    .entIDTypeNum = 40
                Case enum_EntityType.Surface
                    .entObject = "SURFACE"
                    .entSelect = "ADD SURFACE "
                    .entIDTypeNum = 21
                Case enum_EntityType.Workplane
                    .entObject = "WORKPLANE"
                    .entSelect = "ADD WORKPLANE "
                    .entIDTypeNum = 54
                Case enum_EntityType.Pcurve
                    .entObject = "PCURVE"
                    .entSelect = ""
                    .entIDTypeNum = -1
                Case enum_EntityType.Text
                    .entObject = "TEXT"
                    .entSelect = "ADD TEXT "
                    .entIDTypeNum = 61
                Case enum_EntityType.Symbol
                    .entObject = "SYMBOL"
                    .entSelect = "ADD SYMBOL "
                    .entIDTypeNum = 60
            End Select

            ' Example: name A1 with type Arc gives the object string ARC['A1'] and the selection
            ' string ADD ARC "A1".
            .entObject &= "['" & .entName & "']"
            .entSelect &= """" & .entName & """"
        End With

        clsPowerSHAPEOLE.SetDialogMode(True)

    End Sub

    Public Sub New(ByVal FromList As enum_ObjectList, ByVal Index As Integer)
        'This constructor builds the information for an object from an object list - either those recently selected, created, or both.

        Dim TheType As enum_EntityType
        Dim CurrentName As String
        Dim CurrentTypeString As String
        Dim InfoString As String

        'Create the ObjectInfoType string.
        Select Case FromList
            Case enum_ObjectList.Selection
                InfoString = "SELECTION"
            Case enum_ObjectList.Created
                InfoString = "CREATED"
            Case enum_ObjectList.Updated
                InfoString = "UPDATED"
            Case Else
                Throw New Exception("Invalid object information type.")
        End Select

        ' Index is zero-based: when the list NUMBER is 3, indexes 0 to 2 pass and 3 throws.
        If (Index + 1) > clsPowerSHAPEOLE.Evaluate(InfoString & ".NUMBER") Then
            Throw New Exception("Object Info Index Out of Range")
        End If

        CurrentName = CStr(clsPowerSHAPEOLE.Evaluate(InfoString & ".NAME[" & Index.ToString & "]"))
        ' The reported type is lowercased before matching, and any type not listed below, pcurves
        ' included, throws.
        CurrentTypeString = CStr(clsPowerSHAPEOLE.Evaluate(InfoString & ".TYPE[" & Index.ToString & "]")).ToLower

        'Set entType by matching the object type given by PowerSHAPE with the enumerated types.
        Select Case CurrentTypeString
            Case "surface"
                TheType = enum_EntityType.Surface
            Case "composite curve"
                TheType = enum_EntityType.CompCurve
            Case "curve"
                TheType = enum_EntityType.Curve
            Case "workplane"
                TheType = enum_EntityType.Workplane
            Case "arc"
                TheType = enum_EntityType.Arc
            Case "line"
                TheType = enum_EntityType.Line
            Case "solid"
                TheType = enum_EntityType.Solid
            Case "point"
                TheType = enum_EntityType.Point
            Case "text"
                TheType = enum_EntityType.Text
            Case "symbol"
                TheType = enum_EntityType.Symbol
            Case Else
                Throw New Exception("Entity type not found")
        End Select

        ' Name and type are resolved, so the shared mapping builds the strings from here.
        SetFromKnownEntity(CurrentName, TheType)
    End Sub

    ''' <summary>
    ''' Asks GetObjectID for the ID the first time and caches it. If that returns -1, the ID is
    ''' rebuilt from the type number and the current EntityID. An exception leaves -1, so the next
    ''' read tries again.
    ''' </summary>
    Public ReadOnly Property CompositeID() As Integer
        Get
            If mCompID = -1 Then
                Try
                    mCompID = CInt(clsPowerSHAPEOLE.DOCOLE.GetObjectID(entName, entIDTypeNum))
                    ' Example: a line (58) whose EntityID is 12 gives 58 times 20000000 plus 12,
                    ' which is 1160000012.
                    If mCompID = -1 Then mCompID = (entIDTypeNum * 20000000) + EntityID
                Catch
                    mCompID = -1
                End Try
            End If
            Return mCompID
        End Get
    End Property

    ''' <summary>
    ''' Not cached: every read evaluates the ID property of the object reference again.
    ''' </summary>
    Public ReadOnly Property EntityID() As Integer
        Get
            Return CInt(clsPowerSHAPEOLE.Evaluate(entObject & ".ID"))
        End Get
    End Property

    Public Sub DeleteEntity()
        'This sub will delete an entire entity.
        On Error GoTo 0
        ' Without a connection the method returns quietly instead of raising an error.
        If Not clsPowerSHAPEOLE.IsPSConnected() Then Exit Sub
        If entType = enum_EntityType.Pcurve Then
            Throw New Exception("Cannot delete pcurve entity")
        End If
        ' One script clears the selection, adds only this entity by name, deletes it, and brackets
        ' the work with dialog off and on.
        clsPowerSHAPEOLE.Execute("DIALOG OFF" & vbNewLine & _
            "SELECT CLEARLIST" & vbNewLine & _
            entSelect & vbNewLine & _
            "DELETE" & vbNewLine & _
            "DIALOG ON")
    End Sub

    Public ReadOnly Property Name()
        Get
            Return entName
        End Get
    End Property

    Public ReadOnly Property Type() As enum_EntityType
        Get
            Return entType
        End Get
    End Property

    Public ReadOnly Property ObjectString() As String
        Get
            Return entObject
        End Get
    End Property

    Public ReadOnly Property SelectString() As String
        Get
            Return entSelect
        End Get
    End Property

    ''' <summary>
    ''' With the default ClearSelection, the script sent is SELECT CLEARLIST, then SELECT, then the
    ''' selection string, each on its own line; passing False adds this entity to whatever is
    ''' already selected.
    ''' </summary>
    Public Sub SelectObject(Optional ByVal ClearSelection As Boolean = True)
        'This sub will select the entity.
        If entType = enum_EntityType.Pcurve Then
            Throw New Exception("Cannot select pcurve")
        End If
        Dim CMD As String = "SELECT" & vbNewLine & entSelect
        If ClearSelection Then CMD = "SELECT CLEARLIST" & vbNewLine & CMD
        clsPowerSHAPEOLE.Execute(CMD)
    End Sub

    Public Function EntityExists() As Boolean
        'This function tests for the existence of the entity.
        If clsPowerSHAPEOLE.Evaluate(entObject & ".EXISTS") = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Appends ObjectInfo to the object reference, so a value of "ID" for an arc named A1 evaluates
    ''' ARC['A1'].ID.
    ''' </summary>
    Public Function GetObjectInfo(ByVal ObjectInfo As String)
        'This sub returns information about the entity in the string contained in objectinfo.

        Dim TempString As String = ObjectInfoString(ObjectInfo)
        Dim Result As Object = clsPowerSHAPEOLE.Evaluate(TempString)

        Return Result
    End Function

    ''' <summary>
    ''' The property text is first built from ObjectInfo and ParameterList by
    ''' clsStringFunctions.ParseTokenisedString, then evaluated on this entity like the
    ''' single-argument overload.
    ''' </summary>
    Public Function GetObjectInfo(ByVal ObjectInfo As String, ByVal ParamArray ParameterList As Object())
        'This sub returns information about the entity in the string contained in objectinfo.

        Dim Text As String = clsStringFunctions.ParseTokenisedString(ObjectInfo, ParameterList)

        Dim TempString As String = ObjectInfoString(Text)
        Dim Result As Object = clsPowerSHAPEOLE.Evaluate(TempString)

        Return (Result)
    End Function

    ''' <summary>
    ''' Only builds the expression text and sends nothing to PowerSHAPE.
    ''' </summary>
    Public Function ObjectInfoString(ByVal ObjectInfo As String) As String
        'This function takes a string and uses it to return information about an object.
        Dim TempString As String = entObject & "." & ObjectInfo

        Return TempString
    End Function

    ''' <summary>
    ''' Copies the entity through the clipboard commands and wraps whatever then stands first in the
    ''' selection list.
    ''' </summary>
    Public Function DuplicateEntity() As clsEntityType
        'This will create another entity type that perfectly duplicates this one.

        If entType = enum_EntityType.Pcurve Then
            Throw New Exception("Cannot duplicate pcurve entity")
        End If

        'Select the entity first.
        SelectObject()
        clsPowerSHAPEOLE.Execute("COPY" & vbNewLine &
            "PASTE")

        ' Entry 0 of the selection list after the paste is taken as the new entity, and its name
        ' and type are read back from PowerSHAPE.
        Return New clsEntityType(enum_ObjectList.Selection, 0)
    End Function

End Class
