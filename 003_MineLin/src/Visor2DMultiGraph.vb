' Shows several plots, each fed by a storage object, as frames stacked in horizontal bands on one
' bitmap that is painted onto a WinForms control. The Add overloads pick a frame, create or reuse
' a graph, bind the storage's OnDataChanged to StorageChanged, merge the storage's ranges into the
' frame's used scales, build pixel polylines and record storage→frame and graph→frame ids in two
' hash tables. When a storage reports new data, StorageChanged finds its frame and graph,
' re-merges the scales, rebuilds the polylines and redraws every frame. Most members work on a
' current frame and graph (intFrameN, intGraphN); Redraw and Resize visit every frame and then
' restore the one selected before. Paint draws nothing until the engine state is EReady, and a
' control resize is only flagged and then carried out on the next paint.
Imports MineLin.BV2DColors
Imports MineLin.GraphColorMode
Imports MineLin.EAxisType
Imports MineLin.SubGraphType
Imports MineLin.EZoomBack
Imports MineLin.GraphShow
Imports System.Windows.Forms

Public Class Visor2DMultiGraph
    Inherits VisorBase
    Implements IisComunicable, System.IDisposable, IFrameEvents, IZoomable

    ''' <summary>
    ''' CreateGraph(TypeOfGraph) maps ComplexPlain to GraphOfVisor2DwSing and SerialInput to
    ''' GraphOfVisor2DSerial; XY, and any other value, give a plain GraphOfVisor2D.
    ''' </summary>
    Public Enum TypeOfGraph
        XY = 0
        ComplexPlain = 1
        SerialInput = 2
    End Enum

    ''' <summary>
    ''' CreateNewFrame(TypeofFrame) maps XY to Frame2DXY and ComplexPlain to Frame2DComplexPlain;
    ''' every other value gives a Frame2DXYSerial.
    ''' </summary>
    Public Enum TypeofFrame
        XY = 0
        ComplexPlain = 1
        SerialInput = 2
    End Enum

    ''' <summary>
    ''' Add(storage, FramePos, ReScale) places the new graph relative to this visor's frame ids
    ''' sorted ascending; First, and any value not handled there, goes to the lowest id.
    ''' </summary>
    Public Enum FramePos
        First
        Current
        Last
        NewFrame
        NextFrame
        PreviousFrame
    End Enum

    Public Event SendMessage(ByVal sender As Object, ByVal s As String) Implements IisComunicable.SendMessage
    Public Event OnRenderControlMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements IFrameEvents.OnRenderControlMouseUp
    Public Event OnRenderControlMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements IFrameEvents.OnRenderControlMouseMove
    Public Event OnRenderControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements IFrameEvents.OnRenderControlMouseDown

    ''' <summary>
    ''' The current frame; scales, zoom, axis types, point building and mouse mapping all act on it
    ''' alone.
    ''' </summary>
    Protected WithEvents intFrameN As IFrameOfVisor
    ''' <summary>
    ''' Holds the storage that last raised OnDataChanged, set at the start of StorageChanged.
    ''' </summary>
    Protected WithEvents intStorage2d As IStorage

    ''' <summary>
    ''' When True, NextFrame past the last frame wraps to the first and PreviousFrame at the first
    ''' wraps to the last; it starts as False, which keeps the graph in the current frame instead.
    ''' </summary>
    Protected InsertCiclyc As Boolean
    ''' <summary>
    ''' Graph Id to frame Id; FindGraph, GetGraph and GetImage(GraphId) look graphs up through it.
    ''' </summary>
    Protected HshTblIdGrp2IdFrm As BVHashTable
    ''' <summary>
    ''' Storage Id to frame Id; every Add overload refuses a storage already listed here, and
    ''' StorageChanged finds the storage's frame through it.
    ''' </summary>
    Protected HshTblIDSto2IdFrm As BVHashTable
    ''' <summary>
    ''' Frame Id to frame; Redraw, Refresh and Resize visit the frames in the order its Values yield
    ''' them.
    ''' </summary>
    Protected ArrFrames As BVHashTable


    ''' <summary>
    ''' Data coordinates of the last mouse position under the current frame's mapping: Cursor1
    ''' follows the left button, Cursor2 the right.
    ''' </summary>
    Public Cursor1Position, Cursor2Position As PointF
    ''' <summary>
    ''' The current graph. Nothing makes the next Add(storage, ReScale) start a fresh graph and
    ''' reset the frame's scales to that storage's ranges.
    ''' </summary>
    Protected intGraphN As GraphOfVisor2D

#Region "Init Dispose"
    ''' <summary>
    ''' Builds the bitmap, pens, font and one XY frame covering the whole control. The state passes
    ''' from EInicializing to EWaitingForData; only Add or creating a serial graph makes it EReady,
    ''' which Paint waits for.
    ''' </summary>
    Public Sub New(ByVal RenderDevice As Control)

        intEngineState = EEngineState.EInicializing

        objRender = RenderDevice
        objMath = New BVMathFunctions
        objStrMath = New BraleBex
        BVArrayColor = New BVSystemColors(BVSisColorType.S2D)
        objGraphColorMode = GraphColorMode.CPrinter
        ' The palette depends on objGraphColorMode, so it is set up after the mode and before the
        ' pens and brush read their colours.
        SetDefaultColors()

        ' One bitmap for the whole control; every frame draws into its own band of it and Paint
        ' blits it in one call.
        BmpFrame = New Bitmap(RenderDevice.Width, RenderDevice.Height)
        PenAxis = New Pen(BVArrayColor(BV2DColors.CAxis))
        PenValue = New Pen(BVArrayColor(BV2DColors.CFunc0))
        drawFont = New Font("Arial", 10)
        drawBrush = New SolidBrush(BVArrayColor(BV2DColors.CAxis))
        intGraph = Graphics.FromImage(BmpFrame)
        GUtil = New GraphicUtilities(PenValue, intGraph)

        ' The tables must exist before CreateNewFrame, which adds the first frame to ArrFrames.
        Me.HshTblIdGrp2IdFrm = New BVHashTable
        Me.HshTblIDSto2IdFrm = New BVHashTable
        Me.ArrFrames = New BVHashTable

        PenValue.Width = 2
        PenAxis.DashStyle = Drawing2D.DashStyle.Dot

        ' This leaves intFrameN set, so members that read the current frame have one from the
        ' start.
        CreateNewFrame()

        intEngineState = EEngineState.EWaitingForData
    End Sub

    ''' <summary>
    ''' Unhooks every storage through ForgetGraph before releasing drawing objects, so no
    ''' OnDataChanged can reach StorageChanged afterwards. ArrFrames is Nothing at the end, so the
    ''' visor cannot be used after this call.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        intEngineState = EEngineState.EDisposing
        ' The storages stop calling this visor.
        For Each Frame As IFrameOfVisor In ArrFrames.Values
            For Each Graph As GraphOfVisor2D In Frame.ArrGraphs.Values
                ForgetGraph(Graph)
            Next
        Next

        intFrameN = Nothing
        intGraphN = Nothing
        intStorage2d = Nothing

        objRender = Nothing
        objMath = New BVMathFunctions
        objStrMath = New BraleBex
        BVArrayColor = New BVSystemColors(BVSisColorType.S2D)
        objGraphColorMode = GraphColorMode.CPrinter
        SetDefaultColors()

        BmpFrame.Dispose()
        PenAxis.Dispose()
        PenValue.Dispose()
        drawFont.Dispose()
        drawBrush.Dispose()

        intGraph.Dispose()
        GUtil = Nothing

        HshTblIDSto2IdFrm.Clear()
        HshTblIDSto2IdFrm = Nothing

        ArrFrames.Clear()
        ArrFrames = Nothing
    End Sub

    Protected Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

        End If
    End Sub

#End Region

    ''' <summary>
    ''' Declared without a type, so it returns the frame count boxed as Object.
    ''' </summary>
    Public ReadOnly Property FrameCount()
        Get
            Return ArrFrames.Count
        End Get
    End Property

    Public Property ResetScaleOnChange() As Boolean
        Get
            Dim A As Boolean
            Return A
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' The shared brush and pens are recoloured from the new palette; graphs whose pen was cloned
    ''' earlier keep the colour they had.
    ''' </summary>
    Public Overloads Property GraphColorMode() As GraphColorMode
        Set(ByVal value As GraphColorMode)
            objGraphColorMode = value
            SetDefaultColors()
            drawBrush.Color = BVArrayColor(BV2DColors.CAxis)
            PenValue.Color = BVArrayColor(BV2DColors.CFunc0)
            PenAxis.Color = BVArrayColor(BV2DColors.CAxis)
        End Set
        Get
            Return objGraphColorMode
        End Get
    End Property

#Region "SubGraph"

    ''' <summary>
    ''' Acts on the current graph, which must exist; after RemoveFrame, for instance, intGraphN is
    ''' Nothing until a graph is selected or added.
    ''' </summary>
    Public Overloads Property SubGraphMode() As SubGraphType
        Get
            Return intGraphN.TypeOfSubGraph
        End Get
        Set(ByVal value As SubGraphType)
            intGraphN.TypeOfSubGraph = value
            ' The storage samples that part, and its OnDataChanged redraws the graph.
            If intGraphN.ObjStorage IsNot Nothing Then intGraphN.ObjStorage.SubGraphMode = value
        End Set
    End Property

    ''' <summary>
    ''' Changes only the current frame. Its polylines are in pixels of the old mapping, so they are
    ''' rebuilt before every frame is redrawn.
    ''' </summary>
    Public Property AutoScale() As Boolean
        Set(ByVal value As Boolean)
            intFrameN.AutoScale = value

            UpdatePointsArrays()


            Redraw()
        End Set
        Get
            Return intFrameN.AutoScale
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as AutoScale: the current frame takes the value, its polylines are rebuilt and
    ''' all frames are redrawn.
    ''' </summary>
    Public Property Scale() As Single
        Set(ByVal value As Single)
            intFrameN.Scale = value

            UpdatePointsArrays()

            Redraw()
        End Set
        Get
            Return intFrameN.Scale
        End Get
    End Property

    ''' <summary>
    ''' Vertical origin of the current frame; setting it rebuilds that frame's polylines and redraws
    ''' everything.
    ''' </summary>
    Public Property OrdOrigin() As Single
        Get
            Return intFrameN.OrdOrigin
        End Get

        Set(ByVal value As Single)
            intFrameN.OrdOrigin = value

            UpdatePointsArrays()
            Redraw()
        End Set
    End Property

#End Region

#Region "Zoom"

    ''' <summary>
    ''' The frame computes its new ranges; the visor then turns the data into pixels under them and
    ''' redraws. The other three overloads follow the same steps.
    ''' </summary>
    Public Overloads Sub Zoom(ByVal factor As Single, ByVal Center As PointF) Implements IZoomable.Zoom
        DirectCast(intFrameN, IZoomable).Zoom(factor, Center)

        UpdatePointsArrays()
        Redraw()
    End Sub

    Public Overloads Sub Zoom(ByVal Corner1 As PointF, ByVal Corner2 As PointF) Implements IZoomable.Zoom
        DirectCast(intFrameN, IZoomable).Zoom(Corner1, Corner2)

        UpdatePointsArrays()
        Redraw()
    End Sub

    Public Overloads Sub Zoom(ByVal Rect As RectangleF) Implements IZoomable.Zoom
        DirectCast(intFrameN, IZoomable).Zoom(Rect)

        UpdatePointsArrays()
        Redraw()
    End Sub

    Public Overloads Sub Zoom(ByVal Back As EZoomBack) Implements IZoomable.Zoom
        DirectCast(intFrameN, IZoomable).Zoom(Back)

        UpdatePointsArrays()
        Redraw()
    End Sub

#End Region

    ''' <summary>
    ''' The setter selects the graph and its frame through GetGraph; an unknown id leaves the
    ''' selection as it was, with no message. The getter needs a current graph.
    ''' </summary>
    Public Property CurrentGraphId() As Integer
        Get
            Return intGraphN.Id
        End Get
        Set(ByVal value As Integer)
            GetGraph(value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the current graph or else the current frame's first graph; with neither, a new TReal
    ''' graph becomes current, held by no frame or id map until an Add binds a storage to it.
    ''' </summary>
    Public ReadOnly Property CurrentGraph() As GraphOfVisor2D
        Get
            Return GetFirstGraph(True)
        End Get
    End Property

    Public ReadOnly Property CurrentFrame() As IFrameOfVisor
        Get
            If intFrameN Is Nothing Then
                Return GetFirstFrame(True)
            Else
                Return intFrameN
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only IFrameXY frames have axis types. The setter compares against the frame's X calculator
    ''' and rebuilds and redraws only on a change; on other frames the getter returns the enum's
    ''' zero value.
    ''' </summary>
    Public Property XAxisType() As EAxisType
        Set(ByVal value As EAxisType)
            If TypeOf intFrameN Is IFrameXY Then
                Dim aux As IFrameXY
                aux = intFrameN
                If aux.FrameCalcX.AxisType <> value Then
                    aux.XAxisType = value

                    UpdatePointsArrays()
                    Redraw()
                End If
            Else
                Debugger.Break()
            End If

        End Set
        Get
            Dim A As EAxisType
            If TypeOf intFrameN Is IFrameXY Then
                Dim aux As IFrameXY
                aux = intFrameN
                A = aux.XAxisType
            Else
                Debugger.Break()
            End If

            Return A

        End Get
    End Property

    ''' <summary>
    ''' Same as XAxisType, but the setter compares with the frame's YAxisType property.
    ''' </summary>
    Public Property YAxisType() As EAxisType
        Set(ByVal value As EAxisType)
            If TypeOf intFrameN Is IFrameXY Then
                Dim aux As IFrameXY
                aux = intFrameN
                If aux.YAxisType <> value Then
                    aux.YAxisType = value

                    UpdatePointsArrays()
                    Redraw()
                End If
            Else
                Debugger.Break()
            End If
        End Set
        Get
            Dim A As EAxisType
            If TypeOf intFrameN Is IFrameXY Then
                Dim aux As IFrameXY
                aux = intFrameN
                A = aux.YAxisType
            Else
                Debugger.Break()
            End If

            Return A

        End Get
    End Property

    ''' <summary>
    ''' Looks the graph up by its own id and removes it from its frame under the key it was stored
    ''' with. Nothing is redrawn and the frame's ranges are left as they are; call Redraw to see the
    ''' change.
    ''' </summary>
    Public Function RemoveGraph(ByVal IdGraph As Integer) As Boolean

        Dim Graph As GraphOfVisor2D

        Graph = FindGraph(IdGraph)
        If Graph IsNot Nothing Then
            ' A frame keys a graph by its storage's id, a serial graph (no storage) by its own.
            If Graph.ObjStorage Is Nothing Then
                CType(ArrFrames(Graph.FrameId), IFrameOfVisor).ArrGraphs.Remove(Graph.Id)
            Else
                CType(ArrFrames(Graph.FrameId), IFrameOfVisor).ArrGraphs.Remove(Graph.ObjStorage.Id)
            End If
            ' Unhooks the storage, drops both id-map entries and clears intGraphN if this graph
            ' was current.
            ForgetGraph(Graph)

            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' A visor keeps at least one frame: with only one, it is emptied instead and the result is
    ''' False. An unknown id with several frames gives False and changes nothing.
    ''' </summary>
    Public Function RemoveFrame(ByVal IdFrame As Integer) As Boolean

        If ArrFrames.Count > 1 Then
            If ArrFrames.Contains(IdFrame) Then
                ' Graphs are forgotten first so their storages stop calling StorageChanged for a
                ' frame that is about to leave ArrFrames.
                ClearFrame(IdFrame)
                ArrFrames.Remove(IdFrame)
                ' Another frame becomes current and the rest share the control again.
                GetFirstFrame(False)
                ' The current graph may have belonged to the removed frame, so no graph stays
                ' selected.
                intGraphN = Nothing
                ' The remaining frames share the control again: with N frames each band is the
                ' control height divided by N.
                Resize()
                Return True
            Else
                Return False
            End If
        Else
            ClearFrame(IdFrame)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Unhooks and unmaps every graph of the frame, empties its graph table and redraws only that
    ''' frame; the frame keeps its place and its scales. An unknown id sends "Unknown Frame" and
    ''' does nothing else.
    ''' </summary>
    Public Sub ClearFrame(ByVal IdFrame As Integer)
        Dim Graph As GraphOfVisor2D
        If Not ArrFrames.Contains(IdFrame) Then
            RaiseEvent SendMessage(Me, "Unknown Frame")
            Exit Sub
        End If
        Dim Frame As IFrameOfVisor = ArrFrames(IdFrame)
        ' A frame with no graphs gives an empty array (upper bound -1), so the loop body does not
        ' run.
        Dim A(Frame.ArrGraphs.Count - 1) As GraphOfVisor2D
        Frame.ArrGraphs.Values.CopyTo(A, 0)
        For Each Graph In A
            ForgetGraph(Graph)
        Next
        Frame.ArrGraphs.Clear()
        Frame.Redraw()
    End Sub

    ''' <summary>
    ''' Forgets a graph: its storage's change handler and its entries in the id maps. A serial
    ''' graph has no storage.
    ''' </summary>
    Protected Sub ForgetGraph(ByVal Graph As GraphOfVisor2D)
        ' Only a graph bound to a storage has a handler and a storage-map entry to remove.
        If Graph.ObjStorage IsNot Nothing Then
            RemoveHandler Graph.ObjStorage.OnDataChanged, AddressOf Me.StorageChanged
            HshTblIDSto2IdFrm.Remove(Graph.ObjStorage.Id)
        End If
        HshTblIdGrp2IdFrm.Remove(Graph.Id)
        ' Otherwise the next Add(storage, ReScale) would bind its storage to a graph that no frame
        ' holds any more.
        If Graph Is intGraphN Then intGraphN = Nothing
    End Sub

    ''' <summary>
    ''' graphId is looked up in the storage map, so it is a storage id. If the storage sits in
    ''' another frame, its graph is selected, its storage entry is dropped, so a later Add of that
    ''' storage is not refused, and FrameId becomes current, created when it is the next id.
    ''' </summary>
    Public Function VerifieGraphFrame(ByVal graphId As Integer, ByVal FrameId As Integer) As Boolean
        If HshTblIDSto2IdFrm.ContainsKey(graphId) Then
            If ArrFrames.Contains(FrameId) Then
                If HshTblIDSto2IdFrm(graphId) = FrameId Then
                    Return True
                Else
                    intFrameN = ArrFrames(HshTblIDSto2IdFrm(graphId))
                    intGraphN = intFrameN.ArrGraphs.GetValue(graphId)
                    HshTblIDSto2IdFrm.Remove(graphId)

                    intFrameN = Me.GetFrame(FrameId, True)
                    Return True
                End If
            Else
                RaiseEvent SendMessage(Me, "Unknown Frame")
                Return False
            End If

        Else
            RaiseEvent SendMessage(Me, "Unknown Graph")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns intFrameN on every path, so a caller detects failure by comparing the returned Id
    ''' with the number asked for, as Add(storage, FrameNumber, ReScale) does.
    ''' </summary>
    Protected Function GetFrame(ByVal FrameNumber As Integer, ByVal CreateIfNecesary As Boolean) As IFrameOfVisor
        If FrameNumber <> intFrameN.Id Then
            ' Valid numbers are the ids of this visor's frames, and Count, the id the next frame
            ' gets, for a new one when CreateIfNecesary is set. Anything else sends a message and
            ' keeps the current frame.
            If ArrFrames.Contains(FrameNumber) Then
                intFrameN = ArrFrames(FrameNumber)

            ElseIf FrameNumber = intFrameN.Count Then

                If CreateIfNecesary Then
                    ' The new frame becomes current with no current graph, and all frames are laid
                    ' out again.
                    CreateNewFrame()
                Else
                    Return intFrameN
                End If
            Else
                Debugger.Break()
                RaiseEvent SendMessage(Me, "Frame number exceded o small than zero")
                Return intFrameN
            End If
        Else
            Return intFrameN
        End If
        Return intFrameN
    End Function

    ''' <summary>
    ''' Makes the first frame that ArrFrames.Values yields current; the current graph is left
    ''' untouched.
    ''' </summary>
    Protected Function GetFirstFrame(ByVal CreateIfNecesary As Boolean) As IFrameOfVisor
        If intFrameN.Count > 0 Then
            Dim Frames(intFrameN.Count - 1) As IFrameOfVisor
            ArrFrames.Values.CopyTo(Frames, 0)
            Me.intFrameN = Frames(0)
        Else
            Debugger.Break()
            If CreateIfNecesary Then
                CreateNewFrame()
            Else
                Return Nothing
            End If
        End If

        Return intFrameN
    End Function

    ''' <summary>
    ''' Keeps a current graph when there is one. Otherwise it takes the current frame's first graph,
    ''' and with none it creates a TReal graph only when CreateIfNecesary is set; that graph is not
    ''' put in any frame.
    ''' </summary>
    Protected Function GetFirstGraph(ByVal CreateIfNecesary As Boolean) As GraphOfVisor2D


        If intGraphN Is Nothing Then
            If intFrameN Is Nothing Then
                GetFirstFrame(True)
            End If

            If intFrameN.ArrGraphs.Count > 0 Then
                Dim Graphs(intFrameN.ArrGraphs.Count - 1) As GraphOfVisor2D
                intFrameN.ArrGraphs.Values.CopyTo(Graphs, 0)
                Me.intGraphN = Graphs(0)
            End If

            If intGraphN Is Nothing Then
                If CreateIfNecesary Then
                    ' The graph gets its own clone of PenValue, so recolouring PenValue, as the
                    ' GraphColorMode setter does, leaves this graph's pen unchanged.
                    intGraphN = New GraphOfVisor2D(intFrameN.Id, PenValue, SubGraphType.TReal)
                    intGraphN.intPen = PenValue.Clone
                Else
                    Return Nothing
                End If

            End If
        End If

        Return intGraphN

    End Function

    ''' <summary>
    ''' Selects the graph and its frame together and returns True; an unknown id returns False and
    ''' keeps the current selection.
    ''' </summary>
    Protected Function GetGraph(ByVal GraphId As Integer) As Boolean
        Dim found As Boolean

        If HshTblIdGrp2IdFrm.ContainsKey(GraphId) Then
            intFrameN = ArrFrames(HshTblIdGrp2IdFrm(GraphId))
            intGraphN = FindGraph(GraphId)
            found = True
        Else
            found = False
        End If

        Return found
    End Function

    ''' <summary>
    ''' The graph with this Id in any frame, or Nothing.
    ''' </summary>
    Protected Function FindGraph(ByVal GraphId As Integer) As GraphOfVisor2D
        If Not HshTblIdGrp2IdFrm.ContainsKey(GraphId) Then Return Nothing
        ' The frame is cast to Frame2DXYBase, so a frame of another type would throw
        ' InvalidCastException here.
        Return CType(ArrFrames(HshTblIdGrp2IdFrm(GraphId)), Frame2DXYBase).GraphById(GraphId)
    End Function

#Region "Add"

    Public Function Add(ByVal InputStorage As IStorage, ByVal Frame As FramePos, ByVal ReScale As Boolean) As Boolean

        If InputStorage Is Nothing Then
            Debugger.Break()
            Throw New Exception("No IStorage Input Compatible object was send")
        End If

        ' A storage already shown in any frame is refused with False rather than an exception.
        If HshTblIDSto2IdFrm.ContainsKey(InputStorage.Id) Then
            Return False
        Else
            ' This visor's frame ids in creation order, and where the current frame stands.
            Dim Ids(ArrFrames.Count - 1) As Integer
            ArrFrames.Keys.CopyTo(Ids, 0)
            Array.Sort(Ids)
            ' Example: frame ids {0, 2, 5} with frame 2 current give Pos 1, so NextFrame targets 5
            ' and PreviousFrame 0; with frame 5 current, NextFrame stays on 5 unless InsertCiclyc
            ' wraps it to 0.
            Dim Pos As Integer = Array.IndexOf(Ids, intFrameN.Id)
            ' A current graph already bound to a storage is replaced by a fresh one so that
            ' storage keeps its graph; a current graph with no storage is reused and gets this
            ' storage.
            If Frame = FramePos.Current Then
                If intGraphN IsNot Nothing Then
                    If intGraphN.ObjStorage IsNot Nothing Then
                        Me.CreateGraph()
                    End If
                End If
                Return Me.Add(InputStorage, ReScale)
            ElseIf Frame = FramePos.Last Then
                ' The highest id is the last frame created, reached through the frame-number
                ' overload.
                Return Me.Add(InputStorage, Ids(Ids.Length - 1), ReScale)
            ElseIf Frame = FramePos.NewFrame Then
                ' The new frame starts with no current graph, so the three-argument Add resets its
                ' scales from this storage.
                Me.CreateNewFrame()
                If intGraphN IsNot Nothing Then
                    If intGraphN.ObjStorage IsNot Nothing Then
                        Me.CreateGraph()
                    End If
                End If
                Return Me.Add(InputStorage, ReScale)
            ElseIf Frame = FramePos.NextFrame Then
                ' Past the last frame, a cyclic visor goes back to the first; otherwise the
                ' current frame takes the graph. PreviousFrame mirrors this at the first frame.
                If Pos = Ids.Length - 1 Then
                    Return Me.Add(InputStorage, If(Me.InsertCiclyc, Ids(0), intFrameN.Id), ReScale)
                Else
                    Return Me.Add(InputStorage, Ids(Pos + 1), ReScale)
                End If
            ElseIf Frame = FramePos.PreviousFrame Then
                If Pos = 0 Then
                    Return Me.Add(InputStorage, If(Me.InsertCiclyc, Ids(Ids.Length - 1), intFrameN.Id), ReScale)
                Else
                    Return Me.Add(InputStorage, Ids(Pos - 1), ReScale)
                End If
            Else
                Return Me.Add(InputStorage, Ids(0), ReScale)
            End If
        End If
    End Function

    ''' <summary>
    ''' Selects the frame with that number, creating it when the number is the next frame id, then
    ''' adds through the current-frame overload. A number GetFrame cannot reach returns False with
    ''' nothing added.
    ''' </summary>
    Public Function Add(ByVal InputStorage As IStorage, ByVal FrameNumber As Integer, ByVal ReScale As Boolean) As Boolean
        '''<summary>
        '''Add Graph Information waiting the third argument FraceNumber  
        '''</summary>
        Dim A As Boolean

        If InputStorage Is Nothing Then
            Debugger.Break()
            Throw New Exception("No IStorage Input Compatible object was send")
        End If
        If HshTblIDSto2IdFrm.ContainsKey(InputStorage.Id) Then

            A = False

        Else

            Dim Identificable As Object = InputStorage
            If Identificable IsNot Nothing Then
                ' GetFrame hands back the current frame when it fails, so a different Id means the
                ' number was not usable; A is still False here.
                If Me.GetFrame(FrameNumber, True).Id <> FrameNumber Then
                    If ArrFrames.Count > 0 Then
                        Debugger.Break()
                    End If
                    Return A
                End If
                ' A fresh graph in a frame that has some, so no graph of another storage is
                ' rebound; none in an empty frame, whose scales then start from this storage.
                If intFrameN.ArrGraphs.Count = 0 Then intGraphN = Nothing Else Me.CreateGraph()
            Else
                Debugger.Break()
                RaiseEvent SendMessage(Me, "IIdentificable object nedded")
            End If

            A = Me.Add(InputStorage, ReScale)
        End If

        Return A
    End Function

    ''' <summary>
    ''' Brings the storage up to date if it reports DataChanged, binds it to a graph, updates the
    ''' frame's ranges, builds the polylines and records both ids. Nothing is drawn here, so callers
    ''' call Redraw afterwards to show the graph.
    ''' </summary>
    Public Function Add(ByVal InputStorage As IStorage, ByVal ReScale As Boolean) As Boolean
        '''<summary>
        '''Add Graph Information for the current Frame
        '''</summary>

        If InputStorage Is Nothing Then
            Debugger.Break()
            Throw New Exception("No IStorage Input Compatible object was send")
        End If

        If HshTblIDSto2IdFrm.ContainsKey(InputStorage.Id) Then
            Return False
        Else
            If InputStorage.DataChanged Then InputStorage.Storage()
            InputStorage.ScreenRect = intFrameN.DrawingRectangle

            ' A new selection starts the frame's R, I, X and Y used scales from exactly this
            ' storage's ranges, so earlier extremes of that frame are dropped.
            If intGraphN Is Nothing Then

                intFrameN.UsedScaleR.Reset(InputStorage.ScaleR.Min, InputStorage.ScaleR.Max)
                intFrameN.UsedScaleI.Reset(InputStorage.ScaleI.Min, InputStorage.ScaleI.Max)
                If TypeOf intFrameN Is IFrameXY Then
                    Dim aux As IFrameXY
                    aux = intFrameN

                    aux.UsedScaleX.Reset(InputStorage.ScaleX.Min, InputStorage.ScaleX.Max)
                    aux.UsedScaleY.Reset(InputStorage.ScaleY.Min, InputStorage.ScaleY.Max)
                Else
                    Debugger.Break()
                End If

                ' The first graph of a selection always takes the CFunc0 colour.
                PenValue.Color = BVArrayColor(BV2DColors.CFunc0)
                intGraphN = New GraphOfVisor2D(intFrameN.Id, PenValue, InputStorage.SubGraphMode)
                intGraphN.intPen = PenValue.Clone

            Else
                ' Later graphs take the palette entry whose BV2DColors value equals the number of
                ' graphs already in the frame, so the third graph gets the member with value 2.
                ' PenValue itself is replaced by this new pen.
                PenValue = New Pen(BVArrayColor(DirectCast(intFrameN.ArrGraphs.Count, BV2DColors)))
                PenValue.Width = DefaultPenWidth
                intGraphN.intPen = PenValue.Clone

                Me.FindGralFrameScaleValues(InputStorage, intFrameN.Id)

            End If

            ' A graph without a storage takes this one; a graph bound to another storage is
            ' unhooked from it first. A graph already bound to this storage is left alone, so
            ' StorageChanged is never subscribed twice to one storage.
            If intGraphN.ObjStorage Is Nothing Then
                intGraphN.ObjStorage = InputStorage
                With InputStorage
                    AddHandler InputStorage.OnDataChanged, AddressOf Me.StorageChanged
                End With
            Else
                If intGraphN.ObjStorage.Id <> InputStorage.Id Then
                    With intGraphN.ObjStorage
                        RemoveHandler intGraphN.ObjStorage.OnDataChanged, AddressOf Me.StorageChanged
                    End With
                    intGraphN.ObjStorage = InputStorage
                    With InputStorage
                        AddHandler InputStorage.OnDataChanged, AddressOf Me.StorageChanged
                    End With
                End If
            End If

            intGraphN.TypeOfSubGraph = InputStorage.SubGraphMode
            ' Only a GraphOfVisor2DwSing fed by an IStorageSing receives the constellation points;
            ' every other pairing gets none.
            If TypeOf InputStorage Is IStorageSing Then
                If TypeOf intGraphN Is GraphOfVisor2DwSing Then
                    With intGraphN
                        With InputStorage
                            DirectCast(intGraphN, GraphOfVisor2DwSing).Add(DirectCast(InputStorage, IStorageSing).Constelation.ReadConstelation)

                        End With
                    End With

                End If
            ElseIf TypeOf InputStorage Is IStorage2DUnd Then
            End If

            ' Graphs inside a frame are keyed by storage id; StorageChanged and
            ' UpdatePointsArrays look them up by that key. The graph is in its frame before the
            ' ranges are set, so the frame sees all it holds.
            intFrameN.ArrGraphs.Add(InputStorage.Id, intGraphN)

            ' IfAutoShow decides which parts are shown and merges their bounds into the Y scale
            ' that SetRanges reads next.
            Me.IfAutoShow()

            If TypeOf intFrameN Is IFrameXY Then
                Dim xyFrame As IFrameXY
                xyFrame = intFrameN
                ' X always spans UsedScaleX; Y spans the merged Y scale for Both, UsedScaleR for
                ' Real and UsedScaleI for Imaginary.
                If intGraphN.Show = GraphShow.Both Then
                    xyFrame.SetRanges(xyFrame.UsedScaleX.GetMin, xyFrame.UsedScaleX.GetMax, xyFrame.UsedScaleY.GetMin, xyFrame.UsedScaleY.GetMax)
                ElseIf intGraphN.Show = GraphShow.Real Then
                    xyFrame.SetRanges(xyFrame.UsedScaleX.GetMin, xyFrame.UsedScaleX.GetMax, intFrameN.UsedScaleR.GetMin, intFrameN.UsedScaleR.GetMax)
                ElseIf intGraphN.Show = GraphShow.Imaginary Then
                    xyFrame.SetRanges(xyFrame.UsedScaleX.GetMin, xyFrame.UsedScaleX.GetMax, intFrameN.UsedScaleI.GetMin, intFrameN.UsedScaleI.GetMax)
                Else
                    Debugger.Break()
                End If

            End If

            If TypeOf intFrameN Is Frame2DComplexPlain Then
                Debugger.Break()
            End If

            ' The ranges may have grown, so every graph of the frame is placed again.
            Me.UpdatePointsArrays()


            ' Both ids are recorded against the frame that now holds the graph; duplicate checks
            ' and StorageChanged rely on the storage entry.
            HshTblIDSto2IdFrm.UpdateValue(InputStorage.Id, intFrameN.Id, True)
            HshTblIdGrp2IdFrm.UpdateValue(intGraphN.Id, intFrameN.Id, True)
            If ArrFrames.Count = 0 Then
                ArrFrames.Add(intFrameN.Id, intFrameN)
            Else
                ArrFrames.UpdateValue(intFrameN.Id, intFrameN, True)

            End If

            ' From here on, Paint draws the bitmap.
            intEngineState = EEngineState.EReady

            Return True
        End If
    End Function

    ''' <summary>
    ''' Handler for each bound storage's OnDataChanged; the sender must be the IStorage itself, and
    ''' Nothing throws. The storage's frame and graph become, and stay, the current selection, so
    ''' any data change moves the selection. The frame's ranges and polylines are then rebuilt and
    ''' every frame is redrawn.
    ''' </summary>
    Protected Sub StorageChanged(ByVal sender As Object, ByVal e As EventArgs)
        intStorage2d = sender

        If intStorage2d IsNot Nothing Then

            If intStorage2d.DataChanged Then intStorage2d.Storage()

            If HshTblIDSto2IdFrm.ContainsKey(intStorage2d.Id) Then
                Dim frameNumber As Integer
                frameNumber = HshTblIDSto2IdFrm.Item(intStorage2d.Id)
                If frameNumber <> intFrameN.Id Then
                    intFrameN = ArrFrames(frameNumber)
                End If
                ' The graph stays in its frame, so the frame's ranges see all it holds.
                intGraphN = intFrameN.ArrGraphs(intStorage2d.Id)

                intGraphN.ArrayLines.Clear()

                intGraphN.ArrayLinesI.Clear()
                intGraphN.TypeOfSubGraph = intStorage2d.SubGraphMode
                If TypeOf intGraphN Is GraphOfVisor2DwSing And TypeOf intStorage2d Is IStorageSing Then
                    ' The pole/zero map shows the constellation as it is now.
                    DirectCast(intGraphN, GraphOfVisor2DwSing).ArraySings.Clear()
                    DirectCast(intGraphN, GraphOfVisor2DwSing).Add(DirectCast(intStorage2d, IStorageSing).Constelation.ReadConstelation)
                End If
            Else
                Debugger.Break()
            End If
            ' With AutoScale on, the frame's used scales are reset before the merge below, so they
            ' follow the current data instead of keeping old extremes; with it off they only take
            ' in new bounds.
            If intFrameN.AutoScale Then
                If TypeOf intFrameN Is IFrameXY Then
                    Dim frameXY As IFrameXY

                    frameXY = intFrameN

                    frameXY.UsedScaleX.Reset(False)
                    frameXY.UsedScaleY.Reset(False)
                Else
                    Debugger.Break()
                End If

                intFrameN.UsedScaleR.Reset(False)
                intFrameN.UsedScaleI.Reset(False)

            End If

            ' The first call gathers the bounds of every graph in the frame, the second adds this
            ' storage's bounds once more.
            Me.FindGralFrameScaleValues()
            FindGralFrameScaleValues(intStorage2d, intFrameN.Id)
            Me.IfAutoShow()


            intStorage2d.ScreenRect = intFrameN.DrawingRectangle

            If TypeOf intFrameN Is IFrameXY Then
                With DirectCast(intFrameN, IFrameXY)
                    If intGraphN.Show = GraphShow.Both Then
                        .SetRanges(.UsedScaleX.GetMin, .UsedScaleX.GetMax, .UsedScaleY.GetMin, .UsedScaleY.GetMax)
                    ElseIf intGraphN.Show = GraphShow.Real Then
                        .SetRanges(.UsedScaleX.GetMin, .UsedScaleX.GetMax, .UsedScaleR.GetMin, .UsedScaleR.GetMax)
                    ElseIf intGraphN.Show = GraphShow.Imaginary Then
                        .SetRanges(.UsedScaleX.GetMin, .UsedScaleX.GetMax, .UsedScaleI.GetMin, .UsedScaleI.GetMax)
                    Else
                        Debugger.Break()
                    End If
                End With
            Else
                Debugger.Break()
            End If

            ' This places every graph of the frame, the changed one included.
            Me.UpdatePointsArrays()

            intFrameN.ArrGraphs.UpdateValue(intStorage2d.Id, intGraphN, True)
            ArrFrames.UpdateValue(intGraphN.FrameId, intFrameN, True)

            intEngineState = EEngineState.EReady
            ' Redraw draws all frames into the bitmap and refreshes the control.
            Me.Redraw()
        Else
            Debugger.Break()
            Throw New Exception("No IStorage Input Compatible object was send")
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The new TReal graph is current but belongs to no frame or id map until an Add binds a
    ''' storage to it; its pen is a clone of the current PenValue.
    ''' </summary>
    Protected Sub CreateGraph()
        intGraphN = New GraphOfVisor2D(intFrameN.Id, PenValue, SubGraphType.TReal)
        intGraphN.intPen = PenValue.Clone
    End Sub

    Public Sub CreateGraph(ByVal GraphType As TypeOfGraph)

        If GraphType = TypeOfGraph.ComplexPlain Then
            ' Like a plain graph, it stays outside every frame until an Add binds an IStorageSing
            ' to it.
            intGraphN = New GraphOfVisor2DwSing(intFrameN.Id, PenValue, SubGraphType.TReal)
            intGraphN.intPen = PenValue.Clone
        ElseIf GraphType = Visor2DMultiGraph.TypeOfGraph.SerialInput Then
            Dim Serial As New GraphOfVisor2DSerial(intFrameN.Id, PenValue, SubGraphType.TReal)
            intGraphN = Serial
            intGraphN.intPen = PenValue.Clone
            ' The samples are placed with the frame's own scales, the X scale fitted to the window,
            ' and the graph, which has no storage, is kept in its frame under its own id.
            With DirectCast(intFrameN, IFrameXY)
                Serial.ScaleX = .UsedScaleX
                Serial.ScaleY = .UsedScaleY
            End With
            Serial.ScaleUsage = GraphOfVisor2D.EGraphCreation.InternalScale
            ' Example: a window of 100 samples gives an X scale of 100 points from 0 to 99.
            Serial.ScaleX.NumberOfPoints = Serial.WindowSize
            Serial.ScaleX.Reset(0, Serial.WindowSize - 1)
            intFrameN.ArrGraphs.Add(Serial.Id, Serial)
            HshTblIdGrp2IdFrm.UpdateValue(Serial.Id, intFrameN.Id, True)
            ' A serial graph needs no storage, so the engine becomes ready here and Paint starts
            ' drawing.
            intEngineState = EEngineState.EReady
        Else
            Me.CreateGraph()
        End If

    End Sub

    ''' <summary>
    ''' Adds a Frame2DXY sized to the whole control, forwards its messages and makes it current with
    ''' no current graph; Resize then shares the control among all frames and keeps the new frame
    ''' current.
    ''' </summary>
    Public Sub CreateNewFrame()
        Dim newRect As Rectangle = New Rectangle(0, 0, objRender.Width, objRender.Height)

        intFrameN = New Frame2DXY(newRect, BmpFrame)
        AddHandler intFrameN.SendMessage, AddressOf RaiseMessage
        ArrFrames.Add(intFrameN.Id, intFrameN)
        Resize()
        intGraphN = Nothing
    End Sub

    ''' <summary>
    ''' XY goes through the overload above; the other types get the same steps with their own frame
    ''' class.
    ''' </summary>
    Public Sub CreateNewFrame(ByVal frameType As TypeofFrame)

        If frameType = TypeofFrame.XY Then
            Me.CreateNewFrame()
        Else
            Dim newRect As Rectangle

            newRect = New Rectangle(0, 0, objRender.Width, objRender.Height)
            If frameType = TypeofFrame.ComplexPlain Then
                intFrameN = New Frame2DComplexPlain(newRect, BmpFrame)
            Else
                intFrameN = New Frame2DXYSerial(newRect, BmpFrame)
            End If

            AddHandler intFrameN.SendMessage, AddressOf RaiseMessage

            ArrFrames.Add(intFrameN.Id, intFrameN)
            Resize()
            intGraphN = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Clears the whole bitmap to the background colour, lets each frame draw its own band, then
    ''' calls Control.Refresh, which repaints through On_ControlRefresh at once.
    ''' </summary>
    Public Sub Redraw()
        intGraph.Clear(BVArrayColor(BV2DColors.CImageBack))

        Dim A(ArrFrames.Count - 1) As IFrameOfVisor
        ArrFrames.Values.CopyTo(A, 0)
        Dim Current As IFrameOfVisor = intFrameN
        For i As Integer = 0 To A.GetUpperBound(0)
            ' Every frame is drawn in turn; the frame selected before stays current.
            intFrameN = A(i)
            intFrameN.Redraw()
        Next i
        intFrameN = Current

        objRender.Refresh()

    End Sub

    ''' <summary>
    ''' Unlike Redraw, frames are not redrawn: each frame's preview image is drawn at the top-left
    ''' corner of the bitmap in turn, then the control repaints.
    ''' </summary>
    Public Sub Refresh()
        intGraph.Clear(BVArrayColor(BV2DColors.CImageBack))

        Dim A(ArrFrames.Count - 1) As IFrameOfVisor
        ArrFrames.Values.CopyTo(A, 0)
        Dim Current As IFrameOfVisor = intFrameN
        For i As Integer = 0 To A.GetUpperBound(0)
            intFrameN = A(i)
            Me.intGraph.DrawImage(CType(intFrameN, IGetBitmap).GetPreviewImage(), 0, 0)
        Next i
        intFrameN = Current

        objRender.Refresh()
    End Sub

    Private Sub IfAutoShow()
        If intGraphN.AutoShow Then
            ' The modulus view shows the modulus line alone, the angle view the angle line alone.
            If intGraphN.TypeOfSubGraph = SubGraphType.TModule Then
                intGraphN.Show = GraphShow.Real
            ElseIf intGraphN.TypeOfSubGraph = SubGraphType.TAngle Then
                intGraphN.Show = GraphShow.Imaginary
            Else
                If Not intFrameN.UsedScaleR.GetDY = 0 Or Not intFrameN.UsedScaleR.Offset = 0 Then
                    intGraphN.Show = GraphShow.Real
                End If

                If Not intFrameN.UsedScaleI.GetDY = 0 Or Not intFrameN.UsedScaleI.Offset = 0 Then
                    If intGraphN.Show = GraphShow.Real Then
                        intGraphN.Show = GraphShow.Both
                    Else
                        intGraphN.Show = GraphShow.Imaginary
                    End If
                End If
            End If
        End If

        If TypeOf intFrameN Is IFrameXY Then
            Dim XyFrame As IFrameXY

            XyFrame = intFrameN
            If intGraphN.Show = GraphShow.Both Or intGraphN.Show = GraphShow.Real Then
                XyFrame.UsedScaleY.StorageMax(intFrameN.UsedScaleR.Min)
                XyFrame.UsedScaleY.StorageMax(intFrameN.UsedScaleR.Max)
            End If

            If intGraphN.Show = GraphShow.Both Or intGraphN.Show = GraphShow.Imaginary Then
                XyFrame.UsedScaleY.StorageMax(intFrameN.UsedScaleI.Max)
                XyFrame.UsedScaleY.StorageMax(intFrameN.UsedScaleI.Min)
            End If

        Else
            Debugger.Break()
        End If
    End Sub

    ''' <summary>
    ''' Appends polylines to graph.ArrayLines (real part, or modulus in the modulus and angle
    ''' views) and graph.ArrayLinesI (imaginary part, or angle) in the current frame's pixel
    ''' coordinates. It never clears them, so callers clear both
    ''' lists first or the old lines stay drawn. The current frame must be an IFrameXY.
    ''' </summary>
    Protected Sub ConstructArrayPoints(ByVal graph As GraphOfVisor2D, ByVal CurrentScaleX As BVScaleDiscrete)
        Dim dataArr(), indArr() As ComplexUndefinied
        Dim auxPoints() As PointF
        If TypeOf intFrameN Is IFrameXY Then
            Dim i, j As Integer
            Dim screenMin As Single, screenMax As Single
            Dim grX, grY As Single
            Dim A As IFrameXY, B As IStorage2DUnd
            A = intFrameN
            ' A point is kept when its pixel Y lies between ScreenMax−3·ScreenDY and
            ' ScreenMin+3·ScreenDY; the test below reads the first value as the lower pixel bound.
            screenMax = A.FrameCalcY.ScreenMax - A.FrameCalcY.ScreenDY * 3
            screenMin = A.FrameCalcY.ScreenMin + A.FrameCalcY.ScreenDY * 3

            B = graph.ObjStorage
            ' In the modulus and angle views the first list takes the modulus and the second the
            ' angle; X is always the real part of the independent variable.
            Dim polarView As Boolean = graph.TypeOfSubGraph = SubGraphType.TModule Or graph.TypeOfSubGraph = SubGraphType.TAngle

            If B IsNot Nothing Then
                dataArr = B.DataArray
                indArr = B.IndependientVarArray
            Else
                Debugger.Break()
            End If


            '-------------------------------------------------
            'Type X Scale Lineal
            '-------------------------


            If Not B.ScaleR.GetDY = 0 Or Not B.ScaleR.Offset = 0 Then
                j = 0
                For i = 0 To dataArr.GetUpperBound(0)
                    grX = A.FrameCalcX.Calc(indArr(i).real)
                    grY = A.FrameCalcY.Calc(If(polarView, dataArr(i).modulo, dataArr(i).real))

                    If grY >= screenMax And grY <= screenMin Then
                        ' ReDim Preserve allocates a new array, so a polyline already added to the
                        ' list stays as it was when the next run starts again at index 0.
                        ReDim Preserve auxPoints(j)

                        auxPoints(j) = New PointF(grX, grY)
                        j += 1
                    Else
                        If j > 0 Then
                            graph.ArrayLines.Add(auxPoints)
                            j = 0
                        End If

                    End If

                Next

                If j <> 0 Then
                    graph.ArrayLines.Add(auxPoints)
                End If

            Else
                ' A real part whose scale has zero span and zero offset is drawn as one
                ' horizontal segment. It sits at the first sample's height and runs from the
                ' first to the last independent value, so at least one sample is needed. The
                ' graph given is then set to show the imaginary part.
                ReDim auxPoints(1)
                grX = A.FrameCalcX.Calc(indArr(0).real)
                grY = A.FrameCalcY.Calc(If(polarView, dataArr(0).modulo, dataArr(0).real))
                auxPoints(0) = New PointF(grX, grY)
                grX = A.FrameCalcX.Calc(indArr(indArr.GetUpperBound(0)).real)
                auxPoints(1) = New PointF(grX, grY)

                graph.ArrayLines.Add(auxPoints)
                graph.Show = GraphShow.Imaginary
            End If
            '-------------------------------
            If Not B.ScaleI.GetDY = 0 Or Not B.ScaleI.Offset = 0 Then
                j = 0
                For i = 0 To dataArr.GetUpperBound(0)
                    grX = A.FrameCalcX.Calc(indArr(i).real)
                    grY = A.FrameCalcY.Calc(If(polarView, dataArr(i).angulo, dataArr(i).imaginario))

                    If grY >= screenMax And grY <= screenMin Then
                        ReDim Preserve auxPoints(j)

                        auxPoints(j) = New PointF(grX, grY)
                        j += 1
                    Else
                        If j > 0 Then
                            graph.ArrayLinesI.Add(auxPoints)
                            j = 0
                        End If

                    End If

                Next

                If j <> 0 Then
                    graph.ArrayLinesI.Add(auxPoints)
                End If

            Else
                ' Same flat segment for the imaginary part or angle, at the first sample's value;
                ' unlike the real case, Show is not changed.
                ReDim auxPoints(1)
                grX = A.FrameCalcX.Calc(indArr(0).real)
                grY = A.FrameCalcY.Calc(If(polarView, dataArr(0).angulo, dataArr(0).imaginario))
                auxPoints(0) = New PointF(grX, grY)
                grX = A.FrameCalcX.Calc(indArr(indArr.GetUpperBound(0)).real)
                auxPoints(1) = New PointF(grX, grY)

                graph.ArrayLinesI.Add(auxPoints)
            End If
        Else
            Debugger.Break()
        End If
    End Sub

    Public Sub FindGralFrameScaleValues(ByVal InputStorage As IStorage, ByVal FrameNumber As Integer)

        Dim Frame As IFrameXY


        Frame = ArrFrames.GetValue(FrameNumber)


        '-----------------------------------------
        'Values for Global frame (objUsedScaleXR)
        '-----------------------------------------
        If InputStorage IsNot Nothing Then

            Frame.UsedScaleX.StorageMax(InputStorage.ScaleX.Max)
            Frame.UsedScaleX.StorageMax(InputStorage.ScaleX.Min)

            Frame.UsedScaleR.StorageMax(InputStorage.ScaleR.Max)
            Frame.UsedScaleR.StorageMax(InputStorage.ScaleR.Min)

            Frame.UsedScaleI.StorageMax(InputStorage.ScaleI.Max)
            Frame.UsedScaleI.StorageMax(InputStorage.ScaleI.Min)
        Else

            Debugger.Break()
        End If


        ArrFrames.Add(FrameNumber, Frame)


    End Sub

    Public Sub FindGralFrameScaleValues()
        Dim Graphs() As GraphOfVisor2D, ObjGraph As GraphOfVisor2D
        Dim objStorage As IStorage
        Dim ScaleAuxX As BVScale
        Dim ScaleAuxD As BVScale
        Dim ScaleAux As BVScale


        If intFrameN.ArrGraphs.Count > 0 Then

            ScaleAuxX = New BVScale
            ScaleAux = New BVScale
            ScaleAuxD = New BVScale

            '-----------------------------------------
            'Values for Global frame (objUsedScaleXR)
            '-----------------------------------------
            ReDim Graphs(intFrameN.ArrGraphs.Count - 1)

            intFrameN.ArrGraphs.Values.CopyTo(Graphs, 0)

            For i As Integer = 0 To Graphs.GetUpperBound(0)
                ObjGraph = Graphs(i)
                objStorage = ObjGraph.ObjStorage

                ScaleAuxX.StorageMax(objStorage.ScaleX.Max)
                ScaleAuxX.StorageMax(objStorage.ScaleX.Min)

                ScaleAuxD.StorageMax(objStorage.ScaleR.Max)
                ScaleAuxD.StorageMax(objStorage.ScaleR.Min)

                ScaleAux.StorageMax(objStorage.ScaleI.Max)
                ScaleAux.StorageMax(objStorage.ScaleI.Min)

            Next i

            If TypeOf intFrameN Is IFrameXY Then

                With DirectCast(Me.intFrameN, IFrameXY)

                    .UsedScaleX.StorageMax(ScaleAuxX.Max)
                    .UsedScaleX.StorageMax(ScaleAuxX.Min)
                End With
            Else
                Debugger.Break()
            End If


            Me.intFrameN.UsedScaleI.StorageMax(ScaleAux.Max)
            Me.intFrameN.UsedScaleI.StorageMax(ScaleAux.Min)

            Me.intFrameN.UsedScaleR.StorageMax(ScaleAuxD.Max)
            Me.intFrameN.UsedScaleR.StorageMax(ScaleAuxD.Min)


            ArrFrames.UpdateValue(intFrameN.Id, intFrameN)


        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the polylines of every storage-bound graph in the current frame only; callers that
    ''' change several frames, as Resize does, make each one current in turn.
    ''' </summary>
    Protected Sub UpdatePointsArrays()

        If intFrameN.ArrGraphs.Count > 0 Then
            Dim Graphs(intFrameN.ArrGraphs.Count - 1) As GraphOfVisor2D
            intFrameN.ArrGraphs.Values.CopyTo(Graphs, 0)
            Dim ObjGraph As GraphOfVisor2D
            Dim objStorage As IStorage
            For i As Integer = 0 To Graphs.GetUpperBound(0)
                ObjGraph = Graphs(i)
                objStorage = ObjGraph.ObjStorage
                ' A serial graph has no storage and places its own samples.
                If objStorage Is Nothing Then Continue For

                ObjGraph.ArrayLines.Clear()
                ObjGraph.ArrayLinesI.Clear()
                objStorage.ScreenRect = intFrameN.DrawingRectangle

                Me.ConstructArrayPoints(ObjGraph, objStorage.ScaleX)

                intFrameN.ArrGraphs.UpdateValue(objStorage.Id, ObjGraph)

            Next i
        End If
    End Sub

    ''' <summary>
    ''' Stacks the frames top to bottom in equal bands across the full width. Example: a control 500
    ''' pixels high with 3 frames gives bands of CInt(166.67) = 167 pixels at Y 0, 167 and 334.
    ''' </summary>
    Protected Sub Resize()
        Dim lRectAUX As System.Drawing.Rectangle
        ' Each frame is visited in turn; the frame selected before stays current.
        Dim Current As IFrameOfVisor = intFrameN
        ' The bitmap and its Graphics are recreated only after a control resize; the frames then
        ' receive the new bitmap through their Resize.
        If Me.wasResized Then
            BmpFrame = New Bitmap(objRender.Width, objRender.Height)

            intGraph = Graphics.FromImage(BmpFrame)
            GUtil = New GraphicUtilities(PenValue, intGraph)
        End If
        '-----------------------------------
        If ArrFrames.Count > 0 Then

            If ArrFrames.Count > 1 Then
                Dim A() As IFrameOfVisor
                lRectAUX = New System.Drawing.Rectangle(0, 0, objRender.Width, CInt(objRender.Height / ArrFrames.Count))
                ReDim A(ArrFrames.Count - 1)
                Me.ArrFrames.Values.CopyTo(A, 0)
                For i As Integer = 0 To A.GetUpperBound(0)
                    intFrameN = A(i)
                    intFrameN.Resize(lRectAUX, BmpFrame)

                    ' Each frame's polylines are rebuilt in its new band while that frame is
                    ' current.
                    UpdatePointsArrays()
                    ArrFrames.UpdateValue(intFrameN.Id, intFrameN)


                    lRectAUX.Y += lRectAUX.Height

                Next i
            Else
                Dim A() As IFrameOfVisor
                lRectAUX = New System.Drawing.Rectangle(0, 0, objRender.Width, objRender.Height)
                ReDim A(0)
                Me.ArrFrames.Values.CopyTo(A, 0)
                intFrameN = A(0)
                intFrameN.Resize(lRectAUX, BmpFrame)

                UpdatePointsArrays()
                ArrFrames.UpdateValue(intFrameN.Id, intFrameN, True)
            End If
        Else
            lRectAUX = New System.Drawing.Rectangle(0, 0, objRender.Width, objRender.Height)

            intFrameN.Resize(lRectAUX, BmpFrame)

            UpdatePointsArrays()
            ArrFrames.UpdateValue(intFrameN.Id, intFrameN, True)
        End If

        ' The flag is cleared so the next Paint does not lay the frames out again.
        wasResized = False
        intFrameN = Current

    End Sub

    ''' <summary>
    ''' Copies only the current frame.
    ''' </summary>
    Public Sub CopyToClippboard()
        intFrameN.CopyToClippboard()
    End Sub

    Public Function GetImage(ByVal GraphId As Integer) As System.Drawing.Image
        ' The graph's own frame draws it, whichever frame is current.
        If Not HshTblIdGrp2IdFrm.ContainsKey(GraphId) Then Return CType(intFrameN, IGetBitmap).GetPreviewImage(GraphId)
        Return CType(ArrFrames(HshTblIdGrp2IdFrm(GraphId)), IGetBitmap).GetPreviewImage(GraphId)
    End Function

    ''' <summary>
    ''' Needs the current frame to be a Frame2DXYBase.
    ''' </summary>
    Public Function GetImage() As System.Drawing.Image
        Return DirectCast(intFrameN, Frame2DXYBase).GetImage()
    End Function

    ''' <summary>
    ''' A preview of the current frame at the requested size.
    ''' </summary>
    Public Function GetImage(ByVal ImageSize As System.Drawing.Size) As System.Drawing.Image
        Return CType(intFrameN, IGetBitmap).GetPreviewImage(ImageSize)
    End Function

    ''' <summary>
    ''' Messages from frames are passed on with the visor as sender.
    ''' </summary>
    Protected Sub RaiseMessage(ByVal sender As Object, ByVal s As String)
        RaiseEvent SendMessage(Me, s)
    End Sub

    ''' <summary>
    ''' Before EReady nothing is drawn. A resize flagged since the last paint is carried out first,
    ''' the frames are redrawn into the new bitmap, and then the bitmap is copied to the control.
    ''' </summary>
    Protected Sub On_ControlRefresh(ByVal sender As Object, ByVal e As PaintEventArgs) Handles objRender.Paint

        If intEngineState = EEngineState.EReady Then
            If Me.wasResized Then
                Resize()
                Me.Redraw()
            End If
            e.Graphics.DrawImage(BmpFrame, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Only flags the resize; the work happens on the next Paint. Resizes that happen before EReady
    ''' are not flagged.
    ''' </summary>
    Protected Sub On_ControlResize(ByVal sender As Object, ByVal e As EventArgs) Handles objRender.Resize
        If intEngineState = EEngineState.EReady Then
            wasResized = True
        End If
    End Sub
#Region "Eventos Base Frame"
    ''' <summary>
    ''' Pixel positions are mapped through the current frame's inverse calculators, even when the
    ''' pointer is over another frame's band. The event is raised for every move, with or without a
    ''' button held.
    ''' </summary>
    Public Sub OnRenderControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles objRender.MouseMove
        If TypeOf intFrameN Is IFrameXY Then
            Dim Aux As IFrameXY
            Aux = intFrameN
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                Me.Cursor1Position.X = Aux.FrameCalcX.CalcInv(e.X)
                Me.Cursor1Position.Y = Aux.FrameCalcY.CalcInv(e.Y)
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                Me.Cursor2Position.X = Aux.FrameCalcX.CalcInv(e.X)
                Me.Cursor2Position.Y = Aux.FrameCalcY.CalcInv(e.Y)
            End If
            RaiseEvent OnRenderControlMouseMove(Me, e)
        Else
            Debugger.Break()
        End If
    End Sub
    ''' <summary>
    ''' Only the left and right buttons update a cursor and raise the event; other buttons are
    ''' ignored.
    ''' </summary>
    Public Sub OnRenderControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles objRender.MouseDown
        If TypeOf intFrameN Is IFrameXY Then
            Dim Aux As IFrameXY
            Aux = intFrameN
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                Me.Cursor1Position.X = Aux.FrameCalcX.CalcInv(e.X)
                Me.Cursor1Position.Y = Aux.FrameCalcY.CalcInv(e.Y)
                RaiseEvent OnRenderControlMouseDown(Me, e)
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                Me.Cursor2Position.X = Aux.FrameCalcX.CalcInv(e.X)
                Me.Cursor2Position.Y = Aux.FrameCalcY.CalcInv(e.Y)
                RaiseEvent OnRenderControlMouseDown(Me, e)
            End If
        Else
            Debugger.Break()
        End If
    End Sub
    ''' <summary>
    ''' Same as MouseDown: the left button sets Cursor1, the right button Cursor2, and only those
    ''' two raise the event.
    ''' </summary>
    Public Sub OnRenderControl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles objRender.MouseUp
        If TypeOf intFrameN Is IFrameXY Then
            Dim Aux As IFrameXY
            Aux = intFrameN
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                Me.Cursor1Position.X = Aux.FrameCalcX.CalcInv(e.X)
                Me.Cursor1Position.Y = Aux.FrameCalcY.CalcInv(e.Y)
                RaiseEvent OnRenderControlMouseUp(Me, e)
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                Me.Cursor2Position.X = Aux.FrameCalcX.CalcInv(e.X)
                Me.Cursor2Position.Y = Aux.FrameCalcY.CalcInv(e.Y)
                RaiseEvent OnRenderControlMouseUp(Me, e)
            End If
        Else
            Debugger.Break()
        End If
    End Sub

#End Region

End Class
