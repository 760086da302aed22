' Stand-in for Managed DirectX (namespace Microsoft.DirectX.Direct3D). Nothing is drawn on the
' screen: the device, buffers and states keep what the program hands them, so a run or a test
' can read it back.
Imports Microsoft.DirectX

Namespace Microsoft.DirectX.Direct3D

    Public Enum DeviceType
        Hardware
    End Enum

    Public Enum CreateFlags
        SoftwareVertexProcessing
    End Enum

    Public Enum SwapEffect
        Discard
    End Enum

    Public Enum DepthFormat
        D16
    End Enum

    Public Enum Cull
        None
    End Enum

    Public Enum FillMode
        Solid
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum

    Public Enum PrimitiveType
        LineList
        TriangleList
    End Enum

    Public Enum Pool
        [Default]
    End Enum

    ''' <summary>MineLin passes 0 where it asks for no usage.</summary>
    Public Enum Usage
        [WriteOnly] = 1
    End Enum

    Public Enum LockFlags
        None
    End Enum

    <Flags()> Public Enum VertexFormats
        ''' <summary>
        ''' Position is 1 and Diffuse 2 in this stub, not the real Direct3D flag values, so a number
        ''' taken from this enum does not match real Direct3D.
        ''' </summary>
        Position = 1
        Diffuse = 2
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

        ''' <summary>
        ''' This stub ignores adapter, type and flags and never throws; the real Device throws when
        ''' no device can be created, which is the case CreateNewGraphics catches.
        ''' </summary>
        Public Sub New(ByVal adapter As Integer, ByVal type As DeviceType, ByVal target As System.Windows.Forms.Control, ByVal flags As CreateFlags, ByVal parameters As PresentParameters)
            Me.Target = target
            PresentationParameters = parameters
        End Sub

        ''' <summary>The colour of the last Clear of the render target.</summary>
        Public ClearColor As Color

        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal depth As Single, ByVal stencil As Integer)
            If (flags And ClearFlags.Target) <> 0 Then ClearColor = color
        End Sub

        Public Sub BeginScene()
        End Sub

        Public Sub EndScene()
        End Sub

        ''' <summary>
        ''' Shows nothing in this stub; the real Present puts the back buffer on the target window.
        ''' </summary>
        Public Sub Present()
        End Sub

        ''' <summary>The vertex buffer of stream 0, as the last SetStreamSource gave it.</summary>
        Public StreamSource As VertexBuffer

        Public Sub SetStreamSource(ByVal stream As Integer, ByVal buffer As VertexBuffer, ByVal offset As Integer)
            StreamSource = buffer
        End Sub

        Public Sub SetStreamSource(ByVal stream As Integer, ByVal buffer As VertexBuffer, ByVal offset As Integer, ByVal stride As Integer)
            StreamSource = buffer
        End Sub

        Public Sub DrawPrimitives(ByVal type As PrimitiveType, ByVal first As Integer, ByVal count As Integer)
        End Sub

        Public Sub DrawIndexedPrimitives(ByVal type As PrimitiveType, ByVal baseVertex As Integer, ByVal lowestIndex As Integer, ByVal vertexCount As Integer, ByVal first As Integer, ByVal count As Integer)
        End Sub
    End Class

    Public Class VertexBuffer
        Private ReadOnly data As Array

        Public Sub New(ByVal vertexType As Type, ByVal count As Integer, ByVal device As Device, ByVal usage As Usage, ByVal format As VertexFormats, ByVal pool As Pool)
            data = Array.CreateInstance(vertexType, count)
        End Sub

        ''' <summary>Returns the buffer's own array: what the caller writes into it stays in the buffer.</summary>
        Public Function Lock(ByVal offset As Integer, ByVal flags As LockFlags) As Array
            Return data
        End Function

        Public Sub Unlock()
        End Sub
    End Class

    Public Class IndexBuffer
        ''' <summary>The indices that the last SetData gave.</summary>
        Public Data As Array

        Public Sub New(ByVal indexType As Type, ByVal count As Integer, ByVal device As Device, ByVal usage As Usage, ByVal pool As Pool)
            Data = Array.CreateInstance(indexType, count)
        End Sub

        ''' <summary>
        ''' This stub ignores offset and flags and replaces Data with the given array; the real
        ''' SetData copies the data into the buffer's own storage.
        ''' </summary>
        Public Sub SetData(ByVal data As Object, ByVal offset As Integer, ByVal flags As LockFlags)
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
