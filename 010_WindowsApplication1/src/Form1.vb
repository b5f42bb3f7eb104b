Imports FeatureCAM
Imports PowerSolutionDOTNetOLE

' The main form: the text height that Module1 reads, and one button for each of Module1's jobs.
Public Class Form1

    ''' <summary>
    ''' Set only by the Connect button and read by the Pattern and Turning handlers, which have no
    ''' FeatureCAM connection until Connect has run.
    ''' </summary>
    Private FeatureCAM_App As FeatureCAM.Application

    Private Sub Btn_Connect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_Connect.Click
        Dim PowerSHAPE_Running As Boolean = clsPowerSHAPEOLE.Connect()
        ' GetObject with no path attaches to the FeatureCAM instance already running and raises an
        ' error if there is none.
        FeatureCAM_App = GetObject(, "FeatureCAM.Application")
        Lbl_Result.Text = "PowerSHAPE: " & IIf(PowerSHAPE_Running, "connected", "not running") & vbCrLf & _
            "FeatureCAM: " & FeatureCAM_App.ActiveDocument.Name
        ' Only the buttons that drive PowerSHAPE depend on its connection; Pattern and Turning
        ' need FeatureCAM alone.
        Btn_Nesting.Enabled = PowerSHAPE_Running
        Btn_Positions.Enabled = PowerSHAPE_Running
        Btn_PartName.Enabled = PowerSHAPE_Running
        Btn_Pattern.Enabled = True
        Btn_Turning.Enabled = True
    End Sub

    Private Sub Btn_Nesting_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_Nesting.Click
        Extract_Nesting_Result()
        Lbl_Result.Text = "Sheet usage: " & Sheets_Usage(1)
    End Sub

    Private Sub Btn_Positions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_Positions.Click
        ' Refresh makes Form2 paint before the extraction below runs on this same thread.
        Form2.Show()
        Form2.Refresh()
        Extract_Parts_Positions()
        Lbl_Result.Text = PartQty & " part(s)"
        ' Rows 0 to PartQty-1 hold one part each, with the name in column 1 and the coordinates in
        ' columns 2 and 3.
        For i As Integer = 0 To PartQty - 1
            Lbl_Result.Text &= vbCrLf & Part_List(i, 1) & " at " & Part_List(i, 2) & ", " & Part_List(i, 3)
        Next
    End Sub

    ' Labels the wireframe of the open model with the model's name.
    Private Sub Btn_PartName_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_PartName.Click
        Dim Part_Name As String = clsPowerSHAPEOLE.Evaluate("MODEL.SELECTED")
        clsPowerSHAPEOLE.Execute("QUICK QUICKSELECTWIRE")
        Write_Part_Name(Part_Name)
        Lbl_Result.Text = "Label '" & Part_Name & "' written; parts reach X " & Parts_Max_X & ", Y " & Parts_Max_Y
    End Sub

    ' A marker circle at each part position whose part has a feature of the same name, then that
    ' feature's point-list pattern through them.
    Private Sub Btn_Pattern_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_Pattern.Click
        Dim Doc As FMDocument = FeatureCAM_App.ActiveDocument
        Dim Markers As Integer
        Lbl_Result.Text = ""
        For Each Feature As FMFeature In Doc.Features
            Markers = 0
            ' PartQty and Part_List come from the Positions extraction, so markers only appear
            ' after that button has run.
            For i As Integer = 0 To PartQty - 1
                If Part_List(i, 1) = Feature.Name Then
                    ' Marker names count from 1, so a matching part in row 2 of feature "Hole"
                    ' gets "Hole_3".
                    Create_Curve(Doc, CDbl(Part_List(i, 2)), CDbl(Part_List(i, 3)), CDbl(Part_List(i, 4)), Feature.Name & "_" & (i + 1))
                    Markers = Markers + 1
                End If
            Next
            If Markers > 0 Then Create_Point_List_Pattern(Doc, Feature)
            Lbl_Result.Text &= Feature.Name & ": " & Markers & " point(s)" & vbCrLf
        Next
        ' Each feature appends a line even with zero points, so the text stays empty only when
        ' there are no features.
        If Lbl_Result.Text = "" Then Lbl_Result.Text = "The FeatureCAM document has no features."
    End Sub

    Private Sub Btn_Turning_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_Turning.Click
        ' Val reads the leading number, so "12.5mm" gives 12.5 and non-numeric text gives 0.
        Import_Turning_Doc(FeatureCAM_App.ActiveDocument, FeatureCAM_App.ActiveDocument, Val(Txt_height.Text))
        Lbl_Result.Text = "Turning document " & FeatureCAM_App.ActiveDocument.Name & " activated."
    End Sub

End Class
