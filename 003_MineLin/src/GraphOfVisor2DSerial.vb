''' <summary>
''' A series fed one value at a time. It fills a window of WindowSize + 1 points and then starts
''' over at X index 0.
''' </summary>
Public Class GraphOfVisor2DSerial
    Inherits GraphOfVisor2D

    Private intSerialState As SerialState
    Private Buffer() As Single
    Protected intWindowSize As Integer

    Public Property WindowSize() As Integer
        Get
            Return intWindowSize
        End Get
        Set(ByVal Value As Integer)
            ' ScaleX may still be Nothing here. Its point count then has to be set when the scale
            ' is assigned.
            intWindowSize = Value
            If Not ScaleX Is Nothing Then ScaleX.NumberOfPoints = Value
        End Set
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
        If Real Then
            If ArrayLines.Count > 0 Then
                arr = CType(ArrayLines(Me.ArrayLines.Count - 1), System.Drawing.PointF())
                ' Points are appended while the last index is below WindowSize. With WindowSize
                ' 100 that means indices 0..100 (101 points), and the next value opens a fresh
                ' one-point array.
                If arr.GetUpperBound(0) < WindowSize Then
                    ReDim Preserve arr(arr.GetUpperBound(0) + 1)
                    arr(arr.GetUpperBound(0)) = New System.Drawing.PointF(ScaleX.GetIndependentVarScaled(arr.GetUpperBound(0)), ScaleY.Calc(s))
                Else
                    ReDim arr(0)
                    arr(0) = New System.Drawing.PointF(ScaleX.GetIndependentVarScaled(0), ScaleY.Calc(s))
                End If
            Else
                ReDim arr(0)
                arr(0) = New System.Drawing.PointF(ScaleX.GetIndependentVarScaled(0), ScaleY.Calc(s))
            End If
            ArrayLines.UpdateValue(arr, True)
        Else
            System.Diagnostics.Debugger.Break()
            If ArrayLines.Count > 0 Then
                arr = CType(ArrayLines.GetValue(ArrayLinesI.Count - 1), System.Drawing.PointF())
                ReDim Preserve arr(arr.GetUpperBound(0) + 1)
                arr(arr.GetUpperBound(0)) = New System.Drawing.PointF(ScaleX.GetIndependentVarScaled(arr.GetUpperBound(0)), s)
            Else
                ReDim arr(0)
                arr(0) = New System.Drawing.PointF(ScaleX.GetIndependentVarScaled(0), s)
                ArrayLinesI.Add(arr)
            End If
        End If
    End Sub
    Public Overloads Sub Add(ByVal s As Single, ByVal Real As Boolean)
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
                Me.Add(temp, Real)
            End While
            intSerialState = SerialState.Ready
        End If
    End Sub
    Public Overloads Sub Add(ByVal p As System.Drawing.PointF, ByVal Real As Boolean)
        If ScaleUsage = EGraphCreation.InternalScale Then
            ScaleY.StorageMax(p.Y)
            ScaleX.StorageMax(p.X)
        End If
        System.Diagnostics.Debugger.Break()
    End Sub

End Class
