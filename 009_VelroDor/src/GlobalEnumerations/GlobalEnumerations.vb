' Integer-coded enumerations for the three coordinate axes and two length units.
Namespace GlobalEnumerations
Public Enum Axis
    XAxis = 0
    YAxis = 1
    ZAxis = 2
End Enum

Public Enum Units
    MM = 0
    INCHES = 1
End Enum
End Namespace
