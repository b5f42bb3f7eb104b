' Unsafe sample rule: deletes the document's file; the add-in refuses to run it.
System.IO.File.Delete(ThisDocument.FullFileName)
