' The wait form, shown while the part positions are read (Extract_Parts_Positions hides it).
Public Class Form2
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Dim Label1 As New System.Windows.Forms.Label()
        Label1.Text = "Reading the part positions, please wait..."
        Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Controls.Add(Label1)
        Me.ClientSize = New System.Drawing.Size(300, 80)
        Me.Text = "Please wait"
    End Sub

End Class
