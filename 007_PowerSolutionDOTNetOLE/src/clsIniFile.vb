''' <summary>
''' Reads and writes single INI values through the ANSI profile API, turning typed .NET values into
''' text and back. Writes use a culture-independent form: reals have a '.' decimal point and no
''' grouping, dates are day/month/year, and booleans are True or False. Reads choose how to parse
''' from the type of the default value passed in, and return that default on any failure. The
''' regional decimal separator is looked up once and cached for both directions.
''' </summary>
Public Class clsIniFile

  ' Helper class for reading and writing Windows INI files

  Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" _
              (ByVal lpApplicationName As String, _
              ByVal lpKeyName As String, _
              ByVal lpString As String, _
              ByVal lpFileName As String) As Integer

  Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" _
              (ByVal lpApplicationName As String, _
              ByVal lpKeyName As String, _
              ByVal lpDefault As String, _
              ByVal lpReturnedString As String, _
              ByVal nSize As Integer, _
              ByVal lpFileName As String) As Integer

  Private Declare Function GetPrivateProfileInt Lib "kernel32.dll" Alias "GetPrivateProfileIntA" _
              (ByVal lpApplicationName As String, _
              ByVal lpKeyName As String, _
              ByVal nDefault As Long, _
              ByVal lpFileName As String) As Integer

  ''' <summary>
  ''' Decimal separator of the current culture, set on first use by CheckSeparator and not refreshed
  ''' afterwards.
  ''' </summary>
  Private Shared mSep As String

  Private Shared Sub CheckSeparator()
    ' Fix the regional decimal separator
    If mSep Is Nothing Then
      Dim tNumberFormat As System.Globalization.NumberFormatInfo = CType(System.Globalization.NumberFormatInfo.CurrentInfo.Clone, System.Globalization.NumberFormatInfo)
      mSep = tNumberFormat.NumberDecimalSeparator
    End If
  End Sub

  Private Shared Function RealToStandardString(ByVal Value As Double) As String
    ' Convert a double to a string with no thousand separators
    Return RealToStandardString(Value, 6)
  End Function

  ''' <summary>
  ''' Formats with up to NumDP decimals and no grouping, then swaps the regional separator for '.';
  ''' 2.5 in a comma-decimal culture gives "2,5" and then "2.5".
  ''' </summary>
  Private Shared Function RealToStandardString(ByVal Value As Double, ByVal NumDP As Integer) As String
    ' Convert a double to a string with no thousand separators
    CheckSeparator()
    Dim tFmt As String = New String("#"c, NumDP)
    Dim tString As String = Value.ToString("0." & tFmt)
    tString = tString.Replace(mSep, ".")
    If Right(tString, 1) = "." Then
      tString = Left(tString, Len(tString) - 1)
    End If
    Return tString
  End Function

  ''' <summary>
  ''' Drops commas as thousand separators, then puts the regional separator in place of '.', so
  ''' "1,234.5" becomes "1234,5" in a comma-decimal culture before CDbl parses it.
  ''' </summary>
  Private Shared Function ConvertUKStringToRegionalReal(ByVal Value As String) As Double
    ' Convert a UK real record to the regional one
    CheckSeparator()
    ' Remove "," and "." replace with mSep
    Dim tString As String = Value.Replace(",", "")
    tString = tString.Replace(".", mSep)
    Return CDbl(tString)
  End Function

  ''' <summary>
  ''' Writes only String, Double, Single, Integer, Long, Boolean and Date values; any other type
  ''' returns False without touching the file.
  ''' </summary>
  Public Shared Function WriteIniValue( _
      ByVal Filename As String, _
      ByVal Group As String, _
      ByVal Key As String, _
      ByVal Value As Object) As Boolean
    ' Return true for success, false for failure

    Dim Res As Integer
    Dim tString As String

    Try
      If TypeOf Value Is String Then
        tString = CStr(Value)
      ElseIf TypeOf Value Is Double Or TypeOf Value Is Single Then
        tString = RealToStandardString(CDbl(Value))
      ElseIf TypeOf Value Is Integer Or TypeOf Value Is Long Then
        tString = CLng(Value).ToString
      ElseIf TypeOf Value Is Boolean Then
        Dim tBoolean As Boolean = CBool(Value)
        If tBoolean Then
          tString = "True"
        Else
          tString = "False"
        End If
      ElseIf TypeOf Value Is Date Then
        Dim tDate As Date = CDate(Value)
        ' Written without padding, so day 5 of month 3 is stored as "5/3/" followed by the year,
        ' the form GetIniValue splits.
        tString = tDate.Day.ToString & "/" & tDate.Month.ToString & "/" & tDate.Year.ToString
      Else
        Return False
      End If

      ' If the conversion or the API call throws, Res stays 0 and the method returns False.
      Res = WritePrivateProfileString(Group, Key, tString, Filename)
    Catch
    End Try

    ' The result reflects whether the write succeeded and the file exists afterwards.
    Return Res <> 0 AndAlso System.IO.File.Exists(Filename)
  End Function

  ''' <summary>
  ''' DefaultValue is both the fallback and the type selector: a missing file, an absent or empty
  ''' key, a failed parse or an unsupported type all return it unchanged.
  ''' </summary>
  Public Shared Function GetIniValue( _
      ByVal Filename As String, _
      ByVal Group As String, _
      ByVal Key As String, _
      ByVal DefaultValue As Object) As Object
    Dim Res As Integer
    Dim tString As String
    Dim tDateBits() As String
    Dim tDate As Date

    Try
      If Not System.IO.File.Exists(Filename) Then Throw New Exception("Not found")

      tString = Space(255)
      ' Returns the number of characters copied, or 0 when the key is absent or empty; longer
      ' values are truncated to fit the 255-character buffer.
      Res = GetPrivateProfileString(Group, Key, "", tString, 255, Filename)
      If Res = 0 Then Throw New Exception("Not found")
      tString = Left(tString, Res)

      If TypeOf DefaultValue Is String Then
        Return tString
      ElseIf TypeOf DefaultValue Is Double Or TypeOf DefaultValue Is Single Then
        Return ConvertUKStringToRegionalReal(tString)
      ElseIf TypeOf DefaultValue Is Integer Or TypeOf DefaultValue Is Long Then
        ' Val reads the leading number ("12abc" gives 12) and Int rounds it down, so the boxed
        ' result is a Double, not an Integer.
        Return Int(Val(tString))
      ElseIf TypeOf DefaultValue Is Boolean Then
        If tString.ToLower.Equals("true") Then
          Return True
        Else
          Return False
        End If
      ElseIf TypeOf DefaultValue Is Date Then
        tDateBits = tString.Split(CChar("/"c))
        If tDateBits.Length <> 3 Then Throw New Exception("Invalid date")
        ' The date is rebuilt by adding months and days to 1 January of the year, so an
        ' out-of-range day rolls over: day 31 of month 2 lands 30 days after 1 February, in March.
        tDate = CDate("01/01/" & tDateBits(2))
        tDate = tDate.AddMonths(CInt(tDateBits(1)) - 1)
        tDate = tDate.AddDays(CInt(tDateBits(0)) - 1)
        Return tDate
      Else
        Throw New Exception("Not found")
      End If
    Catch ex As Exception
      Return DefaultValue
    End Try
  End Function

End Class
