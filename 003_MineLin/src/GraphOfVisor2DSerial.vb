''' <summary>
''' A series fed one value at a time. It keeps a window of the last WindowSize samples: once the
''' window is full, each new sample pushes the oldest one out and the others move one place left.
''' </summary>
Public Class GraphOfVisor2DSerial
    Inherits GraphOfVisor2D
    Implements IGraphOfVisorSerial

    Private intSerialState As SerialState
    Private Buffer() As Single
    Protected intWindowSize As Integer
    Protected intSampleCount As Integer

    Public Property WindowSize() As Integer Implements IGraphOfVisorSerial.WindowSize
        Get
            Return intWindowSize
        End Get
        Set(ByVal Value As Integer)
            ' ScaleX may still be Nothing here. Its point count then has to be set when the scale
            ' is assigned. Sample position j of the window lies at j on the X scale.
            ' The scale refuses a count of 0 or less before the window takes it.
            If Not ScaleX Is Nothing Then ScaleX.NumberOfPoints = Value : ScaleX.Reset(0, Value - 1)
            intWindowSize = Value
        End Set
    End Property

    ''' <summary>How many samples have been added in all; the window holds the last ones.</summary>
    Public ReadOnly Property SampleCount() As Integer
        Get
            Return intSampleCount
        End Get
    End Property

    Public Sub New(ByVal FrameId As Integer, ByVal UsedPen As System.Drawing.Pen, ByVal TypeOfComplexValue As SubGraphType)
        MyBase.New(FrameId, UsedPen, TypeOfComplexValue)
        ReDim Buffer(0)
        intWindowSize = 100
    End Sub

    Private Sub AddSerial(ByVal s As Single, ByVal Real As Boolean)
        If Me.ScaleUsage = EGraphCreation.InternalScale Then
            ' The old scale is copied before StorageMax can widen it, so UpdatePoints can map the
            ' stored points from the old range to the new one.
            ScaleYBack = ScaleY.Clone
            intScaleYwasModified = ScaleY.StorageMax(s)
            If ScaleYwasModified Then Me.UpdatePoints(ScaleYBack, ScaleY)
        End If
        Dim arr() As System.Drawing.PointF
        intSampleCount += 1
        If Real Then
            If ArrayLines.Count > 0 Then
                arr = CType(ArrayLines(Me.ArrayLines.Count - 1), System.Drawing.PointF())
                ' Points are appended while the window holds fewer than WindowSize. A full window
                ' drops its oldest point and moves the others one place left.
                If arr.GetUpperBound(0) < WindowSize - 1 Then
                    ReDim Preserve arr(arr.GetUpperBound(0) + 1)
                Else
                    Array.Copy(arr, 1, arr, 0, arr.GetUpperBound(0))
                    For j As Integer = 0 To arr.GetUpperBound(0) - 1
                        arr(j).X = ScaleX.GetIndependentVarScaled(j)
                    Next
                End If
                arr(arr.GetUpperBound(0)) = New System.Drawing.PointF(ScaleX.GetIndependentVarScaled(arr.GetUpperBound(0)), ScaleY.Calc(s))
                ArrayLines(ArrayLines.Count - 1) = arr
            Else
                ReDim arr(0)
                arr(0) = New System.Drawing.PointF(ScaleX.GetIndependentVarScaled(0), ScaleY.Calc(s))
                ArrayLines.Add(arr)
            End If
        Else
            ' The imaginary line grows in place, mapped through ScaleY as the real one is.
            If ArrayLinesI.Count > 0 Then
                arr = CType(ArrayLinesI(ArrayLinesI.Count - 1), System.Drawing.PointF())
                ReDim Preserve arr(arr.GetUpperBound(0) + 1)
                arr(arr.GetUpperBound(0)) = New System.Drawing.PointF(ScaleX.GetIndependentVarScaled(arr.GetUpperBound(0)), ScaleY.Calc(s))
                ArrayLinesI(ArrayLinesI.Count - 1) = arr
            Else
                ReDim arr(0)
                arr(0) = New System.Drawing.PointF(ScaleX.GetIndependentVarScaled(0), ScaleY.Calc(s))
                ArrayLinesI.Add(arr)
            End If
        End If
    End Sub
    Public Overloads Sub Add(ByVal s As Single, ByVal Real As Boolean) Implements IGraphOfVisorSerial.Add
        ' Guards against reentrant calls. A value that arrives while busy is queued after the
        ' placeholder slot Buffer(0).
        If intSerialState = SerialState.Busy Then
            ReDim Preserve Buffer(Buffer.GetUpperBound(0) + 1)
            Buffer(Buffer.GetUpperBound(0)) = s
        Else
            intSerialState = SerialState.Busy
            AddSerial(s, Real)
            Dim temp() As Single
            While Buffer.GetUpperBound(0) > 0
                ' The buffer is copied and reset before replaying, so values queued during the
                ' replay go to a new buffer. The loop runs until nothing more has been queued.
                temp = CType(Buffer.Clone, Single())
                ReDim Buffer(0)
                Dim queued(temp.GetUpperBound(0) - 1) As Single
                Array.Copy(temp, 1, queued, 0, queued.Length)
                Me.Add(queued, Real)
            End While
            intSerialState = SerialState.Ready
        End If
    End Sub
    ''' <summary>
    ''' Samples in a row, as if each came alone.
    ''' </summary>
    Public Overloads Overrides Sub Add(ByVal s() As Single, ByVal Real As Boolean)
        For Each v As Single In s
            AddSerial(v, Real)
        Next
    End Sub

    ''' <summary>
    ''' The point's Y is the next sample; its place on X is the window's.
    ''' </summary>
    Public Overloads Sub Add(ByVal p As System.Drawing.PointF, ByVal Real As Boolean) Implements IGraphOfVisorSerial.Add
        Add(p.Y, Real)
    End Sub

End Class
