Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Diagnostics

Public Class clsProcessAquisition
    Private Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer

    Private Declare Function GetDesktopWindow Lib "user32" () As Integer

    Private Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

    Private Const HWND_TOP As Integer = 0
    Private Const SWP_SHOWWINDOW As Integer = &H40
    Private Const SWP_NOACTIVATE As Integer = &H10

    Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hwndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

    Private ProdProcess As Process
    Private ParentHwnd As Integer
    Private Parent As Object

    Public Sub New(ByVal ProcessName As String, ByRef ParentWindow As Object)
        MyBase.New()

        Dim Processes() As Process
        Dim Index As Integer = 0

        'Load the application
        Processes = Process.GetProcessesByName(ProcessName)

        ' Exactly one matching process is required, since otherwise it is unclear which main
        ' window to take over.
        If Processes Is Nothing = True Then
            Throw New Exception("The process is not running.")
        End If

        If Processes.Length = 0 Then
            Throw New Exception("The process is not running.")
        End If
        If Processes.Length <> 1 Then
            Throw New Exception("More than one process is running.")
        End If

        'Assign it to the class variable
        ProdProcess = Processes(Index)

        'Find the parent window hWnd
        Try
            ' ParentWindow is late bound; it must expose Handle here and Width and Height for
            ' sizing.
            ParentHwnd = ParentWindow.Handle.ToInt64()
        Catch e As Exception
            Throw New Exception("This object cannot be used to aquire this process.")
        End Try

        'Only after all this do we actually do anything with the application
        'Code to take control of the product - doesn't work in a faceless window
        'on NT4 (which is presumably why we're getting no flicker), so in XP, 
        'we get a clunk as it is dropped on the form. lockwindowing the
        'destop everything before returning it seems to make a huge difference.
        'i suppose we could wait for onpaint and reaquire if nessecary..

        LockWindowUpdate(GetDesktopWindow())
        ' Desktop drawing is locked around the reparent to hide the window's visible jump;
        ' passing 0 unlocks it again.
        SetParent(ProdProcess.MainWindowHandle.ToInt32, ParentHwnd)
        LockWindowUpdate(0)

        'We need to attach ourselves to the object so we can move it about 
        Parent = ParentWindow

        'And finally, set the size...
        SetApplicationSizeToParent()
    End Sub

    Public Sub ReleaseProcessToDesktop()
        If ProdProcess Is Nothing = False Then
            'release the product
            LockWindowUpdate(GetDesktopWindow())
            ' An exited process has no window to hand back, but the desktop lock is still
            ' released.
            If ProdProcess.HasExited = False Then
                SetParent(ProdProcess.MainWindowHandle.ToInt32, GetDesktopWindow())
            End If
            LockWindowUpdate(0)
        End If
    End Sub

    Public Sub SetApplicationSizeToParent()
        'Put the product on top at the position we want
        If ProdProcess Is Nothing = False Then
            If ProdProcess.HasExited = False Then
                ' As a child window, 0,0 is the host's client corner. SWP_NOACTIVATE leaves
                ' focus with the host. Call this again whenever the host is resized.
                SetWindowPos(ProdProcess.MainWindowHandle.ToInt32, HWND_TOP, 0, 0, Parent.Width, Parent.Height, SWP_NOACTIVATE)
            End If
        End If
    End Sub

    Public ReadOnly Property ApplicationProcess() As Process
        Get
            Return ProdProcess
        End Get
    End Property
End Class
