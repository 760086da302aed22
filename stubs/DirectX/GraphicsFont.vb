' Stand-in for the BVD3DBase font helper that draws text through a Direct3D device. It draws
' nothing: it keeps the texts it was last given, so a run or a test can read them back.
Imports Microsoft.DirectX.Direct3D

Namespace BVD3DBase

    Public Class GraphicsFont
        <Flags()> Public Enum RenderFlags
            LeftToRight = 1
            TopToBottom = 2
            Center = 4
        End Enum

        Private ReadOnly fontName As String
        Private ReadOnly fontStyle As FontStyle
        Private ReadOnly fontSize As Integer
        Private device As Device
        ''' <summary>The last texts given to DrawText and Render3DText, newest last (at most 8).</summary>
        Public ReadOnly Texts As New List(Of String)

        Public Sub New(ByVal name As String, ByVal style As FontStyle)
            Me.New(name, style, 12)
        End Sub

        Public Sub New(ByVal name As String, ByVal style As FontStyle, ByVal size As Integer)
            fontName = name
            fontStyle = style
            fontSize = size
        End Sub

        Public Sub InitializeDeviceObjects(ByVal dev As Device)
            device = dev
        End Sub

        Public Sub Render3DText(ByVal text As String, ByVal flags As RenderFlags)
            Keep(text)
        End Sub

        Public Sub DrawText(ByVal x As Single, ByVal y As Single, ByVal color As Color, ByVal text As String)
            Keep(text)
        End Sub

        Private Sub Keep(ByVal text As String)
            Texts.Add(text)
            If Texts.Count > 8 Then Texts.RemoveAt(0)
        End Sub
    End Class

End Namespace
