Option Explicit On
Option Strict On ' this prevents Changiung automatically from one type to other
Imports System.Math ' incluimos la librería de funciones para usarla con más comodidad

''' <summary>
''' One complex number in two fields. Their meaning depends on intETypeOfComplex: (real,
''' imaginary) for Binomical, (modulo, angle) for Polar. Reads in the other form convert on
''' every call and never change the stored form.
''' </summary>
Public Structure ComplexUndefinied

    Private intX As Single
    Private intY As Single
    Private intETypeOfComplex As ETypeOfComplex
    Private Shared objMath As New BVMathFunctions

#Region "Declarations"
    ''' <summary>
    ''' Reports only how the pair is stored; every property can be read in either form.
    ''' </summary>
    Public ReadOnly Property TypeOfComplex() As ETypeOfComplex
        ' We Read the Property, never mind if x,y o mod,angulo stores the variable.
        Get
            TypeOfComplex = intETypeOfComplex
        End Get
    End Property
    Public Property real() As Single
        ' We Read the Property, never mind if x,y o mod,angulo stores the variable.
        Get
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Binomical : Return intX
                Case Else
                    ' we change the setting of X,Y to Mod,angulo and we get the X = Polar2Binomical.X
                    ' The rest for [X; Y] is GARBAGE, invalid information (we will check it)
                    Return objMath.ComplexPol2Bin(intX, intY).Real
            End Select
        End Get
        Set(ByVal Value As Single)
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Binomical : intX = Value
                Case Else
                    ' The imaginary part is kept and the new pair is stored back in polar form.
                    Dim CPol As ComplexPolar = objMath.ComplexBin2Pol(Value, imaginario)
                    intX = CPol.Modulo : intY = CPol.Angulo
            End Select
        End Set
    End Property
    Public Property imaginario() As Single
        Get
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Binomical : Return intY
                Case Else : Return objMath.ComplexPol2Bin(intX, intY).Imaginario
            End Select
        End Get
        Set(ByVal Value As Single)
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Binomical : intY = Value
                Case Else
                    Dim CPol As ComplexPolar = objMath.ComplexBin2Pol(real, Value)
                    intX = CPol.Modulo : intY = CPol.Angulo
            End Select
        End Set
    End Property
    Public Property modulo() As Single
        Get
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Polar : Return intX
                Case Else : Return objMath.ComplexBin2Pol(intX, intY).Modulo
            End Select
        End Get
        Set(ByVal Value As Single)
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Polar : intX = Value
                Case Else
                    ' The angle is kept and the new pair is stored back in binomial form.
                    Dim CBin As ComplexBinomical = objMath.ComplexPol2Bin(Value, angulo)
                    intX = CBin.Real : intY = CBin.Imaginario
            End Select
        End Set
    End Property
    Public Property angulo() As Single
        Get
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Polar : Return intY
                Case Else : Return objMath.ComplexBin2Pol(intX, intY).Angulo
            End Select
        End Get
        Set(ByVal Value As Single)
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Polar : intY = Value
                Case Else
                    Dim CBin As ComplexBinomical = objMath.ComplexPol2Bin(modulo, Value)
                    intX = CBin.Real : intY = CBin.Imaginario
            End Select
        End Set
    End Property

#End Region

#Region "Accessors"

    ''' <summary>
    ''' A new ComplexBinomical is built on each read; nothing is cached, because this is a
    ''' Structure.
    ''' </summary>
    Public Property binomical() As ComplexBinomical
        Get
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Binomical
                    Dim Cbin As New ComplexBinomical(intX, intY) : Return Cbin
                Case Else : Return objMath.ComplexPol2Bin(intX, intY)
            End Select
        End Get
        Set(ByVal Value As ComplexBinomical)
            ' The stored form is kept, and the incoming value is converted to it when the
            ' forms differ.
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Binomical : intX = Value.Real : intY = Value.Imaginario
                Case Else
                    Dim CPol As ComplexPolar = objMath.ComplexBin2Pol(Value)
                    intX = CPol.Modulo : intY = CPol.Angulo
            End Select
        End Set
    End Property
    Public Property polar() As ComplexPolar
        Get
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Polar
                    Dim Cpol As New ComplexPolar(intX, intY) : Return Cpol
                Case Else : Return objMath.ComplexBin2Pol(intX, intY)
            End Select
        End Get
        Set(ByVal Value As ComplexPolar)
            ' The stored form is kept here too; a polar value stored as Binomical is converted
            ' to real and imaginary first.
            Select Case intETypeOfComplex
                Case ETypeOfComplex.Polar : intX = Value.Modulo : intY = Value.Angulo
                Case Else
                    Dim Cbin As ComplexBinomical = objMath.ComplexPol2Bin(Value)
                    intX = Cbin.Real : intY = Cbin.Imaginario
            End Select
        End Set
    End Property

#End Region

#Region "Constructors"
    Shared Sub New()
        Dim InitComplex As ComplexUndefinied
        InitComplex.intX = 0.0F : InitComplex.intY = 0.0F ' Inicializamos al cero real por defecto
        InitComplex.intETypeOfComplex = ETypeOfComplex.Binomical
    End Sub

    ''' <summary>
    ''' Both the two-number and the rectangular constructors fix the form to Binomical; only the
    ''' polar constructor stores Polar.
    ''' </summary>
    Public Sub New(ByVal initReal As Single, ByVal initImaginary As Single)
        intX = initReal : intY = initImaginary ' Tratado como un número Binomical
        intETypeOfComplex = ETypeOfComplex.Binomical
    End Sub

    Public Sub New(ByVal initBinomic As ComplexBinomical)
        intX = initBinomic.Real : intY = initBinomic.Imaginario
        intETypeOfComplex = ETypeOfComplex.Binomical
    End Sub

    Public Sub New(ByVal initPolar As ComplexPolar)
        intX = initPolar.Modulo : intY = initPolar.Angulo
        intETypeOfComplex = ETypeOfComplex.Polar
    End Sub

    ''' <summary>
    ''' With Convert = True the pair is recomputed and the flag switched, and nothing happens if
    ''' the form already matches. With Convert = False only the flag changes, so the same pair
    ''' is reread. Example: (3, 4) stored as Binomical and switched to Polar reads as modulo 3,
    ''' angle 4. Called on a copy, such as a property result, only the copy changes.
    ''' </summary>
    Public Sub ConvertTo(ByVal TypeOfComplex As ETypeOfComplex, ByVal Convert As Boolean)
        If Convert Then
            ' Convert of, funcion submitted.
            If intETypeOfComplex <> TypeOfComplex Then
                If TypeOfComplex = ETypeOfComplex.Binomical Then
                    Dim CBin As ComplexBinomical = objMath.ComplexPol2Bin(intX, intY) ' Auto convert when using this structure
                    intX = CBin.Real
                    intY = CBin.Imaginario
                Else
                    Dim CPol As ComplexPolar = objMath.ComplexBin2Pol(intX, intY) ' Auto convert when using this structure
                    intX = CPol.Modulo
                    intY = CPol.Angulo
                End If
                intETypeOfComplex = TypeOfComplex
            End If
        Else
            ' Convert of, funcion submitted.
            intETypeOfComplex = TypeOfComplex ' Auto convert when using this structure
        End If
    End Sub
#End Region
End Structure
