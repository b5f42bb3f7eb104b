''' <summary>
''' Two enums: window-state bit flags (1, 2, 4, 8) and millimetre or inch units.
''' </summary>
Public Class clsGlobalEnumerations

  Public Enum enum_WindowStateType
    psNormalise = 1
    psMaximise = 2
    psMinimise = 4
    psForeground = 8
  End Enum

  Public Enum enum_UnitsType
    psMM = 0
    psINCH = 1
  End Enum

End Class
