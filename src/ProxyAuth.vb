''' <summary>
''' Dialog that stores its two text boxes into ProxyUser and ProxyPass when Label1 is clicked, or
''' clears both when Label2 is clicked, then closes. PostRtn uses these values when NetStatus is 2.
''' </summary>
Public Class ProxyAuth

    Private Sub ProxyAuth_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LikeButtonLabel(Label1)
        LikeButtonLabel(Label2)
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

        ProxyUser = TextBox1.Text
        ProxyPass = TextBox2.Text

        Close()

    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click
        ProxyUser = ""
        ProxyPass = ""
        Close()
    End Sub

End Class
