''' <summary>
''' The frame for serial data: samples that arrive one at a time, drawn in a window of the last
''' WindowSize samples.
''' </summary>
Public Class Frame2DXYSerial
    Inherits Frame2DXYBase

    Public Sub New(ByVal FrameDimension As Rectangle, ByVal DataBmp As Bitmap)
        MyBase.New(FrameDimension, DataBmp)
    End Sub
End Class
