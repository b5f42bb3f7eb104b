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
End Class
REM =======================================================================================
REM == Support functions End
REM =======================================================================================
