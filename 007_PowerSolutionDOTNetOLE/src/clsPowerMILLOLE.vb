Public Class clsPowerMILLOLE
#Region ":Enumerations"
    ''' <summary>
    ''' Values are powers of two so they can be OR'd into a set of types. A combined value is
    ''' rejected by GetEntityIDName.
    ''' </summary>
    Public Enum enumPowerMILLEntityType
        pmToolpath = 1           '' Bitmapped integer constants
        pmPattern = 2            '' for use in sets of entity types
        pmTool = 4
        pmBoundary = 8
        pmWorkplane = 16
        pmFeatureSet = 32
        pmModel = 64
        pmNCProgram = 128
        pmGroup = 256
        pmStockModel = 512
        pmBlock = 1024           '' Changes to BLOCK assignment
        pmLevel = 2048           '' Changes to LEVEL assignment
    End Enum

    Public Enum enumEntitySettingDataType
        parString = 0
        parInteger = 1
        parDouble = 2
        parBoolean = 3
    End Enum
#End Region

#Region ":General Variable Declarations"
    Private Shared PMILL
    ''' <summary>
    ''' Nesting depth of DialogsOff calls. Commands go to PowerMILL only on the 0 to 1 and 1 to 0
    ''' transitions, so every DialogsOff must be matched by exactly one DialogsOn.
    ''' </summary>
    Private Shared mDialogOffLevel As Integer = 0
#End Region

#Region ":CONNECTION FUNCTIONS"

    Friend Shared Function GetEntityIDName(ByVal EntityType As enumPowerMILLEntityType) As String
        '' Returns a string ID for a given entity type
        '' Error returned if not recognised

        Select Case EntityType
            Case enumPowerMILLEntityType.pmToolpath : Return "TOOLPATH"
            Case enumPowerMILLEntityType.pmTool : Return "TOOL"
            Case enumPowerMILLEntityType.pmPattern : Return "PATTERN"
            Case enumPowerMILLEntityType.pmBoundary : Return "BOUNDARY"
            Case enumPowerMILLEntityType.pmModel : Return "MODEL"
            Case enumPowerMILLEntityType.pmStockModel : Return "STOCKMODEL"
            Case enumPowerMILLEntityType.pmWorkplane : Return "WORKPLANE"
            Case enumPowerMILLEntityType.pmFeatureSet : Return "FEATURESET"
            Case enumPowerMILLEntityType.pmNCProgram : Return "NCPROGRAM"
            Case enumPowerMILLEntityType.pmGroup : Return "GROUP"
            Case enumPowerMILLEntityType.pmBlock : Return "BLOCK"
            Case enumPowerMILLEntityType.pmLevel : Return "LEVEL"

            Case Else : Throw New Exception("INVALID ENTITY TYPE")
        End Select
    End Function

    Public Shared Function Connect() As Boolean
        '' Connect to active POWERMILL object. Returns True if successful.
        '' Also useful for seeing if  PowerMILL is running/still running/working

        '' Firstly check for PowerMILL already running
        Dim intTest
        ' If no object is held yet, this late-bound call throws and falls through to GetObject. If
        ' the held session has gone away, it also throws and a reconnect is tried.
        Try
            intTest = PMILL.Version
            Return True
        Catch
        End Try

        '' Connect to PowerMILL
        Try
            ' With the path omitted, GetObject attaches only to an already running instance and
            ' throws if there is none.
            PMILL = GetObject(, "PMILL.Document")
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Shared Function ConnectToNew() As Boolean
        '' Connect to a NEW session of PowerMILL. (Ignores existing running instances)
        Try
            PMILL = CreateObject("PMILL.Document", "")
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Shared Function StartAndConnectToPowerMILL() As Boolean
        '' Start a new version of PowerMILL as a process, and then connect to it.

        '' Do nothing if PowerMILL is already running
        If Connect() Then Return True

        ' Any failure here (registry read, missing executable, process start, connect) returns
        ' False rather than throwing.
        Try
            '' Extract version number from registry key
            Dim oVersion As String = clsRegistry.ReadMelvetroRegistry("Exec\PowerMILL", "CurrentVersion")
            Dim oExec As String = clsRegistry.ReadMelvetroRegistry("PowerMILL\" & oVersion, "ExecutablePath")

            '' Check that EXE exists
            If Not IO.File.Exists(oExec) Then Throw New Exception("Executable does not exist.")

            '' Build process settings
            Dim oStartInfo As New System.Diagnostics.ProcessStartInfo
            oStartInfo.FileName = oExec
            oStartInfo.WindowStyle = ProcessWindowStyle.Maximized
            Dim oProcess As System.Diagnostics.Process

            '' Start the PowerMILL application
            oProcess = System.Diagnostics.Process.Start(oStartInfo)

            '' Wait for it to be ready to receive commands
            '' NB works fine for 6.0 but may not be OK for 5.2 - untested!
            oProcess.WaitForInputIdle()

            '' Now attempt to connect to PowerMILL
            Return Connect()
        Catch
            Return False
        End Try

    End Function

#End Region

#Region ":VERY BASIC COMMAND EXECUTION FUNCTIONS"

    Public Shared Sub DialogsOff()
        '' Prevents PM from asking any questions/issuing errors when executing a command
        If mDialogOffLevel = 0 Then
            Execute("DIALOGS MESSAGE OFF")
            Execute("DIALOGS ERROR OFF")
        End If
        mDialogOffLevel += 1
    End Sub

    ''' <summary>
    ''' Re-enables dialogs only when the outermost DialogsOff is undone. Calls at depth 0 do
    ''' nothing, so the count never goes negative.
    ''' </summary>
    Public Shared Sub DialogsOn()
        If mDialogOffLevel = 1 Then
            Execute("DIALOGS MESSAGE ON")
            Execute("DIALOGS ERROR ON")
        End If
        If mDialogOffLevel > 0 Then
            mDialogOffLevel -= 1
        End If
    End Sub

    Public Shared Sub Execute(ByVal ParamArray Command() As String)
        '' Run one or more statements in an array

        '' Check PM is running
        If Not IsConnected Then Throw New Exception("Not connected to PowerMILL session")

        '' Loop through commands and execute if necessary
        Dim i As Integer
        For i = 0 To UBound(Command)
            PMILL.DoCommand(Command(i))
        Next i
    End Sub

    ''' <summary>
    ''' A single string binds to this overload, which does no IsConnected check. With no session
    ''' held, the late-bound call throws instead.
    ''' </summary>
    Public Shared Sub Execute(ByVal Command As String)
        '' Run a standard command
        PMILL.DoCommand(Command)
    End Sub

    Public Shared Sub Execute(ByVal Command As String, ByVal ParamArray Parameters() As Object)
        '' Run a command in the form "VERB NOUN <p1> <p2>" where <pX> indicate parameters to be 
        '' passed to the command. Unlimited number of parameters may be passed.
        '' Parameters may be any object type: conversion (to string) is done internally by MELVETRO's
        '' string manipulation functions

        Dim strNewCommand As String = clsStringFunctions.ParseTokenisedString(Command, Parameters)
        Execute(strNewCommand)
    End Sub

    Public Shared Function ExecuteEx(ByVal Command As String) As String
        '' Run standard command with returning information from PM

        '' Check PM is running
        If Not IsConnected Then Throw New Exception("Not connected to PowerMILL session")

        Execute("ECHO OFF DCPDEBUG UNTRACE COMMAND ACCEPT")

        '' Create response variable
        Dim strResponse As String
        ' The response comes back through the ByRef argument of the late-bound call.
        PMILL.DoCommandEx(Command, strResponse)
        Return strResponse
    End Function

    ''' <summary>
    ''' Only checks that a reference is held, not that the session still responds. Use Connect for
    ''' that.
    ''' </summary>
    Public Shared ReadOnly Property IsConnected() As Boolean
        '' True if a POWERMILL object is held.
        Get
            If PMILL Is Nothing Then Return False
            Return True
        End Get
    End Property
#End Region

#Region ":POWERMILL ENTITY COUNTING AND QUERIES"

    Public Shared Sub GetEntityList( _
    ByVal EntityType As enumPowerMILLEntityType, _
    ByRef Number As Integer, _
    ByRef List() As String, _
    ByRef ActiveID As Integer)
        '' Return an array of strings containing names of entities in PM. 
        '' Index of the active entity is returned in ActiveID

        Select Case EntityType
            Case enumPowerMILLEntityType.pmBlock
                Throw New Exception("INVALID ENTITY TYPE")
        End Select

        '' Set up variable
        Number = 0
        List = Nothing
        ActiveID = -1

        '' Get output from PM
        Dim strListAll As String = ExecuteEx("PRINT ENTITY " & GetEntityIDName(EntityType))

        '' Split into array of lines
        Dim strList() As String = strListAll.Split(Chr(13))
        Dim i, i0, i1, pos As Integer

        '' Now count the number of valid lines
        For i = LBound(strList) To UBound(strList)
            ' A line counts only if its first quote is past index 0 and a later quote closes it.
            ' The text between those quotes is the name, e.g. "* 'Rough1'" gives "Rough1". A '*'
            ' before the opening quote marks the active entity.
            pos = strList(i).IndexOf("'")
            If pos > 0 Then
                i1 = strList(i).LastIndexOf("'")
                If i1 > pos Then
                    ReDim Preserve List(0 To Number) '' Increment list length
                    List(Number) = strList(i).Substring(pos + 1, i1 - pos - 1) '' extract quoted portion
                    Dim strtest As String = strList(i).IndexOf("*")
                    If strtest <> -1 And strtest < pos Then ActiveID = Number
                    Number += 1
                End If
            End If
        Next i

    End Sub

    Public Shared Function GetActiveEntityName(ByVal EntityType As enumPowerMILLEntityType) As String
        '' Return name of currently active (usually last entity to be edited) toolpath 

        Dim id As Integer
        Dim List() As String
        Dim n As Integer
        GetEntityList(EntityType, n, List, id)
        ' Returns "" when no entity is marked active, including when none exist.
        If id = -1 Then Return ""
        Return List(id)
    End Function

    Public Shared Function GetLastCreatedEntityName(ByVal EntityType As enumPowerMILLEntityType) As String
        '' Return name of last created entity. 
        '' Not supported in PowerMILL 6.0 and later

        If clsPowerMILLOLE.Version >= 6000 Then
            Throw New Exception("Not supported in PowerMILL6.0")
        End If

        Dim id, n As Integer
        Dim List() As String
        GetEntityList(EntityType, n, List, id)
        If n = 0 Then Return ""
        ' Relies on PowerMILL listing entities in creation order.
        Return List(n - 1)
    End Function

#End Region

#Region ":POWERMILL PROPERTIES - VISIBLE/INTERACTIVE"

    Public Shared Property Visible() As Boolean
        '' Show or hide the POWERMILL window
        Get
            Return PMILL.Visible
        End Get
        Set(ByVal Value As Boolean)
            PMILL.Visible = Value
        End Set
    End Property

    Public Shared Sub SetWindowState(ByVal Value As clsGlobalEnumerations.enum_WindowStateType)
        PMILL.WindowState = CInt(Value)
    End Sub

    Public Shared WriteOnly Property GUIDisplayed() As Boolean
        '' Show or hide the GUI
        Set(ByVal Value As Boolean)
            Execute("GUI " & IIf(Value, "ON", "OFF"))
        End Set
    End Property

#End Region

#Region ":ENTITY PROPERTY QUERY"

    Public Shared Function GetEntityParameterInfo( _
            ByVal EntityType As enumPowerMILLEntityType, _
            ByVal Name As String) As String()
        If EntityType = enumPowerMILLEntityType.pmBlock Then Throw New Exception("INVALID ENTITY TYPE")

        DialogsOff()

        Dim strType As String = GetEntityIDName(EntityType)
        Dim strInfo As String
        Try
            strInfo = ExecuteEx("PRINT ENTITY PARAMETERS " & strType & " '" & Name & "'")
        Finally
            DialogsOn()
        End Try

        '' Only have info if entity present in PM
        If strInfo.Length < 50 Then Return Nothing
        ' Line feeds are removed before splitting on carriage returns, so each element is one
        ' clean line.
        strInfo = strInfo.Replace(Chr(10), "")
        Return strInfo.Split(Chr(13))
    End Function

    Public Shared Function DoesGroupExistInInfoList(ByVal ParamInfo() As String, ByVal Group As String) As Boolean
        '' Test if a GROUP is in a return list from printing the info
        Dim i, j As Integer
        DoesGroupExistInInfoList = False

        For i = LBound(ParamInfo) To UBound(ParamInfo)
            j = InStr(1, ParamInfo(i), Group, CompareMethod.Text)
            ' The match needs Group at position 1 and equal length, which means the whole line
            ' equals Group, ignoring case.
            If j = 1 AndAlso Len(ParamInfo(i)) = Len(Group) Then
                '' Check for string being first
                Return True
            End If
        Next i

    End Function


    Public Shared Function ParseParameterInfoForSetting(ByVal ParamInfo() As String, ByVal Group As String, ByVal Setting As String, ByVal intType As enumEntitySettingDataType)
        '' Given a parameter print-out from PowerMILL, find the value for a given GROUP/SETTING combination. 
        '' intType can be parString, parInteger, parDouble or parBoolean. This dictates the type of output
        '' If a value or setting cannot be found, then Nothing is returned

        '' Variable definitions
        Dim i, j, k As Integer
        Dim strTemp As String
        Dim varReturn
        Select Case intType
            Case enumEntitySettingDataType.parString : varReturn = ""
            Case enumEntitySettingDataType.parInteger : varReturn = 0
            Case enumEntitySettingDataType.parDouble : varReturn = 0.0
            Case enumEntitySettingDataType.parBoolean : varReturn = False
            Case Else : Throw New Exception("Invalid type specified.")
        End Select

        '' Does the group exist?
        k = -1
        For i = 0 To ParamInfo.Length - 1
            If String.Compare(ParamInfo(i), Group, True) = 0 Then
                ' The search starts on the line after the group header, whose whole text must
                ' equal Group, ignoring case. A header on the last line gives an empty search and
                ' Nothing.
                k = i + 1
                Exit For
            End If
        Next i

        '' Now find the setting
        If k >= 0 Then
            j = -1
            For i = k To UBound(ParamInfo)
                '' Does this line contain the expression we want?
                If InStr(1, ParamInfo(i), Setting, CompareMethod.Text) Then
                    j = i
                    Exit For
                ElseIf String.Compare(Left(ParamInfo(i), 9), ":dmkMcPar", True) = 0 Then
                    '' This line starts with the expected ending text.
                    Exit For
                End If
            Next i

            If j >= k Then
                '' Found the value - now pick it out
                strTemp = Trim(Replace(ParamInfo(i), Setting & "  :  ", "", , 1, CompareMethod.Text))

                '' Find the required value type
                If intType = enumEntitySettingDataType.parString Then
                    varReturn = strTemp
                ElseIf intType = enumEntitySettingDataType.parInteger Then
                    If Not IsNumeric(strTemp) Then
                        varReturn = 0 '' Assume zero for integers specified by a string
                    Else
                        varReturn = CInt(strTemp)
                    End If
                ElseIf intType = enumEntitySettingDataType.parDouble Then
                    If Not IsNumeric(strTemp) Then
                        varReturn = 0.0
                    Else
                        varReturn = CDbl(strTemp)
                        ' Values below 1e-7 in magnitude are forced to zero, e.g. -0.00000003
                        ' returns 0.0.
                        If Math.Abs(varReturn) < 0.0000001 Then varReturn = 0.0
                    End If
                ElseIf intType = enumEntitySettingDataType.parBoolean Then
                    ' Yes, True, On and Y (any case) give True. Any other text, including an empty
                    ' value, gives False.
                    If StrComp(strTemp, "Yes", vbTextCompare) = 0 Or StrComp(strTemp, "True", vbTextCompare) = 0 Or StrComp(strTemp, "On", vbTextCompare) = 0 Or StrComp(strTemp, "Y", vbTextCompare) = 0 Then
                        varReturn = True
                    Else
                        varReturn = False
                    End If
                End If

                Return varReturn
            End If
        End If

        '' If no result is found, return nothing
        Return Nothing
    End Function

    Public Shared Function GetEntitySize( _
            ByVal EntityType As enumPowerMILLEntityType, _
            ByVal Name As String, _
            ByRef XMin As Double, _
            ByRef XMax As Double, _
            ByRef YMin As Double, _
            ByRef YMax As Double, _
            ByRef ZMin As Double, _
            ByRef ZMax As Double) As Boolean

        '' Given an entity name and type (TOOLPATH, BOUNDARY, PATTERN etc) return the min/max extents

        '' Variable definitions
        Dim strToken() As String
        Dim strSizeOutput As String
        Dim sngVals() As Double
        Dim i, intPos As Integer

        If EntityType = enumPowerMILLEntityType.pmTool Or EntityType = enumPowerMILLEntityType.pmGroup Or _
        EntityType = enumPowerMILLEntityType.pmStockModel Or EntityType = enumPowerMILLEntityType.pmWorkplane Or _
        EntityType = enumPowerMILLEntityType.pmNCProgram Or EntityType = enumPowerMILLEntityType.pmLevel Then
            Throw New Exception("INVALID ENTITY TO SIZE")
        End If

        DialogsOff()
        Try
            '' Build up a command line call for the entity type
            Select Case EntityType
                Case enumPowerMILLEntityType.pmToolpath : strSizeOutput = ExecuteEx("SIZE TOOLPATH '" & Name & "'")
                Case enumPowerMILLEntityType.pmBoundary : strSizeOutput = ExecuteEx("SIZE BOUNDARY '" & Name & "'")
                Case enumPowerMILLEntityType.pmPattern : strSizeOutput = ExecuteEx("SIZE PATTERN '" & Name & "'")
                ' BLOCK and MODEL are sized as a whole, and Name is ignored for them.
                Case enumPowerMILLEntityType.pmBlock : strSizeOutput = ExecuteEx("SIZE BLOCK")
                Case enumPowerMILLEntityType.pmFeatureSet : strSizeOutput = ExecuteEx("SIZE FEATURESET '" & Name & "'")
                Case enumPowerMILLEntityType.pmModel : strSizeOutput = ExecuteEx("SIZE MODEL")
            End Select
        Finally
            DialogsOn()
        End Try

        '' Tokenise the result string into an array and variable array for resizing.
        strSizeOutput = strSizeOutput.Replace(Chr(13) & Chr(10), " ")
        strSizeOutput = strSizeOutput.Replace(Chr(9), " ")
        strToken = strSizeOutput.Split(New Char() {" "c})
        ' The array is sized by character count because a string can never hold more numeric
        ' tokens than characters; it is trimmed to the count actually found, and an output with no
        ' numbers leaves it empty.
        ReDim sngVals(0 To strSizeOutput.Length - 1)

        '' Pick out the values from the string array
        For i = 0 To strToken.Length - 1
            If IsNumeric(strToken(i)) Then
                sngVals(intPos) = CDbl(strToken(i))
                intPos += 1
            End If
        Next i
        ReDim Preserve sngVals(0 To intPos - 1)

        '' If the number of values is insufficient, entity not found (or command failed)
        If intPos < 6 Then Return False

        '' Place the returned values (BLOCK has a different order)
        If EntityType = enumPowerMILLEntityType.pmBlock Then
            XMin = sngVals(0)
            XMax = sngVals(1)
            YMin = sngVals(2)
            YMax = sngVals(3)
            ZMin = sngVals(4)
            ZMax = sngVals(5)
        Else
            XMin = sngVals(0)
            YMin = sngVals(1)
            ZMin = sngVals(2)
            XMax = sngVals(3)
            YMax = sngVals(4)
            ZMax = sngVals(5)
        End If
        Return True
    End Function

#End Region

#Region ":MISCELLANEOUS PROPERTY AND CONTROL FUNCTIONS"

    Public Shared Function Version() As Integer
        '' Get the version number of PM
        Try
            Return PMILL.version
        Catch
            Return 0
        End Try
    End Function

    Public Shared Sub CloseOLEConnections()
        '' Kill the connection to PowerMILL
        PMILL = Nothing
    End Sub

#End Region

End Class
