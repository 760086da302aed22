''' <summary>
''' The About window: the program's name and an OK button that closes it.
''' </summary>
Public Class FrmAbout
    Inherits Form

    Public Sub New()
        Text = "About MineLin"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(300, 110)
        Dim lbl As New Label
        lbl.Text = "MineLin" & vbCrLf & "3D plotter of complex and x-y formulas"
        lbl.SetBounds(12, 12, 276, 40)
        Dim ok As New Button
        ok.Text = "OK"
        ' With DialogResult OK, a click closes the form when it is shown by ShowDialog; OkClick
        ' closes it as well, so it also goes away when the form is shown with Show.
        ok.DialogResult = DialogResult.OK
        ok.SetBounds(112, 66, 75, 25)
        AddHandler ok.Click, AddressOf OkClick
        ' Enter clicks OK too.
        AcceptButton = ok
        Controls.AddRange(New Control() {lbl, ok})
    End Sub

    Private Sub OkClick(ByVal sender As Object, ByVal e As EventArgs)
        Close()
    End Sub
End Class
