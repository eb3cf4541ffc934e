''' <summary>
''' Appends the application version to the splash window's title when it loads.
''' </summary>
Public Class frmSplash

    Private Sub frmSplash_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Text += " - Version: " + My.Application.Info.Version.ToString
    End Sub

End Class
