' L1: engineering-prefix text to number and back (001 BraleBex).
Public Class BraleBexTests
    ''' <summary>
    ''' The library's copy; m below is the program's own MineLin.BraleBex, and several tests require
    ''' both copies to agree.
    ''' </summary>
    Private ReadOnly B As New BraleBex.BraleBex

    <Fact>
    Public Sub DecodesPrefixedTextAndFormatsItBack()
        ' A comma is read as the decimal point, and K multiplies by 1000.
        Assert.Equal(4700.0F, B.DecodeMultiplos("4,7K"))
        Assert.False(B.BlnError)
        Assert.Equal(-0.002F, B.DecodeMultiplos("-2m"), 6)
        Assert.Equal("4.7K", B.Multiplos(4700, 2, BraleBex.BraleBex.TypeOfDecimales.TDecimales))
    End Sub

    <Fact>
    Public Sub UnreadableTextSetsTheErrorFlagAndTheNextDecodeClearsIt()
        ' Unreadable text gives -1 and sets BlnError; any later good decode clears the flag.
        Assert.Equal(-1.0F, B.DecodeMultiplos("abc"))
        Assert.True(B.BlnError)
        B.DecodeMultiplos("12")
        Assert.False(B.BlnError)
    End Sub

    <Fact>
    Public Sub MultiplosPicksTheBandAndKeepsTheSign()
        Dim sig = BraleBex.BraleBex.TypeOfDecimales.TCifrasSignificativas
        ' 0.0012345 falls in the milli band: 1.2345 with 2 decimals prints 1.23m.
        Assert.Equal("1.23m", B.Multiplos(0.0012345, 2, BraleBex.BraleBex.TypeOfDecimales.TDecimales))
        ' With 2 significant figures, -3300000 prints as -3.3M and keeps its sign.
        Assert.Equal("-3.3M", B.Multiplos(-3300000.0, 2, sig))
        Assert.Equal("12", B.Multiplos(12, 2, sig))
    End Sub

    <Fact>
    Public Sub DecodeReadsTrailingZerosAndRefusesTextWithoutDigitsInBothCopies()
        Dim m As New MineLin.BraleBex
        For Each pair In {("1.0k", 1000.0F), ("4.70k", 4700.0F), ("2.50k", 2500.0F), ("-4,7K", -4700.0F), ("-2,5K", -2500.0F)}
            Assert.Equal(pair.Item2, B.DecodeMultiplos(pair.Item1))
            Assert.Equal(pair.Item2, m.DecodeMultiplos(pair.Item1))
            Assert.False(B.BlnError Or m.BlnError, pair.Item1)
        Next
        ' Text with no digit sets the error flag, even a lone prefix such as k.
        For Each typed In {"-", "x", "k", "xk"}
            B.DecodeMultiplos(typed)
            m.DecodeMultiplos(typed)
            Assert.True(B.BlnError And m.BlnError, typed)
        Next
    End Sub

    <Fact>
    Public Sub MultiplosShowsAValueAHairUnderADecimalAndPicoBelowNanoInBothCopies()
        Dim m As New MineLin.BraleBex
        ' Each value must print exactly as written, with no stray digits from rounding; 5.6e-11
        ' takes the pico prefix, below nano.
        For Each c In {(4.7, "4.7"), (47000000000.0, "47G"), (0.000000000056, "56p")}
            Assert.Equal(c.Item2, B.Multiplos(c.Item1, 2, BraleBex.BraleBex.TypeOfDecimales.TCifrasSignificativas))
            Assert.Equal(c.Item2, B.Multiplos(c.Item1, 2, BraleBex.BraleBex.TypeOfDecimales.TDecimales))
            Assert.Equal(c.Item2, m.Multiplos(c.Item1, 2, MineLin.BraleBex.TypeOfDecimales.TCifrasSignificativas))
        Next
    End Sub

    <Fact>
    Public Sub TrimStringCutsAtTheMarkerAndCifrasSignGrowsAsTheRangeNarrows()
        ' True keeps the text up to and including the marker, False keeps what follows it, and
        ' text without the marker comes back whole.
        Assert.Equal("abc=", B.TrimString("abc=def", "=", True))
        Assert.Equal("def", B.TrimString("abc=def", "=", False))
        Assert.Equal("abc", B.TrimString("abc", "=", False))
        ' The span 10 to -10 needs 2 figures, while 10000 against 9990 needs 3 to tell the values
        ' apart.
        Assert.Equal(2, B.CifrasSign(10, -10, 2))
        Assert.Equal(3, B.CifrasSign(10000, 9990, 2))
    End Sub
End Class
