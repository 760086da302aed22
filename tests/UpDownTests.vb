' L3: the up-down control (002 BVUpDwnHeredado).
Imports BVUpDownH

Public Class UpDownTests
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
    Public Sub CyclicLimitsWrapToTheOtherEnd()
        Dim u = Make("0", "100", "1")
        Dim f = GetType(BVUpDwnHeredado).GetField("Cyclic", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        f.SetValue(u, True)
        u.Value = 100
        u.UpButton()
        Assert.Equal(0.0F, u.Value)
        u.DownButton()
        Assert.Equal(100.0F, u.Value)
    End Sub

    <Fact>
    Public Sub TextWithPrefixesSetsTheValue()
        Dim u = Make("0", "10K", "1")
        u.Text = "4,7K"
        Assert.Equal(4700.0F, u.Value)
        Assert.Equal("4.7K", u.Text)
        u.Text = "zz"
        Assert.Equal(4700.0F, u.Value)
    End Sub

    <Fact>
    Public Sub ExponentialAndPowerOfTwoSteps()
        Dim u = Make("0", "1000", "1")
        u.StepType = BVUpDwnHeredado.TypeOfIncrement.PowerOf2
        u.Value = 5
        u.UpButton()
        Assert.Equal(8.0F, u.Value)
        u.DownButton()
        Assert.Equal(4.0F, u.Value)
        u.StepType = BVUpDwnHeredado.TypeOfIncrement.Exponential
        u.Value = 2
        u.UpButton()
        Assert.Equal(5.0F, u.Value)
        u.UpButton()
        Assert.Equal(10.0F, u.Value)
    End Sub

    <Fact>
    Public Sub LimitsPushEachOtherByOneIncrement()
        Dim u = Make("0", "100", "500m")
        u.Maximum = "-5"
        Assert.Equal("-5.5", u.Minimum)
        u.Minimum = "150"
        Assert.Equal("150", u.Maximum.Substring(0, 3))
    End Sub
End Class
