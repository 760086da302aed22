' P1-P8: the 3D window, driven as Main and the user drive it.
Imports System.Numerics

Public Class ProgramTests
    Implements IDisposable
    Private ReadOnly frm As BVFrm = StartLikeMain()

    Public Sub Dispose() Implements IDisposable.Dispose
        frm.Close()
        frm.Dispose()
    End Sub

    ''' <summary>f at grid cell (u, v) of the default 50x50 grid over -10..10.</summary>
    Private Shared Function Z(ByVal u As Integer, ByVal v As Integer) As Complex
        Return New Complex(-10 + 20 / 49 * u, -10 + 20 / 49 * v)
    End Function

    <Fact>
    Public Sub P1_StartLoadsSinOfTheDefaultGridIntoTheVertexBuffer()
        Dim v = Visor(frm)
        Assert.Equal(EEngineState.EReady, v.EngineState)
        For Each uv In {({0, 0}), ({10, 37}), ({48, 5})}
            Dim expected = Complex.Sin(0.3 * Z(uv(0), uv(1))).Real
            Assert.Equal(expected, Height(v, uv(0), uv(1)), 3)
        Next
        Assert.Equal(49 * 49, Vertices(v).Length)
        Assert.Equal("sin(0.3*z)", frm.CboString2Parse.Text)
    End Sub

    Private Sub Enter(ByVal formula As String)
        frm.CboString2Parse.Text = formula
        CallMethod(frm, "CboString2Parse_KeyPress", frm.CboString2Parse, New KeyPressEventArgs(ChrW(13)))
        LoopPass(frm)
    End Sub

    Private Function Sinc(ByVal r As Double) As Double
        Return If(r = 0, 1, Math.Sin(r) / r)
    End Function

    <Fact>
    Public Sub P2_EnterRecomputesTheSurfaceAndKeepsTheFormulaInTheHistory()
        Enter("z^2+40")
        Assert.Equal("OK", frm.SttsBrMain.Panels(0).Text)
        Assert.Equal((Z(7, 30) * Z(7, 30) + 40).Real, Height(Visor(frm), 7, 30), 2)
        Assert.Contains("z^2+40", frm.CboString2Parse.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub P2_ABadFormulaShowsItsParseErrorAndStaysOutOfTheHistory()
        Enter("sin(z")
        Assert.StartsWith("Error ", frm.SttsBrMain.Panels(0).Text)
        Assert.Equal("Error " & [Enum].GetName(GetType(TypeOfParseError), Storage(frm).ParseResult), frm.SttsBrMain.Panels(0).Text)
        Assert.DoesNotContain("sin(z", frm.CboString2Parse.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub P2_TheHistoryDropsItsOldestEntriesPastSix()
        For Each f In {"z+1", "z+2", "z+3", "z+4"}
            Enter(f)
        Next
        Assert.Equal(6, frm.CboString2Parse.Items.Count)
        Assert.Equal("z+4", frm.CboString2Parse.Items(5))
    End Sub

    <Fact>
    Public Sub P3_XYModeComputesFOfXAndYAndLabelsTheAxisY()
        frm.MenuItemXY.PerformClick()
        LoopPass(frm)
        Dim x = -10 + 20 / 49 * 12, y = -10 + 20 / 49 * 40
        Assert.Equal(Sinc(Math.Sqrt(x * x + y * y)), Height(Visor(frm), 12, 40), 3)
        Assert.Equal("y", GetField(Visor(frm), "LblYAxis"))
        frm.MenuItemC.PerformClick()
        Assert.Equal("jy", GetField(Visor(frm), "LblYAxis"))
    End Sub

    <Fact>
    Public Sub P4_EachViewPartShowsItsPartOfF()
        Dim f = Complex.Sin(0.3 * Z(20, 3))
        Dim parts = {(frm.MenuItemR, f.Real), (frm.MenuItemI, f.Imaginary), (frm.MenuItemM, f.Magnitude), (frm.MenuItemA, f.Phase + 2 * Math.PI)}
        For Each part In parts
            part.Item1.PerformClick()
            Assert.True(part.Item1.Checked)
            Assert.Equal(part.Item2, Height(Visor(frm), 20, 3), 3)
        Next
    End Sub

    <Fact>
    Public Sub P4_ModuleOfAnXYFormulaIsItsMagnitude()
        frm.MenuItemXY.PerformClick()
        frm.MenuItemM.PerformClick()
        Dim x = -10 + 20 / 49 * 2, y = -10 + 20 / 49 * 2
        Assert.Equal(Math.Abs(Sinc(Math.Sqrt(x * x + y * y))), Height(Visor(frm), 2, 2), 3)
    End Sub

    <Fact>
    Public Sub P5_PointsAndRangesReachTheBuffersAtOnce()
        frm.BvUpDwnNPoints.Value = 60
        Assert.Equal(59 * 59, Vertices(Visor(frm)).Length)
        frm.BvUpDwnXStart.Value = -5
        Dim zz As New Complex(-5 + 15 / 59 * 30, -10 + 20 / 59 * 4)
        Assert.Equal(Complex.Sin(0.3 * zz).Real, Height(Visor(frm), 30, 4), 3)
        frm.BvUpDwnNPoints.Value = 200
        Assert.Equal(199 * 199, Vertices(Visor(frm)).Length)
        frm.BvUpDwnYEnd.Value = 0
        Dim zz2 As New Complex(-5 + 15 / 199 * 100, -10 + 10 / 199 * 150)
        Assert.Equal(Complex.Sin(0.3 * zz2).Real, Height(Visor(frm), 100, 150), 3)
        LoopPass(frm)
    End Sub

    <Fact>
    Public Sub P5_AYScaleTypedWithAutoScaleOffSurvivesADataChange()
        frm.ChkAutoScale.Checked = False
        frm.BvUpDwnYScale.Value = 3
        Enter("z^2")
        Assert.Equal(3.0F, Visor(frm).ScaleY)
        frm.ChkAutoScale.Checked = True
        Enter("z^3")
        Assert.NotEqual(3.0F, Visor(frm).ScaleY)
    End Sub

    <Fact>
    Public Sub P5_GeneralScaleAndProportionalPlaneReachTheVisor()
        frm.BvUpDwnGralScale.Value = 2
        Assert.Equal(2.0F, Visor(frm).ScaleGral)
        frm.ChkXYProportional.Checked = True
        Assert.True(Visor(frm).PlaneXYIsProportional)
    End Sub
End Class
