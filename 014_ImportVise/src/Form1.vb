Imports System
Imports System.Drawing.Color
Imports System.Math
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    REM =======================================================================================
    REM == Support functions Start
    REM =======================================================================================
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        End
    End Sub

    ' The running hosts found on start; Nothing when a host does not run.
    Private FeatureCAM_App, PowerMILL_App As Object

    Private Function Vises_File() As String
        Return IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "Vises.ini")
    End Function

    Private Function Running_Host(ByVal ProgId As String) As Object
        Try
            Return GetObject(, ProgId)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills the vise list from the sections of Vises.ini (choosing the first vise reads its
    ''' defaults) and finds the running hosts; when both run, Form2 asks which one to import into.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Row As String
        FileOpen(1, Vises_File(), OpenMode.Input)
        Do While Not EOF(1)
            Row = LineInput(1)
            If Mid(Row, 1, 1) = "[" Then Vises_Names.Items.Add(Mid(Row, 2, Len(Row) - 2))
        Loop
        FileClose(1)
        If Vises_Names.Items.Count > 0 Then Vises_Names.SelectedIndex = 0
        FeatureCAM_App = Running_Host("FeatureCAM.Application")
        PowerMILL_App = Running_Host("PMILL.Document")
        If FeatureCAM_App IsNot Nothing And PowerMILL_App IsNot Nothing Then
            Form2.ShowDialog()
        Else
            Import_Into_FeatureCAM = FeatureCAM_App IsNot Nothing
            Import_Into_PowerMILL = PowerMILL_App IsNot Nothing
        End If
    End Sub

    ''' <summary>
    ''' Reads the chosen vise's section of Vises.ini into the defaults (the keys say Y_Offset where
    ''' the variables say Jaw_Y_Offset); alternative holding is offered only where the vise allows it.
    ''' </summary>
    Private Sub Vises_Names_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Vises_Names.SelectedIndexChanged
        Dim Key() As String
        Dim Flag As Boolean = False
        FileOpen(1, Vises_File(), OpenMode.Input)
        Do While Not EOF(1)
            Key = Split(LineInput(1), "=", 2)
            If Mid(Key(0), 1, 1) = "[" Then
                Flag = Key(0) = "[" & Vises_Names.SelectedItem & "]"
            ElseIf Flag And Key.Length = 2 Then
                Select Case Key(0)
                    Case "Standard_Y_Offset" : Standard_Jaw_Y_Offset_def = Key(1)
                    Case "Alternative_Y_Offset" : Alternative_Jaw_Y_Offset_def = Key(1)
                    Case "Is_Autocentering" : Is_Autocentering_def = Key(1) = "1"
                    Case "Allow_Reverse" : Allow_Reverse_def = Key(1) = "1"
                    Case "Vise_Center_Offset" : Vise_Center_Offset_def = Key(1)
                    Case "Remove_Solids" : Remove_Solids_def = Key(1) = "1"
                End Select
            End If
        Loop
        FileClose(1)
        If Not Allow_Reverse_def Then Alternative_Holding.Checked = False
        Alternative_Holding.Enabled = Allow_Reverse_def
    End Sub

    Private Sub Add_Para_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Add_Para.CheckedChanged
        Para_Dims.Enabled = Add_Para.Checked
        Para_Width.Enabled = Add_Para.Checked
        Para_Length.Enabled = Add_Para.Checked
        Para_Thickness.Enabled = Add_Para.Checked
        Para_Metric.Enabled = Add_Para.Checked
        Para_Save.Enabled = Add_Para.Checked
    End Sub

    ''' <summary>
    ''' Alternative holding shows the jaw types where the parallels' dimensions stand; the import
    ''' then uses the alternative jaw offset and the vise centre offset.
    ''' </summary>
    Private Sub Alternative_Holding_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Alternative_Holding.CheckedChanged
        Jaw_Type.Visible = Alternative_Holding.Checked
        Jaw_Type.Enabled = Alternative_Holding.Checked
        Jaw_Type_text.Visible = Alternative_Holding.Checked
        Para_Dims.Visible = Not Alternative_Holding.Checked
        Para_Dims_Text.Visible = Not Alternative_Holding.Checked
    End Sub

    Private Sub Preview_Box_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Preview_Box.Click
        Vise_Parameters.ShowDialog()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        MsgBox("Choose the vise, where the part sits in it (left, center or right end, plus the X offset), " & _
               "the direction the part lies along and how much of it the jaws hold, then Import. " & _
               "Click the preview to edit the vise's parameters.", MsgBoxStyle.Information, "Import Vise Help")
    End Sub

    Private Sub WhatsNewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WhatsNewToolStripMenuItem.Click
        MsgBox("Import Vise " & My.Application.Info.Version.ToString() & ": vises into FeatureCAM or PowerMILL, " & _
               "parallels, alternative holding, vise parameters kept in Vises.ini.", MsgBoxStyle.Information, "Whats New")
    End Sub

    ''' <summary>
    ''' Places the chosen vise (and the parallels) against the stock of the chosen host. The vise
    ''' model (Vises\name.stl beside the program: X along the jaws, Z=0 at the top of the jaws, the
    ''' first jaw's face at Y = the jaw offset, Y=0 the centre of a self-centering vise) is turned so
    ''' its jaws run along the part, moved to the part's left end, centre or right end plus the X
    ''' offset, with the jaw's face on the part's side (the centre on the part's centre) and the
    ''' top of the jaws the held amount above the part's bottom, written to the temp folder and
    ''' imported. Alternative holding adds the vise centre offset to the alternative jaw offset.
    ''' Parallels (L along the jaws, W wide, T high) stand under the part against both jaws.
    ''' </summary>
    Private Sub Import_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Import.Click
        Dim X0, Y0, Z0, X1, Y1, Z1 As Double
        Dim Size As String = ""
        Dim Values As New List(Of Double)
        If Import_Into_FeatureCAM Then
            FeatureCAM_App.ActiveDocument.Stock.BoundingBox(X0, Y0, Z0, X1, Y1, Z1)
        ElseIf Import_Into_PowerMILL Then
            PowerMILL_App.DoCommandEx("SIZE BLOCK", Size)
            For Each Word As String In Size.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf})
                If IsNumeric(Word) Then Values.Add(Val(Word))
            Next
            If Values.Count < 6 Then MsgBox("PowerMILL has no block.") : Exit Sub
            X0 = Values(0) : X1 = Values(1) : Y0 = Values(2) : Y1 = Values(3) : Z0 = Values(4) : Z1 = Values(5)
        Else
            MsgBox("Start FeatureCAM or PowerMILL first.")
            Exit Sub
        End If
        ' C and S turn the vise's frame into the host's: the jaws run along the chosen direction.
        Dim C As Double = 1, S As Double = 0
        If Align_Y_pos.Checked Then C = 0 : S = 1
        If Align_X_neg.Checked Then C = -1 : S = 0
        If Align_Y_neg.Checked Then C = 0 : S = -1
        ' The stock's extents in the vise's frame.
        Dim LX0 As Double = Min(C * X0, C * X1) + Min(S * Y0, S * Y1), LX1 As Double = Max(C * X0, C * X1) + Max(S * Y0, S * Y1)
        Dim LY0 As Double = Min(-S * X0, -S * X1) + Min(C * Y0, C * Y1), LY1 As Double = Max(-S * X0, -S * X1) + Max(C * Y0, C * Y1)
        Dim Folder As String = IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "Vises")
        Dim Model As String = IO.Path.Combine(Folder, Vises_Names.Text & ".stl")
        ' A and B: the vise's ends along its jaws.
        Dim A As Double = Double.MaxValue, B As Double = -Double.MaxValue
        For Each Row As String In IO.File.ReadAllLines(Model)
            If Split(Trim(Row))(0) = "vertex" Then A = Min(A, Val(Split(Trim(Row))(1))) : B = Max(B, Val(Split(Trim(Row))(1)))
        Next
        Dim OX As Double = (LX0 + LX1 - A - B) / 2
        If Part_Position.Text = "Left" Then OX = LX0 - A
        If Part_Position.Text = "Right" Then OX = LX1 - B
        OX = OX + Val(DecaX.Text)
        Dim Offset As Double = Val(Standard_Jaw_Y_Offset_def)
        If Alternative_Holding.Checked Then Offset = Val(Alternative_Jaw_Y_Offset_def) + Val(Vise_Center_Offset_def)
        Dim OY As Double = LY0 - Offset
        If Is_Autocentering_def Then OY = (LY0 + LY1) / 2 - Offset
        Dim Files As New List(Of String)
        Files.Add(Place_Model(Model, Vises_Names.Text, 1, 1, 1, OX, OY, Z0 + Val(Z_Holding.Text), C, S))
        If Add_Para.Checked Then
            Dim Unit As Double = 1
            If Para_Metric.Checked Then Unit = 1 / 25.4
            Dim W As Double = Val(Para_Width.Text) * Unit, L As Double = Val(Para_Length.Text) * Unit, T As Double = Val(Para_Thickness.Text) * Unit
            Files.Add(Place_Model(IO.Path.Combine(Folder, "Parallel.stl"), "Parallel 1", L, W, T, OX + (A + B - L) / 2, LY0, Z0 - T, C, S))
            Files.Add(Place_Model(IO.Path.Combine(Folder, "Parallel.stl"), "Parallel 2", L, W, T, OX + (A + B - L) / 2, LY1 - W, Z0 - T, C, S))
        End If
        For Each File As String In Files
            If Import_Into_FeatureCAM Then
                FeatureCAM_App.ActiveDocument.Solids.Add(File)
            Else
                PowerMILL_App.DoCommand("IMPORT MODEL '" & File & "'")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the model's triangles to Name.stl in the temp folder, each point scaled, moved by
    ''' (OX, OY, OZ) and turned by (C, S) about Z; returns the file written.
    ''' </summary>
    Private Function Place_Model(ByVal Source As String, ByVal Name As String, ByVal SX As Double, ByVal SY As Double, ByVal SZ As Double, _
                                 ByVal OX As Double, ByVal OY As Double, ByVal OZ As Double, ByVal C As Double, ByVal S As Double) As String
        Dim Target As String = IO.Path.Combine(IO.Path.GetTempPath(), Name & ".stl")
        Dim Rows As New List(Of String)
        Dim P() As String
        Dim X, Y As Double
        For Each Row As String In IO.File.ReadAllLines(Source)
            P = Split(Trim(Row))
            If P(0) = "vertex" Then
                X = OX + SX * Val(P(1)) : Y = OY + SY * Val(P(2))
                Row = "vertex " & Number(C * X - S * Y) & " " & Number(S * X + C * Y) & " " & Number(OZ + SZ * Val(P(3)))
            ElseIf P(0) = "facet" Then
                Row = "facet normal " & Number(C * Val(P(2)) - S * Val(P(3))) & " " & Number(S * Val(P(2)) + C * Val(P(3))) & " " & P(4)
            End If
            Rows.Add(Row)
        Next
        IO.File.WriteAllLines(Target, Rows)
        Return Target
    End Function

    Private Function Number(ByVal Value As Double) As String
        Return Value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
REM =======================================================================================
REM == Support functions End
REM =======================================================================================
