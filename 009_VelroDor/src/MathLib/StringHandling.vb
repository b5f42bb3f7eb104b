Namespace MathLib
Public Module StringHandling

    ''' <summary>
    ''' Every number that stands as a word of its own (separated by white space) in the text, in
    ''' order, read with "." as the decimal point. Empty when there is none; Nothing for Nothing.
    ''' </summary>
    Public Function FindAllSeperateDoublesInString(ByVal text As String) As Double()
        If text Is Nothing Then Return Nothing
        Dim numbers As New List(Of Double)
        Dim value As Double
        For Each word As String In text.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            If Double.TryParse(word, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value) Then numbers.Add(value)
        Next
        Return numbers.ToArray
    End Function

End Module
End Namespace
