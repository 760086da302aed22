' Computes and draws the grid lines and value labels of one chart axis. BVFrameCalcXY handles
' linear scales only. It picks a rounded step from the value range, finds the first grid line and
' how many fit, then draws them across the plot area, either along a horizontal axis or a vertical
' one. BVFrameCalcXYNew adds logarithmic and decibel types. Its Calc and CalcInv map values to
' screen coordinates and back for the current type, and its CalcInternalValues and Draw choose the
' scale and drawing routine by type. Changing a rectangle, the orientation or the type clears
' blnIsCalculated, so the next Draw or Calc recomputes before using PEscale and POriginOrdinate.
Option Strict Off
Option Explicit On 
Public Class BVFrameCalcXY : Inherits BVFrameCalcBase
  Implements IFrameAxisXY

#Region "Miembros"
  ''' <summary>
  ''' Data value of the first grid line; subAxisOffset below is the screen coordinate of that same
  ''' line, and DrawLinear steps from both in parallel.
  ''' </summary>
  Protected subAxisOffsetValue As Single
  Protected subAxisOffset As Single
  ''' <summary>
  ''' Base-10 logarithm of the value range, refreshed on each recalculation.
  ''' </summary>
  Protected intDecadas As Single
  ''' <summary>
  ''' Screen distance between neighbouring grid lines: the data step intSubAxisLblIncrement
  ''' multiplied by PEscale.
  ''' </summary>
  Protected intSubAxisIncrement As Single
  ''' <summary>
  ''' Data distance between neighbouring grid lines, as chosen by GetSubDY.
  ''' </summary>
  Protected intSubAxisLblIncrement As Single

  ''' <summary>
  ''' Number of grid lines DrawLinear draws, counting from the first one.
  ''' </summary>
  Protected intNumberOfAxis As Integer
  ''' <summary>
  ''' Screen position of the zero line when zero lies inside the range, otherwise -1.
  ''' </summary>
  Protected intOffsetAxis0 As Single
  ''' <summary>
  ''' Tells DrawLinear whether to draw the zero line with PenAxis at POriginOrdinate.
  ''' </summary>
  Protected DrawAxis0 As Boolean
  ''' <summary>
  ''' False by default, so a new frame uses a vertical value axis with screen ends at Top and
  ''' Bottom.
  ''' </summary>
  Protected intIsHorizontal As Boolean

  Protected VAlignment As EVAlignment
  Protected HAlignment As EHAlignment
#End Region
#Region "Propiedades"

  ''' <summary>
  ''' Always reports Linear; a set leaves the type unchanged and only raises a message.
  ''' </summary>
  Public Overrides Property AxisType() As EAxisType
    Get
      AxisType = EAxisType.Linear
    End Get
    Set(ByVal axisValue As EAxisType)
      RaiseMessage("Only Linear Scale for Complex Plain is implemented")
    End Set
  End Property

  ''' <summary>
  ''' Changing the orientation resets label alignment and screen ends and forces a recalculation;
  ''' setting the current value does nothing.
  ''' </summary>
  Public Property IsHorizontal() As Boolean Implements IFrameAxisXY.IsHorizontal
    Get
      IsHorizontal = intIsHorizontal
    End Get
    Set(ByVal Value As Boolean)
      If intIsHorizontal <> Value Then
        intIsHorizontal = Value
        ' Horizontal axes put centred labels in the band under the plot; vertical axes right-align
        ' labels against the plot's left edge.
        If Value Then
          HAlignment = EHAlignment.Center
          VAlignment = EVAlignment.Botton
        Else
          VAlignment = EVAlignment.Center
          HAlignment = EHAlignment.Rigth
        End If
        ' The screen ends follow the new orientation, as the rectangle setters place them.
        intScreenMax = If(Value, RectPoints.Right, RectPoints.Top)
        intScreenMin = If(Value, RectPoints.Left, RectPoints.Bottom)
        blnIsCalculated = False
      End If
    End Set
  End Property

  ''' <summary>
  ''' The rectangle set here is the plot area; the outer frame is derived by adding XLabelsWidth on
  ''' the left, FrameBorders on the top and right, and YLabelsHeight underneath.
  ''' </summary>
  Public Overrides Property DrawingRectangle() As Rectangle
    Get
      DrawingRectangle = RectPoints
    End Get
    Set(ByVal tmpRect As Rectangle)
      RectPoints = tmpRect
      ' Example with XLabelsWidth 40, YLabelsHeight 20 and FrameBorders 5: plot (40,5,355,275)
      ' gives frame (0,0,400,300).
      RectWorld = New Rectangle(RectPoints.Left - XLabelsWidth, RectPoints.Top - FrameBorders, RectPoints.Width + FrameBorders + XLabelsWidth, RectPoints.Height + YLabelsHeight + FrameBorders)
      ' On a vertical axis the minimum maps to Bottom and the maximum to Top, so values grow
      ' upwards.
      If intIsHorizontal Then
        intScreenMax = RectPoints.Right
        intScreenMin = RectPoints.Left
      Else
        intScreenMax = RectPoints.Top
        intScreenMin = RectPoints.Bottom
      End If
      ' Screen and range are set independently; once both are known the engine becomes EReady, the
      ' only state in which Draw paints.
      If intEngineState = LocalEngineState.ERangeReady Then
        intEngineState = LocalEngineState.EReady
      ElseIf intEngineState = LocalEngineState.EInitializing Then
        intEngineState = LocalEngineState.EScreenReady
      End If
      blnIsCalculated = False
    End Set
  End Property

  ''' <summary>
  ''' Inverse of the DrawingRectangle setter: the plot area is the frame minus the label margins and
  ''' borders, so with the same margins frame (0,0,400,300) gives plot (40,5,355,275).
  ''' </summary>
  Public Overrides Property FrameRectangle() As Rectangle
    Get
      FrameRectangle = RectWorld
    End Get
    Set(ByVal tmpRect As Rectangle)
      RectWorld = tmpRect
      RectPoints = New Rectangle(RectWorld.Left + XLabelsWidth, RectWorld.Top + FrameBorders, RectWorld.Width - FrameBorders - XLabelsWidth, RectWorld.Height - YLabelsHeight - FrameBorders)
      If intIsHorizontal Then
        intScreenMax = RectPoints.Right
        intScreenMin = RectPoints.Left
      Else
        intScreenMax = RectPoints.Top
        intScreenMin = RectPoints.Bottom
      End If
      If intEngineState = LocalEngineState.ERangeReady Then
        intEngineState = LocalEngineState.EReady
      ElseIf intEngineState = LocalEngineState.EInitializing Then
        intEngineState = LocalEngineState.EScreenReady
      End If
      blnIsCalculated = False
    End Set
  End Property

  ''' <summary>
  ''' Redraws at once but keeps the computed scale, since alignment only moves labels.
  ''' </summary>
  Public Property VerticalLabelAlignment() As EVAlignment
    Get
      VerticalLabelAlignment = VAlignment
    End Get
    Set(ByVal tmpAlignment As EVAlignment)
      VAlignment = tmpAlignment
      Draw()
    End Set
  End Property

  Public Property HorizontalLabelAlignment() As EHAlignment
    Get
      HorizontalLabelAlignment = HAlignment
    End Get
    Set(ByVal tmpAlignment As EHAlignment)
      HAlignment = tmpAlignment
      Draw()
    End Set
  End Property
#End Region
#Region "Method"
  ''' <summary>
  ''' The rectangle passed in is treated as the outer frame, so the plot area is derived from it
  ''' through the FrameRectangle setter.
  ''' </summary>
  Public Sub New(ByVal DrawingRectangle As Rectangle, ByVal UsedGraph As Graphics, ByVal UsedPen As Pen, ByVal UsedFont As Font, ByVal UsedBrush As Brush, ByVal ArrayColors As BVSystemColors)
    MyBase.New(DrawingRectangle, UsedGraph, UsedPen, UsedFont, UsedBrush, ArrayColors)
    FrameRectangle = DrawingRectangle
    ' Set after the frame so both alignments start centred, whatever the base constructor left.
    HAlignment = EHAlignment.Center
    VAlignment = EVAlignment.Center
  End Sub
  ''' <summary>
  ''' Chooses a round grid step from the range. The range is divided by 10^iExpMin and the resulting
  ''' mantissa picks a multiplier between 0.2 and 10.
  ''' </summary>
  Protected Function GetSubDY(ByVal mintmp As Single, ByVal maxtmp As Single) As Single

    Dim difmax As Single
    Dim iExpMin As Single

    difmax = maxtmp - mintmp
    iExpMin = clsBVMathFunc.Order(difmax)
    ' Example: range 75 with iExpMin 1 gives mantissa 7.5, which falls under 10, so the step is
    ' 2×10 = 20; a mantissa of 4.7 would give step 10^iExpMin.
    difmax = difmax / System.Math.Pow(10.0#, iExpMin)
    If (difmax < 1.0#) Then
      GetSubDY = 0.2 * System.Math.Pow(10.0#, iExpMin)
    ElseIf (difmax < 2.0#) Then
      GetSubDY = 0.25 * System.Math.Pow(10.0#, iExpMin)
    ElseIf (difmax < 3.0#) Then
      GetSubDY = 0.5 * System.Math.Pow(10.0#, iExpMin)
    ElseIf (difmax < 6.0#) Then
      GetSubDY = System.Math.Pow(10.0#, iExpMin)
    ElseIf (difmax < 10.0#) Then
      GetSubDY = 2.0# * System.Math.Pow(10.0#, iExpMin)
    Else
      Diagnostics.Debugger.Break()
      GetSubDY = 10.0# * System.Math.Pow(10.0#, iExpMin)
    End If
  End Function
  ''' <summary>
  ''' Linear-only recalculation: it stores intDecadas, builds the grid and marks the scale as
  ''' computed.
  ''' </summary>
  Protected Overloads Sub CalcInternalValues(ByVal MinTmp As Single, ByVal MaxTmp As Single)

    intDecadas = clsBVMathFunc.Log10(MaxTmp - MinTmp)
    CalcLinearValues(MinTmp, MaxTmp)
    blnIsCalculated = True
  End Sub
  ''' <summary>
  ''' Lets the base CalcValues compute PEscale and POriginOrdinate from the range first; the grid
  ''' line positions below are derived from those.
  ''' </summary>
  Protected Sub CalcLinearValues(ByVal MinTmp As Single, ByVal MaxTmp As Single)
    Dim tmpValue As Single

    CalcValues(MinTmp, MaxTmp)
    intSubAxisLblIncrement = GetSubDY(MinTmp, MaxTmp)
    If (intSubAxisLblIncrement = 0) Then
      Diagnostics.Debugger.Break()
    End If
    DrawAxis0 = True
    ' Zero in range: the lines run through zero. Example: min -30, max 45, step 20 gives 1 +
    ' floor(2.25) - ceil(-1.5) = 4 lines, at -20, 0, 20 and 40, with the first one 1 step before
    ' the origin.
    If MaxTmp >= 0 And MinTmp <= 0 Then
      intNumberOfAxis = 1 + System.Math.Floor(MaxTmp / intSubAxisLblIncrement) - System.Math.Ceiling(MinTmp / intSubAxisLblIncrement)
      intOffsetAxis0 = POriginOrdinate
      intSubAxisIncrement = intSubAxisLblIncrement * PEscale
      subAxisOffsetValue = System.Math.Ceiling(MinTmp / intSubAxisLblIncrement) * intSubAxisLblIncrement
      subAxisOffset = intOffsetAxis0 + System.Math.Ceiling(MinTmp / intSubAxisLblIncrement) * intSubAxisIncrement
    Else
      If intAutoAdjustLimits Then
        ' Positive ranges whose minimum is at most a fifth of the maximum are widened down to
        ' zero. Example: 15..100 is drawn from 0, because 15 - 20 <= 0.
        If MaxTmp > 0 And MinTmp - 0.2 * MaxTmp <= 0 Then
          ' MinTmp is passed by value, so only this scale calculation changes, not the Min
          ' property.
          MinTmp = 0
          CalcValues(MinTmp, MaxTmp)
          intSubAxisLblIncrement = GetSubDY(MinTmp, MaxTmp)
          If (intSubAxisLblIncrement = 0) Then
            Diagnostics.Debugger.Break()
          End If
          intNumberOfAxis = System.Math.Floor(MaxTmp / intSubAxisLblIncrement) + 1
          intOffsetAxis0 = POriginOrdinate
          intSubAxisIncrement = intSubAxisLblIncrement * PEscale
          subAxisOffsetValue = 0
          subAxisOffset = intOffsetAxis0
        ElseIf MaxTmp - 0.2 * MinTmp >= 0 And MinTmp <= 0 Then
          MaxTmp = 0
          CalcValues(MinTmp, MaxTmp)
          intNumberOfAxis = -CInt(MinTmp / intSubAxisLblIncrement) + 1
          intOffsetAxis0 = POriginOrdinate
          intSubAxisLblIncrement = GetSubDY(MinTmp, MaxTmp)
          If (intSubAxisLblIncrement = 0) Then
            Diagnostics.Debugger.Break()
          End If
          intNumberOfAxis = 1 + System.Math.Floor(MaxTmp / intSubAxisLblIncrement) - System.Math.Ceiling(MinTmp / intSubAxisLblIncrement)
          intOffsetAxis0 = POriginOrdinate
          intSubAxisIncrement = intSubAxisLblIncrement * PEscale
          subAxisOffsetValue = System.Math.Ceiling(MinTmp / intSubAxisLblIncrement) * intSubAxisLblIncrement
          subAxisOffset = intOffsetAxis0 + System.Math.Ceiling(MinTmp / intSubAxisLblIncrement) * intSubAxisIncrement
        Else
          ' Zero out of range: lines start at the first multiple of the step above the minimum.
          ' Example: 12..97 with step 20 gives floor(85/20) = 4 lines, at 20, 40, 60 and 80.
          intNumberOfAxis = System.Math.Floor((MaxTmp - MinTmp) / intSubAxisLblIncrement)
          intOffsetAxis0 = -1
          intSubAxisIncrement = intSubAxisLblIncrement * PEscale
          tmpValue = System.Math.Ceiling(MinTmp / intSubAxisLblIncrement)
          subAxisOffsetValue = tmpValue * intSubAxisLblIncrement
          ' With no zero line the offset cannot come from the origin, so the first line's value is
          ' mapped to the screen through the base Calc.
          subAxisOffset = MyBase.Calc(subAxisOffsetValue)
        End If
      Else
        intNumberOfAxis = System.Math.Floor((MaxTmp - MinTmp) / intSubAxisLblIncrement)
        intOffsetAxis0 = -1
        ' Only this branch, with auto-adjust off, turns the zero line off.
        DrawAxis0 = False
        intSubAxisIncrement = intSubAxisLblIncrement * PEscale
        tmpValue = System.Math.Ceiling(MinTmp / intSubAxisLblIncrement)
        subAxisOffsetValue = tmpValue * intSubAxisLblIncrement
        subAxisOffset = MyBase.Calc(subAxisOffsetValue)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Same grid layout as CalcLinearValues, but without auto-adjusting the limits and without
  ''' calling CalcValues, so it uses the current PEscale and POriginOrdinate.
  ''' </summary>
  Protected Overrides Sub CalcValuesFromExternal(ByVal MinTmp As Single, ByVal MaxTmp As Single)

    Dim tmpValue As Single

    intSubAxisLblIncrement = GetSubDY(MinTmp, MaxTmp)
    If (intSubAxisLblIncrement = 0) Then
      Diagnostics.Debugger.Break()
    End If
    If MaxTmp >= 0 And MinTmp <= 0 Then
      intNumberOfAxis = 1 + System.Math.Floor(MaxTmp / intSubAxisLblIncrement) - System.Math.Ceiling(MinTmp / intSubAxisLblIncrement)
      intOffsetAxis0 = POriginOrdinate
      intSubAxisIncrement = intSubAxisLblIncrement * PEscale
      subAxisOffsetValue = System.Math.Ceiling(MinTmp / intSubAxisLblIncrement) * intSubAxisLblIncrement
      subAxisOffset = intOffsetAxis0 + System.Math.Ceiling(MinTmp / intSubAxisLblIncrement) * intSubAxisIncrement
    Else
      intNumberOfAxis = System.Math.Floor((MaxTmp - MinTmp) / intSubAxisLblIncrement)
      intOffsetAxis0 = -1
      intSubAxisIncrement = intSubAxisLblIncrement * PEscale
      tmpValue = System.Math.Ceiling(MinTmp / intSubAxisLblIncrement)
      subAxisOffsetValue = tmpValue * intSubAxisLblIncrement
      subAxisOffset = MyBase.Calc(subAxisOffsetValue)
    End If
  End Sub

  ''' <summary>
  ''' Does nothing until the engine is EReady; otherwise it recalculates the linear grid once per
  ''' invalidation and then paints.
  ''' </summary>
  Public Overrides Sub Draw()
    If EngineState = LocalEngineState.EReady Then
      If Not blnIsCalculated Then
        CalcLinearValues(Min, Max)
        blnIsCalculated = True
      End If
      DrawLinear()
    End If
  End Sub

  ''' <summary>
  ''' Walks intNumberOfAxis lines, advancing the screen position by intSubAxisIncrement and the
  ''' label value by intSubAxisLblIncrement, so each line and its value stay paired.
  ''' </summary>
  Protected Sub DrawLinear()
    Dim tmp As Single
    Dim tmpLabel As String
    Dim sizeLbl As SizeF
    Dim i As Integer
    Dim x As Single
    Dim y As Single
    Dim Signif As Integer

    ' Computed once from Max and Min, so every label on the axis is formatted the same way.
    Signif = objStrMath.CifrasSign(Max, Min, 2)
    If intIsHorizontal Then
      For i = 0 To intNumberOfAxis - 1
        tmp = subAxisOffset + (i * intSubAxisIncrement)
        intGraph.DrawLine(PenSubAxis, tmp, RectPoints.Bottom, tmp, RectPoints.Top)
        x = i * intSubAxisLblIncrement + subAxisOffsetValue
        tmpLabel = objStrMath.Multiplos(x, Signif, BraleBex.TypeOfDecimales.TDecimales)
        sizeLbl = intGraph.MeasureString(tmpLabel, drawFont)
        ' Horizontal alignment is relative to the grid line: Left ends the label at the line,
        ' Rigth starts it there.
        If HAlignment = EHAlignment.Left Then
          x = tmp - sizeLbl.Width
        ElseIf HAlignment = EHAlignment.Center Then
          x = tmp - sizeLbl.Width / 2
        ElseIf HAlignment = EHAlignment.Rigth Then
          x = tmp
        End If
        If VAlignment = EVAlignment.Botton Then
          y = RectWorld.Bottom - sizeLbl.Height - 1
        ElseIf VAlignment = EVAlignment.Center Then
          ' Centre places the label midway down the YLabelsHeight band between the plot bottom and
          ' the frame bottom.
          y = RectWorld.Bottom - (YLabelsHeight + sizeLbl.Height) / 2
        ElseIf VAlignment = EVAlignment.Top Then
          y = RectPoints.Bottom + 1
        End If
        intGraph.DrawString(tmpLabel, drawFont, drawBrush, x, y)
      Next i
      ' The zero line is drawn after the grid, so it lies on top of the grid line at the same
      ' position.
      If DrawAxis0 Then intGraph.DrawLine(PenAxis, POriginOrdinate, RectPoints.Bottom, POriginOrdinate, RectPoints.Top)
    Else
      For i = 0 To intNumberOfAxis - 1
        tmp = subAxisOffset + (i * intSubAxisIncrement)
        intGraph.DrawLine(PenSubAxis, RectPoints.Right, tmp, RectPoints.Left, tmp)
        y = i * intSubAxisLblIncrement + subAxisOffsetValue
        tmpLabel = objStrMath.Multiplos(y, Signif, BraleBex.TypeOfDecimales.TDecimales)
        sizeLbl = intGraph.MeasureString(tmpLabel, drawFont)
        ' On a vertical axis Botton puts the label's top edge on the line, so the text hangs below
        ' it; Top puts it above.
        If VAlignment = EVAlignment.Botton Then
          y = tmp
        ElseIf VAlignment = EVAlignment.Center Then
          y = tmp - sizeLbl.Height / 2
        ElseIf VAlignment = EVAlignment.Top Then
          y = tmp - sizeLbl.Height
        End If
        If HAlignment = EHAlignment.Rigth Then
          ' Labels are right-aligned against the end of the frame's left margin, 50 pixels wide.
          x = RectWorld.Left + XLabelsWidth - sizeLbl.Width
        ElseIf HAlignment = EHAlignment.Center Then
          x = RectWorld.Left + (XLabelsWidth - sizeLbl.Width) * 0.5
        ElseIf HAlignment = EHAlignment.Left Then
          x = RectWorld.Left + FrameBorders
        End If
        intGraph.DrawString(tmpLabel, drawFont, drawBrush, x, y)
      Next i
      If DrawAxis0 Then intGraph.DrawLine(PenAxis, RectPoints.Right, POriginOrdinate, RectPoints.Left, POriginOrdinate)
    End If
  End Sub
#End Region
End Class
''' <summary>
''' Extends the linear frame with Logarithmic and Decibell axis types stored in intAxisType,
''' starting as Linear.
''' </summary>
Public Class BVFrameCalcXYNew : Inherits BVFrameCalcXY

#Region "Properties"
  Public Overrides Property AxisType() As EAxisType
    Get
      AxisType = intAxisType
    End Get
    Set(ByVal axisValue As EAxisType)
      If intAxisType <> axisValue Then
        ' Log and decibel types need a positive minimum; otherwise a message is raised and the
        ' current type is kept.
        If axisValue = EAxisType.Decibell Or axisValue = EAxisType.Logarithmic Then
          If Min <= 0 Then
            RaiseMessage("In Logaritmic Scales Minimum value must be grater than 0")
            Exit Property
          End If
        End If
        intAxisType = axisValue
        blnIsCalculated = False
        Draw()
      End If
    End Set
  End Property

#End Region
#Region "Method"
  Public Sub New(ByVal DrawingRectangle As Rectangle, ByVal UsedGraph As Graphics, ByVal UsedPen As Pen, ByVal UsedFont As Font, ByVal UsedBrush As Brush, ByVal ArrayColors As BVSystemColors)
    MyBase.New(DrawingRectangle, UsedGraph, UsedPen, UsedFont, UsedBrush, ArrayColors)
    intAxisType = EAxisType.Linear
  End Sub
  ''' <summary>
  ''' Same inversion as CalcInv, returned as text; decibel results get a "dB" suffix, and with a
  ''' zero PEscale the overflow value is returned with the sign of the offset from the origin.
  ''' </summary>
  Public Shadows Function CalcInvToString(ByRef Value As Single) As String
    If Not blnIsCalculated Then
      CalcInternalValues()
    End If
    If intAxisType = EAxisType.Linear Then
      If PEscale <> 0 Then
        CalcInvToString = (Value - POriginOrdinate) / PEscale
      Else
        CalcInvToString = BVMathFunctions.intOverflow
      End If
    ElseIf intAxisType = EAxisType.Logarithmic Then
      If PEscale <> 0 Then
        CalcInvToString = System.Math.Pow(10.0#, ((Value - POriginOrdinate) / PEscale))
      Else
        If (Value - POriginOrdinate) > 0 Then
          CalcInvToString = BVMathFunctions.intOverflow
        Else
          CalcInvToString = -BVMathFunctions.intOverflow
        End If
      End If
    ElseIf intAxisType = EAxisType.Decibell Then
      If PEscale <> 0 Then
        ' Raises 10 to 0.05 times the offset in scale units, so an offset of 20 units gives 10.
        CalcInvToString = System.Math.Pow(10.0#, (0.05F * (Value - POriginOrdinate) / PEscale)) & "dB"
      Else
        If (Value - POriginOrdinate) > 0 Then
          CalcInvToString = BVMathFunctions.intOverflow & "dB"
        Else
          CalcInvToString = -BVMathFunctions.intOverflow & "dB"
        End If
      End If
    Else
      Diagnostics.Debugger.Break()
    End If
  End Function
  ''' <summary>
  ''' Converts a screen coordinate back to a data value for the current type, recalculating the
  ''' scale first if it was invalidated.
  ''' </summary>
  Public Overrides Function CalcInv(ByRef Value As Single) As Single
    If Not blnIsCalculated Then
      CalcInternalValues()
    End If
    If intAxisType = EAxisType.Linear Then
      CalcInv = MyBase.CalcInv(Value)
    ElseIf intAxisType = EAxisType.Logarithmic Then
      If PEscale <> 0 Then
        ' Undoes the log mapping: one PEscale step away from the origin is one decade, so an
        ' offset of 2×PEscale gives 100.
        CalcInv = System.Math.Pow(10.0#, ((Value - POriginOrdinate) / PEscale))
      Else
        If (Value - POriginOrdinate) > 0 Then
          CalcInv = BVMathFunctions.intOverflow
        Else
          CalcInv = -BVMathFunctions.intOverflow
        End If
      End If
    ElseIf intAxisType = EAxisType.Decibell Then
      If PEscale <> 0 Then
        CalcInv = System.Math.Pow(10.0#, (0.05F * (Value - POriginOrdinate) / PEscale))
      Else
        If (Value - POriginOrdinate) > 0 Then
          CalcInv = BVMathFunctions.intOverflow
        Else
          CalcInv = -BVMathFunctions.intOverflow
        End If
      End If
    Else
      Diagnostics.Debugger.Break()
    End If
  End Function
  ''' <summary>
  ''' Maps a data value to a screen coordinate for the current type; the log branch is the inverse
  ''' of the one in CalcInv.
  ''' </summary>
  Public Overrides Function Calc(ByRef Value As Single) As Single
    If Not blnIsCalculated Then
      CalcInternalValues()
    End If
    If intAxisType = EAxisType.Linear Then
      Calc = MyBase.Calc(Value)
    ElseIf intAxisType = EAxisType.Logarithmic Then
      If Value > 0 Then
        Calc = PEscale * System.Math.Log10(Value) + POriginOrdinate
      Else
        ' Zero and negative values have no logarithm; they are sent to the negative overflow
        ' position.
        Calc = -BVMathFunctions.intOverflow
      End If
    ElseIf intAxisType = EAxisType.Decibell Then
      ' The sign of a value is dropped before the decibel conversion, so -x and x land on the same
      ' position.
      Calc = clsBVMathFunc.DeciBell(System.Math.Abs(Value)) * PEscale + POriginOrdinate
    Else
      Diagnostics.Debugger.Break()
    End If
  End Function
  ''' <summary>
  ''' The decibel scale is a linear grid laid over the decibel values of the limits; Draw then uses
  ''' DrawLinear for it.
  ''' </summary>
  Protected Sub CalcDecibellValues(ByVal MinTmp As Single, ByVal MaxTmp As Single)

    If MinTmp > 0 And MaxTmp > 0 Then
      CalcLinearValues(clsBVMathFunc.DeciBell(System.Math.Abs(MinTmp)), clsBVMathFunc.DeciBell(System.Math.Abs(MaxTmp)))
    Else
      RaiseMessage("In Logaritmic Scales Minimum value must be grater than 0")
    End If
  End Sub
  Protected Sub CalcLogValues(ByVal MinTmp As Single, ByVal MaxTmp As Single)

    If MinTmp > 0 And MaxTmp > 0 Then
      ' Example: range 1..1000 over a 300-pixel axis starting at 0 gives PEscale = 300/3 = 100 and
      ' origin 0, so 10 maps to 100 and 100 maps to 200.
      PEscale = (intScreenMax - intScreenMin) / System.Math.Log10(MaxTmp / MinTmp)
      POriginOrdinate = intScreenMin - PEscale * clsBVMathFunc.Log10(MinTmp)
    Else
      RaiseMessage("In Logaritmic Scales Minimum value must be grater than 0")
    End If
  End Sub
  ''' <summary>
  ''' Chooses the scale routine by axis type and then refreshes SclNorm and OrdNorm from the new
  ''' PEscale and POriginOrdinate, unless ExtChange is set.
  ''' </summary>
  Protected Overloads Sub CalcInternalValues(ByVal MinTmp As Single, ByVal MaxTmp As Single)

    intDecadas = clsBVMathFunc.Log10(MaxTmp - MinTmp)
    If intAxisType = EAxisType.Linear Then
      CalcLinearValues(MinTmp, MaxTmp)
    ElseIf intAxisType = EAxisType.Logarithmic Then
      CalcLogValues(MinTmp, MaxTmp)
    ElseIf intAxisType = EAxisType.Decibell Then
      CalcDecibellValues(MinTmp, MaxTmp)
    Else
      Diagnostics.Debugger.Break()
    End If
    If Not ExtChange Then
      SclNorm.Reset(0, PEscale)
      OrdNorm.Reset(POriginOrdinate, 2 * POriginOrdinate)
    End If
    blnIsCalculated = True
  End Sub
  ''' <summary>
  ''' For the decibel type, the grid is computed over the decibel values of the limits, matching
  ''' CalcDecibellValues.
  ''' </summary>
  Protected Overrides Sub CalcValuesFromExternal(ByVal MinTmp As Single, ByVal MaxTmp As Single)

    intDecadas = clsBVMathFunc.Log10(MaxTmp - MinTmp)
    If intAxisType = EAxisType.Linear Then
      MyBase.CalcValuesFromExternal(MinTmp, MaxTmp)
    ElseIf intAxisType = EAxisType.Logarithmic Then
    ElseIf intAxisType = EAxisType.Decibell Then
      MyBase.CalcValuesFromExternal(clsBVMathFunc.DeciBell(System.Math.Abs(MinTmp)), clsBVMathFunc.DeciBell(System.Math.Abs(MaxTmp)))
    Else
      Diagnostics.Debugger.Break()
    End If
    blnIsCalculated = True
  End Sub
  ''' <summary>
  ''' Same as the two-argument overload, but it reads the current Min and Max; Calc, CalcInv and
  ''' Draw call it whenever blnIsCalculated is False.
  ''' </summary>
  Protected Overrides Sub CalcInternalValues()

    intDecadas = clsBVMathFunc.Log10(Max - Min)
    If intAxisType = EAxisType.Linear Then
      CalcLinearValues(Min, Max)
    ElseIf intAxisType = EAxisType.Logarithmic Then
      CalcLogValues(Min, Max)
    ElseIf intAxisType = EAxisType.Decibell Then
      CalcDecibellValues(Min, Max)
    Else
      Diagnostics.Debugger.Break()
    End If
    If Not ExtChange Then
      SclNorm.Reset(0, PEscale)
      OrdNorm.Reset(POriginOrdinate, 2 * POriginOrdinate)
    End If
    blnIsCalculated = True
  End Sub

  Public Overrides Sub Draw()
    If EngineState = LocalEngineState.EReady Then
      If Not blnIsCalculated Then
        CalcInternalValues()
        blnIsCalculated = True
      End If
      If intAxisType = EAxisType.Linear Then
        DrawLinear()
      ElseIf intAxisType = EAxisType.Logarithmic Then
        DrawLog()
      ElseIf intAxisType = EAxisType.Decibell Then
        ' The decibel grid was built in decibel units, so the linear drawing applies unchanged.
        DrawLinear()
      Else
        Diagnostics.Debugger.Break()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Draws a log axis whose range stays within one decade by stepping linearly. Lines fall every
  ''' Resolucion, a tenth of the range's order of magnitude, and every tenth step is emphasised.
  ''' </summary>
  Private Sub DrawLogSmall()

    Dim tmp As Single
    Dim intSignificant As Integer
    Dim tmpValue As Single
    Dim Resolucion As Single
    Dim sizeLbl As SizeF
    Dim min1010 As Single
    Dim max1010 As Single
    Dim i As Integer
    Dim tmpLabel As String
    Dim IncrLbl As Single
    Dim x As Single
    Dim y As Single
    Dim tmpValue2 As Single

    ' Limits come from the screen ends through CalcInv, so the lines cover what is actually
    ' visible.
    min1010 = CalcInv(intScreenMin)
    tmpValue = System.Math.Floor(min1010)
    max1010 = CalcInv(intScreenMax)
    Resolucion = clsBVMathFunc.Order(Max - Min)
    Resolucion = 0.1 * System.Math.Pow(10, Resolucion)
    ' i counts the steps from the last round value, a multiple of 10 steps, which becomes the base:
    ' 235 with a step of 1 starts at 230 + 5.
    i = System.Math.Round(tmpValue / Resolucion) Mod 10
    tmpValue2 = tmpValue
    tmpValue = tmpValue - i * Resolucion
    IncrLbl = 1
    intSignificant = objStrMath.CifrasSign(max1010, tmpValue, 2)
    If intIsHorizontal Then
      Do
        sizeLbl = intGraph.MeasureString("0000", drawFont)
        ' The pixel length of ten steps, measured in widths of a four-digit label, sets the label
        ' stride. Example: 120 px over 30 px labels gives 4, so only steps 0 and 5 are drawn;
        ' under 2 label widths only the base line is drawn.
        IncrLbl = System.Math.Abs(Calc(tmpValue + 10 * Resolucion) - Calc(tmpValue))
        IncrLbl = IncrLbl / sizeLbl.Width
        If IncrLbl < 2 Then
          IncrLbl = 10
        ElseIf IncrLbl < 5 Then
          IncrLbl = 5
        ElseIf IncrLbl < 10 Then
          IncrLbl = 2
        Else
          IncrLbl = 1
        End If

        Do
          tmp = PEscale * clsBVMathFunc.Log10(tmpValue2) + POriginOrdinate
          ' Lines left of the plot area, such as those before the first visible value, are
          ' skipped, but stepping goes on.
          If tmp > RectPoints.Left Then
            tmpLabel = objStrMath.Multiplos(tmpValue2, intSignificant, BraleBex.TypeOfDecimales.TDecimales)
            sizeLbl = intGraph.MeasureString(tmpLabel, drawFont)
            If HAlignment = EHAlignment.Left Then
              x = tmp - sizeLbl.Width
            ElseIf HAlignment = EHAlignment.Center Then
              x = tmp - sizeLbl.Width / 2
            ElseIf HAlignment = EHAlignment.Rigth Then
              x = tmp
            End If
            If VAlignment = EVAlignment.Botton Then
              y = RectWorld.Bottom - sizeLbl.Height - 1
            ElseIf VAlignment = EVAlignment.Center Then
              y = RectWorld.Bottom - (YLabelsHeight + sizeLbl.Height) / 2
            ElseIf VAlignment = EVAlignment.Top Then
              y = RectPoints.Bottom + 1
            End If
            ' Step 0 is the round base value, drawn with the axis pen and main brush; intermediate
            ' steps use the sub-axis pen and brush.
            If i = 0 Then
              intGraph.DrawString(tmpLabel, drawFont, drawBrush, x, y)
              intGraph.DrawLine(PenAxis, tmp, RectPoints.Bottom, tmp, RectPoints.Top)
            Else
              intGraph.DrawString(tmpLabel, drawFont, SubAxisBrush, x, y)
              intGraph.DrawLine(PenSubAxis, tmp, RectPoints.Bottom, tmp, RectPoints.Top)
            End If
          End If
          i = i + IncrLbl
          tmpValue2 = tmpValue + i * Resolucion
          ' Stops the whole routine as soon as the next value reaches the visible maximum.
          If tmpValue2 >= max1010 Then Exit Sub
        Loop While i < 10
        ' Moves the base up by ten steps and restarts the step count for the next block.
        tmpValue = tmpValue + 10 * Resolucion
        i = 0
        tmpValue2 = tmpValue
      Loop While tmpValue2 < max1010
    Else
      sizeLbl = intGraph.MeasureString("0000", drawFont)

      Do
        IncrLbl = System.Math.Abs(Calc(tmpValue + 10 * Resolucion) - Calc(tmpValue))
        IncrLbl = IncrLbl / sizeLbl.Height

        ' Vertical thresholds compare label heights and never drop below every fifth step.
        If IncrLbl < 10 Then
          IncrLbl = 5
        ElseIf IncrLbl < 20 Then
          IncrLbl = 2
        Else
          IncrLbl = 1
        End If

        Do
          tmp = PEscale * clsBVMathFunc.Log10(tmpValue2) + POriginOrdinate
          If tmp < RectPoints.Bottom Then
            tmpLabel = objStrMath.Multiplos(tmpValue2, intSignificant, BraleBex.TypeOfDecimales.TDecimales)
            sizeLbl = intGraph.MeasureString(tmpLabel, drawFont)
            If VAlignment = EVAlignment.Botton Then
              y = tmp
            ElseIf VAlignment = EVAlignment.Center Then
              y = tmp - sizeLbl.Height / 2
            ElseIf VAlignment = EVAlignment.Top Then
              y = tmp - sizeLbl.Height
            End If
            If HAlignment = EHAlignment.Rigth Then
              x = RectWorld.Left + XLabelsWidth - sizeLbl.Width
            ElseIf HAlignment = EHAlignment.Center Then
              x = RectWorld.Left + (XLabelsWidth - sizeLbl.Width) * 0.5
            ElseIf HAlignment = EHAlignment.Left Then
              x = RectWorld.Left + FrameBorders
            End If
            If i = 0 Then
              intGraph.DrawLine(PenAxis, RectPoints.Right, tmp, RectPoints.Left, tmp)
              intGraph.DrawString(tmpLabel, drawFont, drawBrush, x, y)
            Else
              intGraph.DrawString(tmpLabel, drawFont, SubAxisBrush, x, y)
              intGraph.DrawLine(PenSubAxis, RectPoints.Right, tmp, RectPoints.Left, tmp)
            End If
          End If
          i = i + IncrLbl
          tmpValue2 = tmpValue + i * Resolucion
          If tmpValue2 >= max1010 Then Exit Sub
        Loop While i < 10
        i = 0
        tmpValue = tmpValue + 10 * Resolucion
        tmpValue2 = tmpValue
      Loop While tmpValue2 < max1010
    End If
  End Sub

  ''' <summary>
  ''' Draws a decade-based log grid: for each decade i it draws lines at 1..9 × 10^i, with decade
  ''' lines on the axis pen. Intermediate labels are drawn only while they do not overlap the
  ''' previous one.
  ''' </summary>
  Protected Sub DrawLog()

    Dim tmpLabel As String
    Dim intSignificant As Integer
    Dim min1010 As Integer
    Dim max1010 As Integer
    Dim sizeLbl As SizeF
    Dim x As Single
    Dim y As Single
    Dim PointL As Single
    Dim PointX As Boolean
    Dim count As Single
    Dim valueMin As Integer
    Dim intSignificant2 As Single

    ' Decade exponents of the values at both screen ends; if both ends fall in the same decade,
    ' DrawLogSmall draws the grid instead.
    min1010 = clsBVMathFunc.Order(CalcInv(intScreenMin))
    max1010 = clsBVMathFunc.Order(CalcInv(intScreenMax))

    If max1010 > min1010 Then
      PointX = False
      intSignificant = objStrMath.CifrasSign(Max, Min, 2)
      ' First mantissa in the lowest decade. Example: Min 3.2 with exponent 0 gives 4, so lines
      ' run 4..9, then 10, 20 and on; later decades restart at 1.
      valueMin = System.Math.Ceiling(Min / System.Math.Pow(10.0#, min1010))
      If intIsHorizontal Then
        For i As Integer = min1010 To max1010
          Do
            intSignificant2 = System.Math.Pow(10, i) * valueMin
            PointL = PEscale * clsBVMathFunc.Log10(intSignificant2) + POriginOrdinate
            ' Drawing ends at the first line past the plot's right edge.
            If PointL >= RectPoints.Right Then Exit Sub
            If valueMin = 1 Then
              intGraph.DrawLine(PenAxis, PointL, RectPoints.Bottom, PointL, RectPoints.Top)
            Else
              intGraph.DrawLine(PenSubAxis, PointL, RectPoints.Bottom, PointL, RectPoints.Top)
            End If
            tmpLabel = objStrMath.Multiplos(intSignificant2, intSignificant, BraleBex.TypeOfDecimales.TDecimales)
            sizeLbl = intGraph.MeasureString(tmpLabel, drawFont)
            If HAlignment = EHAlignment.Left Then
              x = PointL - sizeLbl.Width
            ElseIf HAlignment = EHAlignment.Center Then
              x = PointL - sizeLbl.Width / 2
            ElseIf HAlignment = EHAlignment.Rigth Then
              x = PointL
            End If
            If VAlignment = EVAlignment.Botton Then
              y = RectWorld.Bottom - sizeLbl.Height - 1
            ElseIf VAlignment = EVAlignment.Center Then
              y = RectWorld.Bottom - (YLabelsHeight + sizeLbl.Height) / 2
            ElseIf VAlignment = EVAlignment.Top Then
              y = RectPoints.Bottom + 1
            End If
            ' Decade labels are always drawn and reset the overlap tracking; count records the
            ' right edge of the last drawn label.
            If valueMin = 1 Then
              intGraph.DrawString(tmpLabel, drawFont, drawBrush, x, y)
              PointX = False
              count = x + sizeLbl.Width
            Else
              ' An intermediate label is drawn only if it starts right of the previous label's
              ' end; once one is skipped, PointX suppresses the rest until the next decade label.
              If count < x And Not PointX Then
                count = x + sizeLbl.Width
                intGraph.DrawString(tmpLabel, drawFont, SubAxisBrush, x, y)
              Else
                PointX = True
              End If
            End If
            valueMin = valueMin + 1
          Loop While valueMin < 10
          valueMin = 1
        Next i
      Else
        For i As Integer = min1010 To max1010
          Do
            intSignificant2 = System.Math.Pow(10, i) * valueMin
            PointL = PEscale * clsBVMathFunc.Log10(intSignificant2) + POriginOrdinate
            ' Vertical drawing ends at the first line at or above the frame's top edge.
            If PointL <= RectWorld.Top Then Exit Sub
            If valueMin = 1 Then
              intGraph.DrawLine(PenAxis, RectPoints.Right, PointL, RectPoints.Left, PointL)
            Else
              intGraph.DrawLine(PenSubAxis, RectPoints.Right, PointL, RectPoints.Left, PointL)
            End If
            tmpLabel = objStrMath.Multiplos(intSignificant2, intSignificant, BraleBex.TypeOfDecimales.TDecimales)
            sizeLbl = intGraph.MeasureString(tmpLabel, drawFont)
            If HAlignment = EHAlignment.Rigth Then
              x = RectWorld.Left + XLabelsWidth - sizeLbl.Width
            ElseIf HAlignment = EHAlignment.Center Then
              x = RectWorld.Left + (XLabelsWidth - sizeLbl.Width) * 0.5
            ElseIf HAlignment = EHAlignment.Left Then
              x = RectWorld.Left + FrameBorders
            End If
            If VAlignment = EVAlignment.Botton Then
              y = PointL
            ElseIf VAlignment = EVAlignment.Center Then
              y = PointL - sizeLbl.Height / 2
            ElseIf VAlignment = EVAlignment.Top Then
              y = PointL - sizeLbl.Height
            End If
            ' count holds the last drawn label's top minus one label height; a new label is drawn
            ' only when its top is above that, so it ends above the previous label. The zero check
            ' lets the first label through.
            If valueMin = 1 Or count = 0 Then
              intGraph.DrawString(tmpLabel, drawFont, drawBrush, x, y)
              PointX = False
              count = y - sizeLbl.Height
            Else
              If count > y And Not PointX Then
                count = y - sizeLbl.Height
                intGraph.DrawString(tmpLabel, drawFont, drawBrush, x, y)
              Else
                PointX = True
              End If
            End If
            valueMin = valueMin + 1
          Loop While valueMin < 10
          valueMin = 1
        Next i
      End If
    Else
      DrawLogSmall()
    End If
  End Sub
#End Region
End Class
