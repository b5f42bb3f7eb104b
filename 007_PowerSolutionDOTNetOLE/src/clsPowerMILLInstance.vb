' Wraps a late-bound OLE object with ProgID PMILL.Document. The constructor or one of the Connect
' methods obtains that object, text commands go through Execute (no result) or ExecuteEx (returns
' the captured output), and the query methods parse that output. The reference PMILL is the only
' connection state, and IsConnected just tests it for Nothing. Dialog suppression is counted in
' mDialogOffLevel, so nested DialogsOff/DialogsOn pairs switch dialogs only at the outermost
' level. The queries call that pair around ExecuteEx inside Try/Finally so the count stays
' balanced even when the command throws.
Option Explicit On

Imports System
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Public Class clsPowerMILLInstance

#Region "Enum"

    Public Enum StartupOptions
        DoNotConnect
        ConnectToExistingOnly
        ConnectToNewOLEInstance
        ConnectToExistingOrRunNew
    End Enum

#End Region

    ''' <summary>
    ''' Late-bound automation object; every member call on it is resolved at run time, so calls made
    ''' while it is Nothing throw.
    ''' </summary>
    Private PMILL As Object = Nothing


    ''' <summary>
    ''' Exposes the raw late-bound object so callers can use members this class does not wrap.
    ''' </summary>
    Public ReadOnly Property OLEObject() As Object
        Get
            Return PMILL
        End Get
    End Property

    ''' <summary>
    ''' Nesting depth of DialogsOff calls. Zero means dialogs are on; it never goes below zero.
    ''' </summary>
    Private mDialogOffLevel As Integer = 0

#Region "CONSTRUCTORS"

    ''' <summary>
    ''' With DoNotConnect, PMILL stays Nothing and IsConnected is False. Visibility is set only when
    ''' the chosen connection actually succeeded, because setting Visible with no object would
    ''' throw.
    ''' </summary>
    Public Sub New(ByVal Startup As StartupOptions, ByVal MakeVisible As Boolean)

        mDialogOffLevel = 0

        Select Case Startup
            Case StartupOptions.ConnectToNewOLEInstance
                ConnectToNew()
            Case StartupOptions.ConnectToExistingOnly
                Connect()
            Case StartupOptions.ConnectToExistingOrRunNew
                StartAndConnectToPowerMILL()
        End Select

        If Startup <> StartupOptions.DoNotConnect Then
            If MakeVisible AndAlso Me.IsConnected Then
                Me.Visible = True
            End If
        End If

    End Sub

#End Region

#Region "INITIALISE"

    ''' <summary>
    ''' Keeps the current object if reading its Version succeeds, which also covers a dead or
    ''' Nothing reference, since that read then throws. Otherwise it attaches to an already running
    ''' instance through GetObject with no path. If no instance is running, it returns False and
    ''' leaves PMILL as it was.
    ''' </summary>
    Public Function Connect() As Boolean

        Dim bOk As Boolean
        Try
            Dim s As Object

            s = PMILL.Version
            bOk = True
        Catch
            bOk = False
        End Try

        If bOk = False Then
            Try
                PMILL = GetObject(, "PMILL.Document")
                bOk = True
            Catch
                bOk = False
            End Try
        Else
            bOk = True
        End If

        Return bOk

    End Function

    ''' <summary>
    ''' CreateObject always asks for a new server instance instead of attaching to a running one. On
    ''' failure PMILL keeps its previous value.
    ''' </summary>
    Public Function ConnectToNew() As Boolean

        Dim bOk As Boolean = False
        Try
            PMILL = CreateObject("PMILL.Document")
            bOk = True
        Catch
            bOk = False
        End Try

        Return bOk


    End Function

    ''' <summary>
    ''' Reads the current version key and then that version's ExecutablePath from the registry
    ''' helper. It launches the executable maximised and reconnects only after WaitForInputIdle, so
    ''' GetObject is not tried before the process is ready for input. Any failure along the way,
    ''' including a missing file, returns False.
    ''' </summary>
    Public Function StartAndConnectToPowerMILL() As Boolean
        If Connect() = True Then Return True

        Try
            Dim sVersion As String = CStr(clsRegistry.ReadMelvetroRegistry("Exec\PowerMILL", "CurrentVersion"))
            Dim sPath As String = CStr(clsRegistry.ReadMelvetroRegistry("PowerMILL\" & sVersion, "ExecutablePath"))
            If File.Exists(sPath) = False Then Throw New Exception("Executable does not exist.")

            Dim Info As New System.Diagnostics.ProcessStartInfo
            Info.FileName = sPath
            Info.WindowStyle = ProcessWindowStyle.Maximized

            Dim p As Process = Process.Start(Info)
            p.WaitForInputIdle()

            Return Me.Connect()
        Catch
            Return False
        End Try

    End Function

#End Region

#Region "EXECUTING COMMANDS"

    ''' <summary>
    ''' Only the outermost call sends the OFF commands. For example, Off, Off, On, On sends commands
    ''' on the first Off and the last On only.
    ''' </summary>
    Public Sub DialogsOff()

        If mDialogOffLevel = 0 Then
            Call Execute("DIALOGS MESSAGE OFF")
            Call Execute("DIALOGS ERROR OFF")
        End If
        mDialogOffLevel = mDialogOffLevel + 1
    End Sub

    ''' <summary>
    ''' The OFF commands are undone only when the depth drops from 1 to 0. An unmatched call at
    ''' depth 0 does nothing.
    ''' </summary>
    Public Sub DialogsOn()
        If mDialogOffLevel = 1 Then
            Call Execute("DIALOGS MESSAGE ON")
            Call Execute("DIALOGS ERROR ON")
        End If
        If mDialogOffLevel > 0 Then mDialogOffLevel = mDialogOffLevel - 1
    End Sub

    ''' <summary>
    ''' Sends each string as a separate DoCommand, in order, after checking that an object is held.
    ''' </summary>
    Public Sub Execute(ByVal ParamArray Command() As String)
        If Me.IsConnected = False Then Throw New Exception("Not connected to PowerMILL session")
        For i As Integer = 0 To UBound(Command)
            PMILL.DoCommand(Command(i))
        Next i
    End Sub

    ''' <summary>
    ''' Overload chosen for a single string argument. It calls DoCommand directly, without the
    ''' IsConnected check.
    ''' </summary>
    Public Sub Execute(ByVal Command As String)
        PMILL.DoCommand(Command)
    End Sub

    ''' <summary>
    ''' Fills the tokenised Command with Parameters through clsStringFunctions.ParseTokenisedString,
    ''' then sends the result as one command.
    ''' </summary>
    Public Sub Execute(ByVal Command As String, ByVal ParamArray Parameters() As Object)

        Dim sCommand As String = clsStringFunctions.ParseTokenisedString(Command, Parameters)
        Execute(sCommand)

    End Sub

    ''' <summary>
    ''' Sends the ECHO/DCPDEBUG/COMMAND ACCEPT setup string before every call. DoCommandEx then
    ''' writes the command's printed output into sOutput by reference, and that text is what the
    ''' callers parse.
    ''' </summary>
    Public Function ExecuteEx(ByVal Command As String) As String
        If Me.IsConnected = False Then Throw New Exception("Not connected to PowerMILL session")
        Execute("ECHO OFF DCPDEBUG UNTRACE COMMAND ACCEPT")
        Dim sOutput As String
        PMILL.DoCommandEx(Command, sOutput)
        Return sOutput
    End Function

#End Region

    ''' <summary>
    ''' Tests only that a reference is held. It does not check that the server is still alive;
    ''' Connect does that probe.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            If PMILL Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property


#Region "Generic properties of powermill object"

    ''' <summary>
    ''' Parses the output of PRINT ENTITY. Each CR-separated line with a quote after its first
    ''' character, and a later quote, contributes the text between its first and last quotes. A line
    ''' with a "*" before the first quote marks the active entity. For example, " * 'Rough1'" gives
    ''' the name Rough1 and sets ActiveID to its index. List stays Nothing and Number 0 when no line
    ''' matches; if several lines are starred, the last one wins.
    ''' </summary>
    Public Sub GetEntityList(ByVal EntityType As clsPowerMILLOLE.enumPowerMILLEntityType, ByRef Number As Integer, ByRef List() As String, ByRef ActiveID As Integer)
        If EntityType = clsPowerMILLOLE.enumPowerMILLEntityType.pmBlock Then Throw New Exception("INVALID ENTITY TYPE")
        Number = 0
        List = Nothing
        ActiveID = -1
        Dim i As Integer
        Dim sIDName As String = clsPowerMILLOLE.GetEntityIDName(EntityType)
        Dim s As String = Me.ExecuteEx("PRINT ENTITY " & sIDName)
        Dim lines() As String = s.Split(ControlChars.Cr)
        For i = LBound(lines) To UBound(lines)
            Dim n1 As Integer = lines(i).IndexOf("'")
            If n1 > 0 Then
                Dim n2 As Integer = lines(i).LastIndexOf("'")
                If n2 > n1 Then
                    ReDim Preserve List(0 To Number)
                    List(Number) = lines(i).Substring(n1 + 1, n2 - n1 - 1)
                    Dim sC As String = CStr(lines(i).IndexOf("*"))
                    ' sC holds IndexOf as text, so -1 means the line has no asterisk.
                    If Not CDbl(sC) = -1 And CDbl(sC) < n1 Then ActiveID = Number
                    Number += 1
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Returns "" when no listed line was starred.
    ''' </summary>
    Public Function GetActiveEntityName(ByVal EntityType As clsPowerMILLOLE.enumPowerMILLEntityType) As String
        Dim ActiveID As Integer
        Dim List() As String
        Dim Number As Integer
        Call GetEntityList(EntityType, Number, List, ActiveID)
        If ActiveID = -1 Then Return ""
        Return List(ActiveID)
    End Function

    ''' <summary>
    ''' Refuses to run when clsPowerMILLOLE.Version is 6000 or more. Otherwise it returns the last
    ''' name in the order PRINT ENTITY printed them, or "" when there are none.
    ''' </summary>
    Public Function GetLastCreatedEntityName(ByVal EntityType As clsPowerMILLOLE.enumPowerMILLEntityType) As String
        If clsPowerMILLOLE.Version >= 6000 Then
            Throw New Exception("Not supported in PowerMILL6.0")
        End If

        Dim ActiveID As Integer
        Dim List() As String
        Dim Number As Integer
        Call GetEntityList(EntityType, Number, List, ActiveID)
        If Number = 0 Then Return ""
        Return List(Number - 1)
    End Function

    ''' <summary>
    ''' Pass-through to the object's Visible member; both accessors throw if nothing is connected.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return CBool(PMILL.Visible)
        End Get
        Set(ByVal Value As Boolean)
            PMILL.Visible = Value
        End Set
    End Property

    Public Sub SetWindowState(ByVal Value As clsGlobalEnumerations.enum_WindowStateType)
        PMILL.WindowState = Value
    End Sub

    ''' <summary>
    ''' Sends "GUI ON" or "GUI OFF" through the checked ParamArray path.
    ''' </summary>
    Public WriteOnly Property GUIDisplayed() As Boolean
        Set(ByVal Value As Boolean)
            Me.Execute("GUI " & IIf(Value = True, "ON", "OFF"))
        End Set
    End Property

#End Region

#Region "GET INFORMATION ABOUT PARAMETERS OF AN ENTITY"

    '' Get a info list of an entity parameters
    Public Function GetEntityParameterInfo(ByVal EntityType As clsPowerMILLOLE.enumPowerMILLEntityType, ByVal Name As String) As String()
        ' Blocks are rejected here, as in GetEntityList.
        If EntityType = clsPowerMILLOLE.enumPowerMILLEntityType.pmBlock Then Throw New Exception("INVALID ENTITY TYPE")

        Call Me.DialogsOff()

        Dim sIDName As String = clsPowerMILLOLE.GetEntityIDName(EntityType)
        Dim sResults As String
        Try
            sResults = Me.ExecuteEx("PRINT ENTITY PARAMETERS " & sIDName _
            & " '" & Name & "'")
        Finally
            Call Me.DialogsOn()
        End Try

        '' If any error exists, it will return null
        If sResults.Length < 50 Then
            Return Nothing
        End If

        ' Removing LF and splitting on CR turns CRLF output into one array entry per printed line,
        ' with no stray line feeds.
        sResults = sResults.Replace(ControlChars.Lf, "")
        Dim sResultsArray() As String = sResults.Split(ControlChars.Cr)

        Return sResultsArray
    End Function

    '' Check a parameter group (Group) exists in a parameters info list (ParamInfo(0 to ?)
    Public Function DoesGroupExistInInfoList(ByVal ParamInfo() As String, ByVal Group As String) As Boolean
        ' Matches only when Group is found at position 1 and the lengths are equal, so the whole
        ' line must equal Group, ignoring case. A line that merely starts with Group does not
        ' count.
        Dim i, sPos As Integer
        Dim Result As Boolean = False
        DoesGroupExistInInfoList = False


        For i = LBound(ParamInfo) To UBound(ParamInfo)
            sPos = InStr(1, ParamInfo(i), Group, vbTextCompare)
            If sPos = 1 AndAlso Len(ParamInfo(i)) = Len(Group) Then
                Result = True
                Exit For
            End If
        Next i

        Return Result
    End Function

    '' Search a specific parameter (Setting) in the Group of a Parameter list (ParamInfo)
    '' and parse the next line's value to the required type (intType)
    '' incl
    ''    ParamInfo() - Info List
    ''    Group - parameter group
    ''    Setting - specific parameter in the group
    ''    intType - the return value type
    '' return
    ''    requested value in a specific type
    '' Note: You can judge whether searching successfully by the return value type
    ''       Here are the examples of judge string, integer, double and boolean
    ''       For exmaple, if you predict the return value is double type,
    ''       which means you need "0.0" value as a default value of the type
    ''       If not exisit, it will return a value of Nothing
    Public Function ParseParameterInfoForSetting(ByVal ParamInfo() As String, _
    ByVal Group As String, ByVal Setting As String, _
    ByVal intType As PowerSolutionDOTNetOLE.clsPowerMILLOLE.enumEntitySettingDataType) As Object

        Dim i, startPos, settingPos As Integer
        Dim result As Object
        Dim value As String

        ' Unknown types throw before any search. The defaults set here are overwritten whenever
        ' the setting is found.
        Select Case intType
            Case clsPowerMILLOLE.enumEntitySettingDataType.parString
                result = ""
            Case clsPowerMILLOLE.enumEntitySettingDataType.parInteger
                result = CInt(0)
            Case clsPowerMILLOLE.enumEntitySettingDataType.parDouble
                result = CDbl(0.0)
            Case clsPowerMILLOLE.enumEntitySettingDataType.parBoolean
                result = CBool(False)
            Case Else
                Throw New Exception("Invalid type specified.")
        End Select

        '' Search the start position
        '' Begin of the group
        startPos = -1
        ' The group header must equal a whole line, ignoring case. The search for the setting
        ' starts on the next line, and if the header is the last line, that search is skipped.
        For i = 0 To ParamInfo.Length - 1
            If String.Compare(ParamInfo(i), Group, True) = 0 Then
                startPos = i + 1
                Exit For
            End If
        Next i
        If startPos >= 0 Then
            '' Search the end position
            '' End of the group
            settingPos = -1
            ' The first line containing Setting, ignoring case, is taken. A line beginning with
            ' ":dmkMcPar" stops the search, so settings after it do not count as part of this
            ' group.
            For i = startPos To UBound(ParamInfo)
                If InStr(1, ParamInfo(i), Setting, vbTextCompare) Then
                    settingPos = i
                    Exit For
                ElseIf String.Compare(Left(ParamInfo(i), 9), ":dmkMcPar", True) = 0 Then
                    Exit For
                End If
            Next i

            '' Parse the value
            If settingPos >= startPos Then

                '' Startpos is setting-name, settingPos will be the end of value
                value = Trim(Replace(ParamInfo(i), Setting & "  :  ", "", 1, 1, CompareMethod.Text))

                If intType = PowerSolutionDOTNetOLE.clsPowerMILLOLE.enumEntitySettingDataType.parString Then
                    result = value
                ElseIf intType = PowerSolutionDOTNetOLE.clsPowerMILLOLE.enumEntitySettingDataType.parInteger Then
                    ' Non-numeric text becomes 0 rather than throwing.
                    If Not IsNumeric(value) Then
                        result = CInt(0)
                    Else
                        result = CInt(value)
                    End If
                ElseIf intType = PowerSolutionDOTNetOLE.clsPowerMILLOLE.enumEntitySettingDataType.parDouble Then
                    If Not IsNumeric(value) Then
                        result = CDbl(0.0)
                    Else
                        result = CDbl(value)
                        ' Snaps magnitudes below 1e-7 to exactly 0, so printed values such as
                        ' 1E-12 read as zero.
                        If Math.Abs(result) < 0.0000001 Then result = CDbl(0.0)
                    End If
                ElseIf intType = PowerSolutionDOTNetOLE.clsPowerMILLOLE.enumEntitySettingDataType.parBoolean Then
                    ' Yes, True, On and Y, in any case, mean True; any other text is False.
                    If (StrComp(value, "Yes", CompareMethod.Text) = 0) Or _
                    (StrComp(value, "True", CompareMethod.Text) = 0) Or _
                    (StrComp(value, "On", CompareMethod.Text) = 0) Or _
                    (StrComp(value, "Y", CompareMethod.Text) = 0) Then
                        result = CBool(True)
                    Else
                        result = CBool(False)
                    End If
                End If

                Return result
            End If
        End If

        ' Nothing, not a typed default, signals that the group or the setting was not found.
        Return Nothing
    End Function

#End Region

#Region "ENTITY SIZING"
    ''' <summary>
    ''' Tools, groups, stock models, workplanes, NC programs and levels are rejected outright. The
    ''' block and the model are sized without a name, and the other types are sized by the quoted
    ''' Name. The first six numeric tokens of the output are mapped onto the six ByRef values.
    ''' </summary>
    Public Function GetEntitySize(ByVal EntityType As clsPowerMILLOLE.enumPowerMILLEntityType, ByVal Name As String, _
    ByRef XMin As Double, ByRef XMax As Double, ByRef YMin As Double, ByRef YMax As Double, _
    ByRef ZMin As Double, ByRef ZMax As Double) As Boolean

        Dim i As Integer
        Dim nValues As Integer
        Dim sIDName As String
        Dim sTemps As String

        ''Check entity type is valid
        If EntityType = clsPowerMILLOLE.enumPowerMILLEntityType.pmTool Or _
        EntityType = clsPowerMILLOLE.enumPowerMILLEntityType.pmGroup Or _
        EntityType = clsPowerMILLOLE.enumPowerMILLEntityType.pmStockModel Or _
        EntityType = clsPowerMILLOLE.enumPowerMILLEntityType.pmWorkplane Or _
        EntityType = clsPowerMILLOLE.enumPowerMILLEntityType.pmNCProgram Or _
        EntityType = clsPowerMILLOLE.enumPowerMILLEntityType.pmLevel Then
            Throw New Exception("INVALID ENTITY TO SIZE")
        End If

        Call Me.DialogsOff()

        Try
            ''Size entity
            Select Case EntityType
                Case clsPowerMILLOLE.enumPowerMILLEntityType.pmToolpath
                    sTemps = Me.ExecuteEx("SIZE TOOLPATH '" & Name & "'")
                Case clsPowerMILLOLE.enumPowerMILLEntityType.pmBoundary
                    sTemps = Me.ExecuteEx("SIZE BOUNDARY '" & Name & "'")
                Case clsPowerMILLOLE.enumPowerMILLEntityType.pmPattern
                    sTemps = Me.ExecuteEx("SIZE PATTERN '" & Name & "'")
                Case clsPowerMILLOLE.enumPowerMILLEntityType.pmBlock
                    sTemps = Me.ExecuteEx("SIZE BLOCK")
                Case clsPowerMILLOLE.enumPowerMILLEntityType.pmFeatureSet
                    sTemps = Me.ExecuteEx("SIZE FEATURESET '" & Name & "'")
                Case clsPowerMILLOLE.enumPowerMILLEntityType.pmModel
                    sTemps = Me.ExecuteEx("SIZE MODEL")
            End Select

        Finally
            Call Me.DialogsOn()
        End Try


        ''Replace CRLF with spaces
        sTemps = sTemps.Replace(ControlChars.CrLf, " ")
        ' CRLF and tabs become spaces so a single space split separates every number.
        sTemps = sTemps.Replace(ControlChars.Tab, " ")

        ''Extract numbers
        Dim asValueStrings() As String = sTemps.Split(CChar(" "))
        ' The string length is an upper bound on the token count, so the array cannot overflow
        ' while numbers are collected.
        Dim adValues(0 To sTemps.Length - 1) As Double
        For i = 0 To asValueStrings.Length - 1
            If IsNumeric(asValueStrings(i)) Then
                adValues(nValues) = CDbl(asValueStrings(i))
                nValues = nValues + 1
            End If
        Next i
        ' With no numbers found this becomes an empty array, and the count check below returns
        ' False.
        ReDim Preserve adValues(0 To nValues - 1)

        ''Check 6 or more values were extracted
        If nValues < 6 Then
            Return False
        End If

        ''Insert values
        If EntityType = clsPowerMILLOLE.enumPowerMILLEntityType.pmBlock Then
            XMin = adValues(0)
            XMax = adValues(1)
            YMin = adValues(2)
            YMax = adValues(3)
            ZMin = adValues(4)
            ZMax = adValues(5)
        Else
            XMin = adValues(0)
            YMin = adValues(1)
            ZMin = adValues(2)
            XMax = adValues(3)
            YMax = adValues(4)
            ZMax = adValues(5)
        End If

        Return True

    End Function
#End Region

    ''' <summary>
    ''' Returns 0 when nothing is connected or the Version call fails, so callers can treat 0 as
    ''' unavailable.
    ''' </summary>
    Public Function Version() As Integer

        Dim i As Integer
        Try
            i = PMILL.version
        Catch
            Return 0
        End Try

        Return i
    End Function

    ''' <summary>
    ''' Drops the reference, so IsConnected reports False and the next Connect must attach again.
    ''' </summary>
    Public Sub CloseOLEConnections()
        PMILL = Nothing
    End Sub


End Class
