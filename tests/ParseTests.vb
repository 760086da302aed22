' L4: BVParse alone; L5: the grid storages.
Imports System.Numerics

Public Class ParseTests
    ''' <summary>
    ''' Builds the parser's ComplexBinomical through property initialisers.
    ''' </summary>
    Private Shared Function Bin(ByVal re As Single, ByVal im As Single) As ComplexBinomical
        Return New ComplexBinomical With {.Real = re, .Imaginario = im}
    End Function

    <Fact>
    Public Sub L4_AFormulaInZ()
        Dim p As New BVParse("sin(z)+z^2")
        ' Parse returns the kind of function found, fError on failure, and also sets ParseResult.
        Assert.NotEqual(BVParse.TypeOfFunction.fError, p.Parse())
        Assert.Equal(TypeOfParseError.ParseOk, p.ParseResult)
        Dim r = p.Calc(Bin(1.5, -0.7))
        Dim z As New Complex(1.5, -0.7)
        Dim e = Complex.Sin(z) + z * z
        ' The parsed sin(z) + z^2 must match System.Numerics to three decimals in each part.
        Assert.Equal(e.Real, r.Real, 3)
        Assert.Equal(e.Imaginary, r.Imaginario, 3)
        Assert.Equal(TypeOfCalcError.NoError, p.CalcResult)
    End Sub

    <Fact>
    Public Sub L4_AFormulaInXAndY()
        Dim p As New BVParse("x^2-3*y")
        p.Parse()
        ' With x = 2 and y = -2: 4 - 3 * (-2) = 10.
        Assert.Equal(4 - 3 * -2.0F, p.Calc(2.0F, -2.0F).Real, 4)
    End Sub

    <Fact>
    Public Sub L4_AParameterChangesTheResultAndRaisesTheEvent()
        Dim p As New BVParse("k*z")
        Dim k As New Parameters With {.Name = "k"}
        k.Value.real = 2
        ' With k = 2, k*z at z = 3 gives 6.
        Assert.Equal(AddParamResult.Added, p.addParam(k))
        p.Parse()
        Assert.Equal(6.0F, p.Calc(Bin(3, 0)).Real, 4)
        Dim changed As ParseEventArgs = Nothing
        AddHandler p.OnParamsChanged, Sub(s, e) changed = e
        ' k is changed to i; ModifyParam raises OnParamsChanged with Changed, and k*z at z = 3
        ' becomes 3i.
        k.Value.binomical = Bin(0, 1)
        Assert.True(p.ModifyParam(k))
        Assert.Equal(AddParamResult.Changed, changed.paramChangedResult)
        Assert.Equal(3.0F, p.Calc(Bin(3, 0)).Imaginario, 4)
        Assert.True(p.RemoveParam("k"))
        ' After removal, ModifyParam returns False for the unknown name.
        Assert.False(p.ModifyParam(k))
    End Sub

    <Fact>
    Public Sub L4_ParseAndCalcErrors()
        Dim p As New BVParse("sin(z")
        ' A missing closing parenthesis and an unknown function name both give fError.
        Assert.Equal(BVParse.TypeOfFunction.fError, p.Parse())
        Assert.NotEqual(TypeOfParseError.ParseOk, p.ParseResult)
        p.strToParse = "foo(z)"
        Assert.Equal(BVParse.TypeOfFunction.fError, p.Parse())
        p.strToParse = "1/z"
        p.Parse()
        Assert.Equal(TypeOfParseError.ParseOk, p.ParseResult)
        ' Assigning an empty formula throws exactly Exception, and ParseResult is left at
        ' ENoString.
        Assert.Throws(Of Exception)(Sub() p.strToParse = "")
        Assert.Equal(TypeOfParseError.ENoString, p.ParseResult)
        ' A variable name with a digit after it is refused, not parsed for ever.
        Assert.Equal(BVParse.TypeOfFunction.fError, New BVParse().Parse("z2"))
    End Sub

    <Fact>
    Public Sub L4_WholeParenthesesALoneParameterTheSameTextAgainAndDecimalCommas()
        Dim p As New BVParse
        Dim k As New Parameters With {.Name = "k"}
        k.Value.real = 2
        p.addParam(k)
        ' At z = 3 + i: (z + 1) has real part 4, a lone parameter gives its value 2, and a
        ' constant gives 0.5.
        For Each f In {("(z+1)", 4.0F), ("k", 2.0F), ("0.5", 0.5F)}
            Assert.NotEqual(BVParse.TypeOfFunction.fError, p.Parse(f.Item1))
            Assert.Equal(f.Item2, p.Calc(Bin(3, 1)).Real, 4)
        Next
        Assert.NotEqual(BVParse.TypeOfFunction.fError, p.Parse("0.5"))
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' de-DE uses a comma as the decimal separator; formulas must still read the dot as a
            ' decimal point, so 2.5*3 = 7.5 and 3^1.5 = 5.196.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            For Each f In {("2.5*z", 7.5F), ("0.5", 0.5F), ("z^1.5", CSng(3 ^ 1.5))}
                p.Parse(f.Item1)
                Assert.Equal(f.Item2, p.Calc(Bin(3, 0)).Real, 3)
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub L4_TheIntegralAndThePolarPartsOfAValue()
        Dim p As New BVParse("x*x")
        p.Parse()
        Dim area As Single
        ' The integral of x^2 from 0 to 2 is 8/3; DoIntegral is expected to return 0 here, with
        ' the area written to its ByRef argument.
        Assert.Equal(0, p.DoIntegral(Nothing, area, 2, 0, 100))
        Assert.Equal(8 / 3.0F, area, 2)
        p.strToParse = "real(z)+imag(z)"
        p.Parse()
        ' 2 at angle 5*pi/4 is -1.414 - 1.414i; real + imag = -2.828, which as polar is modulus
        ' 2*sqrt(2) at angle pi.
        Dim r = p.Calc(New ComplexPolar With {.Modulo = 2, .Angulo = CSng(Math.PI * 5 / 4)})
        Assert.Equal(CSng(2 * Math.Sqrt(2)), r.Modulo, 4)
        Assert.Equal(CSng(Math.PI), r.Angulo, 4)
    End Sub

    <Fact>
    Public Sub L5_Storage3DParseUSamplesFOfZOrFOfXYOnItsGrid()
        Dim s As New Storage3DParseU With {.StrToParse = "z^2", .SubGraphMode = SubGraphType.TReal}
        ' Reset(5) gives a 5 x 5 grid indexed 0..4, starting at -10 with a step of 5, so point (3,
        ' 1) is z = 5 - 5i.
        s.Reset(5)
        Dim a = s.DataArray
        Assert.Equal(4, a.GetUpperBound(0))
        Dim z As New Complex(-10 + 5 * 3, -10 + 5 * 1)
        Assert.Equal((z * z).Real, a(3, 1).real, 3)
        s.SubGraphMode = SubGraphType.TImag
        ' Switching SubGraphMode to TImag changes what DataArray returns without another Reset.
        Assert.Equal((z * z).Imaginary, s.DataArray(3, 1).imaginario, 3)
        ' A grid that is reset is taken again; a parameter that is not there leaves the new
        ' formula pending.
        s.Reset()
        Assert.Equal((z * z).Imaginary, s.DataArray(3, 1).imaginario, 3)
        s.StrToParse = "2*z"
        Assert.Equal(AddParamResult.NoAvailable, s.ModifyParam(New Parameters With {.Name = "q"}))
        ' The new formula 2*z is in effect when DataArray is read: 2 * (-5) = -10 for the
        ' imaginary part.
        Assert.Equal(2 * z.Imaginary, s.DataArray(3, 1).imaginario, 3)
        Dim k As New Parameters With {.Name = "k"}
        Assert.Equal(AddParamResult.Added, s.addParam(k))
        s.GraphMode = GraphType.TwoVariablesXY
        s.StrToParse = "x-y"
        s.SubGraphMode = SubGraphType.TModule
        s.StartX = 0
        ' With x from 0 in steps of 2.5 and y from -10 in steps of 5, point (3, 4) is x = 7.5, y =
        ' 10, so |x - y| = 2.5.
        Assert.Equal(Math.Abs(0 + 2.5 * 3 - (-10 + 5 * 4)), s.DataArray(3, 4).real, 3)
    End Sub

    <Fact>
    Public Sub L5_Storage3DParseBSamplesItsGridAfterReset()
        Dim s As New Storage3DParseB With {.StrToParse = "z*j"}
        s.Reset(3, 3)
        Dim a = s.DataArray
        ' On a 3 x 3 grid from -10 to 10, z(0, 0) = -10 - 10i, and the values match j as the
        ' imaginary unit: (-10 - 10i)i = 10 - 10i; at (2, 2), (10 + 10i)i = -10 + 10i.
        Assert.Equal(10.0F, a(0, 0).Real, 4)
        Assert.Equal(-10.0F, a(0, 0).Imaginario, 4)
        Assert.Equal(-10.0F, a(2, 2).Real, 4)
        s.Reset(4, 4)
        ' On a 4 x 4 grid the last point is again 10 + 10i, so its real part is -10.
        Assert.Equal(-10.0F, s.DataArray(3, 3).Real, 4)
        ' A new storage samples its default 50 x 50 grid.
        Assert.Equal(49, New Storage3DParseB With {.StrToParse = "z"}.DataArray.GetUpperBound(1))
    End Sub

    <Fact>
    Public Sub L4_ProductsAndQuotientsGoLeftToRightAndFunctionsTakeNamesAndParameters()
        Dim p As New BVParse("2*z/4*3")
        p.Parse()
        Dim r = p.Calc(Bin(1, 1))
        ' Operators run left to right: ((2z)/4)*3 = 1.5z, giving 1.5 + 1.5i; 8/4*2/2 is 2*2/2 = 2.
        Assert.Equal(1.5F, r.Real, 4)
        Assert.Equal(1.5F, r.Imaginario, 4)
        p.strToParse = "8/4*2/2"
        p.Parse()
        Assert.Equal(2.0F, p.Calc(Bin(0, 0)).Real, 4)
        p.strToParse = "sin(x)*cos(y)"
        p.Parse()
        ' Function arguments may be the variables x and y or plain constants.
        Assert.Equal(CSng(Math.Sin(0.5) * Math.Cos(1.2)), p.Calc(0.5F, 1.2F).Real, 4)
        p.strToParse = "sin(2)*cos(3)"
        p.Parse()
        Assert.Equal(CSng(Math.Sin(2) * Math.Cos(3)), p.Calc(0.0F, 0.0F).Real, 4)
        p.strToParse = "x*x*x/20"
        p.Parse()
        ' x = 2 gives 8/20 = 0.4.
        Assert.Equal(0.4F, p.Calc(2.0F).Real, 4)
        Dim k As New Parameters With {.Name = "k"}
        k.Value.real = 1
        p.addParam(k)
        p.strToParse = "sin(k)+z"
        p.Parse()
        ' A parameter can be a function argument: sin(1) + 0.
        Assert.Equal(CSng(Math.Sin(1)), p.Calc(Bin(0, 0)).Real, 4)
    End Sub

    <Fact>
    Public Sub L5_Storage3DParseBModifyParamChangesTheGrid()
        Dim s As New Storage3DParseB With {.StrToParse = "k*z"}
        Dim k As New Parameters With {.Name = "k"}
        k.Value.real = 1
        Assert.Equal(AddParamResult.Added, s.addParam(k))
        ' With k = 1, point (0, 0) is z = -10 - 10i, so the real part is -10.
        s.Reset(3, 3)
        Assert.Equal(-10.0F, s.DataArray(0, 0).Real, 4)
        k.Value.real = 2
        Assert.Equal(AddParamResult.Changed, s.ModifyParam(k))
        ' ModifyParam reports Changed, and the grid shows k = 2 (real -20) without another Reset.
        Assert.Equal(-20.0F, s.DataArray(0, 0).Real, 4)
    End Sub
End Class
