' Wraps a few Win32 shell and kernel calls for file handling: a folder picker built on
' SHBrowseForFolder, the temp directory path, and unused temporary file names. BrowseForFolder
' stores the start folder in a shared field, which its callback reads when the dialog opens, so
' the field holds the value from the latest call. GetTemporaryFilename builds on GetTempDirectory
' and passes its result through TidyFileName to normalise the slashes.
Imports System.IO

Public Class clsFileFunctions

  ' ============================================( Browse for folders )
  Private Delegate Function SubClassProcDelegate(ByVal hwnd As Integer, ByVal msg As _
  Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
  Private Structure BrowseInfo
    Public hWndOwner As Integer
    Public pIDLRoot As Integer
    Public pszDisplayName As Integer
    Public lpszTitle As String
    Public ulFlags As Integer
    Public lpfnCallback As SubClassProcDelegate
    Public lParam As Integer
    Public iImage As Integer
  End Structure
  Private Declare Function SHBrowseForFolder Lib "shell32" (ByRef lpbi _
  As BrowseInfo) As Integer
  Private Declare Function SHGetPathFromIDList Lib "shell32" (ByVal pidList _
  As Integer, ByVal lpBuffer As String) As Integer
  Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal _
  hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam _
  As String) As Integer
  Private Const BIF_RETURNONLYFSDIRS As Short = 1
  Private Const WM_USER As Short = &H400
  Private Const BFFM_INITIALIZED As Short = 1
  Private Const BFFM_SELCHANGED As Short = 2
  Private Const BFFM_SETSTATUSTEXT As Integer = (WM_USER + 100)
  Private Const BFFM_SETSELECTION As Integer = (WM_USER + 102)
  Private Const MAX_PATH As Short = 260

  ''' <summary>
  ''' Start folder from the latest BrowseForFolder call, with a null terminator for the native call;
  ''' BrowseCallbackProc reads it on BFFM_INITIALIZED.
  ''' </summary>
  Private Shared m_CurrentDirectory As String

  Private Shared Function GetAddressofFunction(ByRef add As SubClassProcDelegate) As SubClassProcDelegate
    GetAddressofFunction = add
  End Function

  ''' <summary>
  ''' Called by the shell dialog and returns 0 for every message; On Error Resume Next stops any
  ''' failure here from propagating out of the callback.
  ''' </summary>
  Private Shared Function BrowseCallbackProc(ByVal hWnd As Integer, ByVal uMsg As Integer, ByVal lp As Integer, ByVal pData As Integer) As Integer
    'Callback for the Browse's dialog box
    Dim ret As Integer
    On Error Resume Next

    Select Case uMsg
      ' wParam 1 tells the dialog that lParam is a path string rather than an item ID list.
      Case BFFM_INITIALIZED
        'List will contain the initial selected folder.
        'Message them with the value to prevent crashing
        SendMessage(hWnd, BFFM_SETSELECTION, 1, m_CurrentDirectory)
      ' On a selection change, lp holds the item ID list of the new folder; the path is shown as
      ' status text only when SHGetPathFromIDList reports 1.
      Case BFFM_SELCHANGED
        Dim tPath As String = Space(MAX_PATH)
        ret = SHGetPathFromIDList(lp, tPath)
        If ret = 1 Then SendMessage(hWnd, BFFM_SETSTATUSTEXT, 0, tPath)
    End Select

    Return 0
  End Function

  Public Shared Function BrowseForFolder(ByRef owner As Object, _
                            ByRef Title As String, _
                            ByRef StartDir As String) As String
    'Visual Basic wrapper for the SHBrowseForFolder API
    Dim bi As BrowseInfo
    Dim pidl As Integer
    Dim selectedFolder As String
    Dim lTitle As String

    '-------------------------------( Initialise code )------------
    m_CurrentDirectory = StartDir & Microsoft.VisualBasic.Chr(0)

    lTitle = Title
    '-------------------------------( Browse for folder )------------
    bi.hWndOwner = owner.Handle.ToInt32()
    bi.lpszTitle = lTitle
    bi.ulFlags = BIF_RETURNONLYFSDIRS

    bi.lpfnCallback = GetAddressofFunction(AddressOf BrowseCallbackProc)
    'store callback function's address 

    pidl = SHBrowseForFolder(bi)
    ' pidl is 0 when the user cancels, and the method then returns an empty string.
    If pidl Then
      selectedFolder = Space(MAX_PATH)
      SHGetPathFromIDList(pidl, selectedFolder)
      ' The shell allocates the ID list, and it is released here once the path has been read.
      System.Runtime.InteropServices.Marshal.FreeCoTaskMem(New IntPtr(pidl))
      ' Keeps only the text before the first null character, so "C:\Data" followed by nulls and
      ' padding becomes "C:\Data".
      selectedFolder = Left(selectedFolder, InStr(selectedFolder, Microsoft.VisualBasic.Chr(0)) - 1)
      Return selectedFolder
    Else : Return ""
    End If
  End Function

  Private Declare Function GetTempPath Lib "kernel32.dll" Alias "GetTempPathA" _
            (ByVal nBufferLength As Integer, _
            ByVal lpBuffer As String) As Integer

  Public Shared Function GetTempDirectory() As String
    ' Return the local tempory directory path
    Dim r As Integer
    ' GetTempPath returns the number of characters copied, and Left cuts the 255-character buffer
    ' to that length; a result of 0 gives an empty string.
    Dim tString As String = Space(255)
    r = GetTempPath(255, tString)
    tString = Left(tString, r)
    Return tString
  End Function

  ''' <summary>
  ''' Turns forward slashes into backslashes, collapses repeated backslashes and, for folders, adds
  ''' a trailing one, so "C:/a//b" as a folder becomes "C:\a\b\".
  ''' </summary>
  Private Shared Function TidyFileName( _
      ByVal Filename As String, ByVal IsFolder As Boolean) As String
    ' Convert / to \, strip \\ to \
    Dim tString As String = Filename.Replace("/", "\")
    ' Keep UNC
    Dim s As Integer = 1
    ' For a UNC path the scan starts at the third character, so the leading pair survives.
    If tString.StartsWith("\\") Then s = 3
    ' Each pass halves runs of backslashes, so four in a row need two passes to reach one.
    Do While InStr(s, tString, "\\") <> 0
      tString = Left(tString, s - 1) & Mid(tString, s).Replace("\\", "\")
    Loop
    If IsFolder Then
      If Not tString.EndsWith("\") Then tString &= "\"
    End If
    Return tString
  End Function

  Public Shared Function GetTemporaryFilename(ByVal Extension As String) As String
    ' Return the path to a file that is not currently in use in the
    ' local temporary directory.
    Dim tDirectory As String = GetTempDirectory()
    Dim tFilepath As String
    Randomize()

    If Extension <> "" Then
      If Not Extension.StartsWith(".") Then Extension = "." & Extension
    End If

    ' The temp directory path ends in a backslash, so this join leaves a doubled one that
    ' TidyFileName collapses.
    tFilepath = tDirectory & "\TMP" & _
                Format(Rnd() * 99999, "10000") & Extension
    ' Draws new random names until one does not exist; the file itself is not created here.
    Do While File.Exists(tFilepath)
      tFilepath = tDirectory & "\TMP" & _
                  Format(Rnd() * 99999, "10000") & Extension
    Loop
    tFilepath = TidyFileName(tFilepath, False)
    Return tFilepath
  End Function

End Class
