''' <summary>
''' Codes three object lists as 1 to 3, leaving zero unnamed.
''' </summary>
Public Enum enum_ObjectList
    Selection = 1
    Created = 2
    Updated = 3
End Enum
