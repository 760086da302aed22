''' <summary>
''' The plain x-y frame that Visor2DMultiGraph creates: y = f(x) on linear, logarithmic or
''' decibel axes.
''' </summary>
Public Class Frame2DXY
    Inherits Frame2DXYBase

    Public Sub New(ByVal FrameDimension As Rectangle, ByVal DataBmp As Bitmap)
        MyBase.New(FrameDimension, DataBmp)
    End Sub
End Class
