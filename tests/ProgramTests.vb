' P1-P8: the 3D window, driven as Main and the user drive it.
Imports System.Numerics

''' <summary>P1: the program started through its own Main, whose loop ends with the window.</summary>
Public Class StartTests
    <Fact>
    Public Sub P1_MainLoadsSinOfTheDefaultGridIntoTheVertexBuffer()
        ' The timer's tick fills these, and they are checked only after Main returns.
        Dim state As EEngineState, heights As New List(Of Single), count As Integer, indices As Integer() = Nothing, formula As String = Nothing
        ' A timer made before Main ticks inside Main's own loop: it reads the buffers and closes
        ' the window once Main has let the handlers run.
        Dim t As New Timer With {.Interval = 100}
        ' This runs inside Main's message loop: it waits until the window exists and Main has set
        ' blnAllowEvents, then stops itself so it reads only once.
        AddHandler t.Tick, Sub()
                               Dim frm = Application.OpenForms.OfType(Of BVFrm)().FirstOrDefault()
                               If frm Is Nothing OrElse Not CBool(GetField(frm, "blnAllowEvents")) Then Return
                               t.Stop()
                               ' The window is closed in Finally so Main's loop ends even if a
                               ' read throws.
                               Try
                                   state = Visor(frm).EngineState
                                   ' These are two corners and two inner cells of the default
                                   ' grid.
                                   For Each uv In {({0, 0}), ({10, 37}), ({48, 5}), ({49, 49})}
                                       heights.Add(Height(Visor(frm), uv(0), uv(1)))
                                   Next
                                   count = Vertices(Visor(frm)).Length
                                   indices = CType(Device(frm).Indices.Data, Integer())
                                   formula = frm.CboString2Parse.Text
                               Finally
                                   frm.Close()
                               End Try
                           End Sub
        t.Start()
        BVFrm.Main()
        t.Dispose()
        Assert.Equal(EEngineState.EReady, state)
        Dim cells = {({0, 0}), ({10, 37}), ({48, 5}), ({49, 49})}
        For i = 0 To 3
            ' Each height must be the real part of sin(0.3*z) at that cell's grid point.
            Assert.Equal(Complex.Sin(0.3 * ProgramTests.Z(cells(i)(0), cells(i)(1))).Real, heights(i), 3)
        Next
        Assert.Equal(50 * 50, count)
        ' Two triangles join every cell, the last row and column included.
        Assert.Equal(49 * 49 * 6, indices.Length)
        ' The highest index names the last of the 2500 vertices, which is 2499.
        Assert.Equal(50 * 50 - 1, indices.Max())
        Assert.Equal("sin(0.3*z)", formula)
        Assert.Empty(Application.OpenForms.OfType(Of BVFrm)())
    End Sub
End Class

Public Class ProgramTests
    Inherits WindowFixture

    ''' <summary>f at grid cell (u, v) of the default 50x50 grid over -10..10.</summary>
    Friend Shared Function Z(ByVal u As Integer, ByVal v As Integer) As Complex
        ' The real part comes from u and the imaginary part from v, in 49 steps of 20/49: u = 0
        ' gives -10, u = 49 gives 10 and u = 7 gives about -7.143.
        Return New Complex(-10 + 20 / 49 * u, -10 + 20 / 49 * v)
    End Function

    Private Sub Enter(ByVal formula As String)
        frm.CboString2Parse.Text = formula
        ' The Enter key (character 13) goes to the box's private key handler, and one loop pass
        ' then lets the engine draw the result.
        CallMethod(frm, "CboString2Parse_KeyPress", frm.CboString2Parse, New KeyPressEventArgs(ChrW(13)))
        LoopPass(frm)
    End Sub

    Private Function Sinc(ByVal r As Double) As Double
        ' At r = 0, sin(r)/r would be 0/0, so the limit 1 is returned.
        Return If(r = 0, 1, Math.Sin(r) / r)
    End Function

    <Fact>
    Public Sub P2_EnterRecomputesTheSurfaceAndKeepsTheFormulaInTheHistory()
        Enter("z^2+40")
        Assert.Equal("OK", frm.SttsBrMain.Panels(0).Text)
        ' The new formula's real part at cell (7, 30) must reach the vertex buffer.
        Assert.Equal((Z(7, 30) * Z(7, 30) + 40).Real, Height(Visor(frm), 7, 30), 2)
        Assert.Contains("z^2+40", frm.CboString2Parse.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub P2_ABadFormulaShowsItsParseErrorAndStaysOutOfTheHistory()
        ' One cell's height is taken before the bad formulas, to show that they leave the surface
        ' as it was.
        Dim before = Height(Visor(frm), 12, 34)
        ' An empty formula ends as a bad one does, and the same formula as before runs again.
        Enter("")
        Assert.Equal("Error ENoString", frm.SttsBrMain.Panels(0).Text)
        Assert.Equal(before, Height(Visor(frm), 12, 34))
        Enter("sin(0.3*z)")
        Assert.Equal("OK", frm.SttsBrMain.Panels(0).Text)
        Enter("sin(z")
        Assert.Equal(before, Height(Visor(frm), 12, 34))
        Assert.True(frm.ChkAutoScale.Checked)
        Assert.StartsWith("Error ", frm.SttsBrMain.Panels(0).Text)
        ' The status is "Error " followed by the enum name of the storage's ParseResult.
        Assert.Equal("Error " & [Enum].GetName(GetType(TypeOfParseError), Storage(frm).ParseResult), frm.SttsBrMain.Panels(0).Text)
        Assert.DoesNotContain("sin(z", frm.CboString2Parse.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub P2_AStorageThatWasReplacedNoLongerReachesTheSurface()
        Dim other As New Storage3DParseU With {.StrToParse = "z*z"}
        ' After the swap the visor's points must follow only the new storage; a change to the old
        ' one must not replace them.
        Visor(frm).InputStorage = other
        Storage(frm).StrToParse = "z"
        Assert.Same(other.DataArray, GetField(Visor(frm), "points"))
        other.StrToParse = "2*z"
        Assert.Same(other.DataArray, GetField(Visor(frm), "points"))
    End Sub

    <Fact>
    Public Sub P2_TheHistoryDropsItsOldestEntriesPastSix()
        For Each f In {"z+1", "z+2", "z+3", "z+4"}
            Enter(f)
        Next
        ' Four new formulas still leave six entries, with the newest last at index 5.
        Assert.Equal(6, frm.CboString2Parse.Items.Count)
        Assert.Equal("z+4", frm.CboString2Parse.Items(5))
    End Sub

    <Fact>
    Public Sub P3_XYModeComputesFOfXAndYAndLabelsTheAxisY()
        ' In XY mode the default formula gives sinc of the distance from the origin: at cell (12,
        ' 40), x ≈ -5.10 and y ≈ 6.33, so r ≈ 8.13.
        frm.MenuItemXY.PerformClick()
        LoopPass(frm)
        Dim x = -10 + 20 / 49 * 12, y = -10 + 20 / 49 * 40
        Assert.Equal(Sinc(Math.Sqrt(x * x + y * y)), Height(Visor(frm), 12, 40), 3)
        Assert.Equal("y", GetField(Visor(frm), "LblYAxis"))
        frm.MenuItemC.PerformClick()
        ' Switching back to complex mode relabels the axis "jy".
        Assert.Equal("jy", GetField(Visor(frm), "LblYAxis"))
    End Sub

    <Fact>
    Public Sub P4_EachViewPartShowsItsPartOfF()
        Dim f = Complex.Sin(0.3 * Z(20, 3))
        ' Complex.Phase lies in -π..π and is negative at this cell (about -2.13), so 2π is added
        ' to match the angle the visor shows.
        Dim parts = {(frm.MenuItemR, f.Real), (frm.MenuItemI, f.Imaginary), (frm.MenuItemM, f.Magnitude), (frm.MenuItemA, f.Phase + 2 * Math.PI)}
        For Each part In parts
            part.Item1.PerformClick()
            Assert.True(part.Item1.Checked)
            Assert.Equal(part.Item2, Height(Visor(frm), 20, 3), 3)
            Assert.Equal(Visor(frm).ScaleY, frm.BvUpDwnYScale.Value)
        Next
    End Sub

    <Fact>
    Public Sub P4_TheVisorsSubGraphModeInTheGridShowsThatPart()
        ' The mode is set on the visor, and it must reach both the storage and the vertices.
        Visor(frm).SubGraphMode = SubGraphType.TModule
        Assert.Equal(Complex.Sin(0.3 * Z(0, 0)).Magnitude, Height(Visor(frm), 0, 0), 3)
        Assert.Equal(SubGraphType.TModule, Storage(frm).SubGraphMode)
    End Sub

    <Fact>
    Public Sub P4_ModuleOfAnXYFormulaIsItsMagnitude()
        frm.MenuItemXY.PerformClick()
        frm.MenuItemM.PerformClick()
        Dim x = -10 + 20 / 49 * 2, y = -10 + 20 / 49 * 2
        ' In XY mode the value is real, so its modulus is its absolute value.
        Assert.Equal(Math.Abs(Sinc(Math.Sqrt(x * x + y * y))), Height(Visor(frm), 2, 2), 3)
    End Sub

    <Fact>
    Public Sub P5_PointsAndRangesReachTheBuffersAtOnce()
        frm.BvUpDwnNPoints.Value = 60
        ' No loop pass is needed: the vertex buffer holds 3600 vertices as soon as the spinner
        ' changes.
        Assert.Equal(60 * 60, Vertices(Visor(frm)).Length)
        frm.BvUpDwnXStart.Value = -5
        ' With X running from -5 to 10 over 59 steps, cell 30 has real part -5 + 450/59 ≈ 2.63,
        ' while Y keeps -10..10.
        Dim zz As New Complex(-5 + 15 / 59 * 30, -10 + 20 / 59 * 4)
        Assert.Equal(Complex.Sin(0.3 * zz).Real, Height(Visor(frm), 30, 4), 3)
        frm.BvUpDwnNPoints.Value = 200
        Assert.Equal(200 * 200, Vertices(Visor(frm)).Length)
        frm.BvUpDwnYEnd.Value = 0
        ' Y now ends at 0, so the imaginary step is 10/199 and cell 150 sits at about -2.46.
        Dim zz2 As New Complex(-5 + 15 / 199 * 100, -10 + 10 / 199 * 150)
        Assert.Equal(Complex.Sin(0.3 * zz2).Real, Height(Visor(frm), 100, 150), 3)
        LoopPass(frm)
    End Sub

    <Fact>
    Public Sub P5_AYScaleTypedWithAutoScaleOffSurvivesADataChange()
        frm.ChkAutoScale.Checked = False
        frm.BvUpDwnYScale.Value = 3
        Enter("z^2")
        ' With auto scale off, the typed scale 3 survives the new formula, and axis vertex 3 sits
        ' at AxisLenght / 3.
        Assert.Equal(3.0F, Visor(frm).ScaleY)
        Dim axis = AxisVertices(Visor(frm))(3).Y
        Assert.Equal(CSng(GetField(Visor(frm), "AxisLenght")) / 3, axis, 3)
        Enter("z^2/10")
        frm.ChkAutoScale.Checked = True
        ' Turning auto scale back on recomputes the scale from the z^2/10 data and copies it into
        ' the spinner.
        Assert.Equal(2.00083F, Visor(frm).ScaleY, 3)
        Assert.Equal(Visor(frm).ScaleY, frm.BvUpDwnYScale.Value)
        Enter("z^3")
        Assert.NotEqual(3.0F, Visor(frm).ScaleY)
    End Sub

    <Fact>
    Public Sub P5_GeneralScaleAndProportionalPlaneReachTheVisor()
        frm.BvUpDwnGralScale.Value = 2
        Assert.Equal(2.0F, Visor(frm).ScaleGral)
        frm.BvUpDwnYStart.Value = 0
        frm.BvUpDwnYEnd.Value = 5
        frm.ChkXYProportional.Checked = True
        Assert.True(Visor(frm).PlaneXYIsProportional)
        ' Y spans 0..5 against X's -10..10, so the Z axis is scaled to 5 / 20 = 0.25 of the X
        ' scale.
        Assert.Equal(0.25F, CSng(GetField(Visor(frm), "intGrlAxisZScale")) / CSng(GetField(Visor(frm), "intXScale")), 4)
        frm.ChkXYProportional.Checked = False
        Assert.Equal(GetField(Visor(frm), "intXScale"), GetField(Visor(frm), "intGrlAxisZScale"))
    End Sub

    <Fact>
    Public Sub P6_EachColourModeWritesItsAxisColourIntoTheBuffer()
        ' Each colour mode is paired with the colour it writes into the first axis vertex.
        Dim modes = {(frm.MenuItemPrinterMode, Color.Black), (frm.MenuItemUserMode, Color.LightCyan), (frm.MenuItemScreenMode, Color.White)}
        For Each m In modes
            m.Item1.PerformClick()
            Assert.True(m.Item1.Checked)
            Assert.Equal(m.Item2.ToArgb(), AxisVertices(Visor(frm))(0).Color)
        Next
    End Sub

    <Fact>
    Public Sub P6_AGradientRecoloursTheSurfaceAndMovesTheMenuCheck()
        Dim before = Vertices(Visor(frm)).Select(Function(p) p.Color).ToArray()
        frm.MnuItmColorEmerald.PerformClick()
        Assert.True(frm.MnuItmColorEmerald.Checked)
        Assert.False(frm.MnuItmColorFire.Checked)
        Assert.NotEqual(before, Vertices(Visor(frm)).Select(Function(p) p.Color).ToArray())
    End Sub

    <Fact>
    Public Sub P6_CustomReadsColorEscaleFromTheCurrentFolderOrKeepsTheCheck()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "minelin-colours")
        IO.Directory.CreateDirectory(folder)
        Dim old = Environment.CurrentDirectory
        Try
            ' The custom gradient is read from ColorEscale.bmp in the current directory, so the
            ' test points that directory at a temp folder and restores it in Finally.
            Environment.CurrentDirectory = folder
            ' Without the file, the custom item must leave the check on the previous gradient.
            IO.File.Delete(IO.Path.Combine(folder, "ColorEscale.bmp"))
            frm.MnuItmColorNViolet.PerformClick()
            frm.MnuItmColorCustom.PerformClick()
            Assert.True(frm.MnuItmColorNViolet.Checked)
            Assert.False(frm.MnuItmColorCustom.Checked)
            ' An all-magenta 102x500 image makes every vertex magenta, whatever its height.
            Using bmp As New Bitmap(102, 500)
                Using g = Graphics.FromImage(bmp)
                    g.Clear(Color.Magenta)
                End Using
                bmp.Save(IO.Path.Combine(folder, "ColorEscale.bmp"), Imaging.ImageFormat.Bmp)
            End Using
            frm.MnuItmColorCustom.PerformClick()
            Assert.True(frm.MnuItmColorCustom.Checked)
            Assert.All(Vertices(Visor(frm)), Sub(p) Assert.Equal(Color.Magenta.ToArgb(), p.Color))
            Dim rgb = CType(GetField(Visor(frm), "objRGBValue"), RGBFunctions)
            rgb.OffsetY = 50
            Assert.Equal(50, rgb.OffsetY)
            ' Half levels stay in their own channel.
            Dim grey As Single = &H646464
            ' The mask keeps only the upper two bytes of the result, so the low byte is not
            ' compared.
            Assert.Equal(&H4B4B00, CInt(rgb.RGBGhost(grey, 51, False)) And &HFFFF00)
        Finally
            Environment.CurrentDirectory = old
        End Try
    End Sub

    <Fact>
    Public Sub P8_ADragOnThePanelTurnsTheSurface()
        Dim v = Visor(frm)
        Dim x0 = v.XRotation, y0 = v.YRotation
        For i = 1 To 20
            ' Twenty left-button moves, each 3 pixels left and 3 down, must turn both rotations.
            CallMethod(frm.Panel1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 100 - 3 * i, 100 + 3 * i, 0))
            LoopPass(frm)
        Next
        Assert.NotEqual(x0, v.XRotation)
        Assert.NotEqual(y0, v.YRotation)
        Dim x1 = v.XRotation
        ' A move with no button held must leave the rotation where it was.
        CallMethod(frm.Panel1, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 10, 10, 0))
        LoopPass(frm)
        Assert.Equal(x1, v.XRotation)
    End Sub

    <Fact>
    Public Sub P8_ADragStartsFromTheViewThatWasSet()
        Dim v = Visor(frm)
        v.XRotation = 40
        For i = 1 To 3
            ' Three one-pixel moves to the right from a set rotation of 40 must end between 35 and
            ' 39, so the drag starts from the value that was set.
            CallMethod(frm.Panel1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 100 + i, 100, 0))
            LoopPass(frm)
        Next
        Assert.InRange(v.XRotation, 35, 39)
    End Sub

    <Fact>
    Public Sub P8_AClickOnThePanelShowsTheVisorWhoseRotationIsInDegrees()
        frm.PropertyGrid1.SelectedObject = Nothing
        CallMethod(frm, "OnPanel_Click", frm.Panel1, EventArgs.Empty)
        Assert.Same(Visor(frm), frm.PropertyGrid1.SelectedObject)
        Visor(frm).XRotation = 90
        ' XRotation is given in degrees and stored in radians: 90 becomes π/2, and -115 becomes
        ' about -2.007.
        Assert.Equal(Math.PI / 2, CSng(GetField(Visor(frm), "xAngle")), 4)
        Assert.Equal(90, Visor(frm).XRotation)
        Visor(frm).YRotation = -115
        Assert.Equal(-115 * Math.PI / 180, CSng(GetField(Visor(frm), "yAngle")), 4)
    End Sub

    <Fact>
    Public Sub P8_FullScreenMovesTheDrawingAndBack()
        frm.MnuItmFullScreen.PerformClick()
        Dim fs = Application.OpenForms.OfType(Of FrmFullScreen)().Single()
        Assert.True(frm.MnuItmFullScreen.Checked)
        ' Full screen retargets the device to the FrmFullScreen window; the second click moves it
        ' back to Panel1 and closes that window.
        Assert.Same(fs, Device(frm).Target)
        frm.MnuItmFullScreen.PerformClick()
        Assert.False(frm.MnuItmFullScreen.Checked)
        Assert.Same(frm.Panel1, Device(frm).Target)
        Assert.Empty(Application.OpenForms.OfType(Of FrmFullScreen)())
        LoopPass(frm)
        ' After the return, one loop pass leaves the 50x50 vertex buffer intact.
        Assert.Equal(50 * 50, Vertices(Visor(frm)).Length)
    End Sub

    <Fact>
    Public Sub P8_EscLeavesFullScreen()
        frm.MnuItmFullScreen.PerformClick()
        ' Escape sent to the full-screen window's key handler does what the menu's second click
        ' does.
        CallMethod(Application.OpenForms.OfType(Of FrmFullScreen)().Single(), "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Assert.False(frm.MnuItmFullScreen.Checked)
        Assert.Same(frm.Panel1, Device(frm).Target)
    End Sub

    <Fact>
    Public Sub P8_CopyToClipboardSaysItIsNotDoneIn3D()
        frm.MenuItemCopy.PerformClick()
        Assert.Equal("Copy Does Not implemented in 3D Graph", frm.SttsBrPnl1.Text)
    End Sub

    <Fact>
    Public Sub P8_AboutShowsUntilClosed()
        Dim seen As FrmAbout = Nothing
        Dim t As New Timer With {.Interval = 50}
        ' The click on About does not return while its window is open, so this tick runs inside
        ' that window, finds it and closes it through its accept button.
        AddHandler t.Tick, Sub()
                               seen = Application.OpenForms.OfType(Of FrmAbout)().FirstOrDefault()
                               If seen IsNot Nothing Then
                                   t.Stop()
                                   CType(seen.AcceptButton, Button).PerformClick()
                               End If
                           End Sub
        t.Start()
        frm.MenuItemAbout.PerformClick()
        Assert.NotNull(seen)
        Assert.False(seen.Created)
    End Sub
End Class
