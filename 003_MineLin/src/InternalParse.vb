''' <summary>
''' Contract for an expression parser. A caller sets StrToParse, reads ParseResult for the outcome
''' of parsing, then evaluates with Calc and checks CalcResult. Parameters are added or modified one
''' at a time, and each call returns an AddParamResult describing what happened. ParseEventArgs
''' carries the same parse and calc results, plus that parameter outcome, to listeners.
''' </summary>
Public Interface IInternalParse


    Property StrToParse() As String

    ReadOnly Property ParseResult() As TypeOfParseError

    ReadOnly Property CalcResult() As TypeOfCalcError

    ''' <summary>
    ''' z is passed ByRef, so an implementation may assign to the caller's variable as well as
    ''' return the result.
    ''' </summary>
    Function Calc(ByRef z As ComplexBinomical) As ComplexBinomical

    Function ModifyParam(ByVal ModParam As Parameters) As AddParamResult

    Function addParam(ByVal newParam As Parameters) As AddParamResult

End Interface

Public Enum AddParamResult
    Added
    Changed
    Removed
    EError
    NoAvailable
End Enum

''' <summary>
''' What BVParse's events carry: the parse and calc results at the time of the change and, for
''' a parameter change, what happened to the parameter.
''' </summary>
Public Class ParseEventArgs
    Inherits EventArgs
    Public ReadOnly ParseResult As TypeOfParseError
    Public ReadOnly CalcResult As TypeOfCalcError
    ''' <summary>
    ''' Not set by the constructor and not read-only, so it stays at Added, the enum's zero value,
    ''' until a caller assigns it.
    ''' </summary>
    Public paramChangedResult As AddParamResult

    ''' <summary>
    ''' Only the two read-only results are fixed here; paramChangedResult must be filled in
    ''' afterwards when a parameter change is reported.
    ''' </summary>
    Public Sub New(ByVal ParseResult As TypeOfParseError, ByVal CalcResult As TypeOfCalcError)
        Me.ParseResult = ParseResult
        Me.CalcResult = CalcResult
    End Sub
End Class

''' <summary>
''' Kinds of node an expression term can be: variable (whole, real or imaginary part), constant,
''' parameter, sub-equation, function or parenthesised group.
''' </summary>
Public Enum TypeOfVar
    pNone
    pVariableCplx
    pVariableRe
    pVariableIm
    pConstante
    pEcuacion
    pFunction
    pParameter
    pComplexConst
    pBetweenParentesis

End Enum

Public Enum TypeOfFunction
    fNone
    fError
    fReal
    fComplex
    f2Variables
End Enum


Public Enum TypeOperation
    OpNone
    OpPlus
    OpMinus
    OpMult
    OpDiv
    OpExp
    OpSin
    OpCos
    OpArctan
    OpLog
    OpLn
    OpSqr
    OpMod
    OpTan
    OpSinh
    OpCosh
    OpTanh
    OpSinc
    OpEsc
    OpRam
    OpPul
    OpDer
    OpReal
    OpImag
    OpAng
    OpSgn
    OpNeg
    OpArctanh
End Enum


''' <summary>
''' Mixes status values (NoError, ParseOk, Warning) with error kinds; NoInitialized is the zero
''' value, so an unassigned result reads as not initialized.
''' </summary>
Public Enum TypeOfParseError
    NoInitialized
    NoError
    Initialized
    ParseOk
    ENone
    EParser
    EParseParenthesis
    EToMuchParenthesis

    EOperatorNeededAfterParenthesis
    EUnknownVariable

    EUnknownError
    EOverFlow
    EDividebyZero
    ENoImplemented
    EInitialized
    ENoString
    Warning
End Enum

'Errores Generales, Errores que se producen al realizar una funcion
Public Enum TypeOfCalcError
    ''' <summary>
    ''' Shares several member names with TypeOfParseError, but the two are distinct types; a value
    ''' must be converted explicitly to pass from one to the other.
    ''' </summary>
    NoInitialized
    NoError
    Initialized
    EInitialized
    ENone

    EParser
    EUnknownError
    EOverFlow
    EDividebyZero
    ENoImplemented
    Warning
End Enum

Public Enum TypeOfError
    NoError
    Warning
    ENone
    EUnknownError
    EOverFlow
    ENoImplemented
    EDividedForZero
    ECantBeNegative
End Enum
