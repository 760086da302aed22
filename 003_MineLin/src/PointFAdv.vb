Option Explicit On

Friend Structure PointFAdv
    Public X As Single 'Coordenada real
    Public Y As Single 'Coordenada imaginaria

    Private Shared objstrMath As New BraleBex
    Public strX As String ' Valor del punto X legible
    Public strY As String ' Valor del punto Y legible

    ''' <summary>
    ''' Built from X and Y on each call; strX and strY play no part in it.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "X: " & objstrMath.Multiplos(X, 3, BraleBex.TypeOfDecimales.TCifrasSignificativas) & _
        " Y: " & objstrMath.Multiplos(Y, 3, BraleBex.TypeOfDecimales.TCifrasSignificativas)
    End Function

End Structure
