''' <summary>
''' Records which import target the user picked by setting one of two flags declared outside this
''' class, then closes the form; the second button quits the program instead.
''' </summary>
Public Class Form2

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' With neither option checked, no flag is set but the form still closes.
        If Fcam_Button.Checked = True Then
            Import_Into_FeatureCAM = True
        ElseIf Pmill_Button.Checked = True Then
            Import_Into_PowerMILL = True
        End If

        Me.Close()
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Fcam_Button.Checked = True
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Pmill_Button.Checked = True
    End Sub

    ''' <summary>
    ''' End stops the whole application at once, not just this form.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        End
    End Sub
End Class
