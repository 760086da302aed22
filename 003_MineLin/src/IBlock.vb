''' <summary>
''' Contracts for signal blocks. An input block exposes a resizable, indexed set of complex inputs
''' and an output block a read-only complex output. IOutputChanged adds a change event, and a
''' generator is an output block with a settable time. The enums classify mixers, block kinds and a
''' block's condition.
''' </summary>
Public Interface IInputBlock

    Property NumberOfInputs() As Integer

    Default Property Input(ByVal Index As Integer) As Complex

End Interface

Public Interface IOutputBlock

    ReadOnly Property Output() As Complex

End Interface

Public Interface IOutputChanged

    Event OutputChanged(ByVal sender As Object)

End Interface


Public Enum TypeOfMixer
    Adder
    Multiplier
    Divider
    Power
End Enum


Public Enum TypeOfBlock
    Generator
    TransferBlock
    Mixer
End Enum

Public Enum TypeOfCondition
    CNotInitialized
    CNone
    CError
    CNotReady
    CReady
    CRunning
End Enum

Public Interface IGeneratorBlock
    Inherits IOutputBlock

    Property Time() As Single
End Interface
