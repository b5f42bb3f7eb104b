' Sample rule: reports the document it runs on and marks its name as checked.
Dim name As String = ThisDocument.DisplayName
Console.WriteLine("Rule: the document is " & name & " (" & name.Length & " characters)")
Console.WriteLine("Rule: ThisDoc's file name is " & ThisDoc.get_FileName(True) & " in " & ThisDoc.Path)
ThisDocument.DisplayName = name & " (checked)"
