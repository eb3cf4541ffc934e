Public Class frmSplash

    Private Sub frmSplash_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim verStr As String

        verStr = " - Version: " + My.Application.Info.Version.ToString
        Me.Text += verStr
    End Sub

End Class
