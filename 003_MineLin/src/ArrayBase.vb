' Maps a range of data values onto a range of screen coordinates and supplies the colours used to
' draw them. BVMaxMinBase holds the data limits, and BVScaleBase adds the screen limits. Every
' setter clears blnIsCalculated, so the next Scale, OriginOrdinate, Calc or CalcInv call first
' rebuilds PEscale and POriginOrdinate in CalcInternalValues. BVScaleInvBase flips that mapping so
' that Max lands on ScreenMin. RGBFunctions uses the rows of a gradient bitmap as its screen
' range, so a scaled value selects a pixel colour. BVSystemColors keeps a named colour table
' filled from per-mode defaults.
#Region "Base Classes"

''' <summary>
''' Holds three symbol names: one for a complex variable and one each for its real and imaginary
''' parts.
''' </summary>
Public Class StrVariable
    Protected intComplex As String
    Protected intReal As String
    Protected intImag As String

    Property Real() As String
        Get
            Return intReal
        End Get
        Set(ByVal Value As String)
            intReal = Value
        End Set
    End Property

    Property Imag() As String
        Get
            Return intImag
        End Get
        Set(ByVal Value As String)
            intImag = Value
        End Set
    End Property

    Property [Complex]() As String
        Get
            Return intComplex
        End Get
        Set(ByVal Value As String)
            intComplex = Value
        End Set
    End Property

    Sub New()
        ' The default symbols are z for the complex value, x for its real part and y for its
        ' imaginary part.
        intComplex = "z"
        intReal = "x"
        intImag = "y"
    End Sub

    Sub New(ByVal strComplex As String, ByVal strReal As String, ByVal strImag As String)
        intComplex = strComplex
        intReal = strReal
        intImag = strImag
    End Sub
End Class

Public Class VarEcuation
Public Expresion As String
Public Operation As TypeOperation
Public idLink As Integer
Public ParentLink As Integer
Public TypeOfString As TypeOfVar
Public idSameAs As Integer
Public IdChild As Integer
Public Sub New()
End Sub
End Class

Public Class NewVarEcuation
Public id As Integer
Public Expresion As String
Public Operation As TypeOperation
Public TypeOfString As TypeOfVar
Public Sub New()
End Sub
End Class

''' <summary>
''' Adds a Name and a Complex Value to the three inherited symbol names, and creates Value up front
''' so it is never Nothing after construction.
''' </summary>
Public Class Parameters
Inherits StrVariable
Protected intValue As Complex
Public Name As String

Public Property Value() As Complex
    Get
        Return intValue
    End Get
    Set(ByVal Value As Complex)
        intValue = Value
    End Set
End Property

Sub New()
    MyBase.New()
    intValue = New Complex
End Sub
End Class

Public Class BVSystemColors
Protected BVColor() As System.Drawing.Color
Protected ColorNames() As String

''' <summary>
''' The chosen enum sets both the colour names and the table size, so index i of BVColor and
''' ColorNames refer to the same entry. For a SisColor matching none of the three kinds, both arrays
''' stay Nothing.
''' </summary>
Public Sub New(ByVal SisColor As BVSisColorType)
If SisColor = BVSisColorType.S2D Then
ColorNames = System.Enum.GetNames(GetType(BV2DColors))
ReDim BVColor(System.Enum.GetValues(GetType(BV2DColors)).GetUpperBound(0))
ElseIf SisColor = BVSisColorType.S3D Then
ColorNames = System.Enum.GetNames(GetType(BV3DColors))
ReDim BVColor(System.Enum.GetValues(GetType(BV3DColors)).GetUpperBound(0))
ElseIf SisColor = BVSisColorType.SSistem Then
ColorNames = System.Enum.GetNames(GetType(BVSisColors))
ReDim BVColor(System.Enum.GetValues(GetType(BVSisColors)).GetUpperBound(0))
End If
End Sub

''' <summary>
''' Reading an index above the table's upper bound returns the default Color value; the message box
''' exists only in builds that define DebugOn.
''' </summary>
Default Property SisColor(ByVal Index As BV2DColors) As System.Drawing.Color
Get
If Index <= UBound(BVColor) Then
Return BVColor(Index)
Else
#If DebugOn Then
MsgBox("Error: System.Color " & " N° " & Index & " Unknow in colors Array ", , "Falaste error BVScale")
#End If
End If
End Get
Set(ByVal Value As System.Drawing.Color)
BVColor(Index) = Value
End Set
End Property


ReadOnly Property NameColor(ByVal Index As BV2DColors) As String
Get
If Index <= UBound(BVColor) Then
Return System.Enum.GetName(GetType(BV2DColors), Index)
Else
#If DebugOn Then
MsgBox("Error: System.Color " & " N° " & Index & " Unknow in colors Array ", , "Falaste error BVScale")
#End If
End If
End Get
End Property

''' <summary>
''' Reads and writes the same table entry as SisColor, but as a packed ARGB integer.
''' </summary>
Property intSisColor(ByVal Index As BV2DColors) As Integer
Get
If Index <= UBound(BVColor) Then
Return BVColor(Index).ToArgb
Else
#If DebugOn Then
MsgBox("Error: System.Color " & " N° " & Index & " Unknow in colors Array ", , "Falaste error BVScale")
#End If
End If
End Get

Set(ByVal Value As Integer)
BVColor(Index) = Color.FromArgb(Value)
End Set
End Property

''' <summary>
''' Fills every colour of the table with the defaults of a mode: CScreen draws light on black,
''' CPrinter dark on white and CUser light on navy.
''' </summary>
Public Sub SetDefaultColors(ByVal Mode As GraphColorMode)
Dim Func()() As Color = {New Color() {Color.Lime, Color.Yellow, Color.Cyan, Color.Magenta, Color.Orange, Color.Red, Color.DeepSkyBlue, Color.White, Color.Pink, Color.GreenYellow}, _
New Color() {Color.Blue, Color.Red, Color.Green, Color.Black, Color.DarkOrange, Color.Purple, Color.Teal, Color.Brown, Color.DarkGoldenrod, Color.Navy}, _
New Color() {Color.Gold, Color.Orange, Color.Aquamarine, Color.HotPink, Color.White, Color.LightGreen, Color.Salmon, Color.Khaki, Color.Violet, Color.SkyBlue}}
' Per mode: background, axis and frame, sub-axis, labels and values, stats, function name.
Dim Fixed()() As Color = {New Color() {Color.Black, Color.White, Color.Gray, Color.LightGray, Color.Yellow, Color.White}, _
New Color() {Color.White, Color.Black, Color.Silver, Color.Black, Color.DimGray, Color.Black}, _
New Color() {Color.Navy, Color.LightCyan, Color.SteelBlue, Color.LightCyan, Color.Gold, Color.White}}
' Each entry is classified by its enum name, and the row of Fixed and Func is picked by the
' numeric value of Mode.
For i As Integer = 0 To UBound(BVColor)
Select Case ColorNames(i)
Case "CImageBack" : BVColor(i) = Fixed(Mode)(0)
Case "CAxis", "CFrame" : BVColor(i) = Fixed(Mode)(1)
Case "CSubAxis" : BVColor(i) = Fixed(Mode)(2)
Case "CStats" : BVColor(i) = Fixed(Mode)(4)
Case "CFunctionName" : BVColor(i) = Fixed(Mode)(5)
Case "CMainAxisLabels", "CMainAxisValue", "CSubAxisValue" : BVColor(i) = Fixed(Mode)(3)
' Any other name is treated as a function colour: the text after its first five characters is
' parsed as an index into the mode's ten-colour row. For example, "3" there picks the fourth
' colour of that row.
Case Else : BVColor(i) = Func(Mode)(CInt(ColorNames(i).Substring(5)))
End Select
Next
End Sub
End Class

'#####################
'Escala Base de 1 a 100
Public Class RGBFunctions
Inherits BVScaleBase
''' <summary>
''' Inherits the value-to-screen mapping and uses the rows of PictColor as the screen range.
''' intOffsetY is the pixel column that is sampled.
''' </summary>
Protected intColorGradient As EColorGradient
Protected PictColor As Bitmap
Protected intOffsetY As Int32
Public ColorFile As String
Public PictEscLoaded As Boolean 'True cuando esta cargardo el archivo
Protected ScaleTmp As Single
Protected OriginOrdinateTmp As Single

Public Const ColorFileDefault As String = "ColorEscale.bmp"
Public Const ColorFileAngleDefault As String = "ColorAngle.bmp"
''' <summary>
''' OffsetY is exposed as a percentage of the usable width, Width - 2. With a 100-pixel-wide bitmap,
''' setting 50 stores column 98 * 50 / 100 = 49, and reading it gives 49 * 100 / 98 = 50. Values
''' above 100 clamp to column 98, and values below 0 go to column 1. While PictEscLoaded is False,
''' the setter does nothing and the getter returns 0.
''' </summary>
Public Property OffsetY() As Integer
Get
If PictEscLoaded = True Then
Return intOffsetY * 100 / (PictColor.Width - 2)
Else
Return 0
End If
End Get
Set(ByVal Value As Integer)
If PictEscLoaded = True Then
If Value <= 100 And Value >= 0 Then
	intOffsetY = (PictColor.Width - 2) * Value / 100
Else
	If Value > 100 Then
		intOffsetY = (PictColor.Width - 2)
	Else
		intOffsetY = 1
	End If
End If
End If
End Set
End Property

Property ColorGradient() As EColorGradient
Get
Return intColorGradient
End Get
Set(ByVal Value As EColorGradient)
'Reemplazo el Archivo que este cargado
If Value = EColorGradient.Custom Then
' Custom loads the default bitmap file from the current directory. If that load fails, the
' previous gradient setting is kept.
If loadFileColor(ColorFileDefault) = True Then
	intColorGradient = Value
	CalcInternalValues()
	PicScaleSetup()
End If
Else
intColorGradient = Value
CreatedGradient()

' The internal values are recomputed before PicScaleSetup, so the cached ScaleTmp and
' OriginOrdinateTmp then match the new bitmap.
CalcInternalValues()
PicScaleSetup()
End If
End Set
End Property

''' <summary>
''' Builds the Fire gradient before CommonNew. Because CreatedGradient leaves PictEscLoaded False,
''' the OffsetY = 50 in CommonNew is ignored and column 0 is sampled.
''' </summary>
Public Sub New()
intColorGradient = EColorGradient.Fire
CreatedGradient()
CommonNew()
End Sub

''' <summary>
''' CommonNew runs before the file is loaded, so its OffsetY assignment is ignored here too. The
''' file is loaded next, and the built-in gradient is the fallback if the file is not found.
''' </summary>
Public Sub New(ByVal ColorFileName As String)
ColorFile = ColorFileName
CommonNew()

If loadFileColor(ColorFileName) = False Then
CreatedGradient()
End If
End Sub

Private Sub CommonNew()
' Reading Scale and OriginOrdinate runs CalcInternalValues when needed, so these snapshots hold
' computed values.
ScaleTmp = Scale
OriginOrdinateTmp = OriginOrdinate
OffsetY = 50
End Sub

Public Function loadFileColor(ByVal ColorFileName As String) As Boolean
' The file counts as present only when Dir, searching the current directory, returns exactly the
' given name. The bitmap is then opened with that same relative name.
If Dir(System.Environment.CurrentDirectory & "\" & ColorFileName, vbArchive) = ColorFileName Then
PictColor = New Bitmap(ColorFileName)
loadFileColor = True
PictEscLoaded = True
Else
loadFileColor = False
PictEscLoaded = False
End If
End Function

''' <summary>
''' Draws a 100 by 500 strip of five 100-row bands. Each band is a vertical two-colour gradient
''' whose end colour starts the next band, so the strip runs from the first colour to the last with
''' no jumps. Emerald runs red to dark green, Fire runs white to black, and any other value runs
''' blue to green.
''' </summary>
Private Sub CreatedGradient()
Dim GraphColor As System.Drawing.Graphics
Dim intCeldas As Integer
Dim BrushColor(4) As System.Drawing.Drawing2D.LinearGradientBrush
Dim sngY As System.Single
Dim sngHeight As System.Single
Dim ColorHeight As Integer
Dim ColorWidth As Integer

ColorWidth = 100
ColorHeight = 100

sngY = 0
sngHeight = 0
intCeldas = BrushColor.GetUpperBound(0) + 1

PictColor = New System.Drawing.Bitmap(ColorWidth, intCeldas * ColorHeight)

'Referencia a los metodos de graficacion de la Imagen
GraphColor = System.Drawing.Graphics.FromImage(PictColor)

If intColorGradient = EColorGradient.Emerald Then
BrushColor(0) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.Red, Color.Orange, Drawing2D.LinearGradientMode.Vertical)
BrushColor(1) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.Orange, Color.Yellow, Drawing2D.LinearGradientMode.Vertical)
BrushColor(2) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.Yellow, Color.YellowGreen, Drawing2D.LinearGradientMode.Vertical)
BrushColor(3) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.YellowGreen, Color.Green, Drawing2D.LinearGradientMode.Vertical)
BrushColor(4) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.Green, Color.DarkGreen, Drawing2D.LinearGradientMode.Vertical)

ElseIf intColorGradient = EColorGradient.Fire Then
BrushColor(0) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.White, Color.Yellow, Drawing2D.LinearGradientMode.Vertical)
BrushColor(1) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.Yellow, Color.Orange, Drawing2D.LinearGradientMode.Vertical)
BrushColor(2) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.Orange, Color.Red, Drawing2D.LinearGradientMode.Vertical)
BrushColor(3) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.Red, Color.Brown, Drawing2D.LinearGradientMode.Vertical)
BrushColor(4) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.Brown, Color.Black, Drawing2D.LinearGradientMode.Vertical)
Else
BrushColor(0) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.Blue, Color.DeepSkyBlue, Drawing2D.LinearGradientMode.Vertical)
BrushColor(1) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.DeepSkyBlue, Color.SkyBlue, Drawing2D.LinearGradientMode.Vertical)
BrushColor(2) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.SkyBlue, Color.Turquoise, Drawing2D.LinearGradientMode.Vertical)
BrushColor(3) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.Turquoise, Color.PaleGreen, Drawing2D.LinearGradientMode.Vertical)
BrushColor(4) = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ColorWidth, ColorHeight), Color.PaleGreen, Color.Green, Drawing2D.LinearGradientMode.Vertical)

End If

GraphColor.Clear(Color.White)

For intCeldas = 0 To BrushColor.GetUpperBound(0)
GraphColor.FillRectangle(BrushColor(intCeldas), New Rectangle(0, sngY, ColorWidth, ColorHeight))
sngY += ColorHeight
Next

' Clearing the flag makes the next colour lookup recompute the scale against the new bitmap.
blnIsCalculated = False

' A generated gradient is not counted as a loaded file, which keeps OffsetY inactive for it.
PictEscLoaded = False

GraphColor.Dispose()
End Sub

Protected Sub PicScaleSetup()
' Rows 1 through Height - 1 become the screen range. For the generated 500-row strip with Min 0
' and Max 10, Scale is 498 / 10 = 49.8 and OriginOrdinate is (10 * 1 - 0 * 499) / 10 = 1, so a
' value of 5 maps to row 250.
ScreenMax = PictColor.Height - 1
ScreenMin = 1

' Setting ScreenMax and ScreenMin above cleared blnIsCalculated, so these reads recompute against
' the new rows before caching them.
ScaleTmp = Scale
OriginOrdinateTmp = OriginOrdinate
End Sub

Public Overloads Function RGBEscPictColor(ByRef Valor As Single) As Single

If blnIsCalculated = False Then
CalcInternalValues()
PicScaleSetup()
End If

Try
Dim dblY As Double
' Uses the cached values from PicScaleSetup rather than Scale, so these lookups see the mapping as
' it stood at the last setup.
dblY = Valor * ScaleTmp + OriginOrdinateTmp
' Rows outside the screen range are clamped to its ends. The ARGB integer is returned as a Single.
If dblY > intScreenMax Then
Return PictColor.GetPixel(intOffsetY, intScreenMax).ToArgb
ElseIf dblY < intScreenMin Then
Return PictColor.GetPixel(intOffsetY, intScreenMin).ToArgb
Else
Return PictColor.GetPixel(intOffsetY, dblY).ToArgb
End If
Catch ex As Exception
' Any failure while reading the bitmap yields black instead of an exception.
Return Color.Black.ToArgb
End Try

End Function

'Overload Sobrecargado
Public Overloads Function RGBEscPictColor(ByRef Valor As Single, ByVal IntOffset As Integer) As Single

If blnIsCalculated = False Then
CalcInternalValues()
PicScaleSetup()
End If

Try
Dim dblY As Double

' Here the offset is used directly as a pixel column, not as a percentage. An offset above 100
' reads row ScreenMax, and a negative one reads row ScreenMin, at that same column. Any read
' outside the bitmap ends in the catch and returns black.
If IntOffset <= 100 Then
If IntOffset >= 0 Then
	dblY = Valor * ScaleTmp + OriginOrdinateTmp
	If dblY > intScreenMax Then
		Return PictColor.GetPixel(IntOffset, intScreenMax).ToArgb
	ElseIf dblY < ScreenMin Then
		Return PictColor.GetPixel(IntOffset, intScreenMin).ToArgb
	Else
		Return PictColor.GetPixel(IntOffset, dblY).ToArgb
	End If
Else
	Return PictColor.GetPixel(IntOffset, intScreenMin).ToArgb
End If
Else
Return PictColor.GetPixel(IntOffset, intScreenMax).ToArgb
End If
Catch ex As Exception
Return Color.Black.ToArgb
End Try

End Function
'RGB ghost Funtion
Public Function RGBGhost(ByRef rgbColor As Single, ByVal Porcentaje As Integer, ByVal blnHihLight As Boolean) As Single
' Splits a packed colour into its three bytes, with tmpColor1 holding bits 16 to 23, tmpColor2
' bits 8 to 15 and tmpColor3 bits 0 to 7. Each byte is then moved towards another level, and the
' bytes are packed again.
Dim tmpColor1 As Single
Dim tmpColor2 As Single
Dim tmpColor3 As Single

tmpColor1 = rgbColor And CLng(&HFF0000)
tmpColor2 = rgbColor And CLng(&HFF00)
tmpColor3 = rgbColor And CLng(&HFF)

' A percentage of zero is treated as 100.
If Porcentaje = 0 Then
Porcentaje = 100
End If

' The two upper channels are shifted down to 0..255, so all three channels are mixed on the same
' range.
tmpColor2 /= 255 + 1
tmpColor1 /= (255 + 1) * (255 + 1)

If blnHihLight = True Then
' In highlight mode each channel is averaged with 255 and then scaled by the percentage. For a
' channel of 64 with a percentage of 100, the result is (64 + 255) * 100 / 200 = 159.5.
tmpColor3 = (tmpColor3 + 255) * Porcentaje / 200
tmpColor2 = (tmpColor2 + 255) * Porcentaje / 200
tmpColor1 = (tmpColor1 + 255) * Porcentaje / 200
Else
' Otherwise each channel moves halfway towards the level given by Porcentaje. A channel of 200
' with Porcentaje 100 becomes 150.
tmpColor3 = (tmpColor3 + Porcentaje) / 2
tmpColor2 = (tmpColor2 + Porcentaje) / 2
tmpColor1 = (tmpColor1 + Porcentaje) / 2
End If

' Half levels are dropped before the shift, so no bit spills into the channel below.
tmpColor2 = Int(tmpColor2) * (255 + 1)
tmpColor1 = Int(tmpColor1) * (255 + 1) * (255 + 1)

RGBGhost = tmpColor1 Or tmpColor2 Or tmpColor3

End Function
End Class

''' <summary>
''' Keeps a Min and Max pair with a minimum gap between them. Any change clears blnIsCalculated so
''' that derived classes recompute their mapping.
''' </summary>
Public MustInherit Class BVMaxMinBase
Implements IBVScale

Protected MaxValue As Single
Protected MinValue As Single
Protected intMinimalDiference As Single
Protected blnIsCalculated As Boolean
'Quando el usuario Cambia Alguna escala no Calculada y se bloquea o ajusta
Protected blnShiftLimitsOnOverLap As Boolean


Public Event OnInternalDataChanged(ByVal sender As Object, ByVal e As EventArgs)

Sub New()
MaxValue = 1
MinValue = 0
intMinimalDiference = 0.1
blnShiftLimitsOnOverLap = False
End Sub

Property MinimalDiference() As Single Implements IBVScale.MinimalDiference
Get
Return intMinimalDiference
End Get
Set(ByVal MinimalValue As Single)
' Zero or negative gaps are ignored, so the gap stays positive.
If MinimalValue > 0 Then
intMinimalDiference = MinimalValue
End If
End Set
End Property

Property ShiftLimitsOnOverLap() As Boolean Implements IBVScale.ShiftLimitsOnOverLap
Get
Return blnShiftLimitsOnOverLap
End Get
Set(ByVal ShiftLimitOnOverLap As Boolean)
blnShiftLimitsOnOverLap = ShiftLimitOnOverLap
End Set
End Property

Property Max() As Single Implements IBVScale.Max
Get
Return MaxValue
End Get

Set(ByVal Value As Single)
' Max must stay at least MinimalDiference above Min, or the limits are still inverted, as
' Reset leaves them. Otherwise the value is ignored, unless ShiftLimitsOnOverLap is set.
' Example: Min 0, gap 0.1, Max set to 0.05 moves
' Min to -0.05 and raises OnInternalDataChanged.
If Value >= MinValue + intMinimalDiference Or MinValue > MaxValue Then
MaxValue = Value
blnIsCalculated = False
Else
If blnShiftLimitsOnOverLap = True Then
	MaxValue = Value
	MinValue = MaxValue - intMinimalDiference
	blnIsCalculated = False
	'Send a message for Changed Value and return value for the interaction with 
	RaiseEvent OnInternalDataChanged(Me, New EventArgs)
Else
End If
End If
End Set
End Property

Property Min() As Single Implements IBVScale.Min
Get
Return MinValue
End Get

Set(ByVal Value As Single)
' Mirrors the Max setter. With Max 1 and a gap of 0.1, setting Min to 0.95 is rejected unless
' ShiftLimitsOnOverLap is set, in which case Max moves to 1.05 and OnInternalDataChanged is
' raised.
If Value <= MaxValue - intMinimalDiference Or MinValue > MaxValue Then
MinValue = Value
blnIsCalculated = False
Else
If blnShiftLimitsOnOverLap = True Then
	MinValue = Value
	MaxValue = MinValue + intMinimalDiference
	blnIsCalculated = False
	'Send a message for Changed Value and return value for the interaction with 
	RaiseEvent OnInternalDataChanged(Me, New EventArgs)
Else
End If
End If
End Set
End Property

''' <summary>
''' Sets both limits directly and skips the gap check.
''' </summary>
Overridable Sub Reset(ByVal Min As Single, ByVal Max As Single) Implements IBVScale.Reset
MaxValue = Max
MinValue = Min
blnIsCalculated = False
End Sub

End Class

''' <summary>
''' Keeps complex limits, checked one component at a time. A real or imaginary maximum is accepted
''' only if it is not below the matching minimum, and the reverse holds for minimums. No gap is
''' enforced.
''' </summary>
Public MustInherit Class BVMaxMinComplexBase
Protected MaxValue As Complex     ' MaxReal, - MaxImag as Max, Max
Protected MinValue As Complex     ' MinReal, - MinImag as Min, Min
Protected blnIsCalculated As Boolean

'###################################################
#Region "Ctors"
Sub New()
MaxValue = New Complex
MinValue = New Complex
End Sub
#End Region


Property MaxReal() As Single
Get
Return MaxValue.real
End Get

Set(ByVal Value As Single)
If Value >= MinValue.real Then
MaxValue.real = Value
blnIsCalculated = False
End If
End Set
End Property
Property MinReal() As Single
Get
Return MinValue.real
End Get

Set(ByVal Value As Single)
If Value <= MaxValue.real Then
MinValue.real = Value
blnIsCalculated = False
End If
End Set
End Property
Property MaxImag() As Single
Get
Return MaxValue.imaginario
End Get

Set(ByVal Value As Single)
If Value >= MinValue.imaginario Then
MaxValue.imaginario = Value
blnIsCalculated = False
End If
End Set
End Property
Property MinImag() As Single
Get
Return MinValue.imaginario
End Get

Set(ByVal Value As Single)
If Value <= MaxValue.imaginario Then
MinValue.imaginario = Value
blnIsCalculated = False
End If
End Set
End Property


End Class

''' <summary>
''' Adds screen limits and the linear map screen = value * PEscale + POriginOrdinate, built lazily
''' from GetMax, GetMin, ScreenMin and ScreenMax.
''' </summary>
Public Class BVScaleBase
Inherits BVMaxMinBase
Implements IBVScaleScreen, IBVScaleReadOnly, IBVScaleCalc

Protected clsBVMathFunc As New BVMathFunctions

''' <summary>
''' These values are returned by GetMax and GetMin when the primary limits fall outside the
''' threshold checked there. Every Reset overload sets them together with the primary limits.
''' </summary>
Protected intSecondMaxValue As Single
Protected intSecondMinValue As Single
Protected intScreenMax As Single
Protected intScreenMin As Single
Protected PCondition As TypeOfCondition
Protected PEscale As Single
Protected POffset As Single
Protected POriginOrdinate As Single

#Region "Screen Properties"
Property ScreenMax() As Single Implements IBVScaleScreen.ScreenMax
Get
Return intScreenMax
End Get

Set(ByVal Value As Single)
intScreenMax = Value
blnIsCalculated = False
End Set
End Property

Property ScreenMin() As Single Implements IBVScaleScreen.ScreenMin
Get
Return intScreenMin
End Get

Set(ByVal Value As Single)
intScreenMin = Value
blnIsCalculated = False
End Set
End Property

ReadOnly Property ScreenDY() As Single Implements IBVScaleScreen.ScreenDY
Get
Return Math.Abs(intScreenMax - intScreenMin)
End Get
End Property
#End Region

#Region "Getting Return Propety"
ReadOnly Property GetMax() As Object Implements IBVScaleReadOnly.GetMax
Get
' GetMax and GetMin are what the mapping reads, so the threshold test here decides which pair of
' limits drives the scale.
If MaxValue < Single.MaxValue + BVMathFunctions.OverFlowRange Then
Return MaxValue
Else
Return intSecondMaxValue
End If
End Get
End Property

ReadOnly Property GetMin() As Object Implements IBVScaleReadOnly.GetMin
Get
If MinValue > Single.MinValue - BVMathFunctions.OverFlowRange Then
Return MinValue

Else
Return intSecondMinValue

End If
End Get

End Property

''' <summary>
''' Reading this property can run CalcInternalValues, so it always reflects the current limits.
''' </summary>
Overridable ReadOnly Property OriginOrdinate() As Object
Get
If blnIsCalculated = False Then
CalcInternalValues()
End If

Return POriginOrdinate
End Get
End Property

ReadOnly Overridable Property GetDY() As Single Implements IBVScaleReadOnly.GetDY
Get
Return GetMax - GetMin
End Get
End Property

ReadOnly Overridable Property Scale() As Single
Get
If blnIsCalculated = False Then
CalcInternalValues()
End If

Return PEscale
End Get
End Property
''' <summary>
''' Returns the midpoint of the limits, for example 5 for limits of 0 and 10. It shares POffset with
''' ScaledOffset, so each read overwrites the other's last value.
''' </summary>
ReadOnly Property Offset() As Object
Get
POffset = (GetMax + GetMin) / 2
Return POffset
End Get
End Property

''' <summary>
''' Returns the midpoint multiplied by Scale. With limits 0 to 10 and screen 0 to 100, this is 5 *
''' 10 = 50.
''' </summary>
ReadOnly Overridable Property ScaledOffset() As Object Implements IBVScaleReadOnly.ScaledOffset
Get
POffset = 0.5 * (GetMax + GetMin) * Scale
Return POffset
End Get
End Property

ReadOnly Property Condition() As Object Implements IBVScaleReadOnly.Condition
Get
Return PCondition
End Get
End Property

#End Region

#Region "Ctors"
''' <summary>
''' Starts with Max at -1E+30 and Min at 1E+30. Because the limits are inverted, the first Max and
''' Min assignments pass the gap check in BVMaxMinBase.
''' </summary>
Public Sub New()
Reset()
blnIsCalculated = False
End Sub
#End Region

#Region "Reset"
''' <summary>
''' Restores the inverted limits and also resets the screen range to 0..1.
''' </summary>
Overridable Overloads Sub Reset()
MaxValue = -1.0E+30
intSecondMaxValue = -1.0E+30
MinValue = 1.0E+30
intSecondMinValue = 1.0E+30
intScreenMin = 0
intScreenMax = 1
PCondition = TypeOfCondition.CReady
blnIsCalculated = False
End Sub

''' <summary>
''' Same as the parameterless Reset, but the screen range is reset only when requested.
''' </summary>
Overridable Overloads Sub Reset(ByVal ResetScreenValues As Boolean)
MaxValue = -1.0E+30
intSecondMaxValue = -1.0E+30
MinValue = 1.0E+30
intSecondMinValue = 1.0E+30
If ResetScreenValues Then
intScreenMin = 0
intScreenMax = 1
End If
PCondition = TypeOfCondition.CReady
blnIsCalculated = False
End Sub

''' <summary>
''' Sets the primary and secondary limits together and leaves the screen range unchanged.
''' </summary>
Overridable Overloads Sub Reset(ByVal Min As Single, ByVal Max As Single)
MaxValue = Max
intSecondMaxValue = Max
MinValue = Min
intSecondMinValue = Min
blnIsCalculated = False
PCondition = TypeOfCondition.CReady

End Sub

''' <summary>
''' Sets the data and screen limits in one step, so only one recomputation follows.
''' </summary>
Public Overridable Overloads Sub Reset(ByVal Min As Single, ByVal Max As Single, ByVal ScrMin As Single, ByVal ScrMax As Single)
MaxValue = Max
intSecondMaxValue = Max
MinValue = Min
intSecondMinValue = Min
intScreenMin = ScrMin
intScreenMax = ScrMax
blnIsCalculated = False
PCondition = TypeOfCondition.CReady

End Sub

#End Region

#Region "calculations"

Overridable Overloads Function Calc(ByRef Value As Single) As Single Implements IBVScaleCalc.Calc

If blnIsCalculated = False Then
CalcInternalValues()
End If

Try
' Values with a magnitude of 1E+30 or more skip the linear map. When the value's sign and the
' scale's sign agree, or either is zero, the result is three times ScreenMin; otherwise it is
' three times ScreenMax.
If Math.Abs(Value) < 1.0E+30 Then
Calc = (Value * PEscale) + POriginOrdinate
Else
If (Math.Sign(Value) * Math.Sign(PEscale)) >= 0 Then
	Calc = 3 * intScreenMin
Else
	Calc = 3 * intScreenMax
End If

End If

Catch ex As OverflowException
' An overflow in the multiplication is handled the same way as an out-of-range value.
If (Math.Sign(Value) * Math.Sign(PEscale)) >= 0 Then
Calc = 3 * intScreenMin
Else
Calc = 3 * intScreenMax
End If
Catch ex As Exception
' Any other failure returns 1E+30.
Calc = 1.0E+30
End Try

End Function


Overridable Overloads Function CalcInv(ByRef Value As Single) As Single Implements IBVScaleCalc.CalcInv
If blnIsCalculated = False Then
CalcInternalValues()
End If

' Solves the linear map for the value. A zero scale, which occurs when ScreenMax equals ScreenMin,
' instead returns +1E+30 or -1E+30 depending on which side of the origin the input lies.
If PEscale <> 0 Then
Return (Value - POriginOrdinate) / PEscale
Else
If Value > POriginOrdinate Then
Return 1.0E+30
Else
Return -1.0E+30
End If
End If
End Function
#End Region

#Region "Protected Calc. Methods"
''' <summary>
''' Equal limits give a scale of 1 and an origin of GetMax, so the map never divides by zero.
''' </summary>
Overridable Protected Sub CalcInternalValues()
'Determino si Automaticamente Escala todo el Value de la Funcion.
If GetMax = GetMin Then
PEscale = 1
POriginOrdinate = GetMax
Else
' For limits 0 to 10 and screen 20 to 120, the scale is 100 / 10 = 10 and the origin is (10 * 20 -
' 0 * 120) / 10 = 20. So 0 maps to 20 and 10 maps to 120.
PEscale = (intScreenMax - intScreenMin) / (GetMax - GetMin)
POriginOrdinate = ((GetMax * intScreenMin) - (GetMin * intScreenMax)) / (GetMax - GetMin)
End If
blnIsCalculated = True
End Sub
#End Region

End Class

''' <summary>
''' Same interface as BVScaleBase, but the mapping is reversed so that larger values give smaller
''' screen coordinates.
''' </summary>
Public Class BVScaleInvBase
Inherits BVScaleBase

Overrides ReadOnly Property OriginOrdinate() As Object
Get
If blnIsCalculated = False Then
CalcInternalValues()
End If

Return POriginOrdinate
End Get
End Property

Overrides ReadOnly Property Scale() As Single
Get
If blnIsCalculated = False Then
CalcInternalValues()
End If

Return PEscale
End Get
End Property

''' <summary>
''' Equal limits give a scale of -1 and an origin of GetMax.
''' </summary>
Protected Overrides Sub CalcInternalValues()
'Determino si Automaticamente Escala todo el Value de la Funcion.
If GetMax = GetMin Then
PEscale = -1
POriginOrdinate = GetMax
Else
' For limits 0 to 10 and screen 0 to 100, the scale is -10 and the origin is (10 * 100 - 0) / 10 =
' 100. So 0 maps to 100 and 10 maps to 0.
PEscale = -(intScreenMax - intScreenMin) / (GetMax - GetMin)
POriginOrdinate = (GetMax * intScreenMax - GetMin * intScreenMin) / (GetMax - GetMin)
End If
blnIsCalculated = True
End Sub
End Class

#End Region
