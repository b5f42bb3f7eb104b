' Drives a running PowerMILL instance through the late-bound COM object held in PM. It sends macro
' commands, reads back their text replies, and parses those replies into entity name lists and
' bounding boxes. Connect must succeed before any other member is used, because every member goes
' through PM. Queries pass through ExecuteEx and then split the reply text by lines, quotes or
' spaces. DialogsOff and DialogsOn share one nesting counter, so that nested sizing and selection
' calls each suppress message and error dialogs around their commands and restore them in Finally
' blocks.
Imports VelroDor.GeometricEntities

Public Class PowerMILLInstance
    ''' <summary>
    ''' Nesting depth of DialogsOff calls. Dialogs are switched off only on the step from 0 to 1 and
    ''' back on only on the step from 1 to 0.
    ''' </summary>
    Private mDialogOffLevel As Integer = 0

    ''' <summary>
    ''' Late-bound, so member calls on it are resolved at run time. It stays Nothing until Connect
    ''' succeeds.
    ''' </summary>
    Public PM As Object

    ''' <summary>
    ''' Raised for unsupported entity types, missing names and replies that cannot be parsed into
    ''' the expected values.
    ''' </summary>
    Public Class PowerMILLException
        Inherits Exception

        Sub New()
            MyBase.New()
        End Sub

        Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    ''' <summary>
    ''' Maps the enum to the keyword used in PRINT ENTITY commands. Any enum value not listed falls
    ''' to Case Else and throws.
    ''' </summary>
    Private Function GetEntityIDName(ByVal EntityType As PowerMILLOLE.enumPowerMILLEntityType) As String
        Select Case EntityType
            Case PowerMILLOLE.enumPowerMILLEntityType.pmToolpath
                GetEntityIDName = "TOOLPATH"
            Case PowerMILLOLE.enumPowerMILLEntityType.pmTool
                GetEntityIDName = "TOOL"
            Case PowerMILLOLE.enumPowerMILLEntityType.pmPattern
                GetEntityIDName = "PATTERN"
            Case PowerMILLOLE.enumPowerMILLEntityType.pmBoundary
                GetEntityIDName = "BOUNDARY"
            Case PowerMILLOLE.enumPowerMILLEntityType.pmModel
                GetEntityIDName = "MODEL"
            Case PowerMILLOLE.enumPowerMILLEntityType.pmStockModel
                GetEntityIDName = "STOCKMODEL"
            Case PowerMILLOLE.enumPowerMILLEntityType.pmWorkplane
                GetEntityIDName = "WORKPLANE"
            Case PowerMILLOLE.enumPowerMILLEntityType.pmFeatureSet
                GetEntityIDName = "FEATURESET"
            Case PowerMILLOLE.enumPowerMILLEntityType.pmNCProgram
                GetEntityIDName = "NCPROGRAM"
            Case PowerMILLOLE.enumPowerMILLEntityType.pmGroup
                GetEntityIDName = "GROUP"
            Case PowerMILLOLE.enumPowerMILLEntityType.pmBlock
                GetEntityIDName = "BLOCK"
            Case PowerMILLOLE.enumPowerMILLEntityType.pmLevel
                GetEntityIDName = "LEVEL"
            Case Else
                Throw New PowerMILLException("INVALID ENTITY TYPE")
        End Select
    End Function

    ''' <summary>
    ''' Parses the PRINT ENTITY reply. A line counts only if its first single quote is past index 0
    ''' and its last quote lies after the first; the name is the text between them. For the line "*
    ''' 'Rough 1'" the quotes sit at 2 and 10, so the name is "Rough 1", and the asterisk at 0,
    ''' which comes before the first quote, marks that entry as the active one.
    ''' </summary>
    Private Sub GetEntityListDetails(ByVal EntityType As PowerMILLOLE.enumPowerMILLEntityType, ByRef Number As Integer, ByRef List As String(), ByRef ActiveID As Integer)
        Dim strEntityName As String
        Dim i As Int32
        Dim ItemFirstQuote As Int32
        Dim ItemLastQuote As Int32
        Dim Response As String
        Dim ResponseArray As String()
        Dim ActiveTest As Integer

        ' pmBlock is rejected here even though GetEntityIDName maps it.
        If EntityType = PowerMILLOLE.enumPowerMILLEntityType.pmBlock Then
            Throw New PowerMILLException("INVALID ENTITY TYPE")
        End If

        ' Outputs are reset first, so a reply with no quoted lines leaves Number 0, List Nothing
        ' and ActiveID -1.
        Number = 0
        List = Nothing
        ActiveID = -1

        strEntityName = GetEntityIDName(EntityType)
        Response = ExecuteEx("PRINT ENTITY " + strEntityName)

        ' Splitting on the two-character array splits on CR and LF separately, so each CRLF
        ' produces an empty entry; empty entries hold no quote and are skipped.
        ResponseArray = Response.Split(vbCrLf.ToCharArray)

        For i = LBound(ResponseArray) To UBound(ResponseArray)
            ItemFirstQuote = ResponseArray(i).IndexOf("'")
            If ItemFirstQuote > 0 Then
                ItemLastQuote = ResponseArray(i).LastIndexOf("'")
                If ItemLastQuote > ItemFirstQuote Then
                    ' Grows the array by one slot per accepted line; when List is Nothing this
                    ' creates it.
                    ReDim Preserve List(Number)
                    List(Number) = ResponseArray(i).Substring(ItemFirstQuote + 1, ItemLastQuote - ItemFirstQuote - 1)
                    ActiveTest = ResponseArray(i).IndexOf("*")
                    ' If several lines carry a leading asterisk, the last one wins.
                    If ActiveTest <> -1 And ActiveTest < ItemFirstQuote Then
                        ActiveID = Number
                    End If
                    Number += 1
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' GetObject with the path omitted attaches to an already running instance. The second ProgID
    ''' is tried only when the first fails. If both fail, False is returned and PM keeps its
    ''' previous value.
    ''' </summary>
    Public Function Connect() As Boolean
        Try
            PM = GetObject(, "PowerMILL.Application")
            Return True
        Catch ex As Exception
            Try
                PM = GetObject(, "PMILL.Document")
                Return True
            Catch ex2 As Exception
                Return False
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Sends each command in argument order through DoCommand and captures no reply.
    ''' </summary>
    Public Sub Execute(ByVal ParamArray Commands() As String)
        Dim i As Integer

        For i = 0 To UBound(Commands)
            PM.DoCommand(Commands(i))
        Next i
    End Sub

    ''' <summary>
    ''' Sends the setup command before every query, then returns only the reply text. The numeric
    ''' return code filled by PM.ExecuteEx is discarded, and the reply is "" if PowerMILL leaves it
    ''' unchanged.
    ''' </summary>
    Public Function ExecuteEx(ByVal Command As String) As String
        Dim lngRet As Integer
        Dim strResponse As String
        Execute("ECHO OFF DCPDEBUG UNTRACE COMMAND ACCEPT")
        strResponse = ""
        lngRet = 0
        PM.ExecuteEx(Command, lngRet, strResponse)
        Return strResponse
    End Function

    ''' <summary>
    ''' Only the outermost call sends the OFF commands; nested calls just raise the counter.
    ''' </summary>
    Public Sub DialogsOff()
        If mDialogOffLevel = 0 Then
            Execute("DIALOGS MESSAGE OFF")
            Execute("DIALOGS ERROR OFF")
        End If
        mDialogOffLevel += 1
    End Sub

    ''' <summary>
    ''' Only the call that brings the counter from 1 to 0 re-enables dialogs. A call at 0 changes
    ''' nothing, so unbalanced calls cannot drive the counter negative.
    ''' </summary>
    Public Sub DialogsOn()
        If mDialogOffLevel = 1 Then
            Execute("DIALOGS MESSAGE ON")
            Execute("DIALOGS ERROR ON")
        End If
        If mDialogOffLevel > 0 Then
            mDialogOffLevel -= 1
        End If
    End Sub

    ''' <summary>
    ''' Uses the same line and quote rules as GetEntityListDetails but returns only the names, in
    ''' reply order.
    ''' </summary>
    Public Function GetEntityList(ByVal EntityType As PowerMILLOLE.enumPowerMILLEntityType) As String()
        Dim strResponse As String
        Dim Items() As String
        Dim i As Int32
        Dim FirstSingleQuote As Int32
        Dim LastSingleQuote As Int32
        Dim ResultsArrayCounter As Integer
        Dim ResultsArray() As String
        Dim strEntityName As String
        Dim ActiveTest As Integer
        If EntityType = PowerMILLOLE.enumPowerMILLEntityType.pmBlock Then
            Throw New PowerMILLException("INVALID ENTITY TYPE")
        End If
        ResultsArrayCounter = 0
        ' A zero-length array rather than Nothing, so callers get an empty array when nothing
        ' matches.
        ReDim Items(-1)
        ReDim ResultsArray(-1)

        strEntityName = GetEntityIDName(EntityType)
        strResponse = ExecuteEx("PRINT ENTITY " + strEntityName)
        Items = strResponse.Split(vbCrLf.ToCharArray)
        For i = LBound(Items) To UBound(Items)
            FirstSingleQuote = Items(i).IndexOf("'")
            If FirstSingleQuote > 0 Then
                LastSingleQuote = Items(i).LastIndexOf("'")
                If LastSingleQuote > FirstSingleQuote Then
                    ReDim Preserve ResultsArray(ResultsArrayCounter)
                    ResultsArray(ResultsArrayCounter) = Items(i).Substring(FirstSingleQuote + 1, LastSingleQuote - FirstSingleQuote - 1)
                    ActiveTest = Items(i).IndexOf("*")
                    ResultsArrayCounter += 1
                End If
            End If
        Next i
        Return ResultsArray
    End Function

    ''' <summary>
    ''' Returns "" when no listed entry carries the asterisk marker.
    ''' </summary>
    Public Function GetActiveEntityName(ByVal EntityType As PowerMILLOLE.enumPowerMILLEntityType) As String
        Dim ResultsArrayCounter As Integer
        Dim ResultsArray() As String
        Dim ActiveID As Integer

        ReDim ResultsArray(-1)
        ResultsArrayCounter = 0

        GetEntityListDetails(EntityType, ResultsArrayCounter, ResultsArray, ActiveID)

        If ActiveID = -1 Then
            Return ""
        Else
            Return ResultsArray(ActiveID)
        End If
    End Function

    ''' <summary>
    ''' Treats the last name in PRINT ENTITY order as the most recently created one. Returns "" when
    ''' the list is empty.
    ''' </summary>
    Public Function GetLastCreatedEntityName(ByVal EntityType As PowerMILLOLE.enumPowerMILLEntityType) As String
        Dim ResultsArray As String()
        ReDim ResultsArray(-1)

        ResultsArray = GetEntityList(EntityType)
        If ResultsArray.Length = 0 Then
            Return ""
        Else
            Return ResultsArray(ResultsArray.Length - 1)
        End If
    End Function


    Public Function Version() As Integer
        ' The value from PM.Version is converted to Integer by late binding.
        Return PM.Version
    End Function

    ''' <summary>
    ''' CheckPAF fills both arguments by reference. The option counts as present only when neither
    ''' value is left at the initial -1.
    ''' </summary>
    Public Function CheckPAFOption(ByVal PAFOption As String) As Boolean
        Dim PosType As Integer = -1
        Dim PosNum As Integer = -1

        PM.CheckPAF(PAFOption, PosType, PosNum)
        If PosType = -1 OrElse PosNum = -1 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Model and block sizes need no name; the other four supported types need a non-blank name.
    ''' Parsing replaces CRLF pairs and tabs with spaces, splits on spaces and keeps every numeric
    ''' token in order; fewer than six numbers gives Nothing.
    ''' </summary>
    Public Function GetEntitySize(ByVal EntityType As PowerMILLOLE.enumPowerMILLEntityType, ByVal Name As String) As BoundingBox

        Dim strSizeResult As String
        Dim dblSizeResult() As Double
        Dim strSizeResultArray() As String

        Dim i As Int32
        Dim NumSizeItems As Integer
        Select Case EntityType
            Case PowerMILLOLE.enumPowerMILLEntityType.pmModel, _
                PowerMILLOLE.enumPowerMILLEntityType.pmBlock
            Case PowerMILLOLE.enumPowerMILLEntityType.pmToolpath, _
                PowerMILLOLE.enumPowerMILLEntityType.pmBoundary, _
                PowerMILLOLE.enumPowerMILLEntityType.pmPattern, _
                PowerMILLOLE.enumPowerMILLEntityType.pmFeatureSet
                If Name.Trim = "" Then
                    Throw New PowerMILLException("Entity name not specified.")
                End If
            Case Else
                Throw New PowerMILLException("INVALID ENTITY TO SIZE")
        End Select

        strSizeResult = ""
        ' Dialogs are turned off before the Try so that the Finally block always balances this
        ' call.
        DialogsOff()

        Try
            Select Case EntityType
                Case PowerMILLOLE.enumPowerMILLEntityType.pmToolpath
                    strSizeResult = ExecuteEx("SIZE TOOLPATH '" + Name + "'")
                Case PowerMILLOLE.enumPowerMILLEntityType.pmBoundary
                    strSizeResult = ExecuteEx("SIZE BOUNDARY '" + Name + "'")
                Case PowerMILLOLE.enumPowerMILLEntityType.pmPattern
                    strSizeResult = ExecuteEx("SIZE PATTERN '" + Name + "'")
                Case PowerMILLOLE.enumPowerMILLEntityType.pmBlock
                    strSizeResult = ExecuteEx("SIZE BLOCK")
                Case PowerMILLOLE.enumPowerMILLEntityType.pmFeatureSet
                    strSizeResult = ExecuteEx("SIZE FEATURESET '" + Name + "'")
                Case PowerMILLOLE.enumPowerMILLEntityType.pmModel
                    ' Only the named-model branch trims the reply; an empty name sizes the models
                    ' as a whole.
                    If Name = "" Then
                        strSizeResult = ExecuteEx("SIZE MODEL")
                    Else
                        strSizeResult = ExecuteEx("SIZE MODEL '" + Name + "'")
                        ' Drops the text before the first line feed so numbers in that line are not
                        ' read as sizes. A response with no line feed is kept whole.
                        If strSizeResult.IndexOf(ControlChars.Lf) >= 0 Then
                            strSizeResult = strSizeResult.Substring(strSizeResult.IndexOf(ControlChars.Lf))
                        End If
                    End If
            End Select

        Finally
            DialogsOn()
        End Try

        strSizeResult = strSizeResult.Replace(vbCrLf, " ")
        strSizeResult = strSizeResult.Replace(vbTab, " ")
        strSizeResultArray = strSizeResult.Split(" ".ToCharArray)
        ' Sized by character count, which is always at least the number of numeric tokens. Each
        ' kept token is non-empty and needs a separator after it, except the last.
        ReDim dblSizeResult(strSizeResult.Length - 1)
        For i = 0 To strSizeResultArray.Length - 1
            If IsNumeric(strSizeResultArray(i)) Then
                ' The numeric string is converted to Double by implicit conversion.
                dblSizeResult(NumSizeItems) = strSizeResultArray(i)
                NumSizeItems += 1
            End If
        Next
        ' With zero numbers this yields an empty array, which the count test below turns into
        ' Nothing.
        ReDim Preserve dblSizeResult(NumSizeItems - 1)
        If NumSizeItems < 6 Then
            GetEntitySize = Nothing
        Else
            ' For a block, the numbers read as 1 2 3 4 5 6 reach the constructor as 1, 3, 5, 2, 4,
            ' 6; other types pass them in reply order. Numbers beyond the sixth are ignored.
            If EntityType = PowerMILLOLE.enumPowerMILLEntityType.pmBlock Then
                GetEntitySize = New BoundingBox(dblSizeResult(0), dblSizeResult(2), dblSizeResult(4), dblSizeResult(1), dblSizeResult(3), dblSizeResult(5))
            Else
                GetEntitySize = New BoundingBox(dblSizeResult(0), dblSizeResult(1), dblSizeResult(2), dblSizeResult(3), dblSizeResult(4), dblSizeResult(5))
            End If
        End If
    End Function

    ''' <summary>
    ''' Draws the pattern, optionally clears its selection, then selects one contour by index, or
    ''' all contours when Contour is negative. Any non-empty reply from the select command is
    ''' treated as an error.
    ''' </summary>
    Public Sub SelectContourInPattern(ByVal Pattern As String, ByVal Contour As Integer, Optional ByVal ClearSelectionFirst As Boolean = True)
        Dim ErrResult As String
        DialogsOff()
        Try
            Execute("DRAW PATTERN '" + Pattern + "'")
            If ClearSelectionFirst = True Then
                Execute("EDIT PATTERN '" + Pattern + "' DESELECT ALL")
            End If

            If Contour > -1 Then
                ErrResult = ExecuteEx("EDIT PATTERN '" + Pattern + "' SELECT " + Contour.ToString)
            Else
                ErrResult = ExecuteEx("EDIT PATTERN '" + Pattern + "' SELECT ALL")
            End If
        Finally
            DialogsOn()
        End Try

        ' Checked after the Finally block, so dialogs are restored before the exception leaves.
        If ErrResult <> "" Then
            Throw New PowerMILLException("Error selecting Pattern contour")
        End If

    End Sub

    ''' <summary>
    ''' Same sequence as SelectContourInPattern, applied to a boundary.
    ''' </summary>
    Public Sub SelectContourInBoundary(ByVal Boundary As String, ByVal Contour As Integer, Optional ByVal ClearSelectionFirst As Boolean = True)
        Dim ErrResult As String
        DialogsOff()
        Try
            Execute("DRAW BOUNDARY '" + Boundary + "'")
            If ClearSelectionFirst = True Then
                Execute("EDIT BOUNDARY '" + Boundary + "' DESELECT ALL")
            End If

            If Contour > -1 Then
                ErrResult = ExecuteEx("EDIT BOUNDARY '" + Boundary + "' SELECT " + Contour.ToString)
            Else
                ErrResult = ExecuteEx("EDIT BOUNDARY '" + Boundary + "' SELECT ALL")
            End If
        Finally
            DialogsOn()
        End Try

        If ErrResult <> "" Then
            Throw New PowerMILLException("Error selecting boundary contour")
        End If
    End Sub

    ''' <summary>
    ''' Selects the requested contour, clearing any earlier selection, then sizes only the selected
    ''' part. SelectContourInBoundary pairs its own dialog calls, so the counter is back at its
    ''' earlier value before the second DialogsOff.
    ''' </summary>
    Public Function SizeBoundary(ByVal BoundaryName As String, Optional ByVal Contour As Integer = -1) As BoundingBox
        Dim Results As String
        Dim ResultsArray() As Double

        ReDim ResultsArray(-1)
        SelectContourInBoundary(BoundaryName, Contour, True)
        DialogsOff()
        Try
            Results = ExecuteEx("SIZE BOUNDARY '" + BoundaryName + "' SELECTED")
        Finally
            DialogsOn()
        End Try

        ' Exactly six numbers are required; both a Nothing result and any other count throw.
        ResultsArray = MathLib.StringHandling.FindAllSeperateDoublesInString(Results)
        If ResultsArray Is Nothing Then
            Throw New PowerMILLException("Unable to determine size of boundary")
        End If

        If ResultsArray.Length <> 6 Then
            Throw New PowerMILLException("Invalid size properties found for boundary")
        End If

        SizeBoundary = New BoundingBox _
            (ResultsArray(0), ResultsArray(1), ResultsArray(2), _
            ResultsArray(3), ResultsArray(4), ResultsArray(5))

    End Function

    ''' <summary>
    ''' Same flow as SizeBoundary for patterns, with pattern-specific error messages.
    ''' </summary>
    Public Function SizePattern(ByVal PatternName As String, Optional ByVal Contour As Integer = -1) As BoundingBox
        Dim Results As String
        Dim ResultsArray() As Double

        ReDim ResultsArray(-1)
        SelectContourInPattern(PatternName, Contour, True)
        DialogsOff()
        Try
            Results = ExecuteEx("SIZE PATTERN '" + PatternName + "' SELECTED")
        Finally
            DialogsOn()
        End Try

        ResultsArray = MathLib.StringHandling.FindAllSeperateDoublesInString(Results)
        If ResultsArray Is Nothing Then
            ReDim ResultsArray(-1)
            Throw New PowerMILLException("Unable to determine size of pattern")
        End If

        If ResultsArray.Length <> 6 Then
            Throw New PowerMILLException("Invalid size properties found for pattern")
        End If

        SizePattern = New BoundingBox _
            (ResultsArray(0), ResultsArray(1), ResultsArray(2), _
            ResultsArray(3), ResultsArray(4), ResultsArray(5))

    End Function

    ''' <summary>
    ''' Hiding the GUI also narrows the tab browser splitter to width 1, and showing it sets width
    ''' 100. Any exception from either command, including calls made while PM is Nothing, is
    ''' swallowed.
    ''' </summary>
    Public Sub ShowGui(ByVal Value As Boolean)
        Try
            If Value = False Then
                Execute("GUI OFF", "SPLITTER TABBROWSER WIDTH 1")
            Else
                Execute("GUI ON", "SPLITTER TABBROWSER WIDTH 100")
            End If
        Catch ex As Exception
            'Suppress exception
        End Try
    End Sub

End Class
