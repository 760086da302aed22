''' <summary>
''' The complex s-plane frame: X is the real part, Y the imaginary part, both on linear axes.
''' </summary>
Public Class Frame2DComplexPlain
    Inherits Frame2DXYBase

    Public Sub New(ByVal FrameDimension As Rectangle, ByVal DataBmp As Bitmap)
        MyBase.New(FrameDimension, DataBmp)
    End Sub
End Class
