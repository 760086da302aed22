''' <summary>
''' Adds to the base graph a list of singularities, ArraySings. Both Add overloads put their
''' argument there as one element, so the list can hold single Singularity values and whole branch
''' arrays side by side.
''' </summary>
Public Class GraphOfVisor2DwSing
    Inherits GraphOfVisor2D
    Implements IGraphOfVisorComplex
    Public ArraySings As New BVArrayList
    Public Sub New(ByVal FrameId As Integer, ByVal UsedPen As System.Drawing.Pen, ByVal TypeOfComplexValue As SubGraphType)
        MyBase.New(FrameId, UsedPen, TypeOfComplexValue)
        ' BVArrayList adds only below its capacity, as the base graph's line lists do.
        ArraySings.Capacity = 10
    End Sub
    Public Overloads Sub Add(ByVal branch() As Singularity) Implements IGraphOfVisorComplex.Add
        ArraySings.Add(branch)
    End Sub
    Public Overloads Sub Add(ByVal s As Singularity) Implements IGraphOfVisorComplex.Add
        ArraySings.Add(s)
    End Sub
End Class
