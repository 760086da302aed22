''' <summary>
''' States an engine can report, from not initialized through running, idle or error.
''' </summary>
Public Enum EngineState
    ENotInitilized
    EInitializing
    ERunning
    EIdle
    EError
End Enum

''' <summary>
''' Singularities Types.
''' </summary>
''' <remarks></remarks>
Public Enum SingType
    AnaliticalPoint
    Polo
    Zero
    BranchPoint
End Enum

''' <summary>
''' none is the first member and so the zero value, which is what an unassigned Direction holds.
''' </summary>
Public Enum Direction
    none
    right
    left
    botton
    top
End Enum

''' <summary>
''' Horizontal and vertical alignment choices, with the member names used as they stand.
''' </summary>
Public Enum EHAlignment
    Rigth
    Left
    Center
End Enum

Public Enum EVAlignment
    Top
    Botton
    Center
End Enum
