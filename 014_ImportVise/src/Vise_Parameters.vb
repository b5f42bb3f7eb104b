''' <summary>
''' Lets the user edit the default vise parameters that are held in Module1's shared fields and
''' saves them to Vises.ini. On load, the controls are filled from those fields. The OK handler
''' (Button1) copies the controls back into the fields and sets whether Form1.Alternative_Holding is
''' available. It then rewrites the section of Vises.ini for the vise named in Form1.Vises_Names,
''' writing through a temporary file that replaces the original. Button2 closes the dialog without
''' saving.
''' </summary>
Public Class Vise_Parameters
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Standard_Jaw_Y_Offset_def = Jaws_Y_Offset.Text
        Alternative_Jaw_Y_Offset_def = Alternative_Jaw_Y_Offset.Text
        ' Assigning CheckState to a Boolean makes Unchecked False, and makes Checked or
        ' Indeterminate True.
        Is_Autocentering_def = Is_AutoCentering.CheckState
        Allow_Reverse_def = Allow_Reverse.CheckState
        Vise_Center_Offset_def = Vise_Center_Offset.Text
        ' If reversing is not allowed, alternative holding is cleared before it is disabled, so
        ' Form1 cannot keep a stale checked choice.
        If Allow_Reverse.Checked = True Then
            Form1.Alternative_Holding.Enabled = True
        Else
            Form1.Alternative_Holding.Checked = False
            Form1.Alternative_Holding.Enabled = False
        End If
        Remove_Solids_def = Remove_Solids.CheckState
        Dim Startup_Path As String
        Dim VisesINIFile As String
        Dim Row As String = ""
        Dim ObjectStream As Object
        Dim Flag As Boolean
        Startup_Path = System.Windows.Forms.Application.StartupPath
        ' Dir with a folder returns the first normal file in it, Dir() with no argument returns
        ' the next one, and an empty string ends the scan.
        VisesINIFile = Dir(Startup_Path & "\", vbNormal)
        ' The True argument overwrites any temp file left from an earlier run.
        ObjectStream = CreateObject("Scripting.FileSystemObject").CreateTextFile(Startup_Path & "\Vises_Temp.ini", True)
        Flag = False
        Do While Not VisesINIFile = ""
            ' Only the first entry named Vises.ini, in any letter case, is processed, then the scan
            ' stops.
            If UCase(VisesINIFile) = "VISES.INI" Then
                FileOpen(1, Startup_Path & "\Vises.ini", OpenMode.Input)
                Do While Not EOF(1)
                    Row = LineInput(1)
                    ' A header must match exactly, brackets included. For example, if
                    ' Vises_Names.Text is "V100", only rows after "[V100]" and before the next "["
                    ' line are rewritten. Every header is copied here, which is why the later
                    ' branches skip rows starting with "[".
                    If Row = "[" & Form1.Vises_Names.Text & "]" Then
                        ObjectStream.WriteLine(Row)
                        Flag = True
                    ElseIf Mid(Row, 1, 1) = "[" Then
                        ObjectStream.WriteLine(Row)
                        Flag = False
                    End If
                    ' Inside the selected section, each recognised key is replaced by its current
                    ' value, with Booleans written as 1 or 0. Rows of other sections and unknown
                    ' keys are copied unchanged.
                    If Flag Then
                        ' Each Mid length equals its key's length including "=". For example,
                        ' "Standard_Y_Offset=12" matches on its first 18 characters and is
                        ' rewritten with the new text.
                        If Mid(Row, 1, 18) = "Standard_Y_Offset=" Then
                            ObjectStream.WriteLine("Standard_Y_Offset=" & Standard_Jaw_Y_Offset_def)
                        ElseIf Mid(Row, 1, 21) = "Alternative_Y_Offset=" Then
                            ObjectStream.WriteLine("Alternative_Y_Offset=" & Alternative_Jaw_Y_Offset_def)
                        ElseIf Mid(Row, 1, 17) = "Is_Autocentering=" Then
                            If Is_Autocentering_def Then
                                ObjectStream.WriteLine("Is_Autocentering=1")
                            Else : ObjectStream.WriteLine("Is_Autocentering=0")
                            End If
                        ElseIf Mid(Row, 1, 14) = "Allow_Reverse=" Then
                            If Allow_Reverse_def Then
                                ObjectStream.WriteLine("Allow_Reverse=1")
                            Else : ObjectStream.WriteLine("Allow_Reverse=0")
                            End If
                        ElseIf Mid(Row, 1, 19) = "Vise_Center_Offset=" Then
                            ObjectStream.WriteLine("Vise_Center_Offset=" & Vise_Center_Offset_def)
                        ElseIf Mid(Row, 1, 14) = "Remove_Solids=" Then
                            If Remove_Solids_def Then
                                ObjectStream.WriteLine("Remove_Solids=1")
                            Else : ObjectStream.WriteLine("Remove_Solids=0")
                            End If
                        ElseIf Mid(Row, 1, 1) <> "[" Then
                            ObjectStream.WriteLine(Row)
                        End If
                    ElseIf Mid(Row, 1, 1) <> "[" Then
                        ObjectStream.WriteLine(Row)
                    End If
                Loop
                FileClose(1)
                ObjectStream.Close()
                Exit Do
            End If
            VisesINIFile = Dir()
        Loop
        ' The original is deleted first so that Rename can give the temp file its name.
        Kill(Startup_Path & "\Vises.ini")
        Rename(Startup_Path & "\Vises_Temp.ini", Startup_Path & "\Vises.ini")
        Me.Close()
    End Sub

    ''' <summary>
    ''' The reverse-jaw offsets and the solid-removal option apply only while reversing is allowed.
    ''' </summary>
    Private Sub Allow_Reverse_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Allow_Reverse.CheckedChanged
        If Allow_Reverse.Checked = True Then
            Vise_Center_Offset.Enabled = True
            Vise_Y_Offset_Text.Enabled = True
            Reverse_Jaw_Offset_Text.Enabled = True
            Alternative_Jaw_Y_Offset.Enabled = True
            Remove_Solids.Enabled = True
        Else
            Vise_Center_Offset.Enabled = False
            Vise_Y_Offset_Text.Enabled = False
            Reverse_Jaw_Offset_Text.Enabled = False
            Alternative_Jaw_Y_Offset.Enabled = False
            Remove_Solids.Enabled = False
        End If
    End Sub

    Private Sub Vise_Parameters_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Jaws_Y_Offset.Text = Standard_Jaw_Y_Offset_def
        Alternative_Jaw_Y_Offset.Text = Alternative_Jaw_Y_Offset_def
        Vise_Center_Offset.Text = Vise_Center_Offset_def
        If Is_Autocentering_def Then
            Is_AutoCentering.Checked = True
        Else : Is_AutoCentering.Checked = False
        End If
        ' Setting Checked to a different value raises Allow_Reverse_CheckedChanged, which updates
        ' the dependent controls' Enabled state.
        If Allow_Reverse_def Then
            Allow_Reverse.Checked = True
        Else : Allow_Reverse.Checked = False
        End If
        If Remove_Solids_def Then
            Remove_Solids.Checked = True
        Else : Remove_Solids.Checked = False
        End If
    End Sub
End Class
