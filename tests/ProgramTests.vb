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
End Class
