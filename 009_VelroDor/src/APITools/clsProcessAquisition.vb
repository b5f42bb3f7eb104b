' Embeds the main window of a running process inside a host control by reparenting it with user32
' calls, then sizes it to fill that host. A constructor picks the process, either a given Process
' object or the single process that matches a name. It then records the host's handle and the host
' object, reparents the window while desktop drawing is locked, and sizes the window at once.
' Callers can later re-run SetApplicationSizeToParent when the host changes size, and strip or
' restore the window frame with HideApplicationFrame and ShowApplicationFrame.
' ReleaseProcessToDesktop hands the window back to the desktop. Every window call uses the handle
' read fresh from MainWindowHandle.
Namespace APITools
    Public Class clsProcessAquisition

#Region "Constants"

        '* Position constants
        Const HWND_TOP As Integer = 0
        Const SWP_SHOWWINDOW = &H40
        Const SWP_NOACTIVATE = &H10

        ''' <summary>
        ''' Index passed to GetWindowLong/SetWindowLong to select the window's style value.
        ''' </summary>
        Const GWL_STYLE As Long = (-16&)

        'Style constants
        Public Enum enWindowStyles
            ''' <summary>
            ''' ShowApplicationFrame and HideApplicationFrame use only six of these members, all of
            ''' them plain window styles.
            ''' </summary>
            WS_BORDER = &H800000
            WS_CAPTION = &HC00000
            WS_CHILD = &H40000000
            WS_CLIPCHILDREN = &H2000000
            WS_CLIPSIBLINGS = &H4000000
            WS_DISABLED = &H8000000
            WS_DLGFRAME = &H400000
            WS_EX_ACCEPTFILES = &H10
            WS_EX_DLGMODALFRAME = &H1
            WS_EX_NOPARENTNOTIFY = &H4
            WS_EX_TOPMOST = &H8
            WS_EX_TRANSPARENT = &H20
            WS_EX_TOOLWINDOW = &H80
            WS_GROUP = &H20000
            WS_HSCROLL = &H100000
            WS_MAXIMIZE = &H1000000
            WS_MAXIMIZEBOX = &H10000
            WS_MINIMIZE = &H20000000
            WS_MINIMIZEBOX = &H20000
            WS_OVERLAPPED = &H0
            WS_POPUP = &H80000000
            WS_SYSMENU = &H80000
            WS_TABSTOP = &H10000
            WS_THICKFRAME = &H40000
            WS_VISIBLE = &H10000000
            WS_VSCROLL = &H200000

            WS_EX_MDICHILD = &H40
            WS_EX_WINDOWEDGE = &H100
            WS_EX_CLIENTEDGE = &H200
            WS_EX_CONTEXTHELP = &H400

            WS_EX_RIGHT = &H1000
            WS_EX_LEFT = &H0
            WS_EX_RTLREADING = &H2000
            WS_EX_LTRREADING = &H0
            WS_EX_LEFTSCROLLBAR = &H4000
            WS_EX_RIGHTSCROLLBAR = &H0

            WS_EX_CONTROLPARENT = &H10000
            WS_EX_STATICEDGE = &H20000
            WS_EX_APPWINDOW = &H40000

            WS_EX_OVERLAPPEDWINDOW = (WS_EX_WINDOWEDGE Or WS_EX_CLIENTEDGE)
            WS_EX_PALETTEWINDOW = (WS_EX_WINDOWEDGE Or WS_EX_TOOLWINDOW Or WS_EX_TOPMOST)
        End Enum

#End Region

#Region "DLL Imports"

        Private Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer
        Private Declare Function GetDesktopWindow Lib "user32" () As Integer
        Private Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
        Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hwndInsertAfter As Integer,
                    ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer,
                    ByVal cy As Integer, ByVal wFlags As Integer) As Integer
        Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
        Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

#End Region

#Region "Private APIs"

        ''' <summary>
        ''' Clears the Remove bits, then sets the Add bits, so a bit present in both ends up set.
        ''' Example: old = WS_VISIBLE Or WS_CAPTION (&amp;H10C00000) with Remove = WS_CAPTION gives
        ''' &amp;H10000000.
        ''' </summary>
        Private Shared Sub ModifyStyle(ByVal HWND As Integer, ByVal Remove As Integer, ByVal Add As Integer)

            Dim old As Long
            Dim new_style As Long

            old = GetWindowLong(HWND, GWL_STYLE)
            new_style = (old And Not Remove) Or Add
            SetWindowLong(HWND, GWL_STYLE, CInt(new_style))

        End Sub

#End Region

#Region "Private elements"

        ''' <summary>
        ''' The embedded process; Nothing until a constructor assigns it, and every public member
        ''' checks for that.
        ''' </summary>
        Private mProdProcess As Process
        Private mParentHwnd As Integer
        ''' <summary>
        ''' Held as Object and read late-bound, so the sizing methods need it to expose Width and
        ''' Height.
        ''' </summary>
        Private mParent As Object

#End Region

#Region "Methods"

#Region "Constructors"

        ''' <summary>
        ''' Checks the process is still alive before touching the panel, so a dead process fails
        ''' first with its own message.
        ''' </summary>
        Public Sub New(ByVal existingProcess As Process, ByRef parentPanelWindow As Windows.Forms.Panel)

            If existingProcess.HasExited Then
                Throw New Exception("The process is not running.")
            End If

            Try
                ' Reading Handle makes WinForms create the panel's window if it does not exist
                ' yet; any failure is rewrapped with a message about the panel.
                mParentHwnd = CInt(parentPanelWindow.Handle.ToInt64)
            Catch ex As Exception
                Throw New Exception("This panel window cannot be used to aquire this process.")
            End Try

            mProdProcess = existingProcess

            ' Drawing is locked on the desktop during SetParent so the move is not painted
            ' half-done; passing 0 releases the lock.
            LockWindowUpdate(GetDesktopWindow)
            SetParent(mProdProcess.MainWindowHandle.ToInt32, mParentHwnd)
            LockWindowUpdate(0)

            ' Must be stored before sizing, because SetApplicationSizeToParent reads mParent.Width
            ' and Height.
            mParent = parentPanelWindow

            SetApplicationSizeToParent()

        End Sub


        ''' <summary>
        ''' Looks the process up by name and requires exactly one match. parentWindow is used
        ''' late-bound, so any object with a Handle property works.
        ''' </summary>
        Public Sub New(ByVal processName As String, ByRef parentWindow As Object)

            Dim iIndex As Integer

            iIndex = 0

            ' GetProcessesByName expects the name without the ".exe" extension.
            Dim processes() As Process = Process.GetProcessesByName(processName)

            If processes Is Nothing Then
                Throw New Exception("The process is not running.")
            ElseIf processes.Length = 0 Then
                Throw New Exception("The process is not running.")
            ElseIf Not processes.Length = 1 Then
                Throw New Exception("More than one process is running.")
            End If

            mProdProcess = processes(0)

            Try
                mParentHwnd = CInt(parentWindow.Handle.ToInt64)
            Catch ex As Exception
                Throw New Exception("This parent window cannot be used to aquire this process.")
            End Try

            LockWindowUpdate(GetDesktopWindow)
            SetParent(mProdProcess.MainWindowHandle.ToInt32, mParentHwnd)
            LockWindowUpdate(0)

            mParent = parentWindow

            SetApplicationSizeToParent()

        End Sub



#End Region

        ''' <summary>
        ''' Errors from SetParent are swallowed, so the desktop lock is still released afterwards.
        ''' mProdProcess is kept, so later calls still act on the same process.
        ''' </summary>
        Public Sub ReleaseProcessToDesktop()
            If mProdProcess IsNot Nothing Then

                LockWindowUpdate(GetDesktopWindow)
                Try
                    If mProdProcess.HasExited = False Then
                        SetParent(mProdProcess.MainWindowHandle.ToInt32, GetDesktopWindow)
                    End If
                Catch
                End Try
                LockWindowUpdate(0)

                ' HasExited is checked again because the process may have ended during the
                ' release; the frame is restored only for a running window.
                If Not mProdProcess.HasExited Then ShowApplicationFrame()
            End If
        End Sub


        ''' <summary>
        ''' Places the window at the host's top-left corner and gives it the host's Width and
        ''' Height.
        ''' </summary>
        Public Sub SetApplicationSizeToParent()
            If mProdProcess IsNot Nothing Then
                If mProdProcess.HasExited = False Then
                    ' SWP_NOACTIVATE keeps resizing from taking focus away from the host;
                    ' HWND_TOP puts the window on top.
                    SetWindowPos(mProdProcess.MainWindowHandle.ToInt32, HWND_TOP, 0, 0,
                                  CInt(mParent.Width), CInt(mParent.Height), SWP_NOACTIVATE)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Moves the window left and up by the offsets and enlarges it by them, so its edges spill
        ''' outside the host and are clipped. Example: a host of 800x600 with TopOffset 30 and the
        ''' other offsets 0 gives position (0,-30) and size 800x630, which hides the top 30 pixels.
        ''' </summary>
        Public Sub SetApplicationSizeToParent(ByVal TopOffset As Integer, ByVal BottomOffset As Integer, ByVal LeftOffset As Integer, ByVal RightOffset As Integer)
            If mProdProcess IsNot Nothing Then
                If mProdProcess.HasExited = False Then
                    SetWindowPos(mProdProcess.MainWindowHandle.ToInt32, HWND_TOP, 0 - LeftOffset, 0 - TopOffset,
                                  CInt(mParent.Width + LeftOffset + RightOffset), CInt(mParent.Height + TopOffset + BottomOffset), SWP_NOACTIVATE)
                End If
            End If
        End Sub
#End Region

#Region "Public Properties"
        ReadOnly Property ApplicationProcess() As Process
            Get
                Return mProdProcess
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Adds the caption, border, system menu and min/max box bits and removes nothing.
        ''' </summary>
        Sub ShowApplicationFrame()

            If mProdProcess Is Nothing Then Exit Sub
            ModifyStyle(mProdProcess.MainWindowHandle.ToInt32, 0, enWindowStyles.WS_SYSMENU Or enWindowStyles.WS_CAPTION Or enWindowStyles.WS_DLGFRAME Or enWindowStyles.WS_BORDER Or enWindowStyles.WS_MINIMIZEBOX Or enWindowStyles.WS_MAXIMIZEBOX)

        End Sub

        ''' <summary>
        ''' The exact reverse of ShowApplicationFrame: removes the same six bits and adds nothing.
        ''' </summary>
        Sub HideApplicationFrame()

            If mProdProcess Is Nothing Then Exit Sub
            ModifyStyle(mProdProcess.MainWindowHandle.ToInt32, enWindowStyles.WS_SYSMENU Or enWindowStyles.WS_CAPTION Or enWindowStyles.WS_DLGFRAME Or enWindowStyles.WS_BORDER Or enWindowStyles.WS_MINIMIZEBOX Or enWindowStyles.WS_MAXIMIZEBOX, 0)

        End Sub

    End Class
End Namespace
