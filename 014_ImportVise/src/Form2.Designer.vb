<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form2))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Fcam_Button = New System.Windows.Forms.RadioButton()
        Me.Pmill_Button = New System.Windows.Forms.RadioButton()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.Label1.Location = New System.Drawing.Point(10, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(345, 39)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "FeatureCAM and PowerMILL are running at the same time. Which software would you l" & _
    "ike to import the vise to?"
        '
        'Fcam_Button
        '
        Me.Fcam_Button.AutoSize = True
        Me.Fcam_Button.Checked = True
        Me.Fcam_Button.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.Fcam_Button.Image = CType(resources.GetObject("Fcam_Button.Image"), System.Drawing.Image)
        Me.Fcam_Button.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Fcam_Button.Location = New System.Drawing.Point(13, 54)
        Me.Fcam_Button.Name = "Fcam_Button"
        Me.Fcam_Button.Size = New System.Drawing.Size(102, 85)
        Me.Fcam_Button.TabIndex = 2
        Me.Fcam_Button.TabStop = True
        Me.Fcam_Button.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Fcam_Button.UseVisualStyleBackColor = True
        '
        'Pmill_Button
        '
        Me.Pmill_Button.AutoSize = True
        Me.Pmill_Button.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.Pmill_Button.Image = CType(resources.GetObject("Pmill_Button.Image"), System.Drawing.Image)
        Me.Pmill_Button.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Pmill_Button.Location = New System.Drawing.Point(176, 54)
        Me.Pmill_Button.Name = "Pmill_Button"
        Me.Pmill_Button.Size = New System.Drawing.Size(100, 83)
        Me.Pmill_Button.TabIndex = 3
        Me.Pmill_Button.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Pmill_Button.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(28, 167)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(85, 24)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Ok"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(197, 167)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(85, 24)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(337, 203)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Pmill_Button)
        Me.Controls.Add(Me.Fcam_Button)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form2"
        Me.Text = "Import Vise"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Fcam_Button As System.Windows.Forms.RadioButton
    Friend WithEvents Pmill_Button As System.Windows.Forms.RadioButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
