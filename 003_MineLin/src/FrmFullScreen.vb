''' <summary>
''' The full-screen window that Toggle Full Screen draws the surface in. Esc closes it.
''' </summary>
Public Class FrmFullScreen
    Inherits Form

    Public Sub New()
        Text = "MineLin"
        Name = "FrmFullScreen"
        FormBorderStyle = FormBorderStyle.None
        WindowState = FormWindowState.Maximized
        BackColor = Color.Black
        KeyPreview = True
    End Sub

    Private Sub FrmFullScreen_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Close()
    End Sub
End Class
