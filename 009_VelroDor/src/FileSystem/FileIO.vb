' Captures files as serializable name-and-bytes objects and later writes them back to disk, and
' also builds random paths in the system temp folder. A FileDataCollection is filled either from
' every file directly inside one folder or from an explicit list of paths, and each FileData reads
' its whole file into memory at construction. ReCreateInFolder or RecreateFile then hand each
' FileData a target location, and its Create method writes the stored bytes there.
Imports System.IO
Imports VelroDor.My

Namespace FileSystem
Public Class FileIO
  <Serializable()> Public Class FileDataCollection
    Public FileList() As FileData

    ''' <summary>
    ''' Only files directly inside Folder are taken, because GetFiles is not recursive, so
    ''' subfolders and their contents are left out.
    ''' </summary>
    Public Sub New(ByVal Folder As String)
      ' Create the file list
      ReDim FileList(-1)
      ReDim FileList(-1)

      ' Obtain the list of files
      Dim AllFiles() As String = System.IO.Directory.GetFiles(Folder)

      ' Set the array length
      ReDim FileList(AllFiles.Length - 1)

      ' Add the files
      For i As Integer = 0 To FileList.Length - 1
        FileList(i) = New FileData(AllFiles(i))
      Next
    End Sub

    ''' <summary>
    ''' Calling this with no arguments gives Files a length of 0, so the ReDim leaves an empty
    ''' FileList.
    ''' </summary>
    Public Sub New(ByVal ParamArray Files() As String)
      ' Create the file list
      ReDim FileList(-1)

      ReDim FileList(Files.Length - 1)

      ' Add the files
      For i As Integer = 0 To Files.Length - 1
        FileList(i) = New FileData(Files(i))
      Next
    End Sub

    Public Sub ReCreateInFolder(ByVal Folder As String)
      If My.Computer.FileSystem.DirectoryExists(Folder) Then
        ' Refusing an existing folder means this method never overwrites earlier output, but a
        ' write that fails partway leaves the new folder partly filled.
        Throw New System.Exception("The folder already exists.")
      End If

      My.Computer.FileSystem.CreateDirectory(Folder)
      For i As Integer = 0 To FileList.Length - 1
        FileList(i).Create(Folder)
      Next
    End Sub

    Public Sub RecreateFile(ByVal Index As Integer, ByVal Filename As String)
      ' A relative Filename is resolved against the current directory first, then split into a
      ' folder and a name so the stored name is replaced; an Index outside FileList throws.
      FileList(Index).Create(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(Filename)), System.IO.Path.GetFileName(Filename))
    End Sub

    <Serializable()> Public Class FileData
      ' Class just used to send the required information
      Public Filename As String
      Public Data() As Byte

      Public Sub New(ByVal file As String)
        ' Create the object and populate the data
        Dim fileStream As FileStream = Nothing
        Dim reader As BinaryReader = Nothing

        Try
          ' Copy the file to a byte array
          Dim fileInfo As FileInfo = New FileInfo(file)
          fileStream = fileInfo.OpenRead()
          reader = New BinaryReader(fileStream)
          ' The conversion to Integer raises an OverflowException for files longer than
          ' Integer.MaxValue bytes.
          Data = reader.ReadBytes(CType(fileStream.Length, Integer))

          ' Assign the filename to the object
          Filename = My.Computer.FileSystem.GetName(file)
        Catch ex As Exception
          ' Rethrowing keeps the original stack trace, while Finally still closes both the reader
          ' and the stream.
          Throw
        Finally
          If Not reader Is Nothing Then
            reader.Close()
            reader = Nothing
          End If
          If Not fileStream Is Nothing Then
            fileStream.Close()
            fileStream.Dispose()
            fileStream = Nothing
          End If
        End Try
      End Sub

      Public Sub Create(ByVal Folder As String, Optional ByVal OverrideFilename As String = "")
        Dim fileStream As FileStream = Nothing
        Dim writer As BinaryWriter = Nothing

        Try
          ' Create the array in the new folder
          If OverrideFilename = "" Then
            ' The stored name must be a bare file name, so the write stays inside Folder; an
            ' OverrideFilename is combined with Folder as given, without this check.
            If String.IsNullOrEmpty(Filename) OrElse Filename = "." OrElse Filename = ".." _
               OrElse System.IO.Path.GetFileName(Filename) <> Filename Then
              Throw New System.Exception("The file name is not valid.")
            End If
            Dim fileInfo As FileInfo = New FileInfo(My.Computer.FileSystem.CombinePath(Folder, Filename))
            ' FileMode.Create truncates any existing file with that name before the bytes are
            ' written.
            fileStream = fileInfo.Open(FileMode.Create, FileAccess.Write)
          Else
            Dim fileInfo As FileInfo = New FileInfo(My.Computer.FileSystem.CombinePath(Folder, OverrideFilename))
            fileStream = fileInfo.Open(FileMode.Create, FileAccess.Write)
          End If
          writer = New BinaryWriter(fileStream)
          writer.Write(Data)
        Catch ex As Exception
          Throw
        Finally
          If Not writer Is Nothing Then
            writer.Close()
            writer = Nothing
          End If
          If Not fileStream Is Nothing Then
            fileStream.Close()
            fileStream.Dispose()
            fileStream = Nothing
          End If
        End Try
      End Sub
    End Class
  End Class

#Region "FileIO to retrieve filenames"
  Public Shared Function GetTempFile(ByVal Extension As String) As String
    ' Return a random temporary file path
    Dim tempFolder As String = System.IO.Path.GetTempPath
    Dim tempFile As String

    ' For example, "txt" becomes ".txt".
    If Extension.StartsWith(".") = False Then
      Extension = "." + Extension
    End If

    Randomize()
    Do
      ' Rnd returns a value in [0, 1), so the number lies in [10000, 19999); for example, 0.25
      ' gives 12499.75, which is formatted as "12500".
      tempFile = tempFolder + "\TMP" & (10000 + Rnd() * 9999).ToString("00000") & Extension
    Loop While (System.IO.File.Exists(tempFile) = True) ' Just in case

    ' Only existence is checked; no file is created, so the name is not reserved.
    Return tempFile
  End Function

  Public Shared Function GetTempFolder() As String
    ' Return a temporary folder path
    Dim tempFolder As String = System.IO.Path.GetTempPath
    Dim tempFile As String

    Randomize()
    Do
      ' The loop keeps drawing until it finds a path with no folder; the folder itself is not
      ' created.
      tempFile = tempFolder + "\TMP" & (10000 + Rnd() * 9999).ToString("00000")
    Loop While (System.IO.Directory.Exists(tempFile) = True) 'Just in case

    Return tempFile
  End Function
#End Region

End Class
End Namespace
