Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' The proxy authentication dialog and its labels drawn as buttons by DspMdl.LikeButtonLabel.
Public Class ProxyAuthTests

    ''' <summary>
    ''' Calls the protected On... method of Control on the label by reflection, which raises the
    ''' matching event as if the user had acted, with no real mouse or window input.
    ''' </summary>
    Private Shared Sub Raise(label As Label, handler As String, e As EventArgs)
        GetType(Control).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(label, {e})
    End Sub

    <Fact>
    Public Sub OkStoresTheEntriesAndCancelClearsThem()
        Using dlg As New ProxyAuth
            dlg.Show()
            dlg.TextBox1.Text = "tester"
            dlg.TextBox2.Text = "secret"
            ' Label1 works as OK: its click must copy both text boxes into ProxyUser and
            ' ProxyPass.
            Raise(dlg.Label1, "OnClick", EventArgs.Empty)
            Assert.Equal("tester", ProxyUser)
            Assert.Equal("secret", ProxyPass)
        End Using
        Using dlg As New ProxyAuth
            dlg.Show()
            ' Label2 works as Cancel and must clear the values that the first dialog stored.
            Raise(dlg.Label2, "OnClick", EventArgs.Empty)
            Assert.Equal("", ProxyUser)
            Assert.Equal("", ProxyPass)
        End Using
    End Sub

    <Fact>
    Public Sub LabelButtonRingFollowsTheMouse()
        Using dlg As New ProxyAuth
            dlg.Show()
            Dim button As Bitmap = dlg.Label1.BackgroundImage
            ' ring reads the same Bitmap each time, so these checks pass only if the handlers
            ' redraw into the image already set rather than assigning a new one.
            Dim ring As Func(Of Color) = Function() button.GetPixel(2, 1)
            Assert.Equal(Color.Gray.ToArgb(), button.GetPixel(1, 0).ToArgb())
            ' At x 79 the red part must be higher at row 4 than at row 20.
            Assert.True(button.GetPixel(79, 4).R > button.GetPixel(79, 20).R)
            Assert.Equal(Color.GhostWhite.ToArgb(), ring().ToArgb())
            ' The ring is GhostWhite at rest, Aqua on enter, CadetBlue on a left press, and
            ' GhostWhite again on leave.
            Raise(dlg.Label1, "OnMouseEnter", EventArgs.Empty)
            Assert.Equal(Color.Aqua.ToArgb(), ring().ToArgb())
            Raise(dlg.Label1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
            Assert.Equal(Color.CadetBlue.ToArgb(), ring().ToArgb())
            Raise(dlg.Label1, "OnMouseLeave", EventArgs.Empty)
            Assert.Equal(Color.GhostWhite.ToArgb(), ring().ToArgb())
        End Using
    End Sub

End Class
