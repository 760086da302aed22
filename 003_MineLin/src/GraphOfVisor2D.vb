
''' <summary>
''' Plots a 2D series, keeping real lines in ArrayLines and imaginary ones in ArrayLinesI, where
''' each line is an array of PointF. When ScaleUsage is InternalScale, each Add first lets ScaleY
''' widen to take the new values. If the range changed, UpdatePoints remaps the Y of the lines
''' already stored, from the copy ScaleYBack taken before the widening to the new ScaleY. The Single
''' overload builds its own points: X comes from ScaleX by sample index and Y from ScaleY.Calc. The
''' PointF overload stores its points as given.
''' </summary>
Public Class GraphOfVisor2D
    Implements IIdentificable
    Implements IGraphOfVisor2D
    'Evento de comunicación
    Public Event SendMessage As IisComunicable.SendMessageEventHandler Implements IisComunicable.SendMessage
    ''' <summary>
    ''' Shared by all instances: it is the next Id to hand out, so Count reports how many graphs
    ''' have been built so far, not anything about this one.
    ''' </summary>
    Protected Shared gralId As Integer
    Protected intId As Integer
    Public ReadOnly Property Count() As Integer Implements IIdentificable.Count
        Get
            Return gralId
        End Get
    End Property
    Public ReadOnly Property Id() As Integer Implements IIdentificable.Id
        Get
            Return intId
        End Get
    End Property

    Public FrameId As Integer
    Public LineType As TypeOfVisorLine
    Public TypeOfSubGraph As SubGraphType
    Public Show As GraphShow
    Public AutoShow As Boolean
    Public intPen As System.Drawing.Pen
    Public ObjStorage As IStorage
    Enum EGraphCreation
        None
        InternalScale
        ExternalScale
        Serial
    End Enum
    Public ScaleY As BVScale 'Escala en Y
    Public ScaleX As BVScaleDiscrete
    ''' <summary>
    ''' The constructor leaves this at None, so no Add rescales or remaps anything until a caller
    ''' sets InternalScale.
    ''' </summary>
    Public ScaleUsage As EGraphCreation
    Protected ScaleYBack As BVScale
    Public ReadOnly Property ScaleYwasModified() As Boolean
        Get
            Return intScaleYwasModified
        End Get
    End Property
    ''' <summary>
    ''' Only the derived serial graph writes this; the Add methods here leave it unchanged.
    ''' </summary>
    Protected intScaleYwasModified As Boolean
    Public ArrayLines As New BVArrayList
    Public ArrayLinesI As New BVArrayList 'Dibujadas y reales

    Public Sub New(ByVal FrameId As Integer, ByVal UsedPen As System.Drawing.Pen, ByVal TypeOfComplexValue As SubGraphType)
        ArrayLines.Capacity = 10
        ArrayLinesI.Capacity = 10
        ArrayLines.DoFixedSize = True
        intId = gralId
        gralId += 1
        Me.LineType = TypeOfVisorLine.Solid
        Show = GraphShow.Both
        Me.AutoShow = True
        intPen = UsedPen
        Me.TypeOfSubGraph = TypeOfComplexValue
        Me.FrameId = FrameId
    End Sub

    Public Overloads Sub Add(ByVal v() As System.Drawing.PointF, ByVal Real As Boolean) Implements IGraphOfVisor2D.Add
        ' The scales are widened before the vector is stored, and the lines already stored follow a
        ' wider ScaleY, as in the Single version. The points themselves are kept unchanged.
        If ScaleUsage = EGraphCreation.InternalScale Then
            ScaleYBack = ScaleY.Clone
            ScanVector(v)
            ' ScanVector discards StorageMax's result, so a change is found by comparing both
            ' bounds with the copy taken before the scan.
            If ScaleY.Max <> ScaleYBack.Max Or ScaleY.Min <> ScaleYBack.Min Then Me.UpdatePoints(ScaleYBack, ScaleY)
        End If
        If Real Then
            ArrayLines.Add(v)
        Else
            ArrayLinesI.Add(v)
        End If
    End Sub
    Public Overridable Overloads Sub Add(ByVal s() As Single, ByVal Real As Boolean) Implements IGraphOfVisor2D.Add ' Single Version
        Dim K As Integer
        If ScaleUsage = EGraphCreation.InternalScale Then
            ScaleYBack = ScaleY.Clone
            Dim Changed As Boolean = False
            For K = 0 To s.GetUpperBound(0)
                ' VB's Or evaluates both sides, so every sample reaches StorageMax even after
                ' Changed is True; for example, s = {2, 5, 3} on a scale ending at 4 sets Changed
                ' at 5 and still offers 3.
                Changed = Changed Or ScaleY.StorageMax(s(K))
            Next
            If Changed Then Me.UpdatePoints(ScaleYBack, ScaleY)
        End If
        If Real Then
            ' Sample K lies at index K of ScaleX.
            Dim V(s.GetUpperBound(0)) As System.Drawing.PointF
            For K = 0 To s.GetUpperBound(0)
                V(K) = New System.Drawing.PointF(ScaleX.GetIndependentVarScaled(K), ScaleY.Calc(s(K)))
            Next
            ArrayLines.UpdateValue(V, True)
        Else
            System.Diagnostics.Debugger.Break()
        End If
    End Sub

    Public Overloads Sub Clear()
        ' Only the lines are removed; ScaleY and ScaleX keep whatever range earlier Adds widened
        ' them to.
        ArrayLines.Clear()
        ArrayLinesI.Clear()
    End Sub

    Protected Sub ScanVector(ByVal v() As System.Drawing.PointF)
        If ScaleUsage = EGraphCreation.InternalScale Then
            Dim p As PointF
            For Each p In v
                ScaleY.StorageMax(p.Y)
                ScaleX.StorageMax(p.X)
            Next
        Else
            System.Diagnostics.Debugger.Break()
        End If
    End Sub
    ''' <summary>
    ''' Moves every stored Y of the real lines from where OldScale put its value to where
    ''' NewScale puts it. X values and ArrayLinesI are not touched.
    ''' </summary>
    Protected Sub UpdatePoints(ByVal OldScale As BVScale, ByVal NewScale As BVScale)
        Dim I, K As Integer
        ' Every element is cast to PointF(), so ArrayLines must hold only point arrays; an empty
        ' list gives an empty Temp and nothing is remapped.
        Dim Temp(ArrayLines.Count - 1) As Array
        ArrayLines.CopyTo(Temp)
        For K = 0 To Temp.GetUpperBound(0)
            Dim v() As PointF = CType(Temp(K), PointF())
            For I = 0 To v.GetUpperBound(0)
                ' CalcInv recovers the raw value the old scale had mapped, and Calc places that
                ' value on the new scale.
                v(I).Y = NewScale.Calc(OldScale.CalcInv(v(I).Y))
            Next
        Next
        ArrayLines.UpdateValue(CType(Temp, Array))
    End Sub
End Class
