' L1: engineering-prefix text to number and back (001 BraleBex).
Public Class BraleBexTests
    Private ReadOnly B As New BraleBex.BraleBex

    <Fact>
    Public Sub DecodesPrefixedTextAndFormatsItBack()
        Assert.Equal(4700.0F, B.DecodeMultiplos("4,7K"))
        Assert.False(B.BlnError)
        Assert.Equal(-0.002F, B.DecodeMultiplos("-2m"), 6)
        Assert.Equal("4.7K", B.Multiplos(4700, 2, BraleBex.BraleBex.TypeOfDecimales.TDecimales))
    End Sub

    <Fact>
    Public Sub UnreadableTextSetsTheErrorFlagAndTheNextDecodeClearsIt()
        Assert.Equal(-1.0F, B.DecodeMultiplos("abc"))
        Assert.True(B.BlnError)
        B.DecodeMultiplos("12")
        Assert.False(B.BlnError)
    End Sub

    <Fact>
    Public Sub MultiplosPicksTheBandAndKeepsTheSign()
        Dim sig = BraleBex.BraleBex.TypeOfDecimales.TCifrasSignificativas
        Assert.Equal("1.23m", B.Multiplos(0.0012345, 2, BraleBex.BraleBex.TypeOfDecimales.TDecimales))
        Assert.Equal("-3.3M", B.Multiplos(-3300000.0, 2, sig))
        Assert.Equal("12", B.Multiplos(12, 2, sig))
    End Sub

    <Fact>
    Public Sub TrimStringCutsAtTheMarkerAndCifrasSignGrowsAsTheRangeNarrows()
        Assert.Equal("abc=", B.TrimString("abc=def", "=", True))
        Assert.Equal("def", B.TrimString("abc=def", "=", False))
        Assert.Equal("abc", B.TrimString("abc", "=", False))
        Assert.Equal(2, B.CifrasSign(10, -10, 2))
        Assert.Equal(3, B.CifrasSign(10000, 9990, 2))
    End Sub
End Class
