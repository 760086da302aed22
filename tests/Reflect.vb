' Reads and calls the private members that the program itself uses (BVFrm.Main's steps, the
' visor's buffers), so the tests can drive BVFrm as Main and the user do.
Imports System.Reflection
Imports Microsoft.DirectX.Direct3D

' Windows Forms on Mono takes one thread at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Reflect
    Private Const Any As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    Function GetField(ByVal o As Object, ByVal name As String) As Object
        Dim t As Type = o.GetType()
        While t IsNot Nothing
            ' A WithEvents field is stored as _name behind a property.
            Dim f As FieldInfo = If(t.GetField(name, Any Or BindingFlags.DeclaredOnly), t.GetField("_" & name, Any Or BindingFlags.DeclaredOnly))
            If f IsNot Nothing Then Return f.GetValue(o)
            t = t.BaseType
        End While
        Throw New MissingFieldException(o.GetType().Name, name)
    End Function

    Sub SetField(ByVal o As Object, ByVal name As String, ByVal value As Object)
        Dim t As Type = o.GetType()
        While t.GetField(name, Any Or BindingFlags.DeclaredOnly) Is Nothing
            t = t.BaseType
        End While
        t.GetField(name, Any Or BindingFlags.DeclaredOnly).SetValue(o, value)
    End Sub

    Function CallMethod(ByVal o As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim t As Type = o.GetType()
        For Each m As MethodInfo In t.GetMethods(Any)
            If m.Name = name AndAlso m.GetParameters().Length = args.Length Then Return m.Invoke(o, args)
        Next
        Throw New MissingMethodException(t.Name, name)
    End Function

    ''' <summary>BVFrm.Main up to its loop: the window, the engine on Panel1, the 3D mode.</summary>
    Function StartLikeMain() As BVFrm
        Dim frm As New BVFrm
        frm.Show()
        frm.Refresh()
        Dim engine As D3DEngineManager = CType(GetField(frm, "Engine3D"), D3DEngineManager)
        Assert.True(engine.CreateNewGraphics(frm.Panel1, Visor(frm)))
        CallMethod(frm, "Run3DMode")
        frm.RefreshSubMenu()
        SetField(frm, "blnAllowEvents", True)
        frm.RefreshControls()
        LoopPass(frm)
        Return frm
    End Function

    ''' <summary>One pass of Main's loop: a running demo steps, the engine draws.</summary>
    Sub LoopPass(ByVal frm As BVFrm)
        If CBool(GetField(frm, "EnableDemos")) AndAlso frm.barrier.State = BarrierState.BRunning Then frm.RunDemo()
        CType(GetField(frm, "Engine3D"), D3DEngineManager).Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>A click on a toolbar button; a toggle button changes its state first.</summary>
    Sub ClickToolBar(ByVal frm As BVFrm, ByVal button As ToolBarButton)
        If button.Style = ToolBarButtonStyle.ToggleButton Then button.Pushed = Not button.Pushed
        CallMethod(frm, "ToolBarMain_ButtonClick", frm.ToolBarMain, New ToolBarButtonClickEventArgs(button))
    End Sub

    Function Visor(ByVal frm As BVFrm) As D3DVisor3DU
        Return CType(GetField(frm, "objVisor3D"), D3DVisor3DU)
    End Function

    Function Storage(ByVal frm As BVFrm) As Storage3DParseU
        Return CType(GetField(frm, "objStorage3D"), Storage3DParseU)
    End Function

    Function Device(ByVal frm As BVFrm) As Device
        Return CType(GetField(Visor(frm), "intDevice"), Device)
    End Function

    Function Vertices(ByVal v As D3DVisor3DU) As CustomVertex.PositionColored()
        Return CType(CType(GetField(v, "vertexBufferValue"), VertexBuffer).Lock(0, LockFlags.None), CustomVertex.PositionColored())
    End Function

    Function AxisVertices(ByVal v As D3DVisor3DU) As CustomVertex.PositionColored()
        Return CType(CType(GetField(v, "vertexBufferAxis"), VertexBuffer).Lock(0, LockFlags.None), CustomVertex.PositionColored())
    End Function

    ''' <summary>The value the visor put at grid cell (u, v): vertex v + u * (samples in a row).</summary>
    Function Height(ByVal v As D3DVisor3DU, ByVal u As Integer, ByVal w As Integer) As Single
        Dim pts As ComplexUndefinied(,) = CType(GetField(v, "points"), ComplexUndefinied(,))
        Return Vertices(v)(w + u * (pts.GetUpperBound(1) + 1)).Y
    End Function
End Module

''' <summary>The program's window, started as Main starts it, closed after each test.</summary>
Public MustInherit Class WindowFixture
    Implements IDisposable
    Protected ReadOnly frm As BVFrm = StartLikeMain()

    Public Sub Dispose() Implements IDisposable.Dispose
        frm.Close()
        frm.Dispose()
    End Sub
End Class
