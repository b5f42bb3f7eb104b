Public Class clsPowerSHAPEOLE

#Region " CONSTRUCTOR "
  'Empty constructor
#End Region

#Region " VARIABLES "

    ''' <summary>
    ''' These fields are untyped and shared, so every call is late bound and the whole process
    ''' shares one application and document connection.
    ''' </summary>
    Private Shared PS ' Reference to PowerSHAPE
    Private Shared DOC ' Reference to current PowerSHAPE DOcument

#End Region

#Region " METHODS "

    ''' <summary>
    ''' A call that passes only strings binds to this overload or the single-string one. The
    ''' tokenised overload below is picked only when a parameter is not a String.
    ''' </summary>
    Public Shared Sub Execute(ByVal ParamArray Commands() As String)
    'Purpose : Executes a command or set of commands
    'Inputs  : Commands - Array of PowerSHAPE command line commands
    'Outputs : Returns nothing even if the commands execute something
    '          which would return a value
    'Notes   :  NOTE - commands are placed in quotes automatically
    '                  so any commands which require expressions
    '                  inside quotes WON'T WORK optimally.
    '           This function immediately returns after it's given the
    '           command to execute.  It doesn't wait for the command
    '           to be to executed.

        Dim sTemp As String
        Dim sCommands As String = ""

        ' Every command, including the last, is followed by vbCrLf, and the whole batch goes to
        ' the application in one Exec call. An empty array sends an empty string.
        For Each sTemp In Commands
            sCommands = sCommands & sTemp & vbCrLf
        Next

        PS.Exec(sCommands)

    End Sub

    Public Shared Sub Execute(ByVal Command As String)
        'Purpose : Executes a command
        'Inputs  : Command - PowerSHAPE command line command
        'Outputs : Returns nothing even if the command executes something
        '          which would return a value
        'Notes   :  NOTE - command is placed in quotes automatically
        '           so any command which requires expressions
        '           inside quotes WON'T WORK optimally.
        '           This function immediately returns after it's given the
        '           command to execute.  It doesn't wait for the command
        '           to be to executed.

        PS.Exec(Command)

    End Sub

    Public Shared Sub Execute(ByVal Command As String, ByVal ParamArray Parameters() As Object)
        'Purpose : Executes a command where the consruction of the command
        '          needs to take place externally e.g. building XYZ points.
        'Inputs  : Command - tokenised PowerSHAPE command line command
        '          Parameters - usual array
        'Outputs : Returns nothing even if the command executes something
        '          which would return a value
        'Notes   : This function immediately returns after it's given the
        '          command to execute.  It doesn't wait for the command
        '          to be to executed.
        Dim SComm As String = clsStringFunctions.ParseTokenisedString(Command, Parameters)
        ' SComm is a String, so this call binds to the single-string overload and does not
        ' recurse.
        Execute(SComm)

    End Sub

    Public Shared Function Evaluate(ByVal Info As String) As Object
        'Purpose : Evaluates a piece of POWERSHAPE command line information.  Execution
        '          is supended until after this command has completed.
        'Inputs  : Info - piece of info to evaluate
        'Outputs : Returns the output of the evaluation.  Either a number or
        '          a string.
        'Notes   : None.  Selections do not effect this function.
        Return PS.Evaluate(Info)

    End Function

    Public Shared Function Evaluate(ByVal Info As String, ByVal ParamArray Parameters() As Object) As Object
        'Purpose : Evaluates a piece of POWERSHAPE command line information
        '          where the consruction of the command needs to
        '          take place externally e.g. building XYZ points.
        'Inputs  : Info - tokenised PowerSHAPE command line info - NOTE no quotation marks
        '          Parameters - usual array
        'Outputs : Returns the output of the evaluation.  Either a number or
        '          a string.
        'Notes   : Execution of the calling application is supended until this
        '          function has finsihed evaluating the info.
        Dim SComm As String = clsStringFunctions.ParseTokenisedString(Info, Parameters)
        ' This blocks until the application has evaluated the expression, and returns either a
        ' number or a string.
        Return PS.Evaluate(SComm)

    End Function

    Public Shared Function EvaluateMany(ByVal BaseObjectInfo As String, ByVal ReplaceStrings() As Object) As Object()
        'Purpose : Evaluates a piece of POWERSHAPE command line information
        '          where we'll be querying the same object for multiple
        '          properties e.g. XY of a point.
        'Inputs  : BaseObjectInfo - piece of info to evaluate
        'Outputs : Returns an array of the output of the evaluations. All the elements
        '          of the array are strings.

        Dim InputArray() As Object
        Dim OutputArray As Object
        ' A Nothing ReplaceStrings throws here. An empty one gives iMax = 0 and a zero-length
        ' InputArray.
        Dim iMax As Integer = ReplaceStrings.Length

        ReDim InputArray(iMax - 1)
        Dim Results As Object
        Dim iCount As Integer
        For iCount = 0 To iMax - 1
            ' CStr turns each element into a string, and a Nothing element becomes "".
            InputArray(iCount) = CStr(ReplaceStrings(iCount))
        Next

        ' Passing the array through an Object variable sends it as a single variant array to the
        ' late-bound call.
        OutputArray = InputArray
        Results = PS.EvaluateArray(BaseObjectInfo, iMax, OutputArray)
        ' This throws InvalidCastException if the application returns anything other than an
        ' object array.
        Return CType(Results, Object())

    End Function

    Public Shared Function Connect() As Boolean
        'Purpose : Connects to the OLE layer.  Should be called before and OLE
        '          commands are called.  Can be used to determine if PowerSHAPE
        '          is running.
        'Inputs  : None
        'Outputs : True or false depending on success.

        If PS Is Nothing Then
            Try
                ' With no path, GetObject attaches only to an instance that is already running. It
                ' never starts one, so when nothing is running the result is False.
                PS = GetObject(, "PowerSHAPE.Application")
                DOC = PS.ActiveDocument
                Return True
            Catch
                Return False
            End Try
        Else
            Return True
        End If
    End Function

    Public Shared Function ConnectAsPSSurfacer() As Boolean
        'Purpose : Connects to the OLE layer.  Should be called before and OLE
        '          commands are called.  Can be used to determine if PowerShape
        '          is running.
        'Inputs  : None
        'Outputs : True or false depending on success.

        If PS Is Nothing Then
            Try
                PS = GetObject(, "PSSurfacer.Application")
                DOC = PS.ActiveDocument
                Return True
            Catch
                Return False
            End Try
        Else
            Return True
        End If
    End Function

    Public Shared Sub ReconnectToActiveDocument()
        'Purpose : Connects to lastest Document
        'Inputs  : None

        DOC = PS.ActiveDocument

    End Sub

    Public Shared Function CreateWorkplane(ByVal Origin As clsPoint3D, ByVal ZAxis As clsPoint3D, ByVal YAxis As clsPoint3D) As clsEntityType
        'Purpose : Creates a workplane from the origin vectors supplied
        'Inputs  : 3 x clsPoint3D pointers (workplane definition)
        'Outputs : clsEntityType of the new workplane

        Dim params(8) As Object

        ' The nine values are flattened in the order origin X, Y, Z, then Z axis X, Y, Z, then Y
        ' axis X, Y, Z.
        params(0) = Origin.X
        params(1) = Origin.Y
        params(2) = Origin.Z
        params(3) = ZAxis.X
        params(4) = ZAxis.Y
        params(5) = ZAxis.Z
        params(6) = YAxis.X
        params(7) = YAxis.Y
        params(8) = YAxis.Z

        Dim iTemp As Integer
        Dim vParams As Object = params

        'Make sure we're talking to the same document
        If Not IsDOCConnected() Then ReconnectToActiveDocument()

        ' The returned integer is the identifier wrapped in the new clsEntityType.
        iTemp = DOC.CreateWorkplane(vParams)
        Return New clsEntityType(iTemp)

    End Function

    Public Shared Function CreateRelativeWorkplane(ByVal Origin As clsPoint3D, ByVal ZAxis As clsPoint3D, ByVal YAxis As clsPoint3D) As clsEntityType
        'Purpose : Creates a workplane based in the selected workplane made from the 
        '          origin vectors supplied.
        'Inputs  : 3 x clsPoint3D pointers (workplane definition)
        'Outputs : clsEntityType of the new workplane

        Dim params(8) As Object

        params(0) = Origin.X
        params(1) = Origin.Y
        params(2) = Origin.Z
        params(3) = ZAxis.X
        params(4) = ZAxis.Y
        params(5) = ZAxis.Z
        params(6) = YAxis.X
        params(7) = YAxis.Y
        params(8) = YAxis.Z

        Dim iTemp As Integer
        Dim vParams As Object = params

        'Make sure we're talking to the same document
        If Not IsDOCConnected() Then ReconnectToActiveDocument()

        iTemp = DOC.CreateWorkplaneRelative(vParams)
        Return New clsEntityType(iTemp)

    End Function

    Public Shared Function IsDOCConnected() As Boolean
        'Purpose : Finds out if you are still connected to the document

        Try
            ' AbortCommand is used as the liveness probe, so calling this also aborts any command
            ' in progress in the document. If DOC is Nothing, the late-bound call throws and the
            ' result is False.
            DOC.AbortCommand()
            Return True
        Catch
            Return False
        End Try

    End Function

    Public Shared Function IsPSConnected() As Boolean
        'Purpose : Finds out if you are still connected to PowerSHAPE

        Dim Version As Integer

        ' The explicit Nothing check avoids relying on the exception. Reading Version is the
        ' liveness probe.
        If PS Is Nothing Then Return False

        Try
            Version = PS.Version
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Shared Function FindNearestPoint(ByRef Surface As clsEntityType, ByVal RefPoint As clsPoint3D) As clsPoint3D
        'Purpose : Finds nearest point in a surface to the reference point
        'Inputs  : Surface clsEntityType of the surface we wish to find the point
        '          Refpoint   clsPoint3d from  which we wish to find the nearest point in the
        '                  surface
        'Outputs : NearestPoint  clsPoint3d

        Dim CoordinatesVar As Object
        Dim NearestPoint As clsPoint3D

        ' CoordinatesVar is filled by the late-bound call, and its elements 0 to 2 are read as X,
        ' Y and Z below.
        DOC.GetNearestPoint(Surface.Name, 1, 1, RefPoint.PowerSHAPEVariantObject, CoordinatesVar)

        NearestPoint = New clsPoint3D(CDbl(CoordinatesVar(0)), CDbl(CoordinatesVar(1)), CDbl(CoordinatesVar(2)))

        Return NearestPoint

    End Function

    Public Shared Sub CloseOLEConnections()
        'Purpose : Releases the references to PowerSHAPE and its document

        DOC = Nothing

        ' Clearing PS is what lets Connect or ConnectAsPSSurfacer attach again, because both only
        ' call GetObject while PS is Nothing.
        PS = Nothing

    End Sub

    Public Shared Function GetCreatedEntities() As clsEntityType()
        'Purpose : Gets all entities into the created list, into a clsEntityType array
        'Inputs  : Nothing!
        'Outputs : clsEntityTypeArray o entities
        'Notes   : If nothing exists within the created list an empty array will
        '          be returned.

        Dim iEntityCount As Integer
        Dim coEntities(-1) As clsEntityType
        Dim iCount As Integer

        ' Zero returns the zero-length array declared above rather than Nothing.
        iEntityCount = CType(Evaluate("CREATED.NUMBER"), Integer)
        If iEntityCount = 0 Then Return coEntities

        ReDim coEntities(iEntityCount - 1)
        For iCount = 0 To iEntityCount - 1
            coEntities(iCount) = New clsEntityType(enum_ObjectList.Created, iCount)
        Next iCount

        Return coEntities

    End Function


    Public Shared Function GetSelectedEntities() As clsEntityType()
        'Purpose : Gets all entities in the selection list, into a clsEntityType array
        'Inputs  : Nothing!
        'Outputs : clsEntityTypeArray o entities
        'Notes   : If nothing exists within the selection list an empty array will
        '          be returned.

        Dim iEntityCount As Integer
        Dim coEntities(-1) As clsEntityType
        Dim iCount As Integer

        iEntityCount = CType(Evaluate("SELECTION.NUMBER"), Integer)
        If iEntityCount = 0 Then Return coEntities

        ReDim coEntities(iEntityCount - 1)
        For iCount = 0 To iEntityCount - 1
            coEntities(iCount) = New clsEntityType(enum_ObjectList.Selection, iCount)
        Next iCount

        Return coEntities

    End Function

    Public Shared Function GetSelectedEntities(ByVal ParamArray EntityType() As enum_EntityType) As clsEntityType()
        'Purpose : Gets all entities of a given type(s)
        '           in the selection list, into a clsEntityType array
        'Inputs  : array of 'enum_EntityType>
        'Outputs : clsEntityTypeArray o entities
        'Notes   : If nothing exists within the selection list an empty array will
        '          be returned.  If nothing of the given types is selected
        '          Nothing is returned.

        Dim Entity As clsEntityType
        Dim iEntityCount As Integer
        Dim coEntities(-1) As clsEntityType
        Dim keptEntities As Integer = 0
        Dim iCount As Integer
        Dim i As Integer

        iEntityCount = CType(Evaluate("SELECTION.NUMBER"), Integer)
        If iEntityCount = 0 Then Return coEntities

        ' The array is sized to the full selection count and then trimmed to the kept count below.
        ' For example, with 5 selected and 2 matching it ends with length 2.
        ReDim coEntities(iEntityCount - 1)
        For iCount = 0 To iEntityCount - 1
            Entity = New clsEntityType(enum_ObjectList.Selection, iCount)
            For i = 0 To EntityType.Length - 1
                ' Exit For stops an entity from being added twice when the same type appears more
                ' than once in EntityType.
                If Entity.Type = EntityType(i) Then
                    coEntities(keptEntities) = Entity
                    keptEntities += 1
                    Exit For
                End If
            Next
        Next iCount

        ' An empty array means the selection list was empty, but Nothing means items were selected
        ' and none matched the types. Callers must test for both. An empty EntityType array also
        ' ends here, since nothing can match.
        If keptEntities = 0 Then
            coEntities = Nothing
        Else
            ReDim Preserve coEntities(keptEntities - 1)
        End If

        Return coEntities

    End Function
    Public Shared Sub SetDialogMode(ByVal DialogOn As Boolean)
        ' Purpose : Stops dialog boxes from coming up when they're not called for.
        '           Turns on and off dialog boxes in PS Prefs and Layer Wizard.
        ' Inputs  : boolean - enforced call for a dialog box if <>0
        ' Output  : None
        ' Notes   :		Currently turns off dialog boxes in
        '			- PS Prefs
        '			- Layer wizard (open)
        '	If the OLE interface has turned off the dialogs then they won't newly appear 
        '	when PS is turned to Visible=True, but they will close if the OLE regains 
        '	control.


        If DialogOn Then
            PS.Exec("DIALOG ON")
        Else
            PS.Exec("DIALOG OFF")
        End If
    End Sub

    Public Shared Sub CopySelected()
        ' Purpose : Copy the selected entities
        ' Inputs  : None
        ' Output  : None
        ' Notes   :Won't work if nothing is selected - inserts first command/part into
        '             second part of "paste".

        'Don't do it if there are none.
        If Evaluate("SELECTION.NUMBER") = 0 Then Exit Sub

        Execute("COPY")

    End Sub

    Public Shared Sub CutSelected()
        ' Purpose : Cut the selected entities
        ' Inputs  : None
        ' Output  : None
        ' Notes   :Won't work if nothing is selected - inserts first command/part into
        '             second part of "paste".

        'Don't do it if there are none.
        If Evaluate("SELECTION.NUMBER") = 0 Then Exit Sub

        Execute("CUT")

    End Sub

    Public Shared Sub Paste()
        ' Purpose : Parallels Pascal function of the same name
        ' Inputs  : None
        ' Output  : None
        ' Notes   :  The first "copy" or "read" part of the copy is not duplicated here
        '            so you have to select the model(s) to be copied and to put the command
        '            into the calling function.

        Execute("PASTE")

    End Sub

    Public Shared Sub SelectEntityList(ByVal ClearFirst As Boolean, ByVal ParamArray Entities() As clsEntityType)
        ' Purpose : Selects all the entities passed in, optionally clearing the list first.
        ' Inputs  : ClearFirst as a boolean, array of clsEntityType
        ' Output  : None

        Dim sCommand As String
        Dim pntEntity As clsEntityType

        ' An empty ParamArray arrives as a zero-length array, not Nothing. This exit is only taken
        ' when a caller passes Nothing explicitly.
        If Entities Is Nothing Then Exit Sub

        If ClearFirst Then
            ' The clear goes first in the same batch, so the old selection is dropped before the
            ' new entities are added.
            sCommand = "SELECT CLEARLIST" & vbCrLf
        End If

        For Each pntEntity In Entities
            sCommand = sCommand & pntEntity.SelectString & vbCrLf
        Next

        PS.Exec(sCommand)

    End Sub

    Public Shared Sub SelectAllOnLevel(ByVal LevelNumber As Integer)
        ' Purpose : selects all the entities on the level passed in.  None of their tangents are selected
        ' Inputs  : Level number (integer)
        ' Output  : None
        ' Notes   : not fully tested, may be quicker to use "select view all" if only 1 level is on
        '            and then "Edit window" and then exclude others..

        If LevelNumber < 0 Or LevelNumber > 999 Then Throw New Exception("Level number out of range")

        ' Everything on the level is unblanked before the filter runs, because the filter selects
        ' only from what is shown.
        ShowEverythingOnLevel(LevelNumber)

        'NEED to start with everything selected or these are ignored.
        Dim asCommand(7) As String
        ' These steps run in order as one batch. The filter is reset to all types, styles and
        ' levels, then inverted, and only LevelNumber is chosen before ALL and ACCEPT.
        asCommand(0) = "FILTERBUTTON FilterItems"
        asCommand(1) = "ALLTYPES"
        asCommand(2) = "ALLSTYLES"
        asCommand(3) = "ALLLEVELS"
        asCommand(4) = "INVERTLEVEL"
        asCommand(5) = "SELECTLEVEL " & LevelNumber.ToString
        asCommand(6) = "ALL"
        asCommand(7) = "ACCEPT"
        Execute(asCommand)

    End Sub

    Public Shared Sub ShowEverythingOnLevel(ByVal Level As Integer, Optional ByVal HideAllOther As Boolean = False)
        ' Purpose : unblanks everything on a level - also blanks all other levels, depending
        '           on parameter HideAllOther.
        ' Inputs  : Integer (level to turn on)
        '           Boolean as to whether all others should be blanked.
        ' Output  : None

        'Clear selection list
        Execute("SELECT CLEARLIST")

        If HideAllOther Then
            Execute("level popup raise " & Level.ToString & " level popup solo", _
                    "DISPLAY UNBLANK")
        Else
            Execute("TOOLBAR LEVEL ON " & Level.ToString, _
                    "DISPLAY UNBLANK")
        End If

        RefreshView()

    End Sub
    Public Shared Sub RefreshView()
        'Purpose : Has to be called to make sure the screen is correct and up-to-date.

        ' Inputs  : None
        ' Output  : None
        ' Notes   : Can be wrapped to substitute the single command with a multiple command.

        Execute("VIEW REFRESH")

    End Sub


    Public Shared Sub RebuildDisplay()
        ' Purpose : Rebuilds the display.  If you get structural and or workplane items 
        '           confused with actual entities (as on 27/6/02 - shells being picked up by a message block)
        '           you'll see all that structural stuff when you rebuild.
        ' Inputs  : None
        ' Output  : None
        ' Notes   : Useful command for debugging

        Execute("DISPLAY REBUILD")

    End Sub

    Public Shared Sub SelectAllWorkplanes()
        ' Purpose : Selects all the workplane entities only
        ' Inputs  : None
        ' Output  : None

        Execute("SELECT CLEARLIST", "SELECT WORKPLANES")

    End Sub

    Public Shared Sub BlankSelected()
        ' Purpose : Blanks the current selected entities
        ' Inputs  : None
        ' Output  : None

        Execute("DISPLAY BLANKSELECTED")

    End Sub

    Public Shared Sub UnBlank()
        ' Purpose : UnBlanks all the entities
        ' Inputs  : None
        ' Output  : None

        Execute("DISPLAY UNBLANK")

    End Sub

    Public Shared Sub ClearSelection()
        ' Purpose : Clears all selected entities
        ' Inputs  : None
        ' Output  : None

        Execute("SELECT CLEARLIST")

    End Sub

    Public Shared Property Visible() As Boolean
        ' Purpose : Gets/ sets whether PowerSHAPE is visible in terms of the
        '           code
        ' Inputs  : Boolean value
        ' Output  : Boolean value
        ' Notes   : Set if you used the interface to invoke PS.
        '           Otherwise, if a PS user sets PS to not visible this will
        '           be incorrect.
        Get
            Return PS.Visible
        End Get
        Set(ByVal Value As Boolean)
            PS.Visible = Value
        End Set
    End Property

    Public Shared WriteOnly Property GUIDisplayed() As Boolean
        ' Purpose : Turns off/on main GUI things.
        ' Inputs  : Boolean value
        ' Output  : None
        ' Notes   : Taken from old code

        Set(ByVal Value As Boolean)
            Dim sTemp As String

            ' IIf returns an Object, so CStr gives the "on" or "off" string used in each gui
            ' command.
            sTemp = CStr(IIf(Value, "on", "off"))
            Execute("gui menus " & sTemp, _
                    "gui toolbars " & sTemp, _
                    "gui statusinfo " & sTemp, _
                    "gui statusbar " & sTemp)
            If Value Then
                Execute("TOOLBAR LEVEL RAISE")
            Else
                Execute("TOOLBAR LEVEL LOWER")
            End If

        End Set
    End Property

    Public Shared Sub SetWindowState(ByVal Value As clsGlobalEnumerations.enum_WindowStateType)
        ' Purpose : Sets the window state of PowerSHAPE
        ' Inputs  : enum_WindowStateType value
        ' Output  : None
        PS.WindowState = CType(Value, Integer)

    End Sub
    Public Shared Sub OpenModelIfNone()
        ' Purpose : Opens a blank model if there are no open models
        ' Inputs  : None
        ' Output  : None
        ' Notes   : Old code

        Execute("FILE OPEN IFNONE")
        ' FILE OPEN IFNONE may create a new document, so DOC is reassigned to the document that is
        ' now active.
        DOC = PS.ActiveDocument

    End Sub

    Public Shared Sub SetUnits(ByVal Units As clsGlobalEnumerations.enum_UnitsType)
        ' Purpose : Sets the length units in PowerSHAPE.
        ' Inputs  : Enumeration value psINCH or psMM
        ' Output  : None
        ' Notes   : Taken from old code
        '           The code for case examination is different than in preferences.
        '           List box with pop up in preferences - FORM PREFERENCES.  But might
        '           as well reuse in this situation

        If Units = clsGlobalEnumerations.enum_UnitsType.psINCH Then
            Execute("TOOLS PREFERENCES", "UNIT LENGTH inches", "ACCEPT")
        ElseIf Units = clsGlobalEnumerations.enum_UnitsType.psMM Then
            Execute("TOOLS PREFERENCES", "UNIT LENGTH mm", "ACCEPT")
        End If

    End Sub

    Public Shared Function GetCurrentUnits() As clsGlobalEnumerations.enum_UnitsType
        ' Purpose : Gets current length units in PowerShape
        ' Inputs  : None
        ' Output  : enumeration value psINCH or psMM

        Dim sUnits As String = CStr(Evaluate("UNIT[LENGTH].NAME"))
        ' This is lowercased so that "Inches" or "INCHES" still matches the Case below.
        sUnits = sUnits.ToLower() ' will be case sensitive if not lower case

        Select Case sUnits
            Case "inches"
                Return clsGlobalEnumerations.enum_UnitsType.psINCH
            ' Every name other than "inches" maps to psMM, including other length units or an
            ' empty string.
            Case Else ' "MM"
                Return clsGlobalEnumerations.enum_UnitsType.psMM
        End Select

    End Function

    Public Shared Function ImportModel(ByVal Filename As String) As Boolean
        ' Purpose : imports the model(s) in the file.  Opens a new model and
        '           puts all the model(s) into it.
        ' Inputs  : string of filename
        ' Output  : Boolean - did it work or not?

        Dim bTemp As Boolean

        'Doesn't check to see whether file exists in PowerSHAPE.  Let's check in .NET
        If Not System.IO.File.Exists(Filename) Then Return False

        'Turn dialogs off
        SetDialogMode(False)

        'make sure we're not counting the wrong models in created -  might delete something you want.
        Execute("PRINT CREATED.CLEARLIST")
        Execute("FILE IMPORT """ & Filename & """", "DISMISS")
        ' A True result means at least one entity was created. An import that ran but produced
        ' nothing returns False.
        If Evaluate("CREATED.NUMBER") > 0 Then
            bTemp = True
        Else
            bTemp = False
        End If
        SetDialogMode(True)
        Return bTemp

    End Function

    Public Shared Sub CloseAllModels()
        ' Purpose : Closes all models
        ' Inputs  : Nothing
        ' Output  : Nothing
        ' Notes   : Used to be in model class - now global

        Dim sTemp As String

        'Turn dialogs off
        SetDialogMode(False)

        sTemp = Evaluate("MODEL.SELECTED")

        'Add a fail point in case we're stuck in a loop - the most models I can envisage
        'having is 10 - can stop it earlier with the test for ""
        Dim iCount As Integer
        While Not sTemp = ""
            Execute("FILE CLOSE SELECTED YES")
            sTemp = Evaluate("MODEL.SELECTED")
            iCount = iCount + 1
            ' The loop sends at most 11 FILE CLOSE commands, because the count is tested after
            ' each close. For example, on pass 11 iCount becomes 11 and the loop ends. Any models
            ' still open after that stay open.
            If iCount > 10 Then sTemp = ""
        End While

        SetDialogMode(True)

    End Sub

    Public Shared Function SaveModelAs(ByVal Filename As String) As Boolean
        ' Purpose : Saves the current model under the given filename
        ' Inputs  : Filename string of (probably path and) filename
        ' Output  : Condition whether the file exists at the end of the process

        Dim fTemp As New System.IO.FileInfo(Filename)

        'Turns off all dialogs to be on the safe side.
        SetDialogMode(False)

        'Execute SAVEAS command in PowerPack
        Execute("file saveas saveaspath " & fTemp.FullName)

        'Return dialogs
        SetDialogMode(True)

        'You need to refresh, otherwise reports of its existence are out of date.
        fTemp.Refresh()

        'Return the existence of the fTemp file
        Return fTemp.Exists

    End Function

    Public Shared Function OpenModel(ByVal Filename As String) As Boolean
        ' Purpose : Opens a file in the file defined by Filename.
        ' Inputs  : String of path and Filename.
        ' Output  : Condition whether the file existed at the beginning of
        '           the process.
        ' Notes   : If you open a picture file you get a dialog box.

        'This command starts the open process:
        'FILE OPEN NAME –Filename
        'This fills in the name of the file though there is still a dialog.
        'In order to stop loads of dialogs coming up you need to add this in:
        'FILE OPEN NAME –Filename ACCEPT NO ACCEPT
        'Accept “accepts” create model dialog (answer yes/no/cancel) and accept yes/no/cancel for other file types
        'No means saying No when asked whether you want to verify the model number when opening a picture file.

        Dim fTemp As New System.IO.FileInfo(Filename)

        'Returns if the file doesn't exist.  What will DXFin do?
        If Not fTemp.Exists Then Return False

        'Turns off all dialogs to be on the safe side.
        SetDialogMode(False)

        'Execute open command in PowerPack
        'Note models which have been renamed after creation by clicking on the icon in 
        'PowerSHAPE size 32x32 aren’t found with FILE OPEN NAME (Create model accept it finds the name and 
        'doesn't open anything.)  This is the same if FILENAME is assigned an explicit string with "s, 
        'isn’t quite as much of problem as you can search for the directory.  
        '(If you’ve changed the name of a model externally, FILE OPEN is the only way of finding it anyway.)
        Execute("FILE OPEN NAME " & fTemp.FullName, "ACCEPT", "NO")
        'This will not open an SSS file - cannot pick it up with FILE OPEN NAME or FILE OPEN and
        'VIEW EDITFILE OPENs but doesn't make a model out of it.
        'FILE OPEN NAME and VIEW EDITFILE OPEN overwrite the existing model if they are files.

        'Return dialogs
        SetDialogMode(True)

        'Repoint DOC to the correct one.  Cos it doesn't.
        DOC = PS.ActiveDocument

        'There is a Pointer To Command in the PowerPack automation model which states 
        'that if you get a Metafile error during this command, the command will have completed.

        'FILE "file name" READ - imports into CREATED list,OPEN opens FILE "file name" gives a 
        ' menu after file open or model selection, settings of menu choice in log file. 

        Return True

    End Function

    Public Shared Function DistanceBetweenObjects(ByVal Entity1 As clsEntityType, ByVal Entity2 As clsEntityType) As Double
        ' Purpose : Gets the shortest distance between two entities
        ' Inputs  : 2 X entity types
        ' Output  : Double precision as the distance in current units
        ' Notes   : Duplicates PowerPack code, may not half duplicate
        '           PowerSHAPE code.  Hmmm.
        '           Overloaded (PowerSHAPE will know what to do with composite IDs instead of
        '                               just strings.)

        Dim E1 As Integer
        Dim E2 As Integer

        'This removes PowerSHAPE dependencies.
        E1 = Entity1.CompositeID
        ' Only the composite IDs are passed on, so the private overload and the application never
        ' see the entity objects.
        E2 = Entity2.CompositeID

        'Overloaded function handles distances for all entity types - not an issue
        'They're just sent to PS as an integer.
        Return DistanceBetweenObjects(E1, E2)

    End Function

    Private Shared Function DistanceBetweenObjects(ByVal Entity1 As Integer, ByVal Entity2 As Integer) As Double
        ' Purpose : Gets the shortest distance between object 1 and object2
        ' Inputs  : 2 composite IDs of objects in model
        ' Output  : double precision as the distance in current units

        Dim var As Object

        ' The connection is checked before MinDist, which also aborts any command in progress in
        ' the document.
        If Not IsDOCConnected() Then ReconnectToActiveDocument()

        var = DOC.MinDist(Entity1, Entity2)

        ' Element 0 is a status flag where -1 means failure, and element 1 holds the distance in
        ' current units.
        If CInt(var(0)) = -1 Then Throw New Exception("Failed to find distance between objects")
        'Rarely this will fail if there are many STLs in the PowerSHAPE model.
        Return var(1) ' distance

    End Function

#End Region

#Region " PROPERTIES "
    Public Shared ReadOnly Property DOCOLE() As Object
        ' Purpose : Gets PowerSHAPE doc OLE object so we can session check.
        ' Inputs  : None
        ' Output  : DOC object

        Get
            ' This may be Nothing before a connect call or after CloseOLEConnections.
            Return DOC
        End Get
    End Property

    Public Shared ReadOnly Property PSOLE() As Object
        ' Purpose : Gets PowerSHAPE OLE object.
        ' Inputs  : None
        ' Output  : PS object
        ' Notes   : Used for entity type classes and subroutines which require low level access

        Get
            Return PS
        End Get
    End Property
#End Region

#Region " FUNCTIONS "
    Public Shared Function Version() As Integer
        ' Purpose  : Determines whether we can talk to OLE interface if
        '         : we have created it!
        ' Inputs   : None
        ' Output   : PowerSHAPE version, or 0 if there is no connection
        ' Notes    : Gets run before everything - means repeating closing
        'of session if accidentally closed manually.

        Dim oVersion As Integer

        'If this isn't connected nothing will work.
        Try
            ' When PS is Nothing or the application has gone away, the late-bound call throws and
            ' 0 is returned.
            oVersion = PS.version
        Catch
            'NOTHING to do
            Return 0
        End Try

        Return oVersion
    End Function

#End Region

End Class
