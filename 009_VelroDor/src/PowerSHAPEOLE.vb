' Wraps late-bound COM automation of a running CAD application behind shared methods, keeping the
' application object and its active document in two shared fields. Connect must succeed first,
' because it fills both fields and the members that reach the application or document call through
' them. Without it they fail on a null reference or with PowerSHAPEException. Geometry creators
' check the document and read its current units. When those units are inches they multiply
' incoming lengths by 25.4, then wrap the creation call between two undo markers. Macro-style
' members build newline-separated command text for Execute, often switching dialogs off around it,
' then read results back with Evaluate.
Imports System.IO

Public Class PowerSHAPEOLE

    Public Enum enumUnitsType
        psMM = 0
        psINCH = 1
    End Enum

    ''' <summary>
    ''' Raised by the document-level members when no active document has been set; the three
    ''' constructors only forward to Exception.
    ''' </summary>
    Public Class PowerSHAPEException
        Inherits Exception

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

#Region " VARIABLES "
    '------------------------------------------------------------------
    ' VARIABLES
    '------------------------------------------------------------------
    Public Shared PS As Object
    ''' <summary>
    ''' PS holds the application object and DOC its active document, both shared by every caller and
    ''' Nothing until assigned; PS is set only by Connect, DOC by Connect, ConnectToActiveDocument
    ''' and OpenModelIfNone.
    ''' </summary>
    Public Shared DOC As Object
    '------------------------------------------------------------------
#End Region

#Region " PUBLIC PROPERTIES (Get/Set)"
    ''' <summary>
    ''' Read-only view of the shared document object; it returns whatever DOC currently holds,
    ''' including Nothing.
    ''' </summary>
    Public Shared ReadOnly Property DOCOLE() As Object
        Get
            Return DOC
        End Get
    End Property

#End Region


#Region " PUBLIC FUNCTIONS "
    '------------------------------------------------------------------
    Public Shared Function Connect() As Boolean
        'Sets the scope of the PS variable.
        Try
            ' GetObject with an empty path attaches to an already running instance rather than
            ' starting one, so this throws when none is running and the catch turns that into
            ' False.
            PS = GetObject(, "PowerSHAPE.Application")
            ' If reading ActiveDocument throws, PS has already been assigned even though the
            ' method returns False.
            DOC = PS.ActiveDocument
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    '------------------------------------------------------------------
    Public Shared Sub Execute(ByVal ParamArray Commands() As String)
        Dim Str As String = ""
        ' Each command is followed by CRLF and all are sent in a single Exec call, so Execute("A",
        ' "B") sends A CRLF B CRLF; an empty string argument becomes a blank line in the sequence.
        For Each Command As String In Commands
            Str &= Command & vbCrLf
        Next

        PS.Exec(Str)
    End Sub
    '------------------------------------------------------------------
    Public Shared Function Evaluate(ByVal ObjectInformation As String) As Object
        ' Passes the query text straight to the application and returns its late-bound result
        ' unchanged; ImportModel and CloseAllModels compare these results as a number and as text.
        Return PS.Evaluate(ObjectInformation)
    End Function
    '------------------------------------------------------------------
    Public Shared Function EvaluateMany(ByVal BaseObjectInfo As String, ByVal StartIndex As Integer, ByVal EndIndex As Integer) As Object()
        Dim ReplaceStrings() As String = New String() {}
        Dim Inc As Integer

        ' Collects the text form of every integer from StartIndex to EndIndex inclusive, growing
        ' the array by one each pass; 3 to 5 gives {"3", "4", "5"}, and a StartIndex above
        ' EndIndex gives an empty array.
        For Inc = StartIndex To EndIndex
            ReDim Preserve ReplaceStrings(ReplaceStrings.Length)
            ReplaceStrings(ReplaceStrings.Length - 1) = Inc.ToString
        Next

        ' A String array passed to the Object ParamArray overload is taken as the whole
        ' ReplaceStrings array, not as a single element.
        Return EvaluateMany(BaseObjectInfo, ReplaceStrings)

    End Function
    '------------------------------------------------------------------
    Public Shared Function EvaluateMany(ByVal BaseObjectInfo As String, ByVal ParamArray ReplaceStrings() As Object) As Object()
        Dim MaxIndex As Integer = ReplaceStrings.Length
        Dim ReplaceStringsArr(MaxIndex - 1) As Object
        Dim StrInc As Integer
        Dim ReplaceInc As Integer
        Dim ReplaceParam As Object
        Dim PSExcReturn As Object
        Dim ReturnValues() As Object

        For StrInc = 0 To MaxIndex - 1
            ' Every replacement is converted with CStr into a fresh Object array, so numbers and
            ' strings alike reach the application as text.
            ReplaceStringsArr(StrInc) = CStr(ReplaceStrings(StrInc))
        Next

        ReplaceParam = ReplaceStringsArr

        ' EvaluateArray receives the base query, the number of replacements and the text array;
        ' its result is then read by zero-based index, one entry per replacement.
        PSExcReturn = PS.EvaluateArray(BaseObjectInfo, MaxIndex, ReplaceParam)

        ReturnValues = New Object() {}
        ReDim ReturnValues(ReplaceStringsArr.Length - 1)

        ' Copies exactly as many results as there were replacements into a managed Object array,
        ' so the returned length always equals the input length.
        For ReplaceInc = 0 To ReplaceStringsArr.Length - 1
            ReturnValues(ReplaceInc) = PSExcReturn(ReplaceInc)
        Next

        Return ReturnValues

    End Function
    '------------------------------------------------------------------
    Public Shared Function ConnectToActiveDocument() As Boolean
        'Sets the scope of the DOC variable.
        Try
            ' Re-reads the document from the existing application object; if PS is still Nothing
            ' the failing call is caught and False is returned.
            DOC = PS.ActiveDocument
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '------------------------------------------------------------------
    Public Shared Function DOC_CreateLine(ByVal StartPoint As GeometricEntities.Point, _
                                          ByVal EndPoint As GeometricEntities.Point) As Integer

        If DOC Is Nothing Then
            Throw New PowerSHAPEException("No Active Document Set")
        End If

        Dim Scale As Double = 1.0
        Dim ValidReturn As Integer

        ' Units are compared case-insensitively with "inches" and any other reply leaves Scale at
        ' 1.0, so a start point of (2, 1, 0) in an inch document is sent as (50.8, 25.4, 0).
        If CStr(DOC.Get_Current_Units).ToLower = "inches" Then
            'If the document is in inches, scale the values by 25.4
            Scale = 25.4
        End If

        ' The markers before and after bound the creation as one step; SetUndoMarker would throw
        ' on a missing document, but the check above has already ruled that out.
        SetUndoMarker()

        ValidReturn = DOC.CreateLine(StartPoint.X * Scale, StartPoint.Y * Scale, StartPoint.Z * Scale, _
                 EndPoint.X * Scale, EndPoint.Y * Scale, EndPoint.Z * Scale)

        SetUndoMarker()
        ' The application's integer reply for the created line is returned as is, without being
        ' checked.
        Return ValidReturn

    End Function
    '------------------------------------------------------------------
    Public Shared Function DOC_Create2DLine(ByVal StartPoint As GeometricEntities.Point2D, _
                                         ByVal EndPoint As GeometricEntities.Point2D) As Integer

        If DOC Is Nothing Then
            Throw New PowerSHAPEException("No Active Document Set")
        End If

        Dim Scale As Double = 1.0
        Dim ValidReturn As Integer

        ' Same inch scaling as DOC_CreateLine, applied to X and Y only because the 2D points carry
        ' no Z.
        If CStr(DOC.Get_Current_Units).ToLower = "inches" Then
            'If the document is in inches, scale the values by 25.4
            Scale = 25.4
        End If
        SetUndoMarker()

        ValidReturn = DOC.Create2DLine(StartPoint.X * Scale, StartPoint.Y * Scale, _
                 EndPoint.X * Scale, EndPoint.Y * Scale)

        SetUndoMarker()
        Return ValidReturn

    End Function
    '------------------------------------------------------------------
    Public Shared Sub DeleteObject(ByVal CompositeID As Integer)
        If DOC Is Nothing Then
            Throw New PowerSHAPEException("No Active Document Set")
        End If

        SetUndoMarker()
        DOC.DeleteObject(CompositeID)
        SetUndoMarker()

    End Sub
    '------------------------------------------------------------------
    Public Shared Sub SetUndoMarker()
        If DOC Is Nothing Then
            Throw New PowerSHAPEException("No Active Document Set")
        End If

        DOC.SetUndoMarker(1, "Dummy")
    End Sub
    '------------------------------------------------------------------
    Public Shared Function DOC_Create2DArc(ByVal StartPoint As GeometricEntities.Point, _
                                ByVal CentrePoint As GeometricEntities.Point, _
                                ByVal EndPoint As GeometricEntities.Point, _
                                ByVal CCW As Boolean) As Integer

        If DOC Is Nothing Then
            Throw New PowerSHAPEException("No Active Document Set")
        End If

        Dim CCWAsInteger As Integer

        ' The direction flag goes to the application as 1 for counter-clockwise and 0 otherwise.
        If CCW = True Then
            CCWAsInteger = 1
        Else
            CCWAsInteger = 0
        End If

        Dim ValidReturn As Integer
        Dim Scale As Double = 1.0

        If CStr(DOC.Get_Current_Units).ToLower = "inches" Then
            'If the document is in inches, scale the values by 25.4
            Scale = 25.4
        End If

        SetUndoMarker()

        ' Only the X and Y of each 3D point are scaled and sent; their Z values are not used.
        ValidReturn = DOC.Create2DArc(StartPoint.X * Scale, StartPoint.Y * Scale, _
                                CentrePoint.X * Scale, CentrePoint.Y * Scale, _
                                EndPoint.X * Scale, EndPoint.Y * Scale, _
                                CCWAsInteger)

        SetUndoMarker()
        Return ValidReturn

    End Function
    '------------------------------------------------------------------
    Public Shared Function DOC_CreateBlock(ByVal Origin As GeometricEntities.Point, _
                                           ByVal ZAxis As GeometricEntities.Vector, _
                                           ByVal YAxis As GeometricEntities.Vector, _
                                           ByVal Length As Double, _
                                           ByVal Width As Double, _
                                           ByVal Thickness As Double) As Integer

        If DOC Is Nothing Then
            Throw New PowerSHAPEException("No Active Document Set")
        End If

        Dim Scale As Double = 1.0
        Dim ValidReturn As Integer

        If CStr(DOC.Get_Current_Units).ToLower = "inches" Then
            'If the document is in inches, scale the values by 25.4
            Scale = 25.4
        End If

        ' The origin is scaled with the document units while the two axis vectors are passed
        ' unscaled; Length, Width and Thickness get the same factor, so a 2 inch length becomes
        ' 50.8.
        Dim Workplane As Object = GetPowerSHAPEVariantWorkplane(Origin * Scale, ZAxis, YAxis)
        Length *= Scale
        Width *= Scale
        Thickness *= Scale

        SetUndoMarker()
        ValidReturn = DOC.CreateBlock(Workplane, Length, Width, Thickness)
        SetUndoMarker()

        Return ValidReturn

    End Function
    '------------------------------------------------------------------
    Public Shared Sub RebuildDisplay(ByVal CompositeID As Integer)
        If DOC Is Nothing Then
            Throw New PowerSHAPEException("No Active Document Set")
        End If

        ' Asks the document to redraw the entity with this id; unlike the creators, no undo
        ' markers are set around it.
        DOC.RebuildDisplay(CompositeID)
    End Sub
    '------------------------------------------------------------------
    Public Shared Function DOC_CreateCompositeCurve(ByVal CompositeIDList() As Integer, _
                                ByVal IsClosed As Boolean, _
                                ByVal IsPlanar As Boolean) As Integer

        If DOC Is Nothing Then
            Throw New PowerSHAPEException("No Active Document Set")
        End If

        Dim IsClosedVal As Integer
        Dim IsPlanarVal As Integer

        Dim LoopValues(CompositeIDList.Length - 1) As Object
        Dim LoopInt As Integer
        Dim LoopDefinitionParameter As Object

        ' Copies the ids into an Object array that goes to CreateCompositeCurve along with the id
        ' count; an empty list gives an empty array and a count of zero.
        For LoopInt = 0 To CompositeIDList.Length - 1
            LoopValues(LoopInt) = CompositeIDList(LoopInt)
        Next

        LoopDefinitionParameter = LoopValues

        Dim TempCompositeID As Integer

        If IsClosed = True Then
            IsClosedVal = 1
        Else
            IsClosedVal = 0
        End If

        If IsPlanar = True Then
            IsPlanarVal = 1
        Else
            IsPlanarVal = 0
        End If

        ' The flags are sent as 1 or 0; no coordinates are involved, so no unit scaling applies,
        ' and this call is not wrapped in undo markers.
        TempCompositeID = DOC.CreateCompositeCurve(CompositeIDList.Length, _
                                                   LoopValues, _
                                                   IsClosedVal, _
                                                   IsPlanarVal)

        Return TempCompositeID

    End Function
    '------------------------------------------------------------------
    Public Shared Function GetPowerSHAPEVariantWorkplane(ByVal Origin As GeometricEntities.Point, _
                                                         ByVal ZAxis As GeometricEntities.Vector, _
                                                         ByVal YAxis As GeometricEntities.Vector) As Object
        '0 - Origin.X
        '1 - Origin.Y
        '2 - Origin.Z
        '3 - ZAxis.I
        '4 - ZAxis.J
        '5 - ZAxis.K
        '6 - YAxis.I
        '7 - YAxis.J
        '8 - YAxis.K

        Dim WPArray() As Object = {Origin.X, Origin.Y, Origin.Z, _
                                    ZAxis.I, ZAxis.J, ZAxis.K, _
                                    YAxis.I, YAxis.J, YAxis.K}

        ' Returned in the order listed above; the origin is packed as given, so callers such as
        ' DOC_CreateBlock scale it beforehand.
        Return WPArray

    End Function
    '------------------------------------------------------------------
    Public Shared Function ImportModel(ByVal Filename As String) As Boolean

        'Returns true, if the model is imported successfully
        If File.Exists(Filename) = False Then Return False

        ' Dialogs are switched off so the command sequence runs without interactive dialogs, and
        ' the YES and DISMISS lines answer the prompts the import raises.
        SetDialogMode(False)

        ' Clearing the created list first means CREATED.NUMBER afterwards counts only what this
        ' import produced.
        Execute("PRINT CREATED.CLEARLIST", _
                "FILE IMPORT """ & Filename & """", _
                "YES", _
                "DISMISS")
        ' Success is judged by the created count being above zero, not by any reply from the
        ' import command; dialog mode is switched back on in both branches.
        If Evaluate("CREATED.NUMBER") > 0 Then
            SetDialogMode(True)
            Return True
        Else
            SetDialogMode(True)
            Return False
        End If

    End Function
    '------------------------------------------------------------------
    Public Shared Sub CloseAllModels()

        Dim ModelName As String
        Dim LoopCnt As Integer

        SetDialogMode(False)

        ModelName = Evaluate("MODEL.SELECTED")

        ' Closes the selected model repeatedly until MODEL.SELECTED comes back as an empty string.
        While ModelName <> ""
            Execute("FILE CLOSE SELECTED YES")

            ModelName = Evaluate("MODEL.SELECTED")      'Get next model name
            LoopCnt += 1
            ' LoopCnt starts at zero and rises after each close, so at most 51 closes are
            ' attempted before the loop is forced to end.
            If LoopCnt > 50 Then ModelName = ""  'ESCAPE INFINITE LOOP IN THEORY
        End While
        SetDialogMode(True)

    End Sub
    '------------------------------------------------------------------
    Public Shared Sub SetDialogMode(ByVal DialogOn As Boolean)

        If DialogOn Then
            ' These commands go through PS.Exec directly, so they need Connect to have run but not
            ' an active document.
            PS.Exec("DIALOG ON")
        Else
            PS.Exec("DIALOG OFF")
        End If


    End Sub
    '------------------------------------------------------------------
    Public Shared Sub OpenModelIfNone()

        ' Opens a model only when none is open; the document reference is re-read afterwards
        ' because the command can change which document is active.
        Execute("FILE OPEN IFNONE")
        'Update active document reference
        DOC = PS.ActiveDocument

    End Sub
    '------------------------------------------------------------------
    Public Shared Sub SetUnits(ByVal Units As enumUnitsType)
        ' Any value other than the two members falls through both branches and sends nothing.
        If Units = enumUnitsType.psINCH Then
            Execute("TOOLS PREFERENCES", _
                    "UNIT LENGTH inches", _
                    "ACCEPT")
        ElseIf Units = enumUnitsType.psMM Then

            Execute("TOOLS PREFERENCES", _
                    "UNIT LENGTH mm", _
                    "ACCEPT")
        End If

    End Sub
    '------------------------------------------------------------------
    Public Shared Sub ShowGUI(ByVal Value As Boolean)
        Dim TempString As String

        ' Forms are shown while the GUI commands run and hidden again at the end of the method.
        PS.ShowForms(True)


        'ATTENTION : NEED TO ENSURE GUI MENUS ARE ON BEFORE MINIMISE TO CHANGE THE TOOLBARS
        If Value Then
            TempString = "on"
        Else
            TempString = "off"
        End If


        ' The same on/off word is applied to menus, toolbars, status info and status bar in one
        ' Execute call.
        Execute("gui menus " & TempString, _
              "gui toolbars " & TempString, _
              "gui statusinfo " & TempString, _
              "gui statusbar " & TempString)

        If Value = False Then
            ' Hiding lowers three toolbars, while showing raises only the views and level
            ' toolbars; each list ends with an empty command, which Execute turns into a blank
            ' line.
            Execute("TOOLBAR SURFCURVEEDIT LOWER", _
                   "TOOLBAR VIEWS LOWER", _
                   "TOOLBAR LEVEL LOWER", _
                   "")


        Else
            Execute("TOOLBAR VIEWS RAISE", _
                 "TOOLBAR LEVEL RAISE", _
                 "")
        End If


        PS.ShowForms(False)


    End Sub
    '------------------------------------------------------------------
    Public Shared Function SaveModelAs(ByVal Filename As String) As Boolean

        ' FileInfo resolves the given name to a full path, and that full path is what the saveas
        ' command receives.
        Dim myFileInf As New System.IO.FileInfo(Filename)

        SetDialogMode(False)
        Execute("file saveas saveaspath " & myFileInf.FullName)

        SetDialogMode(True)

        ' Refresh discards FileInfo's cached state so Exists reflects the disk after the save; it
        ' is also True if a file was already at that path.
        myFileInf.Refresh()
        Return myFileInf.Exists

    End Function
    '------------------------------------------------------------------
    Public Shared Sub SelectEntityList(ByVal ClearFirst As Boolean, ByVal ParamArray Entities() As PowershapeEntity)
        ' A Nothing array ends the call, but an empty one still sends a command, either SELECT
        ' CLEARLIST or an empty string.
        If Entities Is Nothing Then
            Exit Sub
        End If

        Dim CmdString As String = ""

        If ClearFirst = True Then
            CmdString = "SELECT CLEARLIST" & vbCrLf
        End If

        For Each Entity As PowershapeEntity In Entities
            ' Each entity contributes its own selection command on a separate line, and the whole
            ' list goes to the application in one Exec call.
            CmdString &= Entity.ObjectSelectString() & vbCrLf
        Next

        PS.Exec(CmdString)

    End Sub


#End Region

End Class
