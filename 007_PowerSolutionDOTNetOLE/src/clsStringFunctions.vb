Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Public Class clsStringFunctions
    Public Shared Function ParseTokenisedString(ByVal Command As String, ByVal ParamArray Parameters() As Object) As String
        Dim NewString, FollowingText As String

        Command = Command.Replace("%I", "%i")
        Command = Command.Replace("%D", "%d")

        If Command.IndexOf("%i") = -1 And Command.IndexOf("%d") = -1 Then
            'No tokens present
            ParseTokenisedString = Command
            Exit Function
        Else
            Dim ParameterIndex As Integer = 0
            ' Each step reads a two-character window, so the loop stops one short of the end
            ' and the last characters are copied by the branches below.
            For Letter As Integer = 0 To Command.Length - 2
                FollowingText = Command.Substring(Letter, 2)
                If FollowingText = "%i" Then
                    'Copy in the next parameter
                    Dim StringToInsert As String
                    ' A missing parameter (index past the end) or one that cannot convert
                    ' leaves the token text in place, and the check after the loop then
                    ' throws.
                    Try
                        StringToInsert = CType(Parameters(ParameterIndex), Integer).ToString
                    Catch e As Exception
                        'The item is not an integer
                        StringToInsert = "%i"
                    End Try
                    NewString &= StringToInsert
                    ParameterIndex = ParameterIndex + 1
                    ' Skip the token's second character; if that lands on the final window,
                    ' its trailing character would otherwise never be copied.
                    Letter = Letter + 1
                    If Letter = Command.Length - 2 Then
                        'Copy in the last letter after the token
                        NewString &= Command.Substring(Letter + 1, 1)
                    End If
                ElseIf FollowingText = "%d" Then
                    Dim StringToInsert As String
                    Try
                        Dim Value As Double = CType(Parameters(ParameterIndex), Double)
                        ' Up to six decimals with trailing zeros dropped, always with a point:
                        ' 2.0 gives "2", 1.23456789 gives "1.234568".
                        StringToInsert = Value.ToString("0.######", System.Globalization.CultureInfo.InvariantCulture)        'Default format to 6 dp
                    Catch e As Exception
                        'The item is not a double
                        StringToInsert = "%i"
                    End Try
                    NewString &= StringToInsert
                    ParameterIndex = ParameterIndex + 1
                    Letter = Letter + 1
                    If Letter = Command.Length - 2 Then
                        'Copy in the last letter after the token
                        NewString &= Command.Substring(Letter + 1, 1)
                    End If
                Else
                    ' Before the final window only one character is copied; the final window
                    ' copies both, since the loop ends there.
                    If Letter < Command.Length - 2 Then
                        'Copy in the next letter
                        NewString &= Command.Substring(Letter, 1)
                    Else        'It's the last letter so we've finished
                        NewString &= FollowingText
                    End If
                End If
            Next
        End If

        ' Extra parameters are ignored; only leftover tokens are an error.
        If NewString.IndexOf("%i") <> -1 Or NewString.IndexOf("%d") <> -1 Then
            Throw New Exception("The parameter list is too short for the tokened string")
        End If

        ParseTokenisedString = NewString
    End Function
End Class
