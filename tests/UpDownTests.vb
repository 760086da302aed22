' L3: the up-down control (002 BVUpDwnHeredado).
Imports BVUpDownH

Public Class UpDownTests
    ''' <summary>
    ''' Limits and increment are given as strings. They are set in this order: minimum, maximum,
    ''' then increment.
    ''' </summary>
    Private Shared Function Make(min As String, max As String, inc As String) As BVUpDwnHeredado
        Dim u As New BVUpDwnHeredado
        u.Minimum = min
        u.Maximum = max
        u.Increment = inc
        Return u
    End Function

    <Fact>
    Public Sub StepsClampsAndShowsTheClampedValue()
        Dim u = Make("0", "100", "1")
        ' Stepping up from 99 reaches 100, and a second step stays clamped there. Values set
        ' outside the limits, 105 and -3, are clamped to 100 and 0.
        u.Value = 99
        u.UpButton()
        Assert.Equal(100.0F, u.Value)
        u.UpButton()
        Assert.Equal(100.0F, u.Value)
        Assert.Equal("100", u.Text)
        u.Value = 105
        Assert.Equal("100", u.Text)
        u.Value = -3
        Assert.Equal(0.0F, u.Value)
    End Sub

    <Fact>
    Public Sub TypedTextStaysAsTypedWhileTheValueFollowsItClamped()
        Using f As New Form
            Dim u = Make("20", "200", "1"), x = Make("-100", "100", "1"), p = Make("0", "100", "1")
            f.Controls.AddRange({u, x, p})
            f.Show()
            ' Each tuple holds the control, the text to type, the expected value, and the expected
            ' text after Enter. For example, "4.7k" is 4700, which is clamped to 100. While
            ' typing, the text keeps each partial input, and Enter (character 13) replaces it with
            ' the clamped value.
            For Each c In {(u, "30", 30.0F, "30"), (x, "-5", -5.0F, "-5"), (p, "4.7k", 100.0F, "100")}
                Dim box = c.Item1.Controls.OfType(Of TextBox)().Single()
                box.Focus()
                For i = 1 To c.Item2.Length
                    box.Text = c.Item2.Substring(0, i)
                    Assert.Equal(c.Item2.Substring(0, i), c.Item1.Text)
                Next
                Assert.Equal(c.Item3, c.Item1.Value)
                CallMethod(c.Item1, "OnTextBoxKeyPress", box, New KeyPressEventArgs(ChrW(13)))
                Assert.Equal(c.Item4, c.Item1.Text)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub TextWithPrefixesSetsTheValue()
        Dim u = Make("0", "10K", "1")
        ' A comma is accepted as the decimal separator, and the value is shown back with a dot.
        ' Unparsable text such as "zz" leaves the value unchanged.
        u.Text = "4,7K"
        Assert.Equal(4700.0F, u.Value)
        Assert.Equal("4.7K", u.Text)
        u.Text = "zz"
        Assert.Equal(4700.0F, u.Value)
    End Sub

    <Fact>
    Public Sub ExponentialAndPowerOfTwoSteps()
        Dim u = Make("0", "1000", "1")
        ' With power-of-2 steps, 5 goes up to 8, and 8 goes down to 4. With exponential steps, 3
        ' goes up to 5, 3 goes down to 2, and 5 goes up to 10.
        u.StepType = BVUpDwnHeredado.TypeOfIncrement.PowerOf2
        u.Value = 5
        u.UpButton()
        Assert.Equal(8.0F, u.Value)
        u.DownButton()
        Assert.Equal(4.0F, u.Value)
        u.StepType = BVUpDwnHeredado.TypeOfIncrement.Exponential
        u.Value = 3
        u.UpButton()
        Assert.Equal(5.0F, u.Value)
        u.Value = 3
        u.DownButton()
        Assert.Equal(2.0F, u.Value)
        u.Value = 5
        u.UpButton()
        Assert.Equal(10.0F, u.Value)
        u.StepType = BVUpDwnHeredado.TypeOfIncrement.SameOrder
        u.Value = 0.5
        u.DownButton()
        Assert.True(u.Value < 0.5F)
        ' With same-order steps, stepping down from 150 gives 100.
        u.Value = 150
        u.DownButton()
        Assert.Equal(100.0F, u.Value)
        Assert.Equal(0.5F, CSng(CallMethod(New BVControlsMath, "UpDwnOctavas", 1.0F, False)))
    End Sub

    <Fact>
    Public Sub LimitsPushEachOtherByOneIncrement()
        ' "500m" makes the increment 0.5. A maximum of -5, below the minimum, pushes the minimum
        ' to -5.5, one increment lower. A minimum of 150 likewise pushes the maximum up, and only
        ' its first three characters are checked.
        Dim u = Make("0", "100", "500m")
        u.Maximum = "-5"
        Assert.Equal("-5.5", u.Minimum)
        u.Minimum = "150"
        Assert.Equal("150", u.Maximum.Substring(0, 3))
    End Sub
End Class
