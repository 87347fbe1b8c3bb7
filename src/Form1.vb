''' <summary>
''' Launches the game from a form: one button sets WindowMode to 1, the other to 0, then calls Main,
''' and loading the form sets sTitle.
''' </summary>
Public Class Form1
    Private Sub btnWindow_Click(sender As Object, e As EventArgs) Handles btnWindow.Click
        WindowMode = 1
        Main()
    End Sub

    Private Sub btnFullScreen_Click(sender As Object, e As EventArgs) Handles btnFullScreen.Click
        WindowMode = 0
        Main()

    End Sub

    Private Sub btnConfig_Click(sender As Object, e As EventArgs) Handles btnConfig.Click

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        sTitle = "SUPER MZをぶっ壊せ！ver2.0"

    End Sub
End Class
