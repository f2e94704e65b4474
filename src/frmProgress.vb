''' <summary>
''' Shows the run's log lines as they are written. Close stays disabled until the run ends.
''' </summary>
Public Class frmProgress

    Private Sub frmProgress_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = APP_NAME
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
