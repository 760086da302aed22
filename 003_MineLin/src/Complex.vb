''' <summary>
''' Holds one complex number in two cached forms, rectangular in objBin and polar in objPol, with
''' WhatIsUpdated telling which copy is current. Each setter writes one form and marks the other
''' stale. Each getter converts through BVMathFunctions only when its own form is stale, then marks
''' both forms current. Before changing their part, the part setters read the whole form through
''' binomical or polar, so the part left alone keeps an up-to-date value.
''' </summary>
Public Class Complex
    Private objBin As ComplexBinomical
    Private objPol As ComplexPolar
    Private objMath As New BVMathFunctions

    ''' <summary>
    ''' TBinomical means objBin is current and objPol is stale; TPolar means the reverse; TBoth
    ''' means both agree. Under TNothing no getter converts, so each copy is returned as stored.
    ''' </summary>
    Protected WhatIsUpdated As TypeWhatIsUpdated

    Protected Enum TypeWhatIsUpdated
        TNothing
        TBinomical
        TPolar
        TBoth
    End Enum

#Region "Propietary"
    Public Property real() As Single
        Get
            ' Only the TPolar state forces a conversion. Setting TBoth afterwards lets later reads
            ' of either form skip it until the next setter runs.
            Select Case WhatIsUpdated
                Case TypeWhatIsUpdated.TPolar
                    objBin = objMath.ComplexPol2Bin(objPol)
                    WhatIsUpdated = TypeWhatIsUpdated.TBoth
            End Select
            Return objBin.Real
        End Get
        Set(ByVal Value As Single)
            ' Setting one rectangular part brings the rectangular copy up to date first, then
            ' marks the polar copy stale.
            objBin = binomical
            objBin.Real = Value
            WhatIsUpdated = TypeWhatIsUpdated.TBinomical
        End Set
    End Property
    Public Property imaginario() As Single
        Get
            Select Case WhatIsUpdated
                Case TypeWhatIsUpdated.TPolar
                    objBin = objMath.ComplexPol2Bin(objPol)
                    WhatIsUpdated = TypeWhatIsUpdated.TBoth
            End Select
            Return objBin.Imaginario
        End Get
        Set(ByVal Value As Single)
            objBin = binomical
            objBin.Imaginario = Value
            WhatIsUpdated = TypeWhatIsUpdated.TBinomical
        End Set
    End Property
    Public Property modulo() As Single
        Get
            Select Case WhatIsUpdated
                Case TypeWhatIsUpdated.TBinomical
                    objPol = objMath.ComplexBin2Pol(objBin)
                    WhatIsUpdated = TypeWhatIsUpdated.TBoth
            End Select
            Return objPol.Modulo
        End Get
        Set(ByVal Value As Single)
            ' Setting one polar part brings the polar copy up to date first, then marks the
            ' rectangular copy stale.
            objPol = polar
            objPol.Modulo = Value
            WhatIsUpdated = TypeWhatIsUpdated.TPolar
        End Set
    End Property
    Public Property angulo() As Single
        Get
            Select Case WhatIsUpdated
                Case TypeWhatIsUpdated.TBinomical
                    objPol = objMath.ComplexBin2Pol(objBin)
                    WhatIsUpdated = TypeWhatIsUpdated.TBoth
            End Select
            Return objPol.Angulo
        End Get
        Set(ByVal Value As Single)
            objPol = polar
            objPol.Angulo = Value
            WhatIsUpdated = TypeWhatIsUpdated.TPolar
        End Set
    End Property
#End Region
    ''' <summary>
    ''' The real and imaginario setters use this getter, and so do callers. ComplexBinomical is a
    ''' structure, so the value returned is a copy, and changes to it reach this object only through
    ''' a setter.
    ''' </summary>
    Public Property binomical() As ComplexBinomical
        Get
            Select Case WhatIsUpdated
                Case TypeWhatIsUpdated.TPolar
                    objBin = objMath.ComplexPol2Bin(objPol)
                    WhatIsUpdated = TypeWhatIsUpdated.TBoth
            End Select
            Return objBin
        End Get
        Set(ByVal Value As ComplexBinomical)
            ' Replaces the whole rectangular form; objPol keeps its old value until polar, modulo
            ' or angulo next converts it.
            objBin = Value
            WhatIsUpdated = TypeWhatIsUpdated.TBinomical
        End Set
    End Property
    Public Property polar() As ComplexPolar
        Get
            Select Case WhatIsUpdated
                Case TypeWhatIsUpdated.TBinomical
                    objPol = objMath.ComplexBin2Pol(objBin)
                    WhatIsUpdated = TypeWhatIsUpdated.TBoth
            End Select
            Return objPol
        End Get
        Set(ByVal Value As ComplexPolar)
            objPol = Value
            WhatIsUpdated = TypeWhatIsUpdated.TPolar
        End Set
    End Property

#Region "Constructors"
    Public Sub New()
        objBin = New ComplexBinomical
        objPol = New ComplexPolar
        WhatIsUpdated = TypeWhatIsUpdated.TNothing
    End Sub

    ''' <summary>
    ''' Trace: New(3, 4) runs the real and imaginario setters and ends in TBinomical, with objPol
    ''' still at its default. A later read of modulo converts once and leaves TBoth. Setting angulo
    ''' after that keeps that modulo and switches to TPolar.
    ''' </summary>
    Public Sub New(ByVal initReal As Single, ByVal initImaginary As Single)
        real = initReal
        imaginario = initImaginary
        WhatIsUpdated = TypeWhatIsUpdated.TBinomical
    End Sub

    Public Sub New(ByVal initBinomic As ComplexBinomical)
        binomical = initBinomic
        WhatIsUpdated = TypeWhatIsUpdated.TBinomical
    End Sub

    ''' <summary>
    ''' Stores initPolar as given; the rectangular form is built on the first read of real,
    ''' imaginario or binomical.
    ''' </summary>
    Public Sub New(ByVal initPolar As ComplexPolar)
        polar = initPolar
        WhatIsUpdated = TypeWhatIsUpdated.TPolar
    End Sub
#End Region

End Class
