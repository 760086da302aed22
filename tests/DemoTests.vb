' P7: the demos from the toolbar; L6: the barriers that drive them.
Imports System.Numerics

Public Class DemoTests
    Inherits WindowFixture

    ''' <summary>
    ''' The Y of every vertex, used as a fingerprint: a change of k must give a different array.
    ''' </summary>
    Private Function Surface() As Single()
        Return Vertices(Visor(frm)).Select(Function(p) p.Y).ToArray()
    End Function

    <Fact>
    Public Sub P7_Demo1StepsKAndTheSurfaceInTheRealPart()
        ' MenuItemM is chosen first, so the later check of MenuItemR shows that Demo 1 switched
        ' the view itself.
        frm.MenuItemM.PerformClick()
        ' Button 2 toggles demo mode; the same button at 872 leaves it again.
        ClickToolBar(frm, frm.ToolBarMain.Buttons(2))
        Assert.True(frm.btnRunDemo.Visible)
        ClickToolBar(frm, frm.TlBrBtnDemo1)
        Assert.True(frm.MenuItemR.Checked)
        Dim before = Surface()
        ClickToolBar(frm, frm.btnStpFwdDemo)
        Dim k = frm.p.Value
        ' One step forward from -20 gives -19.7, so the step is 0.3; the message shows k in the
        ' form K = re +j im.
        Assert.Equal(-20 + 0.3F, k.real, 3)
        Assert.Equal("K = " & k.real & " +j " & k.imaginario, Visor(frm).CustomMessage)
        ' Grid point (25, 20), where 20/49 is the spacing of points 0 to 49 across -10..10: z is
        ' about 0.204 - 1.837j.
        Dim z As New Complex(-10 + 20 / 49 * 25, -10 + 20 / 49 * 20)
        ' r = 0 takes the limit 1, which avoids 0/0 when the point sits on a peak.
        Dim sinc = Function(r As Double) If(r = 0, 1, Math.Sin(r) / r)
        Dim expected = sinc((z + k.real).Magnitude) + sinc((z - k.real + 20).Magnitude)
        Assert.Equal(expected, Height(Visor(frm), 25, 20), 3)
        Assert.NotEqual(before, Surface())
        ClickToolBar(frm, frm.btnStpBwdDemo)
        Assert.Equal(-20.0F, frm.p.Value.real, 3)
    End Sub

    <Fact>
    Public Sub P7_PlayRunsTheDemoFromMainsLoopUntilPause()
        ClickToolBar(frm, frm.ToolBarMain.Buttons(2))
        ClickToolBar(frm, frm.TlBrBtnDemo2)
        ClickToolBar(frm, frm.btnRunDemo)
        ' Play starts the barrier, and each LoopPass then advances the demo by one step.
        Assert.Equal(BarrierState.BRunning, frm.barrier.State)
        Dim before = Surface()
        LoopPass(frm)
        LoopPass(frm)
        Assert.NotEqual(before, Surface())
        ' Demo 2: k = 4*(sin(t) + j cos(t)) after two steps of 2*pi/100.
        Dim t = 2 * 2 * Math.PI / 100
        ' t = 0.1257 rad, so k is about 0.502 + 3.968j.
        Assert.Equal(4 * Math.Sin(t), frm.p.Value.real, 3)
        Assert.Equal(4 * Math.Cos(t), frm.p.Value.imaginario, 3)
        ' A second click on Play pauses the demo, and a loop pass then leaves k where it was.
        ClickToolBar(frm, frm.btnRunDemo)
        Dim paused = frm.p.Value.real
        LoopPass(frm)
        Assert.Equal(paused, frm.p.Value.real)
    End Sub

    <Fact>
    Public Sub P7_PropertyButtonsShowTheBarrierAndItsEquationAndTheToggleLeavesTheDemos()
        ClickToolBar(frm, frm.ToolBarMain.Buttons(2))
        ClickToolBar(frm, frm.btnShowBarrierProp)
        ' Each property button puts its own object into the PropertyGrid: first the barrier, then
        ' the equation parser.
        Assert.Same(frm.barrier, frm.PropertyGrid1.SelectedObject)
        ClickToolBar(frm, frm.btnShowParseBarrierProp)
        Assert.Same(frm.ParamParse, frm.PropertyGrid1.SelectedObject)
        ClickToolBar(frm, frm.ToolBarMain.Buttons(2))
        ' Leaving demo mode drops the barrier and hides Play; the main loop must still run without
        ' a barrier and keep the visor ready.
        Assert.Null(frm.barrier)
        Assert.False(frm.btnRunDemo.Visible)
        LoopPass(frm)
        Assert.Equal(EEngineState.EReady, Visor(frm).EngineState)
    End Sub
End Class

Public Class BarrierTests
    ''' <summary>
    ''' FExternal means values change only through explicit steps, never by a timer; from 0 to 1 in
    ''' 4 points gives a step of 0.25.
    ''' </summary>
    Private Shared Function Barrier(ByVal runType As BarrierRunTypes) As BVRealBarrier
        Dim b As New BVRealBarrier With {.FireType = FireTypes.FExternal, .RunType = runType}
        b.InitValue = 0
        b.EndValue = 1
        b.NumberOfPoints = 4
        Return b
    End Function

    Private Shared Function Steps(ByVal b As BVRealBarrier, ByVal n As Integer, ByVal forward As Boolean) As Single()
        ' Each call returns the value after its step, so the first value is 0.25 and InitValue
        ' itself is never returned.
        Return Enumerable.Range(1, n).Select(Function(i) b.StepForward(forward)).ToArray()
    End Function

    <Fact>
    Public Sub L6_EachRunTypeTurnsAtItsEnd()
        ' At 1, RunToTheEnd stays put, RunAndReStart jumps back to 0, and GoAndCome turns and
        ' walks down to 0, then turns again.
        Assert.Equal({0.25F, 0.5F, 0.75F, 1, 1}, Steps(Barrier(BarrierRunTypes.BRunToTheEnd), 5, True))
        Assert.Equal({0.25F, 0.5F, 0.75F, 1, 0, 0.25F}, Steps(Barrier(BarrierRunTypes.BRunAndReStart), 6, True))
        Assert.Equal({0.25F, 0.5F, 0.75F, 1, 0.75F, 0.5F, 0.25F, 0, 0.25F}, Steps(Barrier(BarrierRunTypes.BRunGoAndCome), 9, True))
    End Sub

    <Fact>
    Public Sub L6_SteppingBackTurnsAtTheStart()
        ' Stepping back from the start wraps to the end in RunAndReStart and stays at 0 in
        ' RunToTheEnd.
        Assert.Equal({1, 0.75F}, Steps(Barrier(BarrierRunTypes.BRunAndReStart), 2, False))
        Assert.Equal({0, 0}, Steps(Barrier(BarrierRunTypes.BRunToTheEnd), 2, False))
    End Sub

    <Fact>
    Public Sub L6_StepModuleRoundsThePointCountAndRejectsZero()
        Dim b = Barrier(BarrierRunTypes.BRunToTheEnd)
        b.EndValue = 100
        ' 100/3 = 33.3 rounds to 33 points, and the step is then recomputed as 100/33, about
        ' 3.0303.
        b.StepModule = 3
        Assert.Equal(33, b.NumberOfPoints)
        Assert.Equal(100 / 33, b.StepModule, 4)
        ' A step longer than the range is one step from end to end.
        b.StepModule = 1000
        Assert.Equal(1, b.NumberOfPoints)
        Assert.Equal(100.0F, b.StepModule)
        ' A zero step or a negative point count throws.
        Assert.Throws(Of Exception)(Sub() b.StepModule = 0)
        Assert.Throws(Of Exception)(Sub() b.NumberOfPoints = -1)
    End Sub

    <Fact>
    Public Sub L6_TheTimerStepsAndRaisesTickInEveryRunType()
        For Each runType In {BarrierRunTypes.BRunToTheEnd, BarrierRunTypes.BRunGoAndCome}
            Dim b = Barrier(runType)
            b.FireType = FireTypes.FInternal
            ' The timer drives the steps here; the list is locked on both sides so the Tick
            ' handler and the wait loop never touch it together.
            b.TimeEvent = 10
            Dim ticks As New List(Of Single)
            AddHandler b.Tick, Sub(sender)
                                   SyncLock ticks
                                       ticks.Add(b.CurrentValue)
                                   End SyncLock
                               End Sub
            b.startTimer()
            ' The 5-second limit turns a timer that never fires into a failed assert instead of a
            ' hang.
            Dim until = DateTime.Now.AddSeconds(5)
            While DateTime.Now < until
                SyncLock ticks
                    If ticks.Count >= 6 Then Exit While
                End SyncLock
                Threading.Thread.Sleep(10)
            End While
            b.stopTimer()
            ' RunToTheEnd keeps ticking at 1, while GoAndCome turns at 1.
            Dim expected = If(runType = BarrierRunTypes.BRunToTheEnd, {0.25F, 0.5F, 0.75F, 1, 1, 1}, {0.25F, 0.5F, 0.75F, 1, 0.75F, 0.5F})
            Assert.Equal(expected, ticks.Take(6).ToArray())
            ' stopTimer must leave the barrier in BStopped.
            Assert.Equal(BarrierState.BStopped, b.State)
        Next
    End Sub

    <Fact>
    Public Sub L6_TheComplexBarrierStepsAlongTheLineAndRestarts()
        ' From 0 to 3+4j in 2 points the step is 1.5+2j; after the end, RunAndReStart returns to
        ' 0, whose modulo is 0.
        Dim b As New BVComplexBarrier With {.FireType = FireTypes.FExternal, .RunType = BarrierRunTypes.BRunAndReStart}
        b.NumberOfPoints = 2
        b.EndValue = New MineLin.Complex(3, 4)
        b.InitValue = New MineLin.Complex(0, 0)
        Dim a = b.CalcNextValue()
        Assert.Equal(1.5F, a.real, 4)
        Assert.Equal(2.0F, a.imaginario, 4)
        Dim c = b.CalcNextValue()
        Assert.Equal(3.0F, c.real, 4)
        Assert.Equal(4.0F, c.imaginario, 4)
        Assert.Equal(0.0F, b.CalcNextValue().modulo, 4)
        ' Stepping back goes back along the line, and back again in go-and-come.
        Dim back = Function() CType(GetType(BVComplexBarrier).GetMethod("CalcPreviousValue", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly).Invoke(b, Nothing), MineLin.Complex)
        b.CalcNextValue()
        Assert.Equal(0.0F, back().modulo, 4)
        b.RunType = BarrierRunTypes.BRunGoAndCome
        ' In go-and-come, stepping back at the start turns and climbs towards the end (|1.5+2j| =
        ' 2.5, |3+4j| = 5), then turns again at the end.
        Assert.Equal(2.5F, back().modulo, 4)
        Assert.Equal(5.0F, back().modulo, 4)
        Assert.Equal(2.5F, back().modulo, 4)
        ' A step longer than |3+4j| = 5 becomes a single step of 5.
        b.StepModule = 100
        Assert.Equal(1, b.NumberOfPoints)
        Assert.Equal(5.0F, b.StepModule, 4)
    End Sub

    <Fact>
    Public Sub L6_TheComplexBarrierReachesItsEndInEachRunType()
        ' Each tuple holds the run type, the start (re, im), the end (re, im) and the real parts
        ' expected; 1+1j to 3-1j in 4 points steps by 0.5-0.5j, and 3 to -1 steps by -1.
        Dim runs = {(BarrierRunTypes.BRunToTheEnd, 1.0F, 1.0F, 3.0F, -1.0F, {1.5, 2, 2.5, 3, 3, 3}),
                    (BarrierRunTypes.BRunGoAndCome, 1.0F, 1.0F, 3.0F, -1.0F, {1.5, 2, 2.5, 3, 2.5, 2, 1.5, 1, 1.5}),
                    (BarrierRunTypes.BRunAndReStart, 1.0F, 1.0F, 3.0F, -1.0F, {1.5, 2, 2.5, 3, 1, 1.5}),
                    (BarrierRunTypes.BRunAndReStart, 3.0F, 0.0F, -1.0F, 0.0F, {2, 1, 0, -1, 3, 2})}
        For Each r In runs
            Dim b As New BVComplexBarrier With {.FireType = FireTypes.FExternal, .RunType = r.Item1, .NumberOfPoints = 4}
            b.EndValue = New MineLin.Complex(r.Item4, r.Item5)
            b.InitValue = New MineLin.Complex(r.Item2, r.Item3)
            For Each re In r.Item6
                Dim v = b.CalcNextValue()
                ' Each value lies on the line from InitValue to EndValue.
                Dim im = r.Item3 + (re - r.Item2) * If(r.Item4 = r.Item2, 0, (r.Item5 - r.Item3) / (r.Item4 - r.Item2))
                Assert.Equal(re, v.real, 3)
                Assert.Equal(im, v.imaginario, 3)
            Next
        Next
    End Sub
End Class
