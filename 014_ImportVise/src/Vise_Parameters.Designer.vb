<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Vise_Parameters
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Vise_Parameters))
        Me.Allow_Reverse = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Jaws_Y_Offset = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Vise_Y_Offset_Text = New System.Windows.Forms.Label()
        Me.Is_AutoCentering = New System.Windows.Forms.CheckBox()
        Me.Vise_Center_Offset = New System.Windows.Forms.TextBox()
        Me.Reverse_Jaw_Offset_Text = New System.Windows.Forms.Label()
        Me.Alternative_Jaw_Y_Offset = New System.Windows.Forms.TextBox()
        Me.Remove_Solids = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Allow_Reverse
        '
        Me.Allow_Reverse.AutoSize = True
        Me.Allow_Reverse.Checked = True
        Me.Allow_Reverse.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Allow_Reverse.Location = New System.Drawing.Point(12, 84)
        Me.Allow_Reverse.Name = "Allow_Reverse"
        Me.Allow_Reverse.Size = New System.Drawing.Size(285, 17)
        Me.Allow_Reverse.TabIndex = 0
        Me.Allow_Reverse.Text = "Activate alternative holding/hold from inside for chucks"
        Me.Allow_Reverse.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(168, 161)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(85, 24)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(259, 161)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(85, 24)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Jaws_Y_Offset
        '
        Me.Jaws_Y_Offset.Location = New System.Drawing.Point(140, 9)
        Me.Jaws_Y_Offset.Name = "Jaws_Y_Offset"
        Me.Jaws_Y_Offset.Size = New System.Drawing.Size(82, 20)
        Me.Jaws_Y_Offset.TabIndex = 3
        Me.Jaws_Y_Offset.Text = "0.098"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "First jaws Y offset"
        '
        'Vise_Y_Offset_Text
        '
        Me.Vise_Y_Offset_Text.AutoSize = True
        Me.Vise_Y_Offset_Text.Location = New System.Drawing.Point(22, 133)
        Me.Vise_Y_Offset_Text.Name = "Vise_Y_Offset_Text"
        Me.Vise_Y_Offset_Text.Size = New System.Drawing.Size(99, 13)
        Me.Vise_Y_Offset_Text.TabIndex = 5
        Me.Vise_Y_Offset_Text.Text = "Vise center Y offset"
        '
        'Is_AutoCentering
        '
        Me.Is_AutoCentering.AutoSize = True
        Me.Is_AutoCentering.Checked = True
        Me.Is_AutoCentering.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Is_AutoCentering.Location = New System.Drawing.Point(12, 62)
        Me.Is_AutoCentering.Name = "Is_AutoCentering"
        Me.Is_AutoCentering.Size = New System.Drawing.Size(117, 17)
        Me.Is_AutoCentering.TabIndex = 6
        Me.Is_AutoCentering.Text = "Auto-centering vise"
        Me.Is_AutoCentering.UseVisualStyleBackColor = True
        '
        'Vise_Center_Offset
        '
        Me.Vise_Center_Offset.Location = New System.Drawing.Point(140, 129)
        Me.Vise_Center_Offset.Name = "Vise_Center_Offset"
        Me.Vise_Center_Offset.Size = New System.Drawing.Size(82, 20)
        Me.Vise_Center_Offset.TabIndex = 7
        Me.Vise_Center_Offset.Text = "-0.5509"
        '
        'Reverse_Jaw_Offset_Text
        '
        Me.Reverse_Jaw_Offset_Text.AutoSize = True
        Me.Reverse_Jaw_Offset_Text.Location = New System.Drawing.Point(10, 39)
        Me.Reverse_Jaw_Offset_Text.Name = "Reverse_Jaw_Offset_Text"
        Me.Reverse_Jaw_Offset_Text.Size = New System.Drawing.Size(120, 13)
        Me.Reverse_Jaw_Offset_Text.TabIndex = 9
        Me.Reverse_Jaw_Offset_Text.Text = "Alternative jaws Y offset"
        '
        'Alternative_Jaw_Y_Offset
        '
        Me.Alternative_Jaw_Y_Offset.Location = New System.Drawing.Point(140, 35)
        Me.Alternative_Jaw_Y_Offset.Name = "Alternative_Jaw_Y_Offset"
        Me.Alternative_Jaw_Y_Offset.Size = New System.Drawing.Size(82, 20)
        Me.Alternative_Jaw_Y_Offset.TabIndex = 8
        Me.Alternative_Jaw_Y_Offset.Text = "0.098"
        '
        'Remove_Solids
        '
        Me.Remove_Solids.AutoSize = True
        Me.Remove_Solids.Location = New System.Drawing.Point(25, 107)
        Me.Remove_Solids.Name = "Remove_Solids"
        Me.Remove_Solids.Size = New System.Drawing.Size(95, 17)
        Me.Remove_Solids.TabIndex = 10
        Me.Remove_Solids.Text = "Remove solids"
        Me.Remove_Solids.UseVisualStyleBackColor = True
        '
        'Vise_Parameters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(353, 200)
        Me.Controls.Add(Me.Remove_Solids)
        Me.Controls.Add(Me.Reverse_Jaw_Offset_Text)
        Me.Controls.Add(Me.Alternative_Jaw_Y_Offset)
        Me.Controls.Add(Me.Vise_Center_Offset)
        Me.Controls.Add(Me.Is_AutoCentering)
        Me.Controls.Add(Me.Vise_Y_Offset_Text)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Jaws_Y_Offset)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Allow_Reverse)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Vise_Parameters"
        Me.Text = "Vise Parameters"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Allow_Reverse As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Jaws_Y_Offset As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Vise_Y_Offset_Text As System.Windows.Forms.Label
    Friend WithEvents Is_AutoCentering As System.Windows.Forms.CheckBox
    Friend WithEvents Vise_Center_Offset As System.Windows.Forms.TextBox
    Friend WithEvents Reverse_Jaw_Offset_Text As System.Windows.Forms.Label
    Friend WithEvents Alternative_Jaw_Y_Offset As System.Windows.Forms.TextBox
    Friend WithEvents Remove_Solids As System.Windows.Forms.CheckBox
End Class
