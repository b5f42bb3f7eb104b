Imports VelroDor.DMT
Imports VelroDor.FileSystem
Imports VelroDor.GeometricEntities
Imports VelroDor.MathLib
Imports System.io


''' <summary>
''' Shared wrapper around one late-bound application object, so every caller in the process
''' drives the same session. Connect or ConnectToNew must succeed before most members work.
''' </summary>
Public Class CopyCADOLE
    Private Shared CCAD As Object
    Public Class CopyCADException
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
    ''' <summary>
    ''' Nesting depth of DialogsOff calls. Dialogs are switched off only on the 0 to 1 step and
    ''' back on only on the 1 to 0 step, so nested helpers such as SelectModel calling
    ''' ExecuteAndReturnCMDLine leave the outer caller's state intact.
    ''' </summary>
    Private Shared mDialogOffLevel As Integer = 0
    ''' <summary>
    ''' The CopyCAD object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Property COMObject() As Object
        Get
            Return CCAD
        End Get
        Set(ByVal value As Object)
            CCAD = value
        End Set
    End Property

    ''' <summary>
    ''' Connect to a new instance of CopyCAD
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function ConnectToNew() As Boolean

        Dim ErrExp As Exception

        Try
            ' CreateObject starts a new instance. CCAD must be set before Execute, which
            ' refuses to run while it is Nothing.
            CCAD = CreateObject("CopyCAD.Document")

            'Set the default command settings for the new copycad session
            Execute("DCP DCPDEBUG UNTRACE COMMAND DCPDEBUG ACCEPT QUIT")

            'Disable autosave for this session as temporary files can be generated 
            Execute("SET AUTOSAVE OFF")

            Return True

        Catch ErrExp


        End Try

        Return False

    End Function

    ''' <summary>
    ''' Check the existing CopyCAD object, otherwise
    ''' try to connect to a running instance of Copycad
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function Connect() As Boolean
        Dim ErrExp As Exception
        Dim Success As Boolean
        Try
            'Check whether the current CopyCAD object still responds. If that
            'fails then try to connect to a running instance of copycad
            Dim Version As Integer = CCAD.Version


            Success = True
        Catch
            'Connection failed so this must be an old version of copy cad or we have no connection
            Success = False
        End Try

        'If there is no connection to copycad then try to get a running instance
        If (Success = False) Then

            Try
                ' GetObject with no path only attaches to an already running instance, and
                ' throws when none is running.
                CCAD = GetObject(, "CopyCAD.Document")

                'Set the default command settings for the copycad session
                Execute("DCP DCPDEBUG UNTRACE COMMAND DCPDEBUG ACCEPT QUIT")

                'Disable autosave for this session as temporary files can be generated 
                Execute("SET AUTOSAVE OFF")
                Return True

            Catch ErrExp
                Return False
            End Try
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Execute the given commands in the idq file. If the command(s) require additional
    ''' responses from the user then they will automatically be supplied with the DCP
    ''' command previously executed.
    ''' </summary>
    ''' <param name="Command"></param>
    ''' <remarks></remarks>
    ''' 
    Public Shared Sub Execute(ByVal ParamArray Command As String())
        ' Only checks that an object reference is held, not that the application still
        ' responds.
        If (IsConnected = False) Then
            Throw New Exception("Not connected to CopyCAD session")
        End If

        ' Commands are sent one at a time in the order given. An exception from one stops the
        ' rest.
        For Each Cmd As String In Command
            CCAD.DoCommand(Cmd)
        Next Cmd
    End Sub

    ''' <summary>
    ''' Execute a command and return the command line information (that would appear in the graphical window
    ''' at the bottom when typing in a command line)
    ''' </summary>
    ''' <param name="Command">The command to execute</param>
    ''' <returns>The command line information produced by this command</returns>
    ''' <remarks></remarks>
    ''' 
    Friend Shared Function ExecuteEx(ByVal Command As String) As String


        Dim ExecuteResult As Integer
        Dim CommandLine As String = ""

        ' The application fills CommandLine through the by-reference argument. ExecuteResult
        ' is not inspected.
        CCAD.ExecuteEx(Command, ExecuteResult, CommandLine)

        Return CommandLine
    End Function
#Region "Specific Functions"

    ''' <summary>
    ''' Execute a command and return the command line information (that would appear in the graphical window
    ''' at the bottom when typing in a command line)
    ''' </summary>
    ''' <param name="Command">The command to execute</param>
    ''' <returns>The command line information produced by this command</returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function ExecuteAndReturnCMDLine(ByVal Command As String) As String
        If (IsConnected = False) Then
            Throw New Exception("Not connected to a CopyCAD session")
        End If

        'Turn off all the copycad dialogs to enable us to get the command line info

        'Turn off dialogs and resume it
        Execute("DCP DCPDEBUG UNTRACE COMMAND DCPDEBUG ACCEPT QUIT")
        DialogsOff()
        Dim sResult As String = ""
        Try
            'Then turn on statusdup so we can see the output in the command line
            Execute("ADVANCEDOPTS WINDOWS STATUSDUP ON")

            'Execute the command that we want the results from 
            sResult = ExecuteEx(Command)
        Finally
            'Then turn off statusdup to restore the original status
            Execute("ADVANCEDOPTS WINDOWS STATUSDUP OFF")
            DialogsOn()
        End Try


        Return (sResult)
    End Function


    ''' <summary>
    ''' Get a string array of the model names in the active copycad session
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function GetModelList() As String()

        Dim sResult As String
        Dim sDetails() As String
        ReDim sDetails(-1)

        Dim i As Integer
        Dim iStart As Integer, iEnd As Integer
        Dim sModels() As String
        ReDim sModels(-1)
        Dim iCount As Integer = 0
        Dim iActive As Integer

        sResult = ExecuteAndReturnCMDLine("PRINT ENTITY MODEL")


        'Add the modelnames into our string array to return 
        If (Not sResult Is Nothing) Then
            sResult = sResult.Replace(vbTab, "")
            sResult = sResult.Replace(vbCrLf, vbLf)

            ' Tabs are removed and CRLF is normalised to LF first, so one split separates the
            ' lines.
            sDetails = sResult.Split(vbLf)

            For i = LBound(sDetails) To UBound(sDetails)
                iStart = sDetails(i).IndexOf("'")
                If (iStart >= 0) Then
                    iEnd = sDetails(i).LastIndexOf("'")


                    If (iEnd > iStart) Then
                        ReDim Preserve sModels(iCount)

                        sModels(iCount) = sDetails(i).Substring(iStart + 1, iEnd - iStart - 1)

                        'Check for a * symbol which indicates active
                        iActive = sDetails(i).IndexOf("*")

                        iCount += 1
                    End If
                End If
            Next i
        End If

        Return sModels

    End Function

    ''' <summary>
    ''' Get a string array of the workplane names in the active copycad session
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function GetWorkplaneList() As String()

        Dim sResult As String
        Dim sDetails() As String
        ReDim sDetails(-1)

        Dim i As Integer
        Dim iStart As Integer, iEnd As Integer
        Dim sWorkplanes() As String
        ReDim sWorkplanes(-1)
        Dim iCount As Integer = 0
        Dim iActive As Integer

        sResult = ExecuteAndReturnCMDLine("PRINT ENTITY WORKPLANE")

        'Add the workplane names into our string array to return 
        If (Not sResult Is Nothing) Then

            sResult = sResult.Replace(vbTab, "")
            sResult = sResult.Replace(vbCrLf, vbLf)
            sDetails = sResult.Split(vbLf)

            For i = LBound(sDetails) To UBound(sDetails)
                iStart = sDetails(i).IndexOf("'")
                If (iStart >= 0) Then
                    iEnd = sDetails(i).LastIndexOf("'")
                    If (iEnd > iStart) Then
                        ReDim Preserve sWorkplanes(iCount)
                        sWorkplanes(iCount) = sDetails(i).Substring(iStart + 1, iEnd - iStart - 1)
                        'Check for a * symbol which indicates active
                        iActive = sDetails(i).IndexOf("*")
                        iCount += 1
                    End If
                End If
            Next i
        End If

        Return sWorkplanes

    End Function

    ''' <summary>
    ''' Get a string array of the view names in the active copycad session
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function GetViewList() As String()

        Dim sResult As String
        Dim sDetails() As String
        ReDim sDetails(-1)

        Dim i As Integer
        Dim iStart As Integer, iEnd As Integer
        Dim sViews() As String
        ReDim sViews(-1)
        Dim iCount As Integer = 0

        Dim iActive As Integer


        sResult = ExecuteAndReturnCMDLine("PRINT ENTITY VIEW")


        'Add the view names into our string array to return 
        If (Not sResult Is Nothing) Then
            sResult = sResult.Replace(vbTab, "")
            sResult = sResult.Replace(vbCrLf, vbLf)

            sDetails = sResult.Split(vbLf)

            For i = LBound(sDetails) To UBound(sDetails)
                iStart = sDetails(i).IndexOf("'")

                If (iStart >= 0) Then
                    iEnd = sDetails(i).LastIndexOf("'")


                    If (iEnd > iStart) Then
                        ReDim Preserve sViews(iCount)

                        sViews(iCount) = sDetails(i).Substring(iStart + 1, iEnd - iStart - 1)
                        iActive = sDetails(i).IndexOf("*")
                        iCount += 1
                    End If
                End If
            Next i
        End If

        Return sViews
    End Function

    ''' <summary>
    ''' Delete a model in the current copycad session
    ''' </summary>
    ''' <param name="Modelname">The model name</param>
    ''' <remarks></remarks>
    ''' 
    Public Shared Sub DeleteModel(ByVal Modelname As String)

        'Turn model dialogs off
        DialogsOff()

        Try
            'Delete the model
            Execute("MODEL EDIT DELETE """ & Modelname & """ YES")
        Finally
            'Turn model dialogs back on
            DialogsOn()
        End Try

    End Sub

    ''' <summary>
    ''' Whether or not there is a connection to a COPYCAD app
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared ReadOnly Property IsConnected() As Boolean
        Get
            ' True only means a reference is held. Use Version, which returns 0 on failure, to
            ' test that the session still responds.
            If (CCAD Is Nothing) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Turn the copycad gui dialogs off so that they no longer
    ''' appear (until they are turned back on by calling DialogsOn)
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Public Shared Sub DialogsOff()

        ' Only the outermost call sends the OFF commands. Inner calls just raise the depth,
        ' for example 0 to 1 sends the commands and 1 to 2 does not.
        If mDialogOffLevel = 0 Then
            Execute("ADVANCEDOPTS WINDOWS INFORMATION OFF")
            Execute("ADVANCEDOPTS WINDOWS WARNING OFF")
            Execute("ADVANCEDOPTS WINDOWS MESSAGE OFF")
            Execute("ADVANCEDOPTS WINDOWS ERROR OFF")
        End If

        mDialogOffLevel += 1
    End Sub

    ''' <summary>
    ''' Turn the copycad gui dialogs back on. They need to be parred with 
    ''' a DialogsOff call
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Public Shared Sub DialogsOn()

        ' Only the call that brings the depth from 1 to 0 re-enables dialogs. Every DialogsOff
        ' needs exactly one matching DialogsOn, or dialogs stay off or come back too early.
        If mDialogOffLevel = 1 Then
            Execute("ADVANCEDOPTS WINDOWS INFORMATION ON")
            Execute("ADVANCEDOPTS WINDOWS WARNING ON")
            Execute("ADVANCEDOPTS WINDOWS MESSAGE ON")
            Execute("ADVANCEDOPTS WINDOWS ERROR ON")
        End If

        ' A DialogsOn without a prior DialogsOff leaves the depth at 0 instead of going
        ' negative.
        If (mDialogOffLevel > 0) Then
            mDialogOffLevel -= 1
        End If


    End Sub

    ''' <summary>
    ''' Get/set whether the copycad application is visible or not
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Property Visible() As Boolean
        Get
            Return CCAD.Visible
        End Get
        Set(ByVal Value As Boolean)
            CCAD.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Return the version of COPYCAD we are connected to. 0 is returned if
    ''' we are not connected
    ''' </summary>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function Version() As Integer
        Try
            'To connect to Copycad you need to be connected to an active application so
            'we will do this by getting the version number with an error trap

            Return CCAD.version

        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' show or hide the user interface - Useful for background processing
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    ''' 

    Public Shared Sub ShowGui(ByVal Value As Boolean)

        ' Version returns 0 when not connected, so this also makes the call a no-op without a
        ' session. Errors from the commands are swallowed.
        If (Version() < 5099) Then Return
        Try

            If (Value = False) Then
                Execute("GUI OFF", "SPLITTER TABBROWSER WIDTH 1")
            Else
                Execute("GUI ON", "SPLITTER TABBROWSER WIDTH 100")
            End If
        Catch
        End Try


    End Sub


#End Region

#Region "Product Active Functions (PAF)"
    ''' <summary>
    ''' Check if the standard "2 button" PAF option is available 
    ''' </summary>
    ''' <param name="PAFOption">The name of the PAF option (see "PAFName <see cref="IsPAFOptionAvailable"/>)</param>
    ''' <returns>True/False</returns>
    ''' <remarks>Check the return value to see if the named product option has been "ACTIVATED". All known options are described in the <see cref="PAFNames"/>  "Names" enumeration. Note that you might need a special Option Pack (the OP number as referred to in PAF terminology) in order to "Activate" a named product option.</remarks>

    Public Shared Function CheckPAFOption(ByVal PAFOption As String) As Boolean
        Dim OpNumber As Integer = -1
        Dim OptionActivated As Integer = -1
        CCAD.CheckPAF(PAFOption, OpNumber, OptionActivated)
        ' Both values start at -1 and are filled by reference. If either is still -1 the
        ' option counts as unavailable. Any other value, including 0, counts as available.
        If OpNumber = -1 OrElse OptionActivated = -1 Then
            Return False
        Else
            Return (True)
        End If
    End Function
#End Region


#Region "More Model List Functions"


    ''' <summary>
    ''' Return a list of all models + active model
    ''' </summary>
    ''' <param name="Active"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function GetModelList(ByRef Active As Integer) As String()
        Dim Models() As String = {}

        Dim i As Integer
        Dim CommandLine As String

        Dim sResult() As String
        Dim ActiveLine As Integer = -1

        Dim iStart As Integer, iEnd As Integer
        Dim iCount As Integer = 0
        Dim sTemp As String

        ' Calls ExecuteEx directly, so unlike the parameterless overload there is no
        ' connection check and no dialog or STATUSDUP switching here.
        CommandLine = ExecuteEx("PRINT ENTITY MODEL")

        If (CommandLine Is Nothing) OrElse (CommandLine = "") Then
            Active = ActiveLine
            Return Models

        End If

        ' Splitting on both CR and LF leaves an empty entry between the two. Those entries
        ' have no quote, so they are skipped below.
        sResult = CommandLine.Split(vbCrLf.ToCharArray)
        iCount = 0

        ReDim Models(sResult.Length - 1)

        For i = 0 To sResult.Length - 1


            ' The index is taken before the name on this line is stored, so Active matches the
            ' position that line's model gets in Models. It stays -1 when no line starts with
            ' "*".
            If (sResult(i).StartsWith("*")) Then
                ActiveLine = iCount
            End If


            ' With no quote on the line, iStart is 0 and iEnd is -2, so the line is skipped. A
            ' single quote or an empty name '' also gives iEnd < iStart.
            iStart = 1 + sResult(i).IndexOf("'")
            iEnd = sResult(i).LastIndexOf("'") - 1

            If (iStart >= 0) AndAlso (iEnd >= iStart) Then
                sTemp = sResult(i).Substring(iStart, (1 + iEnd - iStart))
                Models(iCount) = sTemp
                iCount += 1


            End If

        Next

        ' Trims the array to the models actually found. With none found this gives an empty
        ' array, not Nothing.
        ReDim Preserve Models(iCount - 1)
        Active = ActiveLine

        Return Models

    End Function

#End Region
#Region "Getting the Active Model"

    ''' <summary>
    ''' Returns the name of the currently active model, or "" if no model is active
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetActiveModelName() As String
        Dim i As Integer

        Dim sModels() As String = GetModelList(i)

        ' Active is either -1 or a valid index into the array from the same call, so the
        ' lookup below stays in range.
        If (i = -1) Then Return ""

        Return sModels(i)

    End Function


    ''' <summary>
    ''' Get the name of the active model in the active copycad 
    ''' session. (This will check the emphasised model in the 
    ''' model explorer.
    ''' 
    ''' NOTE : at version 5.024 Copycad may be updated to include 
    ''' a get active model name command.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function GetCurrentModelName() As String
        Dim strCommandLine As String
        Dim sResults() As String
        Dim sDetails() As String
        Dim sModelName As String

        DialogsOff()
        Try
            Execute("INFO TASK PRINT")
            Execute("INFO PRINT MODEL")

            strCommandLine = ExecuteEx("INFO APPLY")
        Finally
            DialogsOn()
        End Try

        strCommandLine = strCommandLine.Replace(vbTab, "")
        strCommandLine = strCommandLine.Replace(vbCrLf, vbLf)

        sResults = strCommandLine.Split(vbLf)

        Try
            ' The model name is read from the third output line, after its first colon, with
            ' leading spaces removed. For example "Name:  Part1" gives "Part1". Fewer lines or
            ' no colon returns "".
            sDetails = sResults(2).Split(":".ToCharArray, 2)
            sModelName = sDetails(1).TrimStart(" ")
        Catch
            sModelName = ""
        End Try

        Return sModelName
    End Function

    ''' <summary>
    ''' Select a model in copycad given the modelname and return
    ''' true if the model was selected
    ''' </summary>
    ''' <param name="Modelname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function SelectModel(ByVal Modelname As String) As Boolean
        Dim ExecuteResult As String

        DialogsOff()
        Try
            ExecuteResult = ExecuteAndReturnCMDLine("MODEL SELECT """ & Modelname & """")
        Finally
            DialogsOn()
        End Try

        'This seems a little strange but the only way to make sure
        'a model has been selected is to try and get the active 
        'model name
        If (GetActiveModelName().ToUpper.Equals(Modelname.ToUpper)) Then
            Return True

        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Get the name of the last created model
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function GetLastCreatedModel() As String

        Dim _index As Integer
        Dim sModels() As String

        sModels = GetModelList(_index)

        If sModels.Length = 0 Then
            Return ""
        Else
            ' The newest model is taken to be the last one in listing order. Returns "" when
            ' there are no models.
            Return sModels(sModels.Length - 1)
        End If

    End Function
#End Region
#Region "Getting the Model Size"
    ''' <summary>
    ''' Get the size of the current model and return the boundingbox
    ''' </summary>
    ''' <param name="Bounds"></param>
    ''' <returns>Whether or not the function was executed correctly</returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function GetCurrentModelSize(ByRef Bounds As BoundingBox) As Boolean
        Dim XMin As Double
        Dim YMin As Double
        Dim ZMin As Double
        Dim XMax As Double
        Dim YMax As Double
        Dim ZMax As Double

        ' Bounds is left untouched when the size cannot be read.
        If (GetCurrentModelSize(XMin, XMax, YMin, YMax, ZMin, ZMax) = False) Then Return False

        ' BoundingBox takes all minima first and then all maxima, unlike the X/Y/Z pair order
        ' of the overload.
        Bounds = New BoundingBox(XMin, YMin, ZMin, XMax, YMax, ZMax)

        Return True
    End Function

    ''' <summary>
    ''' Get the size of the current model from the ranges of the co-ordinates
    ''' </summary>
    ''' <param name="XMin"></param>
    ''' <param name="XMax"></param>
    ''' <param name="YMin"></param>
    ''' <param name="YMax"></param>
    ''' <param name="ZMin"></param>
    ''' <param name="ZMax"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function GetCurrentModelSize(ByRef XMin As Double, ByRef XMax As Double, ByRef YMin As Double, ByRef YMax As Double, ByRef ZMin As Double, ByRef ZMax As Double) As Boolean

        Dim sIFL() As String
        Dim sResult As String

        Try
            DialogsOff()

            Execute("INFO TASK PRINT")
            Execute("INFO PRINT MODEL")

            sResult = ExecuteEx("INFO APPLY")

            sResult = sResult.Replace(vbTab, "")
            sResult = sResult.Replace(vbCrLf, vbLf)

            sIFL = Split(sResult, vbLf)

            If (sIFL.Length < 3) Then
                Throw New Exception("Unable to get size information")
            End If

            Dim i As Integer
            Dim cMinMax() As String
            ReDim cMinMax(UBound(sIFL))
            Dim cc As Integer = 0

            For i = 0 To UBound(sIFL)
                If (Not Trim(sIFL(i)) = "") Then
                    cMinMax(cc) = sIFL(i).Trim
                    cc += 1
                End If
            Next

            Dim dMinMax(8) As Double
            ' Blank lines were squeezed out above, so the size rows are taken as entries 5 to
            ' 7 of the compacted list. With fewer non-blank lines the index or the count check
            ' below throws, and the method returns False.
            Dim sNew As String = cMinMax(5) & " " & cMinMax(6) & " " & cMinMax(7)
            Dim c() As String = sNew.Split(" ".ToCharArray)

            Dim s As Integer
            s = 0
            For i = LBound(c) To UBound(c)
                ' Only the first nine numeric tokens are kept, read as three per axis. Extra
                ' numbers are ignored, and fewer than nine makes the method fail.
                If (IsNumeric(c(i)) = True) AndAlso (s <= 8) Then
                    dMinMax(s) = CDbl(c(i))
                    s += 1
                End If
            Next
            If (s <> 9) Then
                Throw New Exception("Unable to find model size.")
            End If

            ' Each axis takes the first two numbers of its triple as min and max. The third
            ' (indices 2, 5 and 8) is skipped. For example, tokens 0 10 a 0 20 b 0 5 c give X
            ' 0..10, Y 0..20, Z 0..5.
            XMin = dMinMax(0)
            XMax = dMinMax(1)
            YMin = dMinMax(3)
            YMax = dMinMax(4)
            ZMin = dMinMax(6)
            ZMax = dMinMax(7)

            Return True

        Catch

            Return False

        Finally
            ' Runs on every exit path, so the DialogsOff above is always balanced, including
            ' the early False returns.
            DialogsOn()
        End Try
    End Function

#End Region
#Region "Setting Up Copycad For Import of Files"
    ''' <summary>
    ''' Setup Copycad so it shows everything in a standard model, used as pre-processing for import 
    ''' functions.
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Public Shared Sub SetNormalShading()
        Execute("DISPOPTS SHADING_TRIS HARDWARE")
        Execute("DISPOPTS APPLY")
    End Sub
#End Region

#Region "API Commands"

    ''' <summary>
    ''' Get a dmt object from the given model 
    ''' </summary>
    ''' <param name="ModelName">The name of the model</param>
    ''' <returns>DMTObject</returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function GetDMTObjectFromModel(ByVal ModelName As String) As DMT.DMTObject

        Dim tmp As String

        tmp = FileSystem.FileIO.GetTempFile("dmt")

        Try

            DialogsOff()


            ' The model name is wrapped in single quotes so names with spaces pass as one
            ' argument.
            Execute("SAVE MODEL '" & ModelName & "' DMT '" & tmp & "'")


            If (System.io.File.Exists(tmp) = False) Then
                Return Nothing
            Else
                ' Returning from inside Try still runs Finally, which deletes the temp file
                ' once the object has been built from it.
                Return New DMT.DMTObject(tmp)
            End If

        Catch ex As Exception
            Return Nothing
        Finally
            DialogsOn()


            If (System.io.File.Exists(tmp) = True) Then
                System.io.File.Delete(tmp)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Get a point cloud object from the given model.
    ''' </summary>
    ''' <param name="ModelName">The name of the model</param>
    ''' <returns>PointArray</returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function GetPointCloudFromModel(ByVal ModelName As String) As PointArray

        Dim tmp As String

        tmp = VelroDor.FileSystem.FileIO.GetTempFile("asc")

        GetPointCloudFromModel = Nothing

        Try

            DialogsOff()

            Execute("SAVE MODEL '" & ModelName & "' ASCII '" & tmp & "'")

            If (System.io.File.Exists(tmp) = False) Then
                Return Nothing
            Else
                Return New PointArray(tmp, " ")
            End If

        Catch ex As Exception

            Return Nothing

        Finally

            DialogsOn()

            If (System.io.File.Exists(tmp) = True) Then
                System.io.File.Delete(tmp)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Create a model from a given DMT object.
    ''' </summary>
    ''' <param name="DMT"></param>
    ''' <returns>The name of the model as a string. Otherwise an empty string.</returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function CreateModelFromDMTObject(ByVal DMT As DMT.DMTObject) As String

        Dim res As String = ""
        Dim tmp As String

        tmp = VelroDor.FileSystem.FileIO.GetTempFile("dmt")
        Try
            DialogsOff()

            DMT.WriteDMTFile(tmp)

            ' The result name is read as the active model, so this relies on the imported file
            ' becoming the active model.
            Execute("GET FILE '" & tmp & "'")

            res = GetActiveModelName()

        Catch ex As Exception
            res = ""
        Finally
            DialogsOn()

            If (System.IO.File.Exists(tmp) = True) Then
                System.io.File.Delete(tmp)
            End If

        End Try

        Return res

    End Function
    ''' <summary>
    ''' Create a model from a given (3D)pointarray.
    ''' </summary>
    ''' <param name="PointCloud">A (3D)pointarray object.</param>
    ''' <returns>The name of the model as a string. Otherwise an empty string.</returns>
    ''' <remarks></remarks>
    ''' 
    Public Shared Function CreateModelFromPointCloud(ByVal PointCloud As PointArray) As String

        Dim res As String = ""
        Dim p As GeometricEntities.Point

        Dim tmp As String = FileSystem.FileIO.GetTempFile("asc")

        Try

            DialogsOff()

            Using F As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(tmp, False)
                ' One leading blank line is written, followed by one point per line, before
                ' the file is imported.
                F.WriteLine("")
                For Each p In PointCloud
                    F.WriteLine(p.ToStringRelative)
                Next p
                F.Close()
            End Using

            Execute("GET FILE '" & tmp & "'")

            res = GetActiveModelName()

        Catch ex As Exception
            res = ""
        Finally

            DialogsOn()

            If (System.IO.File.Exists(tmp) = True) Then
                System.io.File.Delete(tmp)
            End If

        End Try

        Return res

    End Function
#End Region

#Region "Toleranced Parts"

    ''' <summary>
    ''' Start the most recently create (toleranced) model so that it mirrors the source points as closely as possible
    ''' </summary>
    ''' <param name="Model">Model that was produced using CopyCAD Toleranced Points Option, e.g. <code>dim modelname as String; modelname = getlastcreatedmodel</code></param> 
    ''' <param name="Points">PointArray that was used to create the model</param> 
    ''' <returns>Each point-array value is the size of the gap between the model and the point cloud. Negative values indicate undercut, positive values inidicate that the part is overcut.</returns> 
    ''' <remarks>This function will remove the named model, if a model is selected at that time it will remain the "ACTIVE" model. If no model selected at the time that the function is called then no model will be "ACTIVE" at the end of the function.</remarks>
    ''' 
    Public Shared Function GetPointErrorsFromModel(ByVal Model As String, ByVal Points As PointArray) As Double()

        Dim tmpModelName As String = ""
        Dim res() As Double = {}
        Dim sTempFile As String = ""

        Try
            DialogsOff()

            ' A temporary model is built from the points and compared against Model. Finally
            ' deletes it even when a later step fails.
            tmpModelName = CreateModelFromPointCloud(Points)

            Execute("SURFACE ERROR REFMODEL """ & Model & """")
            Execute("SURFOPTS REFERROR OFF")
            Execute("SURFOPTS ERROR ON")
            ' A nominal error of 0 makes each reported value the plain gap between point and
            ' model.
            Execute("SURFOPTS NOMINALERR 0.0")
            Execute("SURFACE ERROR RECALC")

            sTempFile = FileSystem.FileIO.GetTempFile("txt")

            Execute("SAVE ERRORS '" & sTempFile & "'")

            If (Not System.IO.File.Exists(sTempFile)) Then
                sTempFile = ""
                Throw New Exception("Unable to calculate errors for points and selected model")
            End If

            Dim sErrorData As String
            sErrorData = My.Computer.FileSystem.ReadAllText(sTempFile)
            System.IO.File.Delete(sTempFile)
            ' Cleared after deletion so Finally does not try to delete the file again.
            sTempFile = ""

            sErrorData = sErrorData.Replace(vbCr, "")
            Dim sErrorDataLines() As String = sErrorData.Split(vbLf)

            'Find where the list of errors start
            Dim iErrors As Integer = -1

            Dim l As Integer
            For l = 0 To sErrorDataLines.Length - 1
                ' Errors are taken to start at the first line that begins with "Point: 1". Any
                ' header lines above it are skipped.
                If (sErrorDataLines(l).StartsWith("Point: 1")) Then
                    iErrors = l
                    Exit For
                End If
            Next l

            If (iErrors = -1) Then
                Throw New Exception("Failed to output error points into error log file")
            End If

            l = iErrors
            Dim p As Integer = 1
            Dim sLine As String
            Dim sNumbers() As Double

            ' Sized to the line count as an upper bound, since there is at most one error per
            ' line. It is trimmed after the loop.
            ReDim res(sErrorDataLines.Length - 1)

            Do While (l < sErrorDataLines.Length)

                'The point number may not necessarily be at the start of the line. For example the 
                'which indicates the correct (quick or normal) calculation might proceed it
                If (sErrorDataLines(l).Contains("Point: " & p.ToString())) Then
                    ' Angle brackets are replaced with spaces so that numbers next to them are
                    ' read as separate values.
                    sLine = sErrorDataLines(l).Replace("<", " ")
                    sLine = sLine.Replace(">", " ")
                    sNumbers = StringHandling.FindAllSeperateDoublesInString(sLine)
                    If (sNumbers.Length > 0) Then
                        ' The last number on the line is taken as the error value.
                        res(p - 1) = sNumbers(sNumbers.Length - 1)
                        p = p + 1
                    End If
                End If

                l = l + 1
            Loop
            ' p ends one past the last point found, so p - 1 values are kept. For example,
            ' three points found gives p = 4 and res(0..2).
            ReDim Preserve res(p - 2)

            Return (res)

        Catch

            ' Any failure returns an empty array rather than Nothing.
            ReDim res(-1)
            Return (res)

        Finally
            If (tmpModelName <> "") Then
                DeleteModel(tmpModelName)
            End If
            If (System.IO.File.Exists(sTempFile)) Then
                System.IO.File.Delete(sTempFile)
            End If
            DialogsOn()
        End Try

    End Function
#End Region
End Class
