' Stand-in for Managed DirectX (namespace Microsoft.DirectX.Direct3D). Nothing is drawn on the
' screen: the device, buffers and states keep what the program hands them, so a run or a test
' can read it back.
Imports Microsoft.DirectX

Namespace Microsoft.DirectX.Direct3D

    Public Enum DeviceType
        Hardware = 1
        Reference = 2
        Software = 3
    End Enum

    <Flags()> Public Enum CreateFlags
        SoftwareVertexProcessing = &H20
        HardwareVertexProcessing = &H40
    End Enum

    Public Enum SwapEffect
        Discard = 1
        Flip = 2
        Copy = 3
    End Enum

    Public Enum DepthFormat
        Unknown = 0
        D16 = 80
    End Enum

    Public Enum Cull
        None = 1
        Clockwise = 2
        CounterClockwise = 3
    End Enum

    Public Enum FillMode
        Point = 1
        WireFrame = 2
        Solid = 3
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
        Stencil = 4
    End Enum

    Public Enum PrimitiveType
        PointList = 1
        LineList = 2
        LineStrip = 3
        TriangleList = 4
        TriangleStrip = 5
        TriangleFan = 6
    End Enum

    Public Enum Pool
        [Default] = 0
        Managed = 1
        SystemMemory = 2
    End Enum

    <Flags()> Public Enum Usage
        None = 0
        [WriteOnly] = 8
    End Enum

    <Flags()> Public Enum LockFlags
        None = 0
        [ReadOnly] = 16
        Discard = 8192
    End Enum

    <Flags()> Public Enum VertexFormats
        None = 0
        Position = 2
        Diffuse = 64
    End Enum

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
    End Class

    Public Structure Material
        Public Diffuse As Color
        Public Ambient As Color
    End Structure

    Public Class RenderStates
        Public CullMode As Cull
        Public ZBufferEnable As Boolean
        Public Lighting As Boolean
        Public Ambient As Color
        Public FillMode As FillMode
    End Class

    Public Class Transforms
        Public World As Matrix
        Public View As Matrix
        Public Projection As Matrix
    End Class

    Public Class Device
        Public ReadOnly RenderState As New RenderStates
        Public ReadOnly Transform As New Transforms
        Public Material As Material
        Public VertexFormat As VertexFormats
        Public Indices As IndexBuffer
        Public ReadOnly PresentationParameters As PresentParameters
        Public ReadOnly Target As System.Windows.Forms.Control
        Private sceneOpen As Boolean

        Public Sub New(ByVal adapter As Integer, ByVal type As DeviceType, ByVal renderWindow As System.Windows.Forms.Control, ByVal behaviorFlags As CreateFlags, ByVal presentationParameters As PresentParameters)
            Target = renderWindow
            Me.PresentationParameters = presentationParameters
        End Sub

        ''' <summary>The colour of the last Clear of the render target.</summary>
        Public ClearColor As Color

        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
            If (flags And ClearFlags.Target) <> 0 Then ClearColor = color
        End Sub

        Public Sub BeginScene()
            If sceneOpen Then Throw New InvalidOperationException("BeginScene called twice")
            sceneOpen = True
        End Sub

        Public Sub EndScene()
            If Not sceneOpen Then Throw New InvalidOperationException("EndScene without BeginScene")
            sceneOpen = False
        End Sub

        Public Sub Present()
        End Sub

        ''' <summary>The vertex buffer of stream 0, as the last SetStreamSource gave it.</summary>
        Public StreamSource As VertexBuffer

        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer)
            StreamSource = streamData
        End Sub

        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer, ByVal stride As Integer)
            StreamSource = streamData
        End Sub

        Public Sub DrawPrimitives(ByVal primitiveType As PrimitiveType, ByVal startVertex As Integer, ByVal primitiveCount As Integer)
        End Sub

        Public Sub DrawIndexedPrimitives(ByVal primitiveType As PrimitiveType, ByVal baseVertex As Integer, ByVal minVertexIndex As Integer, ByVal numVertices As Integer, ByVal startIndex As Integer, ByVal primCount As Integer)
        End Sub
    End Class

    Public Class VertexBuffer
        Private ReadOnly data As Array

        Public Sub New(ByVal typeVertexType As Type, ByVal numVerts As Integer, ByVal device As Device, ByVal usage As Usage, ByVal vertexFormat As VertexFormats, ByVal pool As Pool)
            data = Array.CreateInstance(typeVertexType, numVerts)
        End Sub

        ''' <summary>Returns the buffer's own array: what the caller writes into it stays in the buffer.</summary>
        Public Function Lock(ByVal offsetToLock As Integer, ByVal flags As LockFlags) As Array
            Return data
        End Function

        Public Sub Unlock()
        End Sub
    End Class

    Public Class IndexBuffer
        ''' <summary>The indices that the last SetData gave.</summary>
        Public Data As Array

        Public Sub New(ByVal typeIndexType As Type, ByVal numberIndices As Integer, ByVal device As Device, ByVal usage As Usage, ByVal pool As Pool)
            Data = Array.CreateInstance(typeIndexType, numberIndices)
        End Sub

        Public Sub SetData(ByVal data As Object, ByVal lockAtOffset As Integer, ByVal flags As LockFlags)
            Me.Data = CType(data, Array)
        End Sub
    End Class

    Public NotInheritable Class CustomVertex
        Public Structure PositionColored
            Public X, Y, Z As Single
            Public Color As Integer
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Diffuse

            Public Sub SetPosition(ByVal value As Vector3)
                X = value.X
                Y = value.Y
                Z = value.Z
            End Sub
        End Structure
    End Class

    Public NotInheritable Class VertexInformation
        Public Shared Function GetFormatSize(ByVal format As VertexFormats) As Integer
            Dim size As Integer = 0
            If (format And VertexFormats.Position) <> 0 Then size += 12
            If (format And VertexFormats.Diffuse) <> 0 Then size += 4
            Return size
        End Function
    End Class

End Namespace
