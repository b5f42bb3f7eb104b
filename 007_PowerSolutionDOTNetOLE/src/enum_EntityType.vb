''' <summary>
''' Codes entity kinds as 1 to 11, so a default zero names none.
''' </summary>
Public Enum enum_EntityType
    Surface = 1
    Curve = 2
    CompCurve = 3
    Line = 4
    Arc = 5
    Workplane = 6
    Solid = 7
    Point = 8
    Pcurve = 9
    Text = 10
    Symbol = 11
End Enum
