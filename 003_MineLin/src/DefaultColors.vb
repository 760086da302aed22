''' <summary>
''' SetDefaultColors of the visors and frames: each fills its colour table with the defaults of
''' its colour mode.
''' </summary>
Partial Public MustInherit Class D3DVisor3DBaseWithImplements
    ''' <summary>
    ''' The axis colours live in the vertex buffer, so a ready visor rebuilds it at once.
    ''' </summary>
    Protected Sub SetDefaultColors()
        BVArrayColor.SetDefaultColors(intGraphColorMode)
        If EngineState = EEngineState.EReady Then RedrawAll()
    End Sub
End Class

Partial Public MustInherit Class Frame2DBase
    Protected Sub SetDefaultColors()
        BVArrayColor.SetDefaultColors(objGraphColorMode)
    End Sub
End Class

Partial Public MustInherit Class VisorBase
    Protected Sub SetDefaultColors()
        BVArrayColor.SetDefaultColors(objGraphColorMode)
    End Sub
End Class
