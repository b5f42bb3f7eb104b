<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_height = New System.Windows.Forms.TextBox()
        Me.Btn_Connect = New System.Windows.Forms.Button()
        Me.Btn_Nesting = New System.Windows.Forms.Button()
        Me.Btn_Positions = New System.Windows.Forms.Button()
        Me.Btn_PartName = New System.Windows.Forms.Button()
        Me.Btn_Pattern = New System.Windows.Forms.Button()
        Me.Btn_Turning = New System.Windows.Forms.Button()
        Me.Lbl_Result = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Size = New System.Drawing.Size(80, 20)
        Me.Label1.Text = "Text height"
        Me.Txt_height.Location = New System.Drawing.Point(100, 12)
        Me.Txt_height.Size = New System.Drawing.Size(80, 20)
        Me.Txt_height.Text = "5"
        Me.Btn_Connect.Location = New System.Drawing.Point(12, 45)
        Me.Btn_Connect.Size = New System.Drawing.Size(168, 25)
        Me.Btn_Connect.Text = "Connect"
        Me.Btn_Nesting.Location = New System.Drawing.Point(12, 75)
        Me.Btn_Nesting.Size = New System.Drawing.Size(168, 25)
        Me.Btn_Nesting.Text = "Nesting result"
        Me.Btn_Nesting.Enabled = False
        Me.Btn_Positions.Location = New System.Drawing.Point(12, 105)
        Me.Btn_Positions.Size = New System.Drawing.Size(168, 25)
        Me.Btn_Positions.Text = "Part positions"
        Me.Btn_Positions.Enabled = False
        Me.Btn_PartName.Location = New System.Drawing.Point(12, 135)
        Me.Btn_PartName.Size = New System.Drawing.Size(168, 25)
        Me.Btn_PartName.Text = "Part name"
        Me.Btn_PartName.Enabled = False
        Me.Btn_Pattern.Location = New System.Drawing.Point(12, 165)
        Me.Btn_Pattern.Size = New System.Drawing.Size(168, 25)
        Me.Btn_Pattern.Text = "Point-list pattern"
        Me.Btn_Pattern.Enabled = False
        Me.Btn_Turning.Location = New System.Drawing.Point(12, 195)
        Me.Btn_Turning.Size = New System.Drawing.Size(168, 25)
        Me.Btn_Turning.Text = "Turning import"
        Me.Btn_Turning.Enabled = False
        Me.Lbl_Result.Location = New System.Drawing.Point(190, 45)
        Me.Lbl_Result.Size = New System.Drawing.Size(300, 175)
        Me.ClientSize = New System.Drawing.Size(500, 232)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.Txt_height, Me.Btn_Connect, Me.Btn_Nesting, _
            Me.Btn_Positions, Me.Btn_PartName, Me.Btn_Pattern, Me.Btn_Turning, Me.Lbl_Result})
        Me.Text = "Nesting"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Txt_height As System.Windows.Forms.TextBox
    Friend WithEvents Btn_Connect As System.Windows.Forms.Button
    Friend WithEvents Btn_Nesting As System.Windows.Forms.Button
    Friend WithEvents Btn_Positions As System.Windows.Forms.Button
    Friend WithEvents Btn_PartName As System.Windows.Forms.Button
    Friend WithEvents Btn_Pattern As System.Windows.Forms.Button
    Friend WithEvents Btn_Turning As System.Windows.Forms.Button
    Friend WithEvents Lbl_Result As System.Windows.Forms.Label
End Class
