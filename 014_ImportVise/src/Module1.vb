''' <summary>
''' Values shared with this dialog: read on load, replaced on OK.
''' </summary>
Module Module1
    Public Standard_Jaw_Y_Offset_def As String
    Public Alternative_Jaw_Y_Offset_def As String
    Public Is_Autocentering_def, Allow_Reverse_def As Boolean
    Public Vise_Center_Offset_def As String
    Public Remove_Solids_def As Boolean
    ' The host the vise goes into: set on start, or by Form2 when both hosts run.
    Public Import_Into_FeatureCAM, Import_Into_PowerMILL As Boolean
End Module
