<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Vises_Names = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Part_Position_Text = New System.Windows.Forms.Label()
        Me.Part_Position = New System.Windows.Forms.ComboBox()
        Me.DecaX = New System.Windows.Forms.TextBox()
        Me.DecaX_Text = New System.Windows.Forms.Label()
        Me.Jaws_Position_Text = New System.Windows.Forms.Label()
        Me.Jaws_Position = New System.Windows.Forms.ComboBox()
        Me.Add_Para = New System.Windows.Forms.CheckBox()
        Me.Para_Dims_Text = New System.Windows.Forms.Label()
        Me.Para_Dims = New System.Windows.Forms.ComboBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Import = New System.Windows.Forms.Button()
        Me.Z_Holding_Text = New System.Windows.Forms.Label()
        Me.Z_Holding = New System.Windows.Forms.TextBox()
        Me.Alternative_Holding = New System.Windows.Forms.CheckBox()
        Me.Align_X_pos = New System.Windows.Forms.RadioButton()
        Me.Align_Y_pos = New System.Windows.Forms.RadioButton()
        Me.Align_Z_pos = New System.Windows.Forms.RadioButton()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WhatsNewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Jaw_Type = New System.Windows.Forms.ComboBox()
        Me.Jaw_Type_text = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Preview_Box = New System.Windows.Forms.PictureBox()
        Me.Para_Width = New System.Windows.Forms.TextBox()
        Me.Para_Length = New System.Windows.Forms.TextBox()
        Me.Para_Thickness = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Para_Save = New System.Windows.Forms.CheckBox()
        Me.Para_Metric = New System.Windows.Forms.CheckBox()
        Me.Align_Y_neg = New System.Windows.Forms.RadioButton()
        Me.Align_X_neg = New System.Windows.Forms.RadioButton()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.Preview_Box, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Vises_Names
        '
        Me.Vises_Names.FormattingEnabled = True
        Me.Vises_Names.Location = New System.Drawing.Point(146, 24)
        Me.Vises_Names.Name = "Vises_Names"
        Me.Vises_Names.Size = New System.Drawing.Size(188, 21)
        Me.Vises_Names.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Vise:"
        '
        'Part_Position_Text
        '
        Me.Part_Position_Text.AutoSize = True
        Me.Part_Position_Text.Location = New System.Drawing.Point(10, 56)
        Me.Part_Position_Text.Name = "Part_Position_Text"
        Me.Part_Position_Text.Size = New System.Drawing.Size(101, 13)
        Me.Part_Position_Text.TabIndex = 2
        Me.Part_Position_Text.Text = "Part position in vise:"
        '
        'Part_Position
        '
        Me.Part_Position.FormattingEnabled = True
        Me.Part_Position.Items.AddRange(New Object() {"Left", "Center", "Right"})
        Me.Part_Position.Location = New System.Drawing.Point(146, 50)
        Me.Part_Position.Name = "Part_Position"
        Me.Part_Position.Size = New System.Drawing.Size(188, 21)
        Me.Part_Position.TabIndex = 3
        Me.Part_Position.Text = "Center"
        '
        'DecaX
        '
        Me.DecaX.Location = New System.Drawing.Point(146, 122)
        Me.DecaX.Name = "DecaX"
        Me.DecaX.Size = New System.Drawing.Size(64, 20)
        Me.DecaX.TabIndex = 4
        Me.DecaX.Text = "0.0"
        '
        'DecaX_Text
        '
        Me.DecaX_Text.AutoSize = True
        Me.DecaX_Text.Location = New System.Drawing.Point(10, 126)
        Me.DecaX_Text.Name = "DecaX_Text"
        Me.DecaX_Text.Size = New System.Drawing.Size(108, 13)
        Me.DecaX_Text.TabIndex = 5
        Me.DecaX_Text.Text = "X offset from position:"
        '
        'Jaws_Position_Text
        '
        Me.Jaws_Position_Text.AutoSize = True
        Me.Jaws_Position_Text.Location = New System.Drawing.Point(10, 178)
        Me.Jaws_Position_Text.Name = "Jaws_Position_Text"
        Me.Jaws_Position_Text.Size = New System.Drawing.Size(73, 13)
        Me.Jaws_Position_Text.TabIndex = 6
        Me.Jaws_Position_Text.Text = "Jaws position:"
        '
        'Jaws_Position
        '
        Me.Jaws_Position.FormattingEnabled = True
        Me.Jaws_Position.Location = New System.Drawing.Point(146, 172)
        Me.Jaws_Position.Name = "Jaws_Position"
        Me.Jaws_Position.Size = New System.Drawing.Size(188, 21)
        Me.Jaws_Position.TabIndex = 7
        Me.Jaws_Position.Text = "Stock"
        '
        'Add_Para
        '
        Me.Add_Para.AutoSize = True
        Me.Add_Para.Location = New System.Drawing.Point(26, 223)
        Me.Add_Para.Name = "Add_Para"
        Me.Add_Para.Size = New System.Drawing.Size(86, 17)
        Me.Add_Para.TabIndex = 9
        Me.Add_Para.Text = "Add parallels"
        Me.Add_Para.UseVisualStyleBackColor = True
        '
        'Para_Dims_Text
        '
        Me.Para_Dims_Text.AutoSize = True
        Me.Para_Dims_Text.Location = New System.Drawing.Point(24, 249)
        Me.Para_Dims_Text.Name = "Para_Dims_Text"
        Me.Para_Dims_Text.Size = New System.Drawing.Size(104, 13)
        Me.Para_Dims_Text.TabIndex = 10
        Me.Para_Dims_Text.Text = "Parallels dimensions:"
        '
        'Para_Dims
        '
        Me.Para_Dims.Enabled = False
        Me.Para_Dims.FormattingEnabled = True
        Me.Para_Dims.Location = New System.Drawing.Point(146, 243)
        Me.Para_Dims.Name = "Para_Dims"
        Me.Para_Dims.Size = New System.Drawing.Size(188, 21)
        Me.Para_Dims.TabIndex = 11
        Me.Para_Dims.Text = "W0.125 L6.0 T0.500"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(482, 280)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(85, 24)
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "Cancel"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Import
        '
        Me.Import.Location = New System.Drawing.Point(391, 280)
        Me.Import.Name = "Import"
        Me.Import.Size = New System.Drawing.Size(85, 24)
        Me.Import.TabIndex = 13
        Me.Import.Text = "Import"
        Me.Import.UseVisualStyleBackColor = True
        '
        'Z_Holding_Text
        '
        Me.Z_Holding_Text.AutoSize = True
        Me.Z_Holding_Text.Location = New System.Drawing.Point(10, 152)
        Me.Z_Holding_Text.Name = "Z_Holding_Text"
        Me.Z_Holding_Text.Size = New System.Drawing.Size(102, 13)
        Me.Z_Holding_Text.TabIndex = 15
        Me.Z_Holding_Text.Text = "Amount of part held:"
        '
        'Z_Holding
        '
        Me.Z_Holding.Location = New System.Drawing.Point(146, 148)
        Me.Z_Holding.Name = "Z_Holding"
        Me.Z_Holding.Size = New System.Drawing.Size(64, 20)
        Me.Z_Holding.TabIndex = 16
        Me.Z_Holding.Text = "0.0"
        '
        'Alternative_Holding
        '
        Me.Alternative_Holding.AutoSize = True
        Me.Alternative_Holding.Enabled = False
        Me.Alternative_Holding.Location = New System.Drawing.Point(26, 201)
        Me.Alternative_Holding.Margin = New System.Windows.Forms.Padding(2)
        Me.Alternative_Holding.Name = "Alternative_Holding"
        Me.Alternative_Holding.Size = New System.Drawing.Size(113, 17)
        Me.Alternative_Holding.TabIndex = 17
        Me.Alternative_Holding.Text = "Alternative holding"
        Me.Alternative_Holding.UseVisualStyleBackColor = True
        '
        'Align_X_pos
        '
        Me.Align_X_pos.AutoSize = True
        Me.Align_X_pos.Checked = True
        Me.Align_X_pos.Location = New System.Drawing.Point(146, 79)
        Me.Align_X_pos.Name = "Align_X_pos"
        Me.Align_X_pos.Size = New System.Drawing.Size(38, 17)
        Me.Align_X_pos.TabIndex = 18
        Me.Align_X_pos.TabStop = True
        Me.Align_X_pos.Text = "X+"
        Me.Align_X_pos.UseVisualStyleBackColor = True
        '
        'Align_Y_pos
        '
        Me.Align_Y_pos.AutoSize = True
        Me.Align_Y_pos.Location = New System.Drawing.Point(199, 79)
        Me.Align_Y_pos.Name = "Align_Y_pos"
        Me.Align_Y_pos.Size = New System.Drawing.Size(38, 17)
        Me.Align_Y_pos.TabIndex = 19
        Me.Align_Y_pos.Text = "Y+"
        Me.Align_Y_pos.UseVisualStyleBackColor = True
        '
        'Align_Z_pos
        '
        Me.Align_Z_pos.AutoSize = True
        Me.Align_Z_pos.Enabled = False
        Me.Align_Z_pos.Location = New System.Drawing.Point(253, 79)
        Me.Align_Z_pos.Name = "Align_Z_pos"
        Me.Align_Z_pos.Size = New System.Drawing.Size(38, 17)
        Me.Align_Z_pos.TabIndex = 20
        Me.Align_Z_pos.Text = "Z+"
        Me.Align_Z_pos.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(674, 24)
        Me.MenuStrip1.TabIndex = 21
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WhatsNewToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'WhatsNewToolStripMenuItem
        '
        Me.WhatsNewToolStripMenuItem.Name = "WhatsNewToolStripMenuItem"
        Me.WhatsNewToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.WhatsNewToolStripMenuItem.Text = "Whats New"
        '
        'Jaw_Type
        '
        Me.Jaw_Type.Enabled = False
        Me.Jaw_Type.FormattingEnabled = True
        Me.Jaw_Type.Items.AddRange(New Object() {"Hard Jaw 1", "Hard Jaw 2", "Soft Jaw 1"})
        Me.Jaw_Type.Location = New System.Drawing.Point(146, 243)
        Me.Jaw_Type.Name = "Jaw_Type"
        Me.Jaw_Type.Size = New System.Drawing.Size(188, 21)
        Me.Jaw_Type.TabIndex = 22
        Me.Jaw_Type.Text = "Hard Jaw 1"
        Me.Jaw_Type.Visible = False
        '
        'Jaw_Type_text
        '
        Me.Jaw_Type_text.AutoSize = True
        Me.Jaw_Type_text.Location = New System.Drawing.Point(24, 249)
        Me.Jaw_Type_text.Name = "Jaw_Type_text"
        Me.Jaw_Type_text.Size = New System.Drawing.Size(62, 13)
        Me.Jaw_Type_text.TabIndex = 23
        Me.Jaw_Type_text.Text = "Jaws types:"
        Me.Jaw_Type_text.Visible = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(572, 280)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(85, 24)
        Me.Button2.TabIndex = 39
        Me.Button2.Text = "Help"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 82)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 40
        Me.Label2.Text = "Part along:"
        '
        'Preview_Box
        '
        Me.Preview_Box.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Preview_Box.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Preview_Box.Image = CType(resources.GetObject("Preview_Box.Image"), System.Drawing.Image)
        Me.Preview_Box.InitialImage = CType(resources.GetObject("Preview_Box.InitialImage"), System.Drawing.Image)
        Me.Preview_Box.Location = New System.Drawing.Point(370, 30)
        Me.Preview_Box.Name = "Preview_Box"
        Me.Preview_Box.Size = New System.Drawing.Size(288, 214)
        Me.Preview_Box.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Preview_Box.TabIndex = 14
        Me.Preview_Box.TabStop = False
        '
        'Para_Width
        '
        Me.Para_Width.Enabled = False
        Me.Para_Width.Location = New System.Drawing.Point(69, 272)
        Me.Para_Width.Margin = New System.Windows.Forms.Padding(2)
        Me.Para_Width.Name = "Para_Width"
        Me.Para_Width.Size = New System.Drawing.Size(48, 20)
        Me.Para_Width.TabIndex = 41
        Me.Para_Width.Text = "0.125"
        '
        'Para_Length
        '
        Me.Para_Length.Enabled = False
        Me.Para_Length.Location = New System.Drawing.Point(152, 272)
        Me.Para_Length.Margin = New System.Windows.Forms.Padding(2)
        Me.Para_Length.Name = "Para_Length"
        Me.Para_Length.Size = New System.Drawing.Size(48, 20)
        Me.Para_Length.TabIndex = 42
        Me.Para_Length.Text = "6.0"
        '
        'Para_Thickness
        '
        Me.Para_Thickness.Enabled = False
        Me.Para_Thickness.Location = New System.Drawing.Point(229, 272)
        Me.Para_Thickness.Margin = New System.Windows.Forms.Padding(2)
        Me.Para_Thickness.Name = "Para_Thickness"
        Me.Para_Thickness.Size = New System.Drawing.Size(48, 20)
        Me.Para_Thickness.TabIndex = 43
        Me.Para_Thickness.Text = "0.500"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(52, 275)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(18, 13)
        Me.Label3.TabIndex = 44
        Me.Label3.Text = "W"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(138, 275)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(13, 13)
        Me.Label4.TabIndex = 45
        Me.Label4.Text = "L"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(215, 275)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(14, 13)
        Me.Label5.TabIndex = 46
        Me.Label5.Text = "T"
        '
        'Para_Save
        '
        Me.Para_Save.AutoSize = True
        Me.Para_Save.Enabled = False
        Me.Para_Save.Location = New System.Drawing.Point(54, 298)
        Me.Para_Save.Margin = New System.Windows.Forms.Padding(2)
        Me.Para_Save.Name = "Para_Save"
        Me.Para_Save.Size = New System.Drawing.Size(93, 17)
        Me.Para_Save.TabIndex = 47
        Me.Para_Save.Text = "Save to library"
        Me.Para_Save.UseVisualStyleBackColor = True
        '
        'Para_Metric
        '
        Me.Para_Metric.AutoSize = True
        Me.Para_Metric.Enabled = False
        Me.Para_Metric.Location = New System.Drawing.Point(284, 272)
        Me.Para_Metric.Margin = New System.Windows.Forms.Padding(2)
        Me.Para_Metric.Name = "Para_Metric"
        Me.Para_Metric.Size = New System.Drawing.Size(55, 17)
        Me.Para_Metric.TabIndex = 48
        Me.Para_Metric.Text = "Metric"
        Me.Para_Metric.UseVisualStyleBackColor = True
        '
        'Align_Y_neg
        '
        Me.Align_Y_neg.AutoSize = True
        Me.Align_Y_neg.Location = New System.Drawing.Point(199, 99)
        Me.Align_Y_neg.Name = "Align_Y_neg"
        Me.Align_Y_neg.Size = New System.Drawing.Size(35, 17)
        Me.Align_Y_neg.TabIndex = 50
        Me.Align_Y_neg.Text = "Y-"
        Me.Align_Y_neg.UseVisualStyleBackColor = True
        '
        'Align_X_neg
        '
        Me.Align_X_neg.AutoSize = True
        Me.Align_X_neg.Location = New System.Drawing.Point(146, 99)
        Me.Align_X_neg.Name = "Align_X_neg"
        Me.Align_X_neg.Size = New System.Drawing.Size(35, 17)
        Me.Align_X_neg.TabIndex = 49
        Me.Align_X_neg.Text = "X-"
        Me.Align_X_neg.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(674, 319)
        Me.Controls.Add(Me.Align_Y_neg)
        Me.Controls.Add(Me.Align_X_neg)
        Me.Controls.Add(Me.Para_Metric)
        Me.Controls.Add(Me.Para_Save)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Para_Thickness)
        Me.Controls.Add(Me.Para_Length)
        Me.Controls.Add(Me.Para_Width)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Jaw_Type_text)
        Me.Controls.Add(Me.Align_Z_pos)
        Me.Controls.Add(Me.Align_Y_pos)
        Me.Controls.Add(Me.Align_X_pos)
        Me.Controls.Add(Me.Alternative_Holding)
        Me.Controls.Add(Me.Z_Holding)
        Me.Controls.Add(Me.Z_Holding_Text)
        Me.Controls.Add(Me.Preview_Box)
        Me.Controls.Add(Me.Import)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Para_Dims)
        Me.Controls.Add(Me.Para_Dims_Text)
        Me.Controls.Add(Me.Add_Para)
        Me.Controls.Add(Me.Jaws_Position)
        Me.Controls.Add(Me.Jaws_Position_Text)
        Me.Controls.Add(Me.DecaX_Text)
        Me.Controls.Add(Me.DecaX)
        Me.Controls.Add(Me.Part_Position)
        Me.Controls.Add(Me.Part_Position_Text)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Vises_Names)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.Jaw_Type)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Import Vise"
        Me.TopMost = True
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.Preview_Box, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Part_Position_Text As System.Windows.Forms.Label
    Friend WithEvents Part_Position As System.Windows.Forms.ComboBox
    Friend WithEvents DecaX As System.Windows.Forms.TextBox
    Friend WithEvents DecaX_Text As System.Windows.Forms.Label
    Friend WithEvents Jaws_Position_Text As System.Windows.Forms.Label
    Friend WithEvents Jaws_Position As System.Windows.Forms.ComboBox
    Friend WithEvents Add_Para As System.Windows.Forms.CheckBox
    Friend WithEvents Para_Dims_Text As System.Windows.Forms.Label
    Friend WithEvents Para_Dims As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Import As System.Windows.Forms.Button
    Friend WithEvents Preview_Box As System.Windows.Forms.PictureBox
    Friend WithEvents Z_Holding_Text As System.Windows.Forms.Label
    Friend WithEvents Z_Holding As System.Windows.Forms.TextBox
    Public WithEvents Vises_Names As System.Windows.Forms.ComboBox
    Friend WithEvents Alternative_Holding As System.Windows.Forms.CheckBox
    Friend WithEvents Align_X_pos As System.Windows.Forms.RadioButton
    Friend WithEvents Align_Y_pos As System.Windows.Forms.RadioButton
    Friend WithEvents Align_Z_pos As System.Windows.Forms.RadioButton
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WhatsNewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Jaw_Type As System.Windows.Forms.ComboBox
    Friend WithEvents Jaw_Type_text As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Para_Width As System.Windows.Forms.TextBox
    Friend WithEvents Para_Length As System.Windows.Forms.TextBox
    Friend WithEvents Para_Thickness As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Para_Save As System.Windows.Forms.CheckBox
    Friend WithEvents Para_Metric As System.Windows.Forms.CheckBox
    Friend WithEvents Align_Y_neg As System.Windows.Forms.RadioButton
    Friend WithEvents Align_X_neg As System.Windows.Forms.RadioButton
End Class
