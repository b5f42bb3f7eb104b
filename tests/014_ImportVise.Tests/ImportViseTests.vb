Imports System.Linq
Imports Import_Vise.My

' Form1 and Vise_Parameters as the program runs them: the default instances, with Vises.ini and the
' models put beside the running program (the test host) for each test and taken away after it.
Public Class ImportViseTests
    Implements IDisposable

    ''' <summary>
    ''' StartupPath is the test host's folder, where the program looks for Vises.ini and the models.
    ''' </summary>
    Private ReadOnly Here As String = System.Windows.Forms.Application.StartupPath
    Private ReadOnly Ini As String = Path.Combine(Here, "Vises.ini")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a freshly copied ini and model
    ''' folder, overwriting leftovers. Dispose removes them again.
    ''' </summary>
    Public Sub New()
        File.Copy("Vises.ini", Ini, True)
        My.Computer.FileSystem.CopyDirectory("Vises", Path.Combine(Here, "Vises"), True)
    End Sub

    ' The host Form2's question is answered with when both hosts run.
    Private Choice As String = "FeatureCAM"

    ''' <summary>
    ''' The Idle handler is attached only while Form1 is shown, so any Form2 that appears during
    ''' that time is answered automatically. Forms shown later in the test are left alone.
    ''' </summary>
    Private Function Main_Form() As Form1
        AddHandler System.Windows.Forms.Application.Idle, AddressOf Answer_Form2
        MyProject.Forms.Form1.Show()
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf Answer_Form2
        Return MyProject.Forms.Form1
    End Function

    ''' <summary>
    ''' Idle can fire before Form2 is visible, so those calls do nothing. With the default choice
    ''' the Form2 selection is left unchanged. Button1 then confirms the answer.
    ''' </summary>
    Private Sub Answer_Form2(ByVal sender As Object, ByVal e As EventArgs)
        If Not MyProject.Forms.Form2.Visible Then Return
        If Choice = "PowerMILL" Then MyProject.Forms.Form2.Pmill_Button.Checked = True
        MyProject.Forms.Form2.Button1.PerformClick()
    End Sub

    ''' <summary>
    ''' Clearing the default instances makes the next test's forms load afresh. Resetting both
    ''' import flags stops a host choice from carrying over to the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        MyProject.Forms.Form1 = Nothing
        MyProject.Forms.Form2 = Nothing
        Import_Into_FeatureCAM = False
        Import_Into_PowerMILL = False
        File.Delete(Ini)
        Directory.Delete(Path.Combine(Here, "Vises"), True)
    End Sub

    <Fact>
    Public Sub I1_Start_lists_the_vises_and_reads_the_first_ones_defaults()
        ' Loading Form1 fills the list and reads the first vise's defaults into globals, as text.
        Dim F = Main_Form()
        Assert.Equal({"Vise 6in", "Self-centering vise 4in"}, F.Vises_Names.Items.Cast(Of String)())
        Assert.Equal("Vise 6in", F.Vises_Names.Text)
        Assert.Equal("0.098", Standard_Jaw_Y_Offset_def)
        Assert.Equal("-0.5509", Vise_Center_Offset_def)
        Assert.False(Is_Autocentering_def)
        Assert.True(F.Alternative_Holding.Enabled)
    End Sub

    ' The extents of an STL file: min X, Y, Z, max X, Y, Z.
    Private Function Bounds(ByVal Stl As String) As Double()
        ' Mins start at MaxValue and maxes at MinValue, so the first vertex sets all six. Only
        ' lines whose first space-separated token is "vertex" count. Rounding to 6 places lets the
        ' arrays be compared exactly.
        Dim B() As Double = {Double.MaxValue, Double.MaxValue, Double.MaxValue, Double.MinValue, Double.MinValue, Double.MinValue}
        For Each Row In File.ReadAllLines(Stl).Select(Function(R) R.Split(" "c)).Where(Function(R) R(0) = "vertex")
            For I = 0 To 2
                B(I) = Math.Min(B(I), Val(Row(I + 1))) : B(I + 3) = Math.Max(B(I + 3), Val(Row(I + 1)))
            Next
        Next
        Return B.Select(Function(V) Math.Round(V, 6)).ToArray()
    End Function

    <Fact>
    Public Sub I2_Import_places_the_vise_and_parallels_against_FeatureCAMs_stock()
        ' The stock is 4 by 2 by 1 at the origin. MakeRunning lets Form1 find this application,
        ' and the Finally block clears it so later tests do not.
        Dim App As New FeatureCAM.StandInApplication()
        App.Document.StockBox.Box = {0, 0, 0, 4, 2, 1}
        App.MakeRunning()
        Try
            Dim F = Main_Form()
            F.Add_Para.Checked = True
            F.Z_Holding.Text = "0.25"
            F.Import.PerformClick()
            Assert.Equal(3, App.Document.SolidFiles.Count)
            ' The vise comes first, then one parallel per stock Y edge. The parallels span Y 0 to
            ' 0.125 and 1.875 to 2, with their tops at Z 0 and bottoms at -0.5. The vise top lies
            ' at Z_Holding, 0.25.
            Assert.Equal({-1, -2.5, -4.25, 5, 8.902, 0.25}, Bounds(App.Document.SolidFiles(0)))
            Assert.Equal({-1, 0, -0.5, 5, 0.125, 0}, Bounds(App.Document.SolidFiles(1)))
            Assert.Equal({-1, 1.875, -0.5, 5, 2, 0}, Bounds(App.Document.SolidFiles(2)))
            F.Vises_Names.SelectedIndex = 1   ' self-centering: on the stock's centre, the jaws' top as high
            F.Import.PerformClick()
            ' Here X 0 to 4 matches the stock, and Y -3.5 to 5.5 centres on the stock's Y centre
            ' of 1.
            Assert.Equal({0, -3.5, -2.25, 4, 5.5, 0.25}, Bounds(App.Document.SolidFiles(3)))
        Finally
            AppDomain.CurrentDomain.SetData("FeatureCAM.Application", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub I2_Import_along_Y_places_the_vise_on_PowerMILLs_block()
        ' Choice is set before Main_Form so the Form2 answer picks PowerMILL. The block is 2 by 4
        ' by 1.
        Dim PowerMILL = RunningObjects.GetObject(, "PMILL.Document")
        PowerMILL.DoCommand("EDIT BLOCK LIMITS 0 0 0 2 4 1")
        Choice = "PowerMILL"
        Dim F = Main_Form()
        F.Align_Y_pos.Checked = True
        F.Import.PerformClick()
        Dim Size As String = ""
        ' DoCommandEx fills Size through its reference argument.
        PowerMILL.DoCommandEx("SIZE MODEL 'Vise 6in'", Size)
        Assert.Equal("Size of MODEL" & vbCrLf & "Min: -6.902 -1 -4.5" & vbCrLf & "Max: 4.5 5 0" & vbCrLf, Size)
    End Sub

    <Fact>
    Public Sub I3_Parameters_OK_rewrites_only_the_chosen_vises_section()
        Dim F = Main_Form()
        ' The parameters form edits whichever vise is selected at the time it opens.
        F.Vises_Names.SelectedIndex = 1
        ' A line holding a comma and quotes stays whole.
        File.AppendAllText(Ini, "Jaws=soft, ""aluminium""" & vbLf)
        ' The snapshot is taken after the appended line, so the comparison proves that line is
        ' kept unchanged.
        Dim Before = File.ReadAllLines(Ini)
        Dim P As New Vise_Parameters()
        P.Show()
        Assert.Equal("0.25", P.Alternative_Jaw_Y_Offset.Text)
        P.Jaws_Y_Offset.Text = "0.5"
        P.Allow_Reverse.Checked = True
        P.Button1.PerformClick()
        Dim After = File.ReadAllLines(Ini)
        ' Only the two edited entries of the chosen vise's section may differ; every other line
        ' must match the snapshot.
        Before(8) = "Standard_Y_Offset=0.5"
        Before(11) = "Allow_Reverse=1"
        Assert.Equal(Before, After)
        Assert.True(F.Alternative_Holding.Enabled)
    End Sub

    <Fact>
    Public Sub I4_Parallels_alternative_holding_and_vise_change()
        Dim F = Main_Form()
        F.Add_Para.Checked = True
        ' Checking Add_Para enables the parallel size fields, and unchecking it disables them
        ' again.
        Assert.True(F.Para_Width.Enabled And F.Para_Thickness.Enabled And F.Para_Metric.Enabled)
        F.Add_Para.Checked = False
        Assert.False(F.Para_Length.Enabled)
        F.Alternative_Holding.Checked = True
        ' Alternative holding swaps the parallel dimensions for the jaw type.
        Assert.True(F.Jaw_Type.Visible)
        Assert.False(F.Para_Dims.Visible)
        ' A self-centering vise unchecks and disables Alternative_Holding, which stays enabled for
        ' the first vise.
        F.Vises_Names.SelectedIndex = 1
        Assert.True(Is_Autocentering_def)
        Assert.False(F.Alternative_Holding.Checked Or F.Alternative_Holding.Enabled)
    End Sub
End Class
