' Sample rule: reports the document it runs on and marks its name as checked.
Dim name As String = ThisDocument.DisplayName
Console.WriteLine("Rule: the document is " & name & " (" & name.Length & " characters)")
ThisDocument.DisplayName = name & " (checked)"
