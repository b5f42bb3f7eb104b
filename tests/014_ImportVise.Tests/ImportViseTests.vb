Imports System.Linq
Imports Import_Vise.My

' Form1 and Vise_Parameters as the program runs them: the default instances, with Vises.ini and the
' models put beside the running program (the test host) for each test and taken away after it.
Public Class ImportViseTests
    Implements IDisposable

    Private ReadOnly Here As String = System.Windows.Forms.Application.StartupPath
    Private ReadOnly Ini As String = Path.Combine(Here, "Vises.ini")

    Public Sub New()
        File.Copy("Vises.ini", Ini, True)
        My.Computer.FileSystem.CopyDirectory("Vises", Path.Combine(Here, "Vises"), True)
    End Sub

    Private Function Main_Form() As Form1
        MyProject.Forms.Form1.Show()
        Return MyProject.Forms.Form1
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        MyProject.Forms.Form1 = Nothing
        File.Delete(Ini)
        Directory.Delete(Path.Combine(Here, "Vises"), True)
    End Sub

    <Fact>
    Public Sub I1_Start_lists_the_vises_and_reads_the_first_ones_defaults()
        Dim F = Main_Form()
        Assert.Equal({"Vise 6in", "Self-centering vise 4in"}, F.Vises_Names.Items.Cast(Of String)())
        Assert.Equal("Vise 6in", F.Vises_Names.Text)
        Assert.Equal("0.098", Standard_Jaw_Y_Offset_def)
        Assert.Equal("-0.5509", Vise_Center_Offset_def)
        Assert.False(Is_Autocentering_def)
        Assert.True(F.Alternative_Holding.Enabled)
    End Sub

    <Fact>
    Public Sub I3_Parameters_OK_rewrites_only_the_chosen_vises_section()
        Dim F = Main_Form()
        F.Vises_Names.SelectedIndex = 1
        Dim Before = File.ReadAllLines(Ini)
        Dim P As New Vise_Parameters()
        P.Show()
        Assert.Equal("0.25", P.Alternative_Jaw_Y_Offset.Text)
        P.Jaws_Y_Offset.Text = "0.5"
        P.Allow_Reverse.Checked = True
        P.Button1.PerformClick()
        Dim After = File.ReadAllLines(Ini)
        Before(8) = "Standard_Y_Offset=0.5"
        Before(11) = "Allow_Reverse=1"
        Assert.Equal(Before, After)
        Assert.True(F.Alternative_Holding.Enabled)
    End Sub

    <Fact>
    Public Sub I4_Parallels_alternative_holding_and_vise_change()
        Dim F = Main_Form()
        F.Add_Para.Checked = True
        Assert.True(F.Para_Width.Enabled And F.Para_Thickness.Enabled And F.Para_Metric.Enabled)
        F.Add_Para.Checked = False
        Assert.False(F.Para_Length.Enabled)
        F.Alternative_Holding.Checked = True
        Assert.True(F.Jaw_Type.Visible)
        Assert.False(F.Para_Dims.Visible)
        F.Vises_Names.SelectedIndex = 1
        Assert.True(Is_Autocentering_def)
        Assert.False(F.Alternative_Holding.Checked Or F.Alternative_Holding.Enabled)
    End Sub
End Class
