''' <summary>
''' Holds one shared late-bound COM session to CopyCAD and drives it by sending command strings.
''' Connect attaches to an already running instance and sets it up, and the Execute overloads pass
''' commands to DoCommand. ExecuteAndReturnCMDLine captures a command's output through DoCommandEx
''' while dialogs are off and STATUSDUP is on, then restores both. DialogsOff and DialogsOn nest
''' through a shared counter. After CloseOLEConnections, IsConnected is false until Connect succeeds
''' again.
''' </summary>
Public Class clsCopyCADOLE

    ''' <summary>
    ''' Declared without a type, so every call on it is late-bound; it stays Nothing until Connect
    ''' succeeds.
    ''' </summary>
    Private Shared CCAD

    ''' <summary>
    ''' Nesting depth of DialogsOff calls; for example off, off, on leaves it at 1 with dialogs
    ''' still off.
    ''' </summary>
    Private Shared mDialogOffLevel As Integer = 0

    Public Shared Function Connect() As Boolean
        Dim blnConnected As Boolean

        'test if seesion still exists 
        Try
            Dim ipTest As Integer
            ' Fails when CCAD is Nothing or the session has gone, which reaches the Catch.
            ipTest = CCAD.Version
            blnConnected = True
        Catch
            blnConnected = False
        End Try

        If blnConnected Then Return True
        Try
            ' GetObject with no path attaches only to a running instance and throws if there is
            ' none.
            CCAD = GetObject(, "CopyCAD.Document")
            Execute("DCP DCPDEBUG UNTRACE COMMAND DCPDEBUG ACCEPT QUIT", "SET AUTOSAVE OFF")
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Shared Sub Execute(ByVal ParamArray Command() As String)
        Dim strCommand As String
        If Not IsConnected Then Throw New Exception("Not connected to CopyCAD session")
        For Each strCommand In Command
            CCAD.DoCommand(strCommand)
        Next
    End Sub

    Public Shared Sub Execute(ByVal Command As String)
        CCAD.DoCommand(Command)
    End Sub


    Public Shared Sub Execute(ByVal Command As String, ByVal ParamArray Parameters() As Object)
        ' Fills the tokens in Command from Parameters, then sends the result as one command.
        Command = clsStringFunctions.ParseTokenisedString(Command, Parameters)
        Execute(Command)
    End Sub

    Public Shared Function ExecuteAndReturnCMDLine(ByVal Command As String) As String
        Dim strReturn As String

        If Not IsConnected Then Throw New Exception("Not connected to CopyCAD session")

        Execute("DCP DCPDEBUG UNTRACE COMMAND DCPDEBUG ACCEPT QUIT")

        ' Called before the Try so that the DialogsOn in the Finally always balances it.
        DialogsOff()
        Try
            Execute("ADVANCEDOPTS WINDOWS STATUSDUP ON")
            ' If this call throws, STATUSDUP, the dialogs and the nesting level are still restored.
            CCAD.DoCommandEx(Command, strReturn)
        Finally
            Try
                Execute("ADVANCEDOPTS WINDOWS STATUSDUP OFF")
            Finally
                DialogsOn()
            End Try
        End Try

        ' DoCommandEx fills strReturn through its second argument.
        Return strReturn
    End Function


    Public Shared ReadOnly Property IsConnected() As Boolean
        Get
            Return Not (CCAD Is Nothing)
        End Get
    End Property

    Public Shared Sub DialogsOff()
        If mDialogOffLevel = 0 Then
            Execute("ADVANCEDOPTS WINDOWS INFORMATION OFF")
            Execute("ADVANCEDOPTS WINDOWS WARNING OFF")
            Execute("ADVANCEDOPTS WINDOWS MESSAGE OFF")
            Execute("ADVANCEDOPTS WINDOWS ERROR OFF")
        End If
        mDialogOffLevel += 1
    End Sub

    Public Shared Sub DialogsOn()
        ' Only the call that takes the level from 1 to 0 turns the dialogs back on.
        If mDialogOffLevel = 1 Then
            Execute("ADVANCEDOPTS WINDOWS INFORMATION ON")
            Execute("ADVANCEDOPTS WINDOWS WARNING ON")
            Execute("ADVANCEDOPTS WINDOWS MESSAGE ON")
            Execute("ADVANCEDOPTS WINDOWS ERROR ON")
        End If
        ' An unmatched DialogsOn leaves the counter at zero instead of going negative.
        If mDialogOffLevel > 0 Then mDialogOffLevel -= 1
    End Sub

    Public Shared Property Visible() As Boolean
        Get
            Return CCAD.Visible
        End Get
        Set(ByVal c_Value As Boolean)

            CCAD.Visible = c_Value
        End Set
    End Property

    ''' <summary>
    ''' An instance method, unlike the other members, though it acts on the shared session.
    ''' </summary>
    Public Sub SetWindowState(ByVal Value As clsGlobalEnumerations.enum_WindowStateType)
        CCAD.WindowState = Value
    End Sub

    Public Shared Function Version() As Integer
        Try
            Return CCAD.version
        Catch
            ' Also returned when not connected, so GUIDisplayed then does nothing.
            Return 0
        End Try
    End Function

    Public Shared WriteOnly Property GUIDisplayed() As Boolean
        Set(ByVal c_Value As Boolean)
            ' show full tabs as workaround for updating window
            ' also reduce splitter width to avoid drawing problems

            If Version() < 5099 Then Exit Property

            Try
                If c_Value = False Then
                    Execute("GUI OFF", "SPLITTER TABBROWSER WIDTH 1", "SUBTOOLBAR VIEW")
                Else
                    Execute("GUI ON", "SPLITTER TABBROWSER WIDTH 100", "SPLITTER TABEXPLORE")
                End If
            Catch
                ' Errors from the GUI commands are ignored.
            End Try
        End Set

    End Property

    Public Shared Sub CloseOLEConnections()
        CCAD = Nothing

    End Sub

End Class
