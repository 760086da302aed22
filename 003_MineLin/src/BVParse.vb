' Turns a formula text in a complex variable, its real and imaginary parts, constants and
' parameters into a flat array of nodes, and evaluates that array for given inputs. DoParse splits
' the text from sums inward to products, powers and function calls. Each piece is appended as a
' node whose ParentLink names the node it came from, while GetNewSubEcuation moves a cursor to the
' next node that still needs a split. Calc walks the nodes from the highest index down, and
' DoOperation folds each sibling group into its parent's slot, leaving the result in slot 0.
' Parsing is lazy: a new text sets OpResult to Initialized, and the next ParseResult, Parse or
' Calc reparses.
Imports System.Math
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Every parse and calc method reads and rewrites the same instance fields (ArrayEcuation,
''' ArrayEcuationUBound, OpResult), so a reparse replaces the nodes that any earlier evaluation
''' used.
''' </summary>
Public Class BVParse

#Region "Public Enums"
    ''' <summary>
    ''' Kind of text held by a node, set by NoSNoVal or by the Save and Extract helpers. Calc reads
    ''' it to decide how to fill a leaf, and pEcuacion nodes get their value only from their
    ''' children.
    ''' </summary>
    Public Enum TypeOfVar
        pNone = 0
        'Store the ecuation of z (it is the same that calculate the value 0)

        pVariableCplx = 1
        'Store the variable z (Complexz)

        pVariableRe = 2
        'Store the variable x (Complex Real)

        pVariableIm = 3
        'Store the variable y (complex in the formula)

        pConstante = 4
        'This is a real constant or imaginary constant

        pEcuacion = 5
        'This is the ecuation that is united

        pFunction = 6
        'This is a function

        pParameter = 7
        'This variable is a parameter

        pComplexConst = 8
        'This is a complex constant

        pBetweenParentesis = 9
        'This is an ecuation between parentesis
    End Enum

    ''' <summary>
    ''' Ranks the kind of formula. DoParse keeps the largest value returned by GetTerms and
    ''' GetFactors by comparing the numbers, so f2Variables outranks fReal and fReal outranks
    ''' fError, and the members must keep this order.
    ''' </summary>
    Public Enum TypeOfFunction
        fNone = 0
        fError = 1
        fReal = 2
        fComplex = 3
        f2Variables = 4
    End Enum

    ''' <summary>
    ''' Operator a node applies when DoOperation folds its sibling group: the sum, product and power
    ''' members combine siblings, and the others act on one argument. ExtractFunction assigns J + 5
    ''' as the operation, so OpSin through OpSgn must keep values that match its J order: sin at J =
    ''' 1 gives 6 and sgn at J = 20 gives 25.
    ''' </summary>
    Public Enum TypeOperation
        OpNone = 0
        OpPlus = 1
        OpMinus = 2
        OpMult = 3
        OpDiv = 4
        OpExp = 5

        OpSin = 6
        OpCos = 7
        OpArctan = 8
        OpLog = 9
        OpLn = 10
        OpSqr = 11
        OpMod = 12
        OpTan = 13
        OpSinh = 14
        OpCosh = 15
        OpTanh = 16
        OpSinc = 17
        OpEsc = 18
        OpRam = 19
        OpPul = 20
        OpDer = 21
        OpReal = 22
        OpImag = 23
        OpAng = 24
        OpSgn = 25
        ''' <summary>
        ''' Set by ExtractFunction for a text with a leading minus, not through the J + 5 mapping.
        ''' </summary>
        OpNeg = 26
        OpArctanh = 27

    End Enum

    ''' <summary>
    ''' One node of the parsed formula. idLink is the node's own index; DoParse gives the root in
    ''' slot 0 an idLink of -1 so that Calc stops there. ParentLink is the index of the node whose
    ''' text this one was split from. A nonzero idSameAs is the index of a higher node with the same
    ''' text, whose value Calc copies instead of computing it again.
    ''' </summary>
    Public Structure VarEcuation
        Dim Expresion As String
        'String in the ecuation (result of DoEquation method call)
        'This Eq is not used now but his work is to calculate the 
        'constants and simplify the separate terms changing the bool
        'values

        Dim Operation As TypeOperation
        'Operator to apply

        Dim idLink As Integer
        'Id Link with another String

        Dim ParentLink As Integer
        'Which parent this belongs

        Dim TypeOfString As TypeOfVar
        'Kind of String in the Ecuation

        Dim idSameAs As Integer
    End Structure
#End Region

#Region "Public declares"

    ''' <summary>
    ''' Raised by addParam, RemoveParam and ModifyParam. Building the arguments reads ParseResult,
    ''' so a pending reparse runs before any handler is called.
    ''' </summary>
    Public Event OnParamsChanged(ByVal sender As Object, ByVal e As ParseEventArgs)
    ''' <summary>
    ''' Raised only by the strToParse setter, when a nonempty new text is stored and before that
    ''' text is parsed, so the arguments carry Initialized rather than a parse outcome.
    ''' </summary>
    Public Event OnEcuationChanged(ByVal sender As Object, ByVal e As ParseEventArgs)

    ''' <summary>
    ''' Returns the text as it was assigned; DoParse applies the decimal-mark and space
    ''' normalization to a copy, not to this field.
    ''' </summary>
    Public Property strToParse() As String
        Get
            Return str2Parse
        End Get
        Set(ByVal Value As String)
            ' Assigning the same text does nothing, with no reparse and no event. A new text goes
            ' into str2Parse, the old one into str2ParseLast, and OpResult is set to Initialized
            ' so the next read reparses. An empty text is kept as a text that does not parse: it
            ' sets ENoString and throws.
            If str2Parse <> Value Then
                If Value <> "" Then
                    str2ParseLast = str2Parse
                    str2Parse = Value
                    OpResult = TypeOfParseError.Initialized
                    RaiseEvent OnEcuationChanged(Me, New ParseEventArgs(OpResult, OpCalcResult))
                Else
                    str2ParseLast = str2Parse
                    str2Parse = Value
                    OpResult = TypeOfParseError.ENoString
                    Throw New Exception("Must specify a valid String")
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' A pending parse runs when this is read, so this is where a new text is first parsed if no
    ''' Calc or Parse call came before.
    ''' </summary>
    Public ReadOnly Property ParseResult() As TypeOfParseError
        Get
            If OpResult = TypeOfParseError.Initialized Then
                DoParse()
            End If
            Return OpResult
        End Get
    End Property
    ''' <summary>
    ''' Outcome of the latest evaluation; reading it does not start a parse.
    ''' </summary>
    Public ReadOnly Property CalcResult() As TypeOfCalcError
        Get
            Return OpCalcResult
        End Get
    End Property
    ''' <summary>
    ''' Only the Calc overloads write this, from their last result. The two overloads with scalar
    ''' inputs choose fReal or fComplex from the imaginary part. The other two set only fComplex,
    ''' for a nonzero imaginary part or angle, and otherwise keep the old value.
    ''' </summary>
    Public ReadOnly Property FunctionType() As TypeOfFunction
        Get
            Return TypeOfFunc
        End Get
    End Property
    ''' <summary>
    ''' Default indexer over the node array; slot 0 is the root and the Calc overloads read the same
    ''' array.
    ''' </summary>
    Default Public ReadOnly Property ArrayEcuations(ByVal Index As Int16) As VarEcuation
        Get
            Return ArrayEcuation(Index)
        End Get
    End Property
    ''' <summary>
    ''' Hidden from property grids; the Calc overloads start their downward walk at this index.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ArrayEcUBound() As Integer
        Get
            Return ArrayEcuationUBound
        End Get
    End Property
    ''' <summary>
    ''' Adds a parameter whose name the parser and Calc look up. The Contains test uses the
    ''' Parameters type's own Equals, so only an item it counts as equal reaches the name loop.
    ''' There, a matching name whose value clsBVMath.IsEqual finds equal returns Changed and raises
    ''' the event. A new item is appended, and its event carries Changed while the function returns
    ''' Added. Adding a parameter does not set OpResult back to Initialized, so a formula parsed
    ''' before the name existed keeps treating that name as it did.
    ''' </summary>
    Public Function addParam(ByVal newParam As Parameters) As AddParamResult
        Dim i As Integer
        Dim theParam As Parameters
        If Param.Contains(newParam) Then
            For i = 0 To Param.Count - 1
                theParam = Param(i)
                If newParam.Name = theParam.Name Then
                    If clsBVMath.IsEqual(newParam.Value.binomical, theParam.Value.binomical) Then
                        addParam = AddParamResult.Changed
                        Dim evt As New ParseEventArgs(Me.ParseResult(), Me.CalcResult)
                        evt.paramChangedResult = addParam
                        RaiseEvent OnParamsChanged(Me, evt)
                        Exit For
                    End If
                    Debugger.Break()
                    theParam.Value = newParam.Value
                End If
            Next

        Else
            Param.Add(newParam)
            Dim evt As New ParseEventArgs(Me.ParseResult(), Me.CalcResult)
            evt.paramChangedResult = AddParamResult.Changed
            RaiseEvent OnParamsChanged(Me, evt)
            addParam = AddParamResult.Added
        End If
    End Function
    ''' <summary>
    ''' Removes the first parameter with that name and raises OnParamsChanged with Removed; when no
    ''' name matches it returns False and raises nothing. Nodes already parsed as pParameter keep
    ''' the name. Calc(x, y), Calc(ComplexPolar) and Calc(ComplexBinomical) then leave that leaf at
    ''' zero, while Calc(x) throws inside and reports EUnknownError.
    ''' </summary>
    Public Function RemoveParam(ByVal paramName As String) As Boolean
        Dim position As Integer
        Dim evt As ParseEventArgs
        RemoveParam = False
        position = FindParamPosition(paramName)
        If Not position < 0 Then
            Param.RemoveAt(position)
            RemoveParam = True
            evt = New ParseEventArgs(Me.ParseResult(), Me.CalcResult)
            evt.paramChangedResult = AddParamResult.Removed
            RaiseEvent OnParamsChanged(Me, evt)
        End If
    End Function
    ''' <summary>
    ''' Takes both the name and the new value from the given item.
    ''' </summary>
    Public Function ModifyParam(ByVal ModParam As Parameters) As Boolean
        ModifyParam = ModifyParam(ModParam.Name, ModParam.Value)
    End Function
    ''' <summary>
    ''' Finds the parameter by name and assigns the new value to that entry, raising OnParamsChanged
    ''' with Changed only on a match. A missing name returns False with no event. No reparse is
    ''' needed, since Calc reads a parameter's value at each evaluation.
    ''' </summary>
    Public Function ModifyParam(ByVal ParamName As String, ByVal ParamValue As Complex) As Boolean
        Dim position As Integer
        position = FindParamPosition(ParamName)
        If position >= 0 Then
            DirectCast(Param(position), Parameters).Value = ParamValue
            ModifyParam = True
            Dim evt As New ParseEventArgs(Me.ParseResult(), Me.CalcResult)
            evt.paramChangedResult = AddParamResult.Changed
            RaiseEvent OnParamsChanged(Me, evt)
        Else
            ModifyParam = False
        End If
    End Function
    ''' <summary>
    ''' Returns the list position of the parameter named ParamOut.Name, or -1 when there is none.
    ''' </summary>
    Public Function GetParam(ByVal ParamOut As Parameters) As Integer
        Dim index As Integer
        index = FindParamPosition(ParamOut.Name)
        GetParam = index
        If index >= 0 Then
            ParamOut = Param(index)
        End If
    End Function
    ''' <summary>
    ''' Starts with the formula sin(z) and the names z, x and y. str2Parse is written directly
    ''' rather than through strToParse, so no event fires, and OpResult is left Initialized so that
    ''' the first ParseResult, Parse or Calc parses it.
    ''' </summary>
    Public Sub New()
        OpResult = TypeOfParseError.NoInitialized
        initAll()
        str2Parse = "sin(z)"
        strVariableCplx = "z"
        strVariableRe = "x"
        strVariableIm = "y"
        OpResult = TypeOfParseError.Initialized
    End Sub
#End Region


#Region "Protected Declares"
    ''' <summary>
    ''' Nested parsers that GetNewSubEcuation creates for der( nodes; objParseCollCounter indexes
    ''' the latest one.
    ''' </summary>
    Protected objParseColl As BVParse()
    ''' <summary>
    ''' Helper for the complex arithmetic and functions that DoOperation, addParam and
    ''' DerivadeNDegree call.
    ''' </summary>
    Protected clsBVMath As BVMathFunctions
    Protected str2Parse As String 'The str2Parse of the ecuation
    Protected str2ParseLast As String 'Last ecuation is it changes (Event handled)
    ''' <summary>
    ''' Early-exit flag tested by most parse, scan and calc loops; in this class it is assigned only
    ''' in initAll, to False.
    ''' </summary>
    Protected blnStop As Boolean
    ''' <summary>
    ''' Parameters objects kept in insertion order. FindParamPosition returns the first entry with a
    ''' given name, while the For Each lookups in Calc keep the last.
    ''' </summary>
    Protected Param As ArrayList
    ''' <summary>
    ''' Names are compared with whole node texts in NoSNoVal, SaveVariable and Calc, but DoParse's
    ''' test for a variable followed by more text compares them with one leading character.
    ''' </summary>
    Protected strVariableCplx As String 'Name of the variable
    Protected strVariableRe As String 'Name of the variable
    Protected strVariableIm As String 'Name of the variable
    ''' <summary>
    ''' Parse state: NoInitialized during construction, Initialized while a reparse is pending,
    ''' ParseOk after success, or an error code. VerifieParentesis and DoOperation also write error
    ''' codes here as side effects.
    ''' </summary>
    Protected OpResult As TypeOfParseError
    ''' <summary>
    ''' Written by Calc and by DoOperation when a fold runs past the last node.
    ''' </summary>
    Protected OpCalcResult As TypeOfCalcError
    Protected TypeOfFunc As TypeOfFunction
    ''' <summary>
    ''' The parser writes a node's children at higher indexes than the node itself, which is what
    ''' the downward walk in Calc and the upward scan in IsLeaf depend on.
    ''' </summary>
    Public ArrayEcuation() As VarEcuation 'Here is the structure of the ecuation
    ''' <summary>
    ''' Index of the last used or next free slot. Helpers ReDim Preserve the array up to it before
    ''' writing, so for a moment it can exceed UBound(ArrayEcuation).
    ''' </summary>
    Public ArrayEcuationUBound As Integer
    Protected objParseCollCounter As Integer
#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Creates a fresh math helper and an empty parameter list, and shrinks the node array to a
    ''' single blank root whose ParentLink of -1 marks it as having no parent.
    ''' </summary>
    Private Sub initAll()

        clsBVMath = New BVMathFunctions()

        Param = New ArrayList
        blnStop = False

        ReDim ArrayEcuation(0)
        ArrayEcuation(0).Expresion = ""
        ArrayEcuation(0).idLink = 0
        ArrayEcuation(0).idSameAs = 0
        ArrayEcuation(0).Operation = TypeOperation.OpNone
        ArrayEcuation(0).ParentLink = -1
        ArrayEcuation(0).TypeOfString = TypeOfVar.pNone
        ArrayEcuationUBound = 0
    End Sub
    ''' <summary>
    ''' Sets the text through strToParse, so a nonempty text raises OnEcuationChanged, though no
    ''' handler can be attached yet. An empty text equals the still-unset str2Parse under VB string
    ''' comparison, so the setter leaves it alone and the first parse reports ENoString.
    ''' </summary>
    Public Sub New(ByVal NewStr2Parse As String)
        OpResult = TypeOfParseError.NoInitialized
        initAll()
        strVariableCplx = "z"
        strVariableRe = "x"
        strVariableIm = "y"
        strToParse = NewStr2Parse
        OpResult = TypeOfParseError.Initialized
    End Sub
    ''' <summary>
    ''' Same as New(String), but Reset applies custom names for the complex variable and its real
    ''' and imaginary parts before the text.
    ''' </summary>
    Public Sub New(ByVal str2ParseTmp As String, ByVal NameVarCplx As String, ByVal NameVarRe As String, ByVal NameVarIm As String)
        OpResult = TypeOfParseError.NoInitialized
        initAll()
        Me.Reset(str2ParseTmp, NameVarCplx, NameVarRe, NameVarIm)
        OpResult = TypeOfParseError.Initialized
    End Sub
    ''' <summary>
    ''' Sets the three variable names and then the text; parsing reads the names, so they are in
    ''' place before the next parse. If the text equals the current one, the setter does nothing and
    ''' no reparse becomes pending, so nodes parsed under the old names stay.
    ''' </summary>
    Public Sub Reset(ByVal str2ParseTmp As String, ByVal NameVarCplx As String, ByVal NameVarRe As String, ByVal NameVarIm As String)
        strVariableCplx = NameVarCplx
        strVariableIm = NameVarIm
        strVariableRe = NameVarRe
        strToParse = str2ParseTmp
    End Sub
    ''' <summary>
    ''' Copies the given nodes over the start of ArrayEcuation, slot by slot. The target must
    ''' already have at least as many slots or the copy throws IndexOutOfRangeException, and
    ''' ArrayEcuationUBound is not updated, so Calc still starts from its old value.
    ''' </summary>
    Public Sub FillArrayEcuation(ByRef ExtArrayEcuation() As VarEcuation)
        Dim i As Integer
        For i = 0 To UBound(ExtArrayEcuation)
            ArrayEcuation(i) = ExtArrayEcuation(i)
        Next
    End Sub
    ''' <summary>
    ''' Central difference of the real part along the real axis, computed as (f(X1 + dx) - f(X1 -
    ''' dx)) / (2 dx) through Calc(x, 0). For the formula x*x at X1 = 3 with dx = 0.1 it samples
    ''' 8.41 and 9.61 and returns 0.5 * 1.2 / 0.1 = 6. A dx of 0 gives NaN, not an exception.
    ''' </summary>
    Public Function Derivade(ByVal X1 As Single, ByVal dx As Single) As Single
        Dim Y1, Y2 As Single
        Y1 = Calc(X1 - dx, 0).Real
        Y2 = Calc(X1 + dx, 0).Real
        Return 0.5 * (Y2 - Y1) / dx
    End Function
    ''' <summary>
    ''' Trapezoid rule over [B, A] on the real part of Calc(x, 0): n strips of width (A - B) / n,
    ''' with the interior points weighted 2 and the two ends 1. Only A &gt; B is handled; otherwise
    ''' it returns -1 and leaves IntegralValue untouched, and success returns 0. For the formula x
    ''' with A = 2, B = 0 and n = 2: dx = 1, Suma = f(1) = 1, and the result is 0.5 * 1 * (2 + 0 +
    ''' 2) = 2.
    ''' </summary>
    Public Function DoIntegral(ByVal ArrayEcuation(,) As VarEcuation, ByRef IntegralValue As Single, ByVal A As Single, ByVal B As Single, ByVal n As Single) As Integer
        Dim dx As Single
        Dim i As Integer
        Dim Suma As Single
        Dim RealPartA, RealPartB As Single
        If A > B Then
            dx = (A - B) / n
            Suma = 0
            For i = 1 To n - 1
                Suma = Suma + Calc(B + i * dx, 0).Real
            Next
            RealPartA = Calc(A, 0).Real
            RealPartB = Calc(B, 0).Real
            IntegralValue = (0.5) * dx * (RealPartA + RealPartB + 2 * Suma)
            Return 0
        Else
            Return -1
        End If


    End Function
    ''' <summary>
    ''' Central differences of the real part of Calc(x, 0), with the samples 2 dx apart. Degree 1 is
    ''' the same as Derivade. Degree 2 is (f(X1 - 2dx) - 2 f(X1) + f(X1 + 2dx)) / (4 dx²): for x*x
    ''' at X1 = 1 with dx = 0.5 that is 0.25 * (0 - 2 + 4) / 0.25 = 2.
    ''' </summary>
    Public Function DerivadeNDegree(ByVal X1 As Single, ByVal dx As Single, ByVal Degree As Integer, ByVal ArrayEcuation() As VarEcuation) As Single
        Dim Y1 As Single
        Dim Y2 As Single
        Dim Y3 As Single
        Dim i As Integer
        If Degree = 1 Then
            Y1 = Calc(X1 - dx, 0).Real
            Y2 = Calc(X1 + dx, 0).Real
            Return 0.5 * (Y2 - Y1) / dx
        ElseIf Degree = 2 Then
            Y1 = Calc(X1 - 2 * dx, 0).Real
            Y2 = Calc(X1, 0).Real
            Y3 = Calc(X1 + 2 * dx, 0).Real
            Return 0.25 * (Y1 - 2 * Y2 + Y3) / (dx ^ 2)
        Else
            ' Any other degree sums f(X1 + (Degree - 2i) dx) with alternating signs and the weight
            ' clsBVMath.vbCombinatory(Degree, i), then scales by (0.5 / dx) ^ Degree. Degree 0
            ' reduces to f(X1) if that weight is 1, and a negative degree runs no loop and returns
            ' 0.
            Y3 = 0
            For i = 0 To Degree
                Y2 = Calc(X1 + dx * (Degree - 2 * i), 0).Real
                Y1 = Y2 * ((-1) ^ i)
                Y2 = clsBVMath.vbCombinatory(Degree, i)
                Y3 = Y3 + Y2 * Y1
            Next
            Return (Y3 * ((0.5 / dx) ^ Degree))
        End If
    End Function

    ''' <summary>
    ''' Codes the character at Pointer as 1 to 6 for + - * ^ / and a closing parenthesis, and as 0
    ''' for anything else. That includes a Pointer past the end, where Mid gives an empty string.
    ''' The codes are not TypeOperation values; VerifieParentesis only tests them against 0.
    ''' </summary>
    Private Function FindOperator(ByVal Pointer As Integer, ByVal Str2Eval As String) As Integer
        Dim strTmp2 As String
        strTmp2 = Mid(Str2Eval, Pointer, 1)
        If strTmp2 = "+" Then
            Return 1
        ElseIf strTmp2 = "-" Then
            Return 2
        ElseIf strTmp2 = "*" Then
            Return 3
        ElseIf strTmp2 = "^" Then
            Return 4
        ElseIf strTmp2 = "/" Then
            Return 5
        ElseIf strTmp2 = ")" Then
            Return 6
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Rewrites decimal marks into the form the current culture converts. It probes by converting
    ''' "1,1" to Single. If the value converts back to the same text, the culture reads a comma as
    ''' the decimal mark and dots become commas; otherwise, or if the probe throws, commas become
    ''' dots.
    ''' </summary>
    Private Function ReplaceComas(ByRef StrEcuat As String) As String
        Dim strTmp As String
        Dim sngTmp As Single
        Dim caret, z As Integer
        Try
            strTmp = "1,1"
            sngTmp = strTmp
            If CStr(sngTmp) = strTmp Then
                'If the replace is to a Dot to Comma
                strTmp = StrEcuat
                ' Replaces one separator per pass, searching again from the start of the text, and
                ' stops after 51 passes or when blnStop is set.
                Do
                    caret = InStr(1, strTmp, ".", CompareMethod.Text)
                    If caret = 0 Then
                        ReplaceComas = strTmp
                        Exit Function
                    End If
                    strTmp = Microsoft.VisualBasic.Left(strTmp, caret - 1) & "," & _
                        Microsoft.VisualBasic.Right(strTmp, Len(strTmp) - caret)
                    z = z + 1
                Loop Until blnStop Or z > 50
            Else
                'If the replace is to a Comma to Dot
                strTmp = StrEcuat
                Do
                    caret = InStr(1, strTmp, ",", CompareMethod.Text)
                    If caret = 0 Then
                        ReplaceComas = strTmp
                        Exit Function
                    End If
                    strTmp = Microsoft.VisualBasic.Left(strTmp, caret - 1) & "." & _
                        Microsoft.VisualBasic.Right(strTmp, Len(strTmp) - caret)
                    z = z + 1
                Loop Until blnStop Or z > 50
            End If
        Catch
            'If the replace is to a Comma to Dot
            strTmp = StrEcuat
            ' Reached when the probe conversion itself throws; the text is then handled as in a
            ' culture with a dot decimal mark.
            Do
                caret = InStr(1, strTmp, ",", CompareMethod.Text)
                If caret = 0 Then
                    ReplaceComas = strTmp
                    Exit Function
                End If
                strTmp = Microsoft.VisualBasic.Left(strTmp, caret - 1) & "." & _
                    Microsoft.VisualBasic.Right(strTmp, Len(strTmp) - caret)
                z = z + 1
            Loop Until blnStop Or z > 50
        End Try
    End Function

    ''' <summary>
    ''' Removes spaces one at a time so that the later character scans can treat operators and
    ''' operands as adjacent; the loop stops after 51 removals or when blnStop is set.
    ''' </summary>
    Private Function ExtractSpaces(ByVal StrEcuat As String) As String
        Dim caret As Integer
        Dim z As Integer
        Do
            caret = InStr(1, StrEcuat, " ", CompareMethod.Text)
            If caret = 0 Then
                ExtractSpaces = StrEcuat
                Exit Do
            Else
                StrEcuat = Microsoft.VisualBasic.Left(StrEcuat, caret - 1) & _
                    Microsoft.VisualBasic.Right(StrEcuat, Len(StrEcuat) - caret)
                z = z + 1
            End If
            If blnStop Or z > 50 Then Exit Do
        Loop
    End Function

    ''' <summary>
    ''' Classifies one piece of text, and the order of the tests matters. The three variable names
    ''' are tested first, then e, pi, i and j, then a text wrapped in parentheses at both ends, then
    ''' a number whose Val conversion gives back the same text, then a known parameter name, and
    ''' last a fallback. A parameter named like a variable, or as e, pi, i or j, is therefore never
    ''' typed pParameter.
    ''' </summary>
    Private Function NoSNoVal(ByVal StrVar As String) As TypeOfVar
        Dim sngTmp As Single
        Dim TypeOfCalc As TypeOfVar

        TypeOfCalc = TypeOfVar.pNone
        If StrVar = strVariableCplx Then
            TypeOfCalc = TypeOfVar.pVariableCplx
        ElseIf StrVar = strVariableRe Then
            TypeOfCalc = TypeOfVar.pVariableRe
        ElseIf StrVar = strVariableIm Then
            TypeOfCalc = TypeOfVar.pVariableIm
        ElseIf StrVar = "e" Then
            TypeOfCalc = TypeOfVar.pConstante
        ElseIf StrVar = "pi" Then
            TypeOfCalc = TypeOfVar.pConstante
        ElseIf StrVar = "i" Then
            TypeOfCalc = TypeOfVar.pConstante
        ElseIf StrVar = "j" Then
            TypeOfCalc = TypeOfVar.pConstante
        ElseIf Microsoft.VisualBasic.Left(StrVar, 1) = "(" And _
            Microsoft.VisualBasic.Right(StrVar, 1) = ")" Then
            ' VerifieParentesis returns True on a fault; negated and stored in a Single, True
            ' becomes 1 and False 0. A failed check also leaves its error code in OpResult.
            sngTmp = -VerifieParentesis(StrVar)
            If sngTmp = 0 Then
                TypeOfCalc = TypeOfVar.pBetweenParentesis
            Else
                TypeOfCalc = TypeOfVar.pNone
            End If
        ElseIf CStr(Val(StrVar)) = StrVar Then
            TypeOfCalc = TypeOfVar.pConstante
        ElseIf FindParamPosition(StrVar) >= 0 Then
            TypeOfCalc = TypeOfVar.pParameter
        Else
            Try
                ' Fallback for numbers the round trip missed. sngTmp is still 0 here, so the left
                ' side is IsNumber of the digit 0, which is True. CBool gives True for a nonzero
                ' number such as "2.50", making it a constant, while text that CBool cannot read
                ' throws and is typed pEcuacion.
                If Char.IsNumber(CChar(CStr(sngTmp))) = CBool(StrVar) Then
                    TypeOfCalc = TypeOfVar.pConstante
                Else
                    TypeOfCalc = TypeOfVar.pEcuacion
                End If
            Catch
                TypeOfCalc = TypeOfVar.pEcuacion
            End Try
        End If
        Return TypeOfCalc
    End Function

    ''' <summary>
    ''' Returns the 1-based position of the first + or - outside all parentheses, or 0. It inspects
    ''' the character after each position where the depth is back at 0, so the first character is
    ''' never returned and a leading sign stays part of the first term. For "(a+b)-c" the depth
    ''' returns to 0 at the ) in position 5 and 6 is returned; for "-a+b" it returns 3.
    ''' </summary>
    Private Function FindTermSignPosition(ByVal Ecuation As String) As Integer
        Dim Parentesis As Integer
        Dim i As Integer
        Dim strTmp As String
        Dim pp As Integer
        FindTermSignPosition = 0
        Parentesis = 0
        pp = 0
        i = 0
        pp = InStr(1, Ecuation, "(", CompareMethod.Text)

        For i = 1 To Len(Ecuation)
            strTmp = Mid(Ecuation, i, 1)
            If strTmp = "(" Then
                Parentesis = Parentesis + 1
            ElseIf strTmp = ")" Then
                Parentesis = Parentesis - 1
            End If
            If Parentesis = 0 Then
                strTmp = Mid(Ecuation, i + 1, 1)
                If strTmp = "+" Or strTmp = "-" Then
                    FindTermSignPosition = i + 1
                    Exit For
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Same depth scan as FindTermSignPosition, but for the first top-level * or /. It returns that
    ''' position negated for * and positive for /, or 0 when there is none: "a*b/c" gives -2 and
    ''' "a/b" gives 2. GetFactors uses the sign to pick the operator and the absolute value to cut
    ''' the text.
    ''' </summary>
    Private Function BuscarPor(ByVal Ecuation As String) As Integer
        Dim Parentesis As Integer
        Dim i As Integer
        Dim strTmp As String
        Dim pp As Integer
        BuscarPor = 0
        Parentesis = 0
        i = 0
        pp = InStr(1, Ecuation, "(", CompareMethod.Text)
        For i = 1 To Len(Ecuation)
            strTmp = Mid(Ecuation, i, 1)
            If strTmp = "(" Then
                Parentesis = Parentesis + 1
            ElseIf strTmp = ")" Then
                Parentesis = Parentesis - 1
            End If
            If Parentesis = 0 Then
                strTmp = Mid(Ecuation, i + 1, 1)
                If strTmp = "*" Then
                    BuscarPor = -(i + 1)
                    Exit For
                ElseIf strTmp = "/" Then
                    BuscarPor = i + 1
                    Exit For
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns True and sets OpResult when the parentheses are faulty, and False when they are fine
    ''' or absent. A ) that is not the last character must be followed by + - * ^ / or another ),
    ''' and the depth must never drop below zero; either fault gives
    ''' EOperatorNeededAfterParenthesis. A parenthesis still open at the end gives
    ''' EToMuchParenthesis. "(x)y" fails at the ), "sin(x))" goes below zero, and "((x)" ends at
    ''' depth 1.
    ''' </summary>
    Private Function VerifieParentesis(ByVal Ecuation As String) As Boolean
        Dim i As Integer
        Dim caret As Integer
        Dim strTmp As String
        Dim Counter As Integer
        caret = InStr(1, Ecuation, "(", CompareMethod.Text)
        VerifieParentesis = False
        ' A text with no parenthesis of either kind passes without a scan.
        If caret = 0 Then
            caret = InStr(1, Ecuation, ")", CompareMethod.Text)
            If caret = 0 Then
                Exit Function
            End If
        End If
        strTmp = Ecuation
        Counter = 0
        For i = 1 To Len(strTmp)
            If Mid(strTmp, i, 1) = ("(") Then
                Counter = Counter + 1
            End If
            If Mid(strTmp, i, 1) = (")") Then
                Counter = Counter - 1
                caret = FindOperator(i + 1, Ecuation)
                If caret = 0 And i < Len(strTmp) Then
                    OpResult = TypeOfParseError.EOperatorNeededAfterParenthesis
                    VerifieParentesis = True
                    Exit Function
                End If
            End If
            If Counter < 0 Then
                OpResult = TypeOfParseError.EOperatorNeededAfterParenthesis
                VerifieParentesis = True
                Exit Function
            End If
        Next
        If Counter > 0 Then
            OpResult = TypeOfParseError.EToMuchParenthesis
            VerifieParentesis = True
        End If
    End Function

    ''' <summary>
    ''' Counts the nodes from index 0 up to idLink, inclusive, that share node idLink's parent. Calc
    ''' uses the count as a countdown: when it reaches zero, the walk is on the lowest sibling and
    ''' folds the group. With nodes 1 and 2 under the root and node 3 under node 2, the count is 1
    ''' for node 3 and 2 for node 2.
    ''' </summary>
    Private Function CountCurrentsOperations(ByVal idLink As Integer) As Integer
        Dim Pointer As Integer
        Pointer = idLink
        Dim ParentLink As Integer
        CountCurrentsOperations = 0
        ParentLink = ArrayEcuation(idLink).ParentLink
        Do
            If ArrayEcuation(Pointer).ParentLink = ParentLink Then CountCurrentsOperations = CountCurrentsOperations + 1
            Pointer = Pointer - 1
        Loop Until Pointer < 0
    End Function

    ''' <summary>
    ''' Splits a sum into terms under intLinkParent, appending one node per term from
    ''' ArrayEcuationUBound on. Each term's Operation is the sign in front of it, with OpPlus for
    ''' the first, and NoSNoVal classifies each term. The result is f2Variables if some term is the
    ''' imaginary-part variable, else fReal. For "x-2+y", x gets OpPlus, 2 gets OpMinus, and y gets
    ''' OpPlus and makes the result f2Variables.
    ''' </summary>
    Private Function GetTerms(ByVal strEcuation As String, ByVal intLinkParent As Integer) As TypeOfFunction
        Dim caret As Integer
        Dim tmpStr As String
        Dim OpSgn As TypeOperation
        'This fcn discover the different terms in the ecuation
        'If the ecuation is like sin(x/y) or csc(-y) then GetFactors() is called

        'First, check if the ecuation have many terms between parentesis
        'and if the parentesis enclose the complete ecuation
        tmpStr = ExtractParentesis(strEcuation)
        ' ExtractParentesis gives "0" when the text is not a single wrapped group, and the
        ' original text is then kept.
        If Not tmpStr = "0" Then
            strEcuation = tmpStr
        End If

        'Second, check if the string is an ecuation
        GetTerms = TypeOfFunction.fReal
        Do
            ' Grows the array up to the slot about to be written; ReDim Preserve keeps the nodes
            ' already stored.
            If ArrayEcuationUBound > UBound(ArrayEcuation) Then ReDim Preserve ArrayEcuation(ArrayEcuationUBound)
            caret = FindTermSignPosition(strEcuation)

            With ArrayEcuation(ArrayEcuationUBound)
                If caret = 0 Then
                    'This means that there are not -
                    .Expresion = strEcuation
                ElseIf caret > 0 Then
                    'This means that there are a - and ignore
                    .Expresion = Microsoft.VisualBasic.Left(strEcuation, caret - 1)
                End If
                ' OpSgn holds the sign found after the previous term; before the first term it is
                ' still OpNone, which is written as OpPlus.
                If OpSgn = TypeOperation.OpMinus Then
                    .Operation = TypeOperation.OpMinus
                ElseIf OpSgn = TypeOperation.OpNone Then
                    .Operation = TypeOperation.OpPlus
                Else
                    .Operation = OpSgn
                End If
                If caret > 0 Then
                    If Mid(strEcuation, caret, 1) = "+" Then
                        OpSgn = TypeOperation.OpPlus
                    Else
                        OpSgn = TypeOperation.OpMinus
                    End If
                End If
                .idLink = ArrayEcuationUBound
                .ParentLink = intLinkParent
                .TypeOfString = NoSNoVal(.Expresion)
                If .TypeOfString = TypeOfVar.pVariableIm Then
                    GetTerms = TypeOfFunction.f2Variables
                End If
            End With
            ' The slot advances only when another term follows, so ArrayEcuationUBound ends on the
            ' last term written.
            If caret > 0 Then
                strEcuation = Microsoft.VisualBasic.Right(strEcuation, Len(strEcuation) - caret)
                ArrayEcuationUBound = ArrayEcuationUBound + 1
            Else
                Exit Do
            End If

            If blnStop Then Exit Do
        Loop
    End Function

    ''' <summary>
    ''' Writes one constant node under intLinkParent with the given operation. e, pi and j are kept
    ''' by name for Calc to expand. Anything else is reduced to its Val number and stored back as
    ''' text in the current culture's format, the same form that CSng in Calc reads.
    ''' </summary>
    Private Sub SaveConstant(ByVal strEcuation As String, ByVal intLinkParent As Integer, ByVal Operation As TypeOperation)
        'This fcn is in charge to save and discover if an ecuation is
        'a constant of any type or an Ecuation, a function or other
        ' complex type (matrix for example)


        'First check if the string is a number or a parameter

        'Second, check if the string is an ecuation
        If ArrayEcuationUBound > UBound(ArrayEcuation) Then ReDim Preserve ArrayEcuation(ArrayEcuationUBound)
        With ArrayEcuation(ArrayEcuationUBound)
            If strEcuation = "e" Then
                .Expresion = "e"
            ElseIf strEcuation Like "pi" Then
                .Expresion = "pi"
            ElseIf strEcuation Like "j" Then
                .Expresion = "j"
            Else
                ' Val reads only dots, so a decimal comma that ReplaceComas wrote goes back to a dot.
                .Expresion = Val(Replace(strEcuation, ",", "."))
            End If

            .idLink = ArrayEcuationUBound
            .Operation = Operation
            .ParentLink = intLinkParent
            .TypeOfString = TypeOfVar.pConstante
        End With

    End Sub
    ''' <summary>
    ''' Writes a parameter node holding only the name; Calc looks the value up in Param at each
    ''' evaluation, so later value changes need no reparse.
    ''' </summary>
    Private Sub SaveParam(ByVal strEcuation As String, ByVal intLinkParent As Integer, ByVal Operation As TypeOperation)
        'This fcn is in charge to save and discover if an ecuation is
        'a constant of any type or an Ecuation, a function or other
        ' complex type (matrix for example)


        'First check if the string is a number or a parameter

        'Second, check if the string is an ecuation
        If ArrayEcuationUBound > UBound(ArrayEcuation) Then ReDim Preserve ArrayEcuation(ArrayEcuationUBound)
        With ArrayEcuation(ArrayEcuationUBound)
            .Expresion = strEcuation
            .idLink = ArrayEcuationUBound
            .Operation = Operation
            .ParentLink = intLinkParent
            .TypeOfString = TypeOfVar.pParameter
        End With

    End Sub
    ''' <summary>
    ''' Writes a variable node. Any text that is neither the complex nor the real-part name is typed
    ''' as the imaginary-part variable, so callers pass only a variable name.
    ''' </summary>
    Private Sub SaveVariable(ByVal strEcuation As String, ByVal intLinkParent As Integer, ByVal Operation As TypeOperation)
        'This fcn is in charge to save and discover if an ecuation is
        'a constant of any type or an Ecuation, a function or other
        ' complex type (matrix for example)

        If ArrayEcuationUBound > UBound(ArrayEcuation) Then ReDim Preserve ArrayEcuation(ArrayEcuationUBound)
        With ArrayEcuation(ArrayEcuationUBound)
            .Expresion = strEcuation
            If strEcuation = strVariableCplx Then
                .TypeOfString = TypeOfVar.pVariableCplx
            ElseIf strEcuation = strVariableRe Then
                .TypeOfString = TypeOfVar.pVariableRe
            Else : .TypeOfString = TypeOfVar.pVariableIm
            End If
            .idLink = ArrayEcuationUBound
            .Operation = Operation
            .ParentLink = intLinkParent
        End With

    End Sub
    ''' <summary>
    ''' Splits a product or quotient into factor nodes under intLinkParent, appending from
    ''' ArrayEcuationUBound on. A text with a + or - outside parentheses after its first character
    ''' is refused with fError. BuscarPor finds each cut; the factor runs up to it, and the rest is
    ''' kept for the next pass. For "a/b*c" the nodes are a with OpDiv, b with OpDiv and c with
    ''' OpMult, which DoOperation folds as (a / b) * c.
    ''' </summary>
    Private Function GetFactors(ByVal strEcuation As String, ByVal intLinkParent As Integer) As TypeOfFunction
        Dim caret As Integer
        Dim OpSgn As String
        Dim tmpStr As String

        'This fcn discover the different terms in the ecuation
        'If the ecuation is like sin(x/y) or csc(-y) then we
        'Change for the opc GetFactors()

        'First, check if the ecuation have many terms between parentesis
        'and if the parentesis enclose the complete ecuation
        tmpStr = ExtractParentesis(strEcuation)
        If Not tmpStr = "0" Then
            strEcuation = tmpStr
        End If

        If FindTermSignPosition(strEcuation) > 0 Then
            GetFactors = TypeOfFunction.fError
            Exit Function
        Else

            'Second, check if the string is an ecuation
            GetFactors = TypeOfFunction.fReal
            Do
                If ArrayEcuationUBound > UBound(ArrayEcuation) Then ReDim Preserve ArrayEcuation(ArrayEcuationUBound)
                caret = BuscarPor(strEcuation)
                With ArrayEcuation(ArrayEcuationUBound)
                    If caret = 0 Then
                        'This means that there are not -
                        .Expresion = strEcuation
                    ElseIf caret > 0 Then
                        'This means that there are a - and ignore
                        .Expresion = Microsoft.VisualBasic.Left(strEcuation, caret - 1)
                    Else
                        ' A negative caret marks a * at position -caret.
                        .Expresion = Microsoft.VisualBasic.Left(strEcuation, -caret - 1)
                    End If

                    ' The first factor takes the operator that follows it, every later one the
                    ' operator before it, so DoOperation combines the factors left to right.
                    If OpSgn = "/" Then
                        ArrayEcuation(ArrayEcuationUBound).Operation = TypeOperation.OpDiv
                    ElseIf OpSgn = "*" Then
                        ArrayEcuation(ArrayEcuationUBound).Operation = TypeOperation.OpMult
                    End If
                    If caret < 0 Then
                        If OpSgn = "" Then ArrayEcuation(ArrayEcuationUBound).Operation = TypeOperation.OpMult
                        OpSgn = "*"
                    ElseIf caret > 0 Then
                        If OpSgn = "" Then ArrayEcuation(ArrayEcuationUBound).Operation = TypeOperation.OpDiv
                        OpSgn = "/"
                    End If
                    .idLink = ArrayEcuationUBound
                    .ParentLink = intLinkParent
                    .TypeOfString = NoSNoVal(.Expresion)
                End With
                If caret = 0 Then
                    Exit Do
                ElseIf caret < 0 Then
                    ' caret is negative for *, so adding it to the length drops the factor and its
                    ' operator.
                    strEcuation = Microsoft.VisualBasic.Right(strEcuation, Len(strEcuation) + caret)
                Else
                    strEcuation = Microsoft.VisualBasic.Right(strEcuation, Len(strEcuation) - caret)
                End If
                ArrayEcuationUBound = ArrayEcuationUBound + 1
                If blnStop Then Exit Do
            Loop
        End If
    End Function

    ''' <summary>
    ''' When the text starts with (, drops the first and last characters and returns the inside, but
    ''' only if VerifieParentesis finds no fault there; otherwise it returns the text "0". That
    ''' check is what rejects "(a)*(b)", whose inside "a)*(b" drops below depth zero. A rejected
    ''' check also leaves its error code in OpResult.
    ''' </summary>
    Private Function ExtractParentesis(ByVal strEcuation As String) As String
        Dim tmpCalc As String
        Dim intTmp As Integer

        ExtractParentesis = CStr(0)
        tmpCalc = Microsoft.VisualBasic.Left(strEcuation, 1)
        'Extract Parentesis if exists
        If tmpCalc = "(" Then
            tmpCalc = Mid(strEcuation, 2, Len(strEcuation) - 2)
            intTmp = VerifieParentesis(tmpCalc)
            If intTmp = False Then ExtractParentesis = tmpCalc
        End If
    End Function

    ''' <summary>
    ''' Moves the cursor intOpCounter to the next node whose text still needs splitting and returns
    ''' that text. The cursor is left one past that node, so DoParse takes node intOpCounter - 1 as
    ''' the parent of the next pieces. Nodes whose text NoSNoVal classes as constant, parameter or
    ''' variable are stepped over. When the cursor passes the last node, CheckSameSubEcuation runs
    ''' and an empty string comes back, which DoParse reads as the end of parsing.
    ''' </summary>
    Private Function GetNewSubEcuation(ByRef intOpCounter As Integer) As String
        Dim TmpStr As String
        Dim TmpStr2 As String
        Dim enuTypeOf As TypeOfVar
        Do
            If intOpCounter > ArrayEcuationUBound Or intOpCounter > UBound(ArrayEcuation) Then
                GetNewSubEcuation = ""
                CheckSameSubEcuation()
                Exit Function
            End If
            TmpStr = ArrayEcuation(intOpCounter).Expresion
            With ArrayEcuation(intOpCounter)
                ' Only function and equation nodes are stripped of a wrapping pair; the shorter
                ' text is written back so that Calc and later passes see it too.
                If .TypeOfString = TypeOfVar.pFunction Or .TypeOfString = TypeOfVar.pEcuacion Then
                    'Is the string a function?
                    TmpStr2 = ExtractParentesis(TmpStr)
                    If Not TmpStr2 = "0" Then
                        .Expresion = TmpStr2
                        TmpStr = TmpStr2
                    End If
                End If
                enuTypeOf = NoSNoVal(TmpStr)
                ' A der( node gets a nested parser over its text; if that parse fails, its
                ' ParseResult is copied into OpResult and an empty text is returned.
                If ArrayEcuation(intOpCounter).Operation = TypeOperation.OpDer Then
                    Debugger.Break()
                    objParseCollCounter = objParseCollCounter + objParseCollCounter
                    ReDim Preserve objParseColl(objParseCollCounter)
                    objParseColl(objParseCollCounter) = New BVParse
                    objParseColl(objParseCollCounter).str2Parse = .Expresion
                    If objParseColl(objParseCollCounter).Parse = TypeOfFunction.fError Then
                        OpResult = objParseColl(objParseCollCounter).ParseResult
                        GetNewSubEcuation = ""
                        Exit Function
                    End If
                ElseIf enuTypeOf = TypeOfVar.pConstante Or enuTypeOf = TypeOfVar.pParameter _
                Or enuTypeOf = TypeOfVar.pVariableCplx Or enuTypeOf = TypeOfVar.pVariableIm _
                Or enuTypeOf = TypeOfVar.pVariableRe Then
                    ' A leaf needs no split, so the cursor moves on; past node 50 the walk ends
                    ' here instead.
                    If blnStop Or intOpCounter > 50 Then Exit Do
                Else
                    Exit Do
                End If
            End With
            intOpCounter = intOpCounter + 1
        Loop

        intOpCounter = intOpCounter + 1
        GetNewSubEcuation = TmpStr
    End Function

    ''' <summary>
    ''' Marks repeated texts. Going down from the top node, each unmarked node makes every lower
    ''' unmarked node with the same text point at it through idSameAs. The higher copy is reached
    ''' first in Calc's downward walk, so it is the one computed. For "x*x", node 1 gets idSameAs 2.
    ''' A marked node is never used as a target, so idSameAs never chains, and 0 means no copy.
    ''' </summary>
    Private Function CheckSameSubEcuation()
        Dim i As Integer
        Dim intTmp As Integer
        i = ArrayEcuationUBound
        Do
            If i > 0 Then
                intTmp = i - 1
                If ArrayEcuation(i).idSameAs = 0 Then
                    Do Until intTmp < 0
                        If ArrayEcuation(intTmp).idSameAs = 0 Then
                            If ArrayEcuation(i).Expresion = ArrayEcuation(intTmp).Expresion Then
                                ArrayEcuation(intTmp).idSameAs = ArrayEcuation(i).idLink
                            End If
                        End If
                        intTmp = intTmp - 1
                    Loop
                End If
            End If
            i = i - 1
        Loop Until i <= 0
    End Function

    ''' <summary>
    ''' Names the operator DoParse splits on next. It returns the first of + - * / ^ found outside
    ''' parentheses, testing them in that order, or "Func" when a known function name followed by (
    ''' is found there. It returns "0" for a plain number or when nothing is found. Testing + and -
    ''' first makes sums split before products, and products before powers. For "2*(x+1)" the + is
    ''' rejected because its prefix "2*(x" leaves a parenthesis open, and * is returned.
    ''' </summary>
    Private Function FindMoreSignificantOperator(ByVal Str2Eval As String) As String
        Dim strTmp, strTmp2 As String
        Dim OperatorLength As Integer
        Dim caret As Integer
        Dim Parentesis As Boolean
        Dim J As Integer

        ' Uses the same Val round trip as NoSNoVal; a number that fails it, such as "2.50", finds
        ' no operator below and also ends with "0".
        If CStr(Val(Str2Eval)) = Str2Eval Then
            FindMoreSignificantOperator = "0"
            Exit Function
        Else
            strTmp = Str2Eval
            J = 0
            Do
                If J = 0 Then
                    strTmp2 = "+"
                ElseIf J = 1 Then
                    strTmp2 = "-"
                ElseIf J = 2 Then
                    strTmp2 = "*"
                ElseIf J = 3 Then
                    strTmp2 = "/"
                ElseIf J = 4 Then
                    strTmp2 = "^"
                ElseIf J = 5 Then
                    strTmp2 = "sinc("
                ElseIf J = 6 Then
                    strTmp2 = "sin("
                ElseIf J = 7 Then
                    strTmp2 = "cos("
                ElseIf J = 8 Then
                    strTmp2 = "tan("
                ElseIf J = 9 Then
                    strTmp2 = "log("
                ElseIf J = 10 Then
                    strTmp2 = "ln("
                ElseIf J = 11 Then
                    strTmp2 = "sqr("
                ElseIf J = 12 Then
                    strTmp2 = "mod("
                ElseIf J = 13 Then
                    strTmp2 = "arctan("
                ElseIf J = 14 Then
                    strTmp2 = "sinh("
                ElseIf J = 15 Then
                    strTmp2 = "cosh("
                ElseIf J = 16 Then
                    strTmp2 = "tanh("
                ElseIf J = 17 Then
                    strTmp2 = "der("
                ElseIf J = 18 Then
                    strTmp2 = "ram("
                ElseIf J = 19 Then
                    strTmp2 = "esc("
                ElseIf J = 20 Then
                    strTmp2 = "pul("
                ElseIf J = 21 Then
                    strTmp2 = "real("
                ElseIf J = 22 Then
                    strTmp2 = "imag("
                ElseIf J = 23 Then
                    strTmp2 = "ang("
                ElseIf J = 24 Then
                    strTmp2 = "sgn("
                Else
                    J = 50
                    Exit Do
                End If
                OperatorLength = Len(strTmp2)
                Do
                    ' For + - * / the first search starts at position 2, so a leading sign is not
                    ' taken as a binary operator; ^ and the function names are searched from
                    ' position 1.
                    If caret = 0 And J < 4 Then
                        caret = InStr(2, strTmp, strTmp2, CompareMethod.Text)
                    Else
                        caret = InStr(caret + 1, strTmp, strTmp2, CompareMethod.Text)
                    End If
                    ' A prefix that leaves a parenthesis open makes VerifieParentesis return True,
                    ' which marks the match as nested; as a side effect OpResult becomes
                    ' EToMuchParenthesis until DoParse writes its final state.
                    If caret > 0 Then Parentesis = VerifieParentesis(Microsoft.VisualBasic.Left(strTmp, caret - 1))
                    If caret > 0 And Not Parentesis Then
                        If J > 4 Then
                            FindMoreSignificantOperator = "Func"
                        Else
                            FindMoreSignificantOperator = Mid(strTmp, caret, OperatorLength)
                        End If
                        Exit Function
                    End If
                    If caret = 0 Then Exit Do
                Loop
                caret = 0
                J = J + 1
                ' Is function?
                If J > 30 Then
                    FindMoreSignificantOperator = "0"
                    Exit Function
                End If
                If blnStop Then
                    FindMoreSignificantOperator = "0"
                    Exit Function
                End If
            Loop
            FindMoreSignificantOperator = "0"
        End If

    End Function

    ' This function is the most important. Really calculate the different operations from
    ' the simplest to the most significant.
    Private Function DoOperation(ByRef ArrayValue() As ComplexBinomical, ByRef Operation As TypeOperation, ByRef CurrentOp As Integer, ByRef NLastOperation As Integer) As Integer
        ' Folds the sibling group that starts at NLastOperation into ArrayValue(CurrentOp), where
        ' CurrentOp is the group's parent index, and keeps walking up while the nodes have that
        ' parent. For sums, each node's own Operation adds or subtracts; for products and
        ' quotients, each node's own Operation multiplies or divides the running value. OpExp
        ' combines the first sibling with the next through clsBVMath.ComplexExp. Any other
        ' Operation is a one-argument function of the node at NLastOperation and ends the fold.
        ' Returns 0, or -1 on an exception.
        Dim intTmp As Integer
        Dim Pointer As Integer

        Try
            intTmp = 0
            Pointer = NLastOperation
            ' The first sibling (intTmp = 0) seeds ArrayValue(CurrentOp), so whatever that slot
            ' held before is replaced; the walk ends at the first node with a different parent.
            Do Until blnStop = True Or CurrentOp <> ArrayEcuation(Pointer).ParentLink
                'Determinate the result of the operation two next precedency is similar to OpExp and OpSuma is simular to opminus
                'The result we accumulate in ArrayValue(CurrentOp) and apply the operator value between
                'ArrayValue(CurrentOp) and ArrayValue(i+1)
                If Operation = TypeOperation.OpMinus Or Operation = TypeOperation.OpPlus Then
                    If intTmp = 0 Then
                        ' A leading OpMinus node stores its negated real part in the slot.
                        If ArrayEcuation(Pointer).Operation = TypeOperation.OpMinus Then
                            ArrayValue(CurrentOp).Real = -(ArrayValue(Pointer).Real)
                        Else
                            ArrayValue(CurrentOp) = ArrayValue(Pointer)
                        End If
                        intTmp = intTmp + 1
                        Pointer = Pointer + 1
                        ' Running past the last node is the normal end for the topmost group and
                        ' reports NoError.
                        If Pointer > UBound(ArrayEcuation) Then
                            OpCalcResult = TypeOfCalcError.NoError
                            Return 0
                        End If
                    End If
                    ' From the second term on, OpMinus subtracts both parts and anything else adds
                    ' them: the terms 5, +2 and -1 leave 6 in the parent slot.
                    If ArrayEcuation(Pointer).Operation = TypeOperation.OpMinus Then
                        ArrayValue(CurrentOp).Real = ArrayValue(CurrentOp).Real - ArrayValue(Pointer).Real
                        ArrayValue(CurrentOp).Imaginario = ArrayValue(CurrentOp).Imaginario - ArrayValue(Pointer).Imaginario
                    Else
                        ArrayValue(CurrentOp).Real = ArrayValue(CurrentOp).Real + ArrayValue(Pointer).Real
                        ArrayValue(CurrentOp).Imaginario = ArrayValue(CurrentOp).Imaginario + ArrayValue(Pointer).Imaginario
                    End If
                ElseIf ArrayEcuation(Pointer).Operation = TypeOperation.OpMult Then
                    If intTmp = 0 Then
                        ArrayValue(CurrentOp) = ArrayValue(Pointer)
                        intTmp = intTmp + 1
                        Pointer = Pointer + 1
                        If Pointer > UBound(ArrayEcuation) Then
                            OpCalcResult = TypeOfCalcError.NoError
                            Return 0
                        End If
                    End If
                    ' ComplexProduct takes the new factor first and the running value second;
                    ' ComplexDivision below takes the running value first, so the order of its
                    ' arguments sets numerator and denominator.
                    ArrayValue(CurrentOp) = clsBVMath.ComplexProduct(ArrayValue(Pointer), ArrayValue(CurrentOp))
                ElseIf ArrayEcuation(Pointer).Operation = TypeOperation.OpDiv Then
                    If intTmp = 0 Then
                        ArrayValue(CurrentOp) = ArrayValue(Pointer)
                        intTmp = intTmp + 1
                        Pointer = Pointer + 1
                        If Pointer > UBound(ArrayEcuation) Then
                            OpCalcResult = TypeOfCalcError.NoError
                            Return 0
                        End If
                    End If
                    ArrayValue(CurrentOp) = clsBVMath.ComplexDivision(ArrayValue(CurrentOp), ArrayValue(Pointer))
                ElseIf Operation = TypeOperation.OpExp Then
                    If intTmp = 0 Then
                        ArrayValue(CurrentOp) = ArrayValue(Pointer)
                        intTmp = intTmp + 1
                        Pointer = Pointer + 1
                        If Pointer > UBound(ArrayEcuation) Then
                            OpCalcResult = TypeOfCalcError.NoError
                            Return 0
                        End If
                    End If
                    ' ComplexExp gets the running value, the base, first and the following sibling
                    ' second.
                    ArrayValue(CurrentOp) = clsBVMath.ComplexExp(ArrayValue(CurrentOp), ArrayValue(Pointer))
                Else
                    ' A function takes the value of the node at Pointer, which already holds its
                    ' argument's value, and writes the parent's slot directly.
                    If Operation = TypeOperation.OpSin Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexSin(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpCos Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexCos(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpSinc Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexSinc(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpNeg Then
                        ArrayValue(CurrentOp).Real = -ArrayValue(Pointer).Real
                        ArrayValue(CurrentOp).Imaginario = -ArrayValue(Pointer).Imaginario
                    ElseIf Operation = TypeOperation.OpTan Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexTan(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpArctan Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexArcTan(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpArctanh Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexArcTanh(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpLn Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexLn(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpLog Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexLog10(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpSqr Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexSqr(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpMod Then
                        ' Modulus as a real number, from the real and imaginary parts: 3 + 4j
                        ' gives 5.
                        ArrayValue(CurrentOp).Real = Sqrt((ArrayValue(Pointer).Real ^ 2) + (ArrayValue(Pointer).Imaginario ^ 2))
                        ArrayValue(CurrentOp).Imaginario = 0

                    ElseIf Operation = TypeOperation.OpSinh Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexSinh(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpCosh Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexCosh(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpDer Then
                        Debugger.Break()
                    ElseIf Operation = TypeOperation.OpTanh Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexTanh(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpEsc Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexEsc(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpRam Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexRamp(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpPul Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexPulse(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpReal Then
                        ArrayValue(CurrentOp).Imaginario = 0
                        ArrayValue(CurrentOp).Real = ArrayValue(Pointer).Real
                    ElseIf Operation = TypeOperation.OpImag Then
                        ArrayValue(CurrentOp).Real = ArrayValue(Pointer).Imaginario
                        ArrayValue(CurrentOp).Imaginario = 0
                    ElseIf Operation = TypeOperation.OpAng Then
                        ArrayValue(CurrentOp).Real = clsBVMath.CalcAngle(ArrayValue(Pointer).Real, ArrayValue(Pointer).Imaginario, False)
                        ArrayValue(CurrentOp).Imaginario = 0
                    ElseIf Operation = TypeOperation.OpSgn Then
                        ' Sign of the real part only, written as 1, 0 or -1; the slot's imaginary
                        ' part is not touched.
                        If ArrayValue(Pointer).Real > 0 Then
                            ArrayValue(CurrentOp).Real = 1
                        ElseIf ArrayValue(Pointer).Real = 0 Then
                            ArrayValue(CurrentOp).Real = 0
                        Else
                            ArrayValue(CurrentOp).Real = -1
                        End If
                    End If
                    ' A function uses only one node, so the fold stops after it.
                    Exit Do
                End If
                Pointer = Pointer + 1
                If Pointer > UBound(ArrayEcuation) Then
                    OpCalcResult = TypeOfCalcError.NoError
                    Return 0
                End If
                intTmp = intTmp + 1
            Loop
        Catch ex As Exception
            ' This sets OpResult rather than OpCalcResult, so later Calc calls return EParser at
            ' their ParseOk check until a new text is assigned.
            DoOperation = -1
            OpResult = TypeOfParseError.EUnknownError
        End Try
    End Function

    ''' <summary>
    ''' Polar form of the fold, with the same sibling walk and seeding as the binomial one. Sums go
    ''' through clsBVMath.ComplexAdd, and an OpMinus term is negated in place by turning its angle
    ''' half a turn, so ArrayValue(Pointer) itself changes. Products and quotients seed only when
    ''' the running modulus is 0 on the first pass. Many functions convert to binomial form with
    ''' ComplexPol2Bin, apply the binomial function and convert back with ComplexBin2Pol; the rest
    ''' call clsBVMath overloads that accept ComplexPolar directly.
    ''' </summary>
    Private Function DoOperation(ByRef ArrayValue() As ComplexPolar, ByRef Operation As TypeOperation, ByRef CurrentOp As Integer, ByRef NLastOperation As Integer) As Integer
        Dim objBin1 As ComplexBinomical
        Dim Pointer As Integer

        Dim intTmp As Integer
        Try
            intTmp = 0
            Pointer = NLastOperation
            Do Until blnStop = True Or CurrentOp <> ArrayEcuation(Pointer).ParentLink
                'Determinate the result of the operation two next precedency is similar to OpExp and OpSuma is simular to opminus
                'The result we accumulate in ArrayValue(CurrentOp) and apply the operator value between
                'ArrayValue(CurrentOp) and ArrayValue(i+1)

                '**************** 2Eval => Pol andBin ****************
                If Operation = TypeOperation.OpMinus Or Operation = TypeOperation.OpPlus Then
                    If intTmp = 0 Then
                        ' A leading OpMinus term keeps its modulus and stores the opposite angle.
                        If ArrayEcuation(Pointer).Operation = TypeOperation.OpMinus Then
                            ArrayValue(CurrentOp).Modulo = ArrayValue(Pointer).Modulo
                            ArrayValue(CurrentOp).Angulo = -ArrayValue(Pointer).Angulo
                        Else
                            ArrayValue(CurrentOp) = ArrayValue(Pointer)
                        End If
                        intTmp = intTmp + 1
                        Pointer = Pointer + 1
                    End If
                    If ArrayEcuation(Pointer).Operation = TypeOperation.OpMinus Then
                        ' Half a turn is subtracted from a positive angle and added to any other,
                        ' so an angle of 1 becomes 1 - pi and an angle of -1 becomes -1 + pi.
                        If ArrayValue(Pointer).Angulo > 0 Then
                            ArrayValue(Pointer).Angulo = ArrayValue(Pointer).Angulo - PI
                        Else
                            ArrayValue(Pointer).Angulo = ArrayValue(Pointer).Angulo + PI
                        End If
                    End If
                    ' Both signs go through ComplexAdd, since the sign has already been moved into
                    ' the angle above.
                    ArrayValue(CurrentOp) = clsBVMath.ComplexAdd(ArrayValue(Pointer), ArrayValue(CurrentOp))
                ElseIf ArrayEcuation(Pointer).Operation = TypeOperation.OpMult Then
                    If ArrayValue(CurrentOp).Modulo = 0 And intTmp = 0 Then
                        ArrayValue(CurrentOp) = ArrayValue(Pointer)
                        Pointer = Pointer + 1
                        intTmp = intTmp + 1
                    End If
                    ArrayValue(CurrentOp) = clsBVMath.ComplexProduct(ArrayValue(Pointer), ArrayValue(CurrentOp))
                ElseIf ArrayEcuation(Pointer).Operation = TypeOperation.OpDiv Then
                    If ArrayValue(CurrentOp).Modulo = 0 And intTmp = 0 Then
                        ArrayValue(CurrentOp) = ArrayValue(Pointer)
                        Pointer = Pointer + 1
                        intTmp = intTmp + 1
                    End If
                    ArrayValue(CurrentOp) = clsBVMath.ComplexDivision(ArrayValue(CurrentOp), ArrayValue(Pointer))
                ElseIf Operation = TypeOperation.OpExp Then
                    If intTmp = 0 Then
                        ArrayValue(CurrentOp) = ArrayValue(Pointer)
                        Pointer = Pointer + 1
                        intTmp = intTmp + 1
                    End If
                    ArrayValue(CurrentOp) = clsBVMath.ComplexExp(ArrayValue(CurrentOp), ArrayValue(Pointer))
                Else
                    If Operation = TypeOperation.OpSin Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(clsBVMath.ComplexSin(ArrayValue(Pointer)))
                    ElseIf Operation = TypeOperation.OpCos Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(clsBVMath.ComplexCos(ArrayValue(Pointer)))
                    ElseIf Operation = TypeOperation.OpTan Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexTan(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpLn Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(clsBVMath.ComplexLn(ArrayValue(Pointer)))
                    ElseIf Operation = TypeOperation.OpNeg Then
                        ArrayValue(CurrentOp).Modulo = ArrayValue(Pointer).Modulo
                        ' Negation adds pi to the angle: a modulus of 2 at angle 0 becomes 2 at
                        ' angle pi.
                        ArrayValue(CurrentOp).Angulo = ArrayValue(Pointer).Angulo + PI
                    ElseIf Operation = TypeOperation.OpMod Then
                        ArrayValue(CurrentOp).Modulo = ArrayValue(Pointer).Modulo
                        ArrayValue(CurrentOp).Angulo = 0
                    ElseIf Operation = TypeOperation.OpSqr Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexSqr(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpSinc Then

                        objBin1 = clsBVMath.ComplexPol2Bin(ArrayValue(Pointer))
                        objBin1 = clsBVMath.ComplexSinc(objBin1)
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(objBin1)
                    ElseIf Operation = TypeOperation.OpLog Then
                        objBin1 = clsBVMath.ComplexLog10(ArrayValue(Pointer))
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(objBin1)
                    ElseIf Operation = TypeOperation.OpSinh Then
                        objBin1 = clsBVMath.ComplexPol2Bin(ArrayValue(Pointer))
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(clsBVMath.ComplexSinh(objBin1))
                    ElseIf Operation = TypeOperation.OpCosh Then
                        objBin1 = clsBVMath.ComplexPol2Bin(ArrayValue(Pointer))
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(clsBVMath.ComplexCosh(objBin1))
                    ElseIf Operation = TypeOperation.OpTanh Then
                        objBin1 = clsBVMath.ComplexPol2Bin(ArrayValue(Pointer))
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(clsBVMath.ComplexTanh(objBin1))
                    ElseIf Operation = TypeOperation.OpArctan Then
                        objBin1 = clsBVMath.ComplexPol2Bin(ArrayValue(Pointer))
                        objBin1 = clsBVMath.ComplexArcTan(objBin1)
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(objBin1)
                    ElseIf Operation = TypeOperation.OpArctanh Then
                        objBin1 = clsBVMath.ComplexPol2Bin(ArrayValue(Pointer))
                        objBin1 = clsBVMath.ComplexArcTanh(objBin1)
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(objBin1)
                    ElseIf Operation = TypeOperation.OpEsc Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexEsc(ArrayValue(Pointer))
                    ElseIf Operation = TypeOperation.OpRam Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(clsBVMath.ComplexRamp(ArrayValue(Pointer)))
                    ElseIf Operation = TypeOperation.OpPul Then
                        ArrayValue(CurrentOp) = clsBVMath.ComplexBin2Pol(clsBVMath.ComplexPulse(ArrayValue(Pointer)))
                    ElseIf Operation = TypeOperation.OpReal Then
                        objBin1 = clsBVMath.ComplexPol2Bin(ArrayValue(Pointer))
                        ' The sign goes into the angle: a real part of -3 becomes a modulus of 3
                        ' at angle pi; the imaginary part below is handled the same way.
                        ArrayValue(CurrentOp).Modulo = Abs(objBin1.Real)
                        ArrayValue(CurrentOp).Angulo = If(objBin1.Real < 0, Math.PI, 0)
                    ElseIf Operation = TypeOperation.OpImag Then
                        objBin1 = clsBVMath.ComplexPol2Bin(ArrayValue(Pointer))
                        ArrayValue(CurrentOp).Modulo = Abs(objBin1.Imaginario)
                        ArrayValue(CurrentOp).Angulo = If(objBin1.Imaginario < 0, Math.PI, 0)
                    ElseIf Operation = TypeOperation.OpAng Then
                        ArrayValue(CurrentOp).Modulo = Abs(ArrayValue(Pointer).Angulo)
                    ElseIf Operation = TypeOperation.OpSgn Then
                        ' The sign is taken from the angle and written as a modulus of 1, 0 or -1.
                        If ArrayValue(Pointer).Angulo > 0 Then
                            ArrayValue(CurrentOp).Modulo = 1
                        ElseIf ArrayValue(Pointer).Angulo = 0 Then
                            ArrayValue(CurrentOp).Modulo = 0
                        Else
                            ArrayValue(CurrentOp).Modulo = -1
                        End If
                    End If
                    Pointer = Pointer + 1
                End If
                Pointer = Pointer + 1
                If Pointer > UBound(ArrayEcuation) Then
                    OpCalcResult = TypeOfCalcError.NoError
                    Return 0
                End If
                intTmp = intTmp + 1
            Loop
        Catch ex As Exception
            DoOperation = -1
            OpResult = TypeOfParseError.EUnknownError
        End Try
    End Function

    ''' <summary>
    ''' Writes one function node under intLinkParent for a text that is a single call or a negation.
    ''' A leading - becomes an OpNeg node over the rest of the text. Otherwise the names are tried
    ''' in J order, and the first match outside parentheses gives the node Operation J + 5. The
    ''' node's expression is the text between that ( and the last character, which GetNewSubEcuation
    ''' later splits if needed. For "cos(2*x)", J is 2, so Operation is 7 (OpCos) and the argument
    ''' is "2*x".
    ''' </summary>
    Private Function ExtractFunction(ByVal Str2Eval As String, ByVal intCurrOp As Integer, ByVal intLinkParent As Integer) As String
        Dim strTmp, strTmp2 As String
        Dim OperatorLength As Integer
        Dim caret As Integer
        Dim Parentesis As Boolean
        Dim J As Integer
        J = 1

        'This condition control the problem of "-*"
        If Str2Eval Like "-*" Then
            ' Like "-*" matches any text that starts with a minus; the minus is dropped, and the
            ' node negates whatever the rest evaluates to.
            If ArrayEcuationUBound > UBound(ArrayEcuation) Then ReDim Preserve ArrayEcuation(ArrayEcuationUBound)
            Str2Eval = Microsoft.VisualBasic.Right(Str2Eval, Len(Str2Eval) - 1)
            ArrayEcuation(ArrayEcuationUBound).Expresion = Str2Eval
            ArrayEcuation(ArrayEcuationUBound).ParentLink = intLinkParent
            ArrayEcuation(ArrayEcuationUBound).Operation = TypeOperation.OpNeg
            ArrayEcuation(ArrayEcuationUBound).idLink = ArrayEcuationUBound
            ArrayEcuation(ArrayEcuationUBound).TypeOfString = TypeOfVar.pFunction
            ExtractFunction = Str2Eval
            Exit Function
        End If

#Region "Búsqueda de funciones"
        Do While True
            If J = 1 Then
                strTmp2 = "sin("
            ElseIf J = 2 Then
                strTmp2 = "cos("
            ElseIf J = 3 Then
                ' arctan( is tried before tan(, whose text it contains, so an arctan call is not
                ' read as tan.
                strTmp2 = "arctan("
            ElseIf J = 4 Then
                strTmp2 = "log("
            ElseIf J = 5 Then
                strTmp2 = "ln("
            ElseIf J = 6 Then
                strTmp2 = "sqr("
            ElseIf J = 7 Then
                strTmp2 = "mod("
            ElseIf J = 8 Then
                strTmp2 = "tan("
            ElseIf J = 9 Then
                strTmp2 = "sinh("
            ElseIf J = 10 Then
                strTmp2 = "cosh("
            ElseIf J = 11 Then
                strTmp2 = "tanh("
            ElseIf J = 12 Then
                strTmp2 = "sinc("
            ElseIf J = 13 Then
                strTmp2 = "esc("
            ElseIf J = 14 Then
                strTmp2 = "ram("
            ElseIf J = 15 Then
                strTmp2 = "pul("
            ElseIf J = 16 Then
                strTmp2 = "der("
            ElseIf J = 17 Then
                strTmp2 = "real("
            ElseIf J = 18 Then
                strTmp2 = "imag("
            ElseIf J = 19 Then
                strTmp2 = "ang("
            ElseIf J = 20 Then
                strTmp2 = "sgn("
            Else
                J = 50
                Exit Do
            End If
            OperatorLength = Len(strTmp2)
            Do
                caret = InStr(caret + 1, Str2Eval, strTmp2, CompareMethod.Text)
                If caret > 0 Then Parentesis = VerifieParentesis(Microsoft.VisualBasic.Left(Str2Eval, caret - 1))
                If caret > 0 And Not Parentesis Then
                    If ArrayEcuationUBound > UBound(ArrayEcuation) Then ReDim Preserve ArrayEcuation(ArrayEcuationUBound)

                    ArrayEcuation(ArrayEcuationUBound).ParentLink = intLinkParent
                    ' Assumes the call runs to the end of the text: for "sin(x)" with the match at
                    ' 1 and a length of 4, Mid from 5 for 6 - 1 - 4 = 1 character gives "x".
                    strTmp = Mid(Str2Eval, caret + OperatorLength, Len(Str2Eval) - caret - OperatorLength)
                    ArrayEcuation(ArrayEcuationUBound).Expresion = strTmp
                    ArrayEcuation(ArrayEcuationUBound).Operation = J + 5
                    ArrayEcuation(ArrayEcuationUBound).idLink = ArrayEcuationUBound
                    ArrayEcuation(ArrayEcuationUBound).TypeOfString = TypeOfVar.pFunction
                    ExtractFunction = strTmp
                    Exit Function
                End If
                If caret = 0 Then Exit Do
            Loop
            caret = 0
            J = J + 1
            ' Is function?
            If J > 30 Then
                ExtractFunction = "0"
                Exit Function
            End If
            If blnStop Then
                ExtractFunction = "0"
                Exit Function
            End If
        Loop
#End Region

    End Function
#End Region

#Region "Public Calc Functions"
    ''' <summary>
    ''' Evaluates the parsed formula with the complex and real-part variables both set to xValue and
    ''' the imaginary-part variable set to yValue. It parses first if a reparse is pending, and
    ''' returns zero with EParser when parsing failed. The walk goes from ArrayEcuationUBound down:
    ''' leaves get their values, and when the sibling countdown c2 reaches zero DoOperation folds
    ''' that group into the parent's slot, so TmpVal(0) ends as the result.
    ''' </summary>
    Public Function Calc(ByRef xValue As Single, ByRef yValue As Single) As ComplexBinomical
        Dim BinOut As ComplexBinomical
        Try

            If Me.OpResult = TypeOfParseError.Initialized Then DoParse()
            If Not Me.OpResult = TypeOfParseError.ParseOk Then
                OpCalcResult = TypeOfCalcError.EParser
                Return BinOut
            End If

            Dim i As Short
            Dim j As Short
            Dim TmpVal As ComplexBinomical()
            Dim C As TypeOperation
            Dim c2 As Short

            Dim objPar As Parameters

            ' Starting at the last node means every child group is folded into its parent's slot
            ' before the walk reaches that parent.
            i = ArrayEcuationUBound
            ' A fresh array on every call, so any field not written below starts at zero; a j
            ' constant, for instance, has a Real of 0.
            ReDim TmpVal(i)
            c2 = CountCurrentsOperations(ArrayEcuation(i).idLink)
            ' The root's idLink is -1, not 0, so reaching slot 0 ends the walk; an i of 0 or less
            ' after a fold also ends it.
            Do Until Not ArrayEcuation(i).idLink = i Or blnStop
                'This routine try to find a big precedency in the evaluation
                'that why begin in the superior part


                If ArrayEcuation(i).idSameAs <> 0 Then
                    ' The higher node with the same text was evaluated earlier in this downward
                    ' walk, so its value is reused.
                    TmpVal(i) = TmpVal(ArrayEcuation(i).idSameAs) 'i
                Else
                    'First Constants
                    If Not ArrayEcuation(i).TypeOfString = TypeOfVar.pEcuacion Then
                        ' Here both the complex variable and its real part read xValue as a real
                        ' number, and the imaginary-part variable reads yValue as a real number
                        ' too, not as an imaginary value.
                        If ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableCplx Then
                            TmpVal(i).Real = xValue
                            TmpVal(i).Imaginario = 0
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableRe Then
                            TmpVal(i).Real = xValue
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableIm Then
                            TmpVal(i).Real = yValue
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pConstante Then
                            If ArrayEcuation(i).Expresion = "pi" Then
                                ' pi and e are fixed single-precision approximations in the
                                ' binomial overloads, while Calc(ComplexPolar) uses Math.PI for
                                ' pi.
                                TmpVal(i).Real = 3.141592654
                            ElseIf ArrayEcuation(i).Expresion = "e" Then
                                TmpVal(i).Real = 2.718281829
                            ElseIf ArrayEcuation(i).Expresion = "j" Then
                                TmpVal(i).Imaginario = 1
                            Else
                                ' The text SaveConstant stored, read back in the current culture's
                                ' format.
                                TmpVal(i).Real = CSng(ArrayEcuation(i).Expresion)
                            End If
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pFunction Then
                            ' A function node gets a value of its own when its argument was a
                            ' single name or number that was never split.
                            If IsLeaf(i) Then
                                ' The bare argument text is read as a leaf of its own: a variable
                                ' name, pi, e, j, a parameter name, or else a number. DoOperation
                                ' then applies the function to this slot.
                                If ArrayEcuation(i).Expresion = strVariableCplx Then
                                    TmpVal(i).Real = xValue
                                ElseIf ArrayEcuation(i).Expresion = strVariableRe Then
                                    TmpVal(i).Real = xValue
                                ElseIf ArrayEcuation(i).Expresion = strVariableIm Then
                                    TmpVal(i).Real = yValue
                                ElseIf ArrayEcuation(i).Expresion = "pi" Then
                                    TmpVal(i).Real = 3.141592654
                                ElseIf ArrayEcuation(i).Expresion = "e" Then
                                    TmpVal(i).Real = 2.718281829
                                ElseIf ArrayEcuation(i).Expresion = "j" Then
                                    TmpVal(i).Imaginario = 1
                                ElseIf FindParamPosition(ArrayEcuation(i).Expresion) >= 0 Then
                                    TmpVal(i) = DirectCast(Param(FindParamPosition(ArrayEcuation(i).Expresion)), Parameters).Value.binomical
                                Else
                                    TmpVal(i).Real = CSng(ArrayEcuation(i).Expresion)
                                End If
                            End If
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pParameter Then

                            ' With several parameters of one name the last match wins; no match
                            ' leaves the leaf at zero.
                            For Each objPar In Param
                                If objPar.Name = ArrayEcuation(i).Expresion Then
                                    TmpVal(i) = objPar.Value.binomical
                                End If
                            Next
                        End If
                    End If
                End If


                ' The operation of the node on which the countdown ends, the lowest sibling,
                ' decides how DoOperation folds the whole group.
                C = ArrayEcuation(i).Operation
                c2 = c2 - 1
                If c2 = 0 Then
                    j = DoOperation(TmpVal, C, ArrayEcuation(i).ParentLink, i)
                    ' A fold that failed with an exception is reported as a result with Real -1.
                    If j < 0 Then
                        BinOut.Real = -1
                        Return BinOut
                    End If
                    i = i - 1
                    If i <= 0 Then Exit Do
                    ' Starts a new countdown for the node just below the group that was folded.
                    c2 = CountCurrentsOperations(ArrayEcuation(i).idLink)
                Else
                    i = i - 1
                End If

                If i < 0 Then Exit Do ' Something is wrong
            Loop
            BinOut = TmpVal(0)
            OpCalcResult = TypeOfCalcError.NoError
            If TmpVal(0).Imaginario = 0 Then
                TypeOfFunc = TypeOfFunction.fReal
            Else
                TypeOfFunc = TypeOfFunction.fComplex
            End If
        Catch ex As Exception
            ' Any exception sets CalcResult to EUnknownError and returns BinOut, which is filled
            ' only after the walk, so it is the default zero.
            OpCalcResult = TypeOfCalcError.EUnknownError
        End Try
        Return BinOut
    End Function
    ''' <summary>
    ''' Single-input form: z and x are xValue, and y is 0. Unlike Calc(x, y), a pParameter node
    ''' whose name is no longer in Param throws, which ends as EUnknownError with a zero result.
    ''' </summary>
    Public Function Calc(ByRef xValue As Single) As ComplexBinomical
        Dim BinOut As ComplexBinomical
        Try

            If Me.OpResult = TypeOfParseError.Initialized Then DoParse()
            If Not Me.OpResult = TypeOfParseError.ParseOk Then
                OpCalcResult = TypeOfCalcError.EParser
                Return BinOut
            End If

            Dim i As Integer
            Dim j As Integer
            Dim TmpVal As ComplexBinomical()
            Dim C As TypeOperation
            Dim c2 As Integer

            i = ArrayEcuationUBound
            ReDim TmpVal(i)
            c2 = CountCurrentsOperations(ArrayEcuation(i).idLink)
            Do Until Not ArrayEcuation(i).idLink = i Or blnStop
                'This routine try to find a big precedency in the evaluation
                'that why begin in the superior part


                If ArrayEcuation(i).idSameAs <> 0 Then
                    TmpVal(i) = TmpVal(ArrayEcuation(i).idSameAs) 'i
                Else
                    'First Constants
                    If Not ArrayEcuation(i).TypeOfString = TypeOfVar.pEcuacion Then
                        If ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableCplx Then
                            TmpVal(i).Real = xValue
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableRe Then
                            TmpVal(i).Real = xValue
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableIm Then
                            TmpVal(i).Real = 0
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pConstante Then
                            If ArrayEcuation(i).Expresion = "pi" Then
                                TmpVal(i).Real = 3.141592654
                            ElseIf ArrayEcuation(i).Expresion = "e" Then
                                TmpVal(i).Real = 2.718281829
                            ElseIf ArrayEcuation(i).Expresion = "j" Then
                                TmpVal(i).Imaginario = 1
                            Else
                                TmpVal(i).Real = CSng(ArrayEcuation(i).Expresion)
                            End If
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pFunction Then
                            If IsLeaf(i) Then
                                If ArrayEcuation(i).Expresion = strVariableCplx Then
                                    TmpVal(i).Real = xValue
                                ElseIf ArrayEcuation(i).Expresion = strVariableRe Then
                                    TmpVal(i).Real = xValue
                                ElseIf ArrayEcuation(i).Expresion = strVariableIm Then
                                    TmpVal(i).Real = 0
                                ElseIf ArrayEcuation(i).Expresion = "pi" Then
                                    TmpVal(i).Real = 3.141592654
                                ElseIf ArrayEcuation(i).Expresion = "e" Then
                                    TmpVal(i).Real = 2.718281829
                                ElseIf ArrayEcuation(i).Expresion = "j" Then
                                    TmpVal(i).Imaginario = 1
                                ElseIf FindParamPosition(ArrayEcuation(i).Expresion) >= 0 Then
                                    TmpVal(i) = DirectCast(Param(FindParamPosition(ArrayEcuation(i).Expresion)), Parameters).Value.binomical
                                Else
                                    TmpVal(i).Real = CSng(ArrayEcuation(i).Expresion)
                                End If
                            End If
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pParameter Then
                            j = FindParamPosition(ArrayEcuation(i).Expresion)
                            If j >= 0 Then
                                TmpVal(i) = Param(j).Value.binomical
                            Else
                                'Not found?
                                Throw New Exception("Error in Parse Parameters")
                            End If
                        End If
                    End If
                End If


                C = ArrayEcuation(i).Operation
                c2 = c2 - 1
                If c2 = 0 Then
                    j = DoOperation(TmpVal, C, ArrayEcuation(i).ParentLink, i)
                    If j < 0 Then
                        BinOut.Real = -1
                        Return BinOut
                    End If
                    i = i - 1
                    If i <= 0 Then Exit Do
                    c2 = CountCurrentsOperations(ArrayEcuation(i).idLink)
                Else
                    i = i - 1
                End If

                If i < 0 Then Exit Do ' Something is wrong
            Loop
            BinOut = TmpVal(0)
            OpCalcResult = TypeOfCalcError.NoError
            If TmpVal(0).Imaginario = 0 Then
                TypeOfFunc = TypeOfFunction.fReal
            Else
                TypeOfFunc = TypeOfFunction.fComplex
            End If
        Catch ex As Exception
            OpCalcResult = TypeOfCalcError.EUnknownError
        End Try
        Return BinOut
    End Function
    ''' <summary>
    ''' Polar form of the evaluation, with the same downward walk through the polar DoOperation. z
    ''' is Svalue itself, and x is Svalue's real part stored as a modulus at angle 0, which may be
    ''' negative. y is the imaginary part as a modulus at angle pi / 2. For an Svalue of modulus 2
    ''' at angle pi / 3, x is 1 and y is about 1.732 at pi / 2. A failed fold returns the zero
    ''' default.
    ''' </summary>
    Public Function Calc(ByVal Svalue As ComplexPolar) As ComplexPolar
        Dim PolOut As ComplexPolar
        Try

            If Me.OpResult = TypeOfParseError.Initialized Then DoParse()
            If Not Me.ParseResult = TypeOfParseError.ParseOk Then
                OpCalcResult = TypeOfCalcError.EParser
                Return PolOut
            End If
            Dim i As Integer
            Dim j As Integer
            Dim TmpVal As ComplexPolar()
            Dim C As TypeOperation
            Dim c2 As Integer

            i = ArrayEcuationUBound
            ReDim TmpVal(i)
            c2 = CountCurrentsOperations(ArrayEcuation(i).idLink)

            Do Until Not ArrayEcuation(i).idLink = i Or blnStop
                'This routine try to find a big precedency in the evaluation
                'that why begin in the superior part
                If ArrayEcuation(i).idSameAs <> 0 Then
                    TmpVal(i) = TmpVal(ArrayEcuation(i).idSameAs) 'i
                Else
                    'ELSE OF If ArrayEcuation(i).idSameAs <> 0 Then
                    'First Constants
                    If Not ArrayEcuation(i).TypeOfString = TypeOfVar.pEcuacion Then
                        If ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableCplx Then
                            TmpVal(i) = Svalue
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableRe Then
                            TmpVal(i).Modulo = Svalue.Modulo * Cos(Svalue.Angulo)
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableIm Then
                            TmpVal(i).Modulo = Svalue.Modulo * Sin(Svalue.Angulo)
                            TmpVal(i).Angulo = PI / 2
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pConstante Then
                            If ArrayEcuation(i).Expresion = "pi" Then
                                TmpVal(i).Modulo = PI
                                TmpVal(i).Angulo = 0
                            ElseIf ArrayEcuation(i).Expresion = "e" Then
                                TmpVal(i).Modulo = 2.718281829
                                TmpVal(i).Angulo = 0
                            ElseIf ArrayEcuation(i).Expresion = "j" Then
                                TmpVal(i).Modulo = 1
                                TmpVal(i).Angulo = PI / 2
                            Else
                                ' Expresion is text, so comparing it with 0 converts it to a
                                ' number. A negative number becomes its absolute value at angle
                                ' pi: -3 is stored as 3 at pi.
                                If ArrayEcuation(i).Expresion >= 0 Then
                                    TmpVal(i).Modulo = ArrayEcuation(i).Expresion
                                    TmpVal(i).Angulo = 0
                                Else
                                    TmpVal(i).Modulo = Math.Abs(CSng(ArrayEcuation(i).Expresion))
                                    TmpVal(i).Angulo = PI
                                End If
                            End If
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pParameter Then
                            Dim objParam As Parameters
                            For Each objParam In Param
                                If objParam.Name = ArrayEcuation(i).Expresion Then
                                    TmpVal(i) = objParam.Value.polar
                                End If
                            Next
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pFunction Then
                            If IsLeaf(i) Then
                                If ArrayEcuation(i).Expresion = strVariableCplx Then
                                    TmpVal(i) = Svalue
                                ElseIf ArrayEcuation(i).Expresion = strVariableRe Then
                                    TmpVal(i).Modulo = Svalue.Modulo * Cos(Svalue.Angulo)
                                ElseIf ArrayEcuation(i).Expresion = strVariableIm Then
                                    TmpVal(i).Modulo = Svalue.Modulo * Sin(Svalue.Angulo)
                                    TmpVal(i).Angulo = PI / 2
                                ElseIf ArrayEcuation(i).Expresion = "pi" Then
                                    TmpVal(i).Modulo = PI
                                ElseIf ArrayEcuation(i).Expresion = "e" Then
                                    TmpVal(i).Modulo = 2.718281829
                                ElseIf ArrayEcuation(i).Expresion = "j" Then
                                    TmpVal(i).Modulo = 1
                                    TmpVal(i).Angulo = PI / 2
                                ElseIf FindParamPosition(ArrayEcuation(i).Expresion) >= 0 Then
                                    TmpVal(i) = DirectCast(Param(FindParamPosition(ArrayEcuation(i).Expresion)), Parameters).Value.polar
                                Else
                                    If ArrayEcuation(i).Expresion >= 0 Then
                                        TmpVal(i).Modulo = ArrayEcuation(i).Expresion
                                        TmpVal(i).Angulo = 0
                                    Else
                                        TmpVal(i).Modulo = Math.Abs(CSng(ArrayEcuation(i).Expresion))
                                        TmpVal(i).Angulo = PI
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                C = ArrayEcuation(i).Operation
                c2 = c2 - 1
                If c2 = 0 Then
                    j = DoOperation(TmpVal, C, ArrayEcuation(i).ParentLink, i)
                    If j < 0 Then Return PolOut
                    i = i - 1
                    If i <= 0 Then Exit Do
                    c2 = CountCurrentsOperations(ArrayEcuation(i).idLink)
                Else
                    i = i - 1
                End If
                If i < 0 Then Exit Do
            Loop
            PolOut = TmpVal(0)
            OpCalcResult = TypeOfCalcError.NoError
            ' Any nonzero angle, including pi for a negative real number, marks the result
            ' fComplex; an angle of 0 leaves TypeOfFunc unchanged.
            If TmpVal(0).Angulo Then TypeOfFunc = TypeOfFunction.fComplex
        Catch ex As Exception
            OpCalcResult = TypeOfCalcError.EUnknownError
        End Try
        Return PolOut
    End Function
    ''' <summary>
    ''' Complex-input form. z is Svalue, x is its real part, and y is its imaginary part kept on the
    ''' imaginary axis, so for 3 + 4j the x leaf is 3 and the y leaf is 4j. A pending parse that
    ''' fails sets both OpResult and OpCalcResult to EParser and returns zero.
    ''' </summary>
    Public Function Calc(ByVal Svalue As ComplexBinomical) As ComplexBinomical
        Dim BinOut As ComplexBinomical
        Try

            If Me.OpResult = TypeOfParseError.Initialized Then
                If Me.DoParse() = TypeOfFunction.fError Then
                    OpResult = TypeOfParseError.EParser
                    OpCalcResult = TypeOfCalcError.EParser
                    Return BinOut
                End If
            End If
            If Not Me.OpResult = TypeOfParseError.ParseOk Then
                OpCalcResult = TypeOfCalcError.EParser
                Return BinOut
            End If


            Dim i As Integer
            Dim j As Integer
            Dim TmpVal As ComplexBinomical()
            Dim C As TypeOperation
            Dim c2 As Integer

            i = ArrayEcuationUBound
            ReDim TmpVal(i)
            c2 = CountCurrentsOperations(ArrayEcuation(i).idLink)
            Do Until Not ArrayEcuation(i).idLink = i Or blnStop
                'This routine try to find a big precedency in the evaluation
                'that why begin in the superior part
                If ArrayEcuation(i).idSameAs <> 0 Then
                    TmpVal(i) = TmpVal(ArrayEcuation(i).idSameAs)
                Else
                    'First Constants
                    If Not ArrayEcuation(i).TypeOfString = TypeOfVar.pEcuacion Then
                        If ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableCplx Then
                            TmpVal(i) = Svalue
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableRe Then
                            TmpVal(i).Real = Svalue.Real
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pVariableIm Then
                            TmpVal(i).Imaginario = Svalue.Imaginario
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pConstante Then
                            If ArrayEcuation(i).Expresion = "pi" Then
                                TmpVal(i).Real = 3.141592654
                                TmpVal(i).Imaginario = 0
                            ElseIf ArrayEcuation(i).Expresion = "e" Then
                                TmpVal(i).Real = 2.718281829
                                TmpVal(i).Imaginario = 0
                            ElseIf ArrayEcuation(i).Expresion = "j" Then
                                TmpVal(i).Real = 0
                                TmpVal(i).Imaginario = 1
                            Else
                                TmpVal(i).Real = CSng(ArrayEcuation(i).Expresion)
                                TmpVal(i).Imaginario = 0
                            End If
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pParameter Then
                            Dim objParam As Parameters
                            For Each objParam In Param
                                If objParam.Name = ArrayEcuation(i).Expresion Then
                                    TmpVal(i) = objParam.Value.binomical
                                End If
                            Next
                        ElseIf ArrayEcuation(i).TypeOfString = TypeOfVar.pFunction Then
                            If IsLeaf(i) Then
                                If ArrayEcuation(i).Expresion = strVariableCplx Then
                                    TmpVal(i) = Svalue
                                ElseIf ArrayEcuation(i).Expresion = strVariableRe Then
                                    TmpVal(i).Real = Svalue.Real
                                ElseIf ArrayEcuation(i).Expresion = strVariableIm Then
                                    TmpVal(i).Imaginario = Svalue.Imaginario
                                ElseIf ArrayEcuation(i).Expresion = "pi" Then
                                    TmpVal(i).Real = 3.141592654
                                ElseIf ArrayEcuation(i).Expresion = "e" Then
                                    TmpVal(i).Real = 2.718281829
                                ElseIf ArrayEcuation(i).Expresion = "j" Then
                                    TmpVal(i).Real = 0
                                    TmpVal(i).Imaginario = 1
                                ElseIf FindParamPosition(ArrayEcuation(i).Expresion) >= 0 Then
                                    TmpVal(i) = DirectCast(Param(FindParamPosition(ArrayEcuation(i).Expresion)), Parameters).Value.binomical
                                Else
                                    TmpVal(i).Real = CSng(ArrayEcuation(i).Expresion)
                                    TmpVal(i).Imaginario = 0
                                End If
                            End If
                        End If
                    End If
                End If


                C = ArrayEcuation(i).Operation
                c2 = c2 - 1
                If c2 = 0 Then
                    j = DoOperation(TmpVal, C, ArrayEcuation(i).ParentLink, i)
                    If j < 0 Then Return BinOut
                    i = i - 1
                    If i <= 0 Then Exit Do
                    c2 = CountCurrentsOperations(ArrayEcuation(i).idLink)
                Else
                    i = i - 1
                End If
                If i < 0 Then Exit Do

            Loop
            BinOut = TmpVal(0)
            OpCalcResult = TypeOfCalcError.NoError
            ' A Single converts to True when nonzero, so only a result with an imaginary part sets
            ' fComplex.
            If TmpVal(0).Imaginario Then TypeOfFunc = TypeOfFunction.fComplex
        Catch ex As Exception
            OpCalcResult = TypeOfCalcError.EUnknownError
        End Try
        Return BinOut
    End Function
#End Region

#Region "Parse Methods"
    ''' <summary>
    ''' Parses if a reparse is pending, and otherwise reports the earlier outcome; the throw needs
    ''' NoInitialized, which this class sets only at the start of each constructor.
    ''' </summary>
    Public Function Parse() As TypeOfFunction
        If OpResult = TypeOfParseError.NoInitialized Then
            Parse = TypeOfFunction.fError
            Throw New Exception("Must specify a valid String")
        ElseIf OpResult = TypeOfParseError.Initialized Then
            Parse = DoParse()
        Else
            ' Already parsed: the kind of function found, or fError for a formula that failed.
            Parse = If(OpResult = TypeOfParseError.ParseOk, TypeOfFunc, TypeOfFunction.fError)
        End If

    End Function
    ''' <summary>
    ''' Assigns the text and parses it if that made a reparse pending; an unchanged text falls back
    ''' to Parse() and returns the earlier outcome. An empty text replacing a nonempty one throws
    ''' from the setter.
    ''' </summary>
    Public Function Parse(ByVal StringToParse As String) As TypeOfFunction
        strToParse = StringToParse
        If OpResult = TypeOfParseError.Initialized Then Return DoParse()
        Return Parse()
    End Function
    ''' <summary>
    ''' Applies the names and text through Reset and parses only when a reparse is pending;
    ''' otherwise nothing is parsed and the result is fNone, the enum's default.
    ''' </summary>
    Public Function Parse(ByVal StringToParse As String, _
                ByVal NameVarCplx As String, ByVal NameVarRe As String _
                , ByVal NameVarIm As String) As TypeOfFunction
        Reset(StringToParse, NameVarCplx, NameVarRe, NameVarIm)
        If OpResult = TypeOfParseError.Initialized Then
            Parse = DoParse()
        End If
    End Function
    ''' <summary>
    ''' Builds the node array from str2Parse. After the empty-text and parenthesis checks, it resets
    ''' the array to the root node, normalizes decimal marks and removes spaces. Then it loops:
    ''' FindMoreSignificantOperator picks how to split the current text, and a helper appends the
    ''' pieces under the parent i. GetNewSubEcuation then moves the cursor caret to the next node
    ''' that still needs splitting, which becomes the new i. An empty text from the cursor means
    ''' every node is resolved, so ParseOk is set and the largest TypeOfFunction any split reported
    ''' is returned.
    ''' </summary>
    Private Function DoParse() As TypeOfFunction
        ' Any time when is changed the String must be reevaluated
        Dim strTmp As String 'Store the strings from the ecuation (VarEcuation)
        Dim strTmp2 As String
        Dim intTmp As Integer 'Data to superate
        Dim intTmp2 As Integer
        Dim enuTypeofLink As TypeOperation
        Dim i As Integer
        Dim caret As Integer
        Dim enuTypeOfCurrExp As TypeOfVar
        Dim enuTemp As TypeOfFunction
        Dim TmpStr As String

        If str2Parse = "" Then
            OpResult = TypeOfParseError.ENoString
            DoParse = TypeOfFunction.fError
            Exit Function
        End If
        strTmp = str2Parse
        ' A faulty formula keeps the error code that VerifieParentesis wrote into OpResult.
        If VerifieParentesis(strTmp) Then
            DoParse = TypeOfFunction.fError
            Exit Function
        End If
        ' caret is the cursor into the nodes and i is the parent of the next pieces; both start at
        ' the root.
        caret = 1
        i = 0
        enuTemp = TypeOfFunction.fReal

        'Now all the ecuation is in only one variable
        ArrayEcuationUBound = 1
        DoParse = TypeOfFunction.fReal
        ' The root in slot 0 keeps the whole text and an idLink of -1, so Calc stops there; slot 1
        ' is the first free one.
        ReDim ArrayEcuation(0)
        ArrayEcuation(0).Expresion = str2Parse
        ArrayEcuation(0).ParentLink = -1
        ArrayEcuation(0).TypeOfString = TypeOfVar.pNone
        ArrayEcuation(0).idSameAs = 0
        ArrayEcuation(0).idLink = -1

        'First Replace comas for dots
        strTmp = ReplaceComas(strTmp)
        strTmp = ExtractSpaces(strTmp)

        'if exist  the "+" sign at the first position, then remove it
        Do While Not blnStop
            ' A leading + changes nothing and is dropped; a leading - is kept for ExtractFunction
            ' to turn into OpNeg.
            strTmp2 = Microsoft.VisualBasic.Left(strTmp, 1)
            If strTmp2 = "+" Then strTmp = Mid(strTmp, 2, Len(strTmp))
            strTmp2 = FindMoreSignificantOperator(strTmp)
            If strTmp2 = "+" Or strTmp2 = "-" Then
                'look the summated operators
                intTmp = (GetTerms(strTmp, i))
                ' TypeOfFunction values are ranked, so keeping the larger one holds on to
                ' f2Variables once any sum has reported it.
                If intTmp > enuTemp Then enuTemp = intTmp
                strTmp = GetNewSubEcuation(caret) 'Now only need add and substract
                If strTmp = "" Then
                    OpResult = TypeOfParseError.ParseOk
                    DoParse = enuTemp
                    Exit Function
                End If
                ' The next free slot lies past the terms just written, and the node the cursor
                ' stopped on becomes the parent of the next pieces.
                ArrayEcuationUBound = ArrayEcuationUBound + 1
                i = ArrayEcuation(caret - 1).idLink
                ' The new text is classified again and falls through to the checks below in this
                ' same pass; a sum inside it goes round the loop again through the last Else.
                strTmp2 = FindMoreSignificantOperator(strTmp)
            End If
            ' With no top-level operator the first character decides: (, - or the start of a name
            ' or number.
            If strTmp2 = "0" Then strTmp2 = Microsoft.VisualBasic.Left(strTmp, 1)
            If strTmp2 = "*" Or strTmp2 = "/" Then
                'Now there are factors
                intTmp = (GetFactors(strTmp, i))
                If intTmp > enuTemp Then enuTemp = intTmp
                strTmp = GetNewSubEcuation(caret) 'Now only need add and substract
                If strTmp = "" Then
                    DoParse = enuTemp
                    OpResult = TypeOfParseError.ParseOk
                    Exit Function
                End If
                ArrayEcuationUBound = ArrayEcuationUBound + 1
                i = ArrayEcuation(caret - 1).idLink
            ElseIf Microsoft.VisualBasic.Left(strTmp, 1) = "-" Then
                '-sin() Si encuentra signo - mira a ver que es, si es funcion, etc.
                strTmp = ExtractFunction(strTmp, caret, i)
                If strTmp = "0" Then
                    DoParse = TypeOfFunction.fError
                    Debugger.Break()
                    OpResult = TypeOfParseError.EParser
                    Exit Function
                End If
                strTmp = GetNewSubEcuation(caret)
                If strTmp = "" Then
                    DoParse = enuTemp
                    OpResult = TypeOfParseError.ParseOk
                    Exit Function
                End If
                ArrayEcuationUBound = ArrayEcuationUBound + 1
                i = ArrayEcuation(caret - 1).idLink
            ElseIf strTmp2 = "Func" Then
                strTmp = ExtractFunction(strTmp, caret, i)
                If strTmp = "0" Then
                    DoParse = TypeOfFunction.fError
                    Debugger.Break()
                    OpResult = TypeOfParseError.EParser
                    Exit Function
                End If
                strTmp = GetNewSubEcuation(caret)
                If strTmp = "" Then
                    DoParse = enuTemp
                    OpResult = TypeOfParseError.ParseOk
                    Exit Function
                End If
                ArrayEcuationUBound = ArrayEcuationUBound + 1
                i = ArrayEcuation(caret - 1).idLink
            ElseIf strTmp2 = "(" Then
                'Extract from the original Ecuation a SubEcuation between parentesis
                'and extract another term 
                TmpStr = ExtractParentesis(strTmp)

                ' No node is made for a wrapping pair of parentheses; its inside is parsed under
                ' the same parent.
                If Not TmpStr = "0" Then
                    strTmp = TmpStr  'Several Parentesis 
                    ' At the top the parent stays the root, whose idLink is -1.
                    If caret > 1 Then i = ArrayEcuation(caret - 1).idLink
                Else
                    Debugger.Break()
                    'Error inside the Parentesis
                    OpResult = TypeOfParseError.EParseParenthesis
                    DoParse = TypeOfFunction.fError
                    Exit Function
                End If
            ElseIf strTmp2 = "^" Then
                If ArrayEcuationUBound > UBound(ArrayEcuation) Then ReDim Preserve ArrayEcuation(ArrayEcuationUBound)
                ' The base is the text before the first ^ and becomes an OpExp node, and the
                ' exponent becomes the next OpExp node, so DoOperation raises the base to it. For
                ' "x^2", node 1 holds x and node 2 holds the constant 2.
                intTmp = InStr(1, strTmp, strTmp2, CompareMethod.Text)
                With ArrayEcuation(ArrayEcuationUBound)
                    .Expresion = Microsoft.VisualBasic.Left(strTmp, intTmp - 1)
                    .idLink = ArrayEcuationUBound
                    .Operation = TypeOperation.OpExp
                    .ParentLink = i
                    .TypeOfString = NoSNoVal(.Expresion)
                    If .TypeOfString = TypeOfVar.pVariableIm Then
                        If 2 > enuTemp Then
                            enuTemp = TypeOfFunction.f2Variables
                        End If
                    End If
                    ' Drops the base and the ^: for "x^2", Right takes 3 - 1 - 1 = 1 character,
                    ' "2".
                    strTmp = Microsoft.VisualBasic.Right(strTmp, Len(strTmp) - Len(.Expresion) - 1)
                    ArrayEcuationUBound = ArrayEcuationUBound + 1
                    enuTypeOfCurrExp = NoSNoVal(strTmp)
                    If enuTypeOfCurrExp = TypeOfVar.pConstante Then
                        SaveConstant(strTmp, i, TypeOperation.OpExp)
                    ElseIf intTmp2 = 1 Then
                        TmpStr = Mid(strTmp, 2, 1)
                        If TmpStr = "" Then TmpStr = strTmp2
                        SaveVariable(strTmp, i, TypeOperation.OpExp)
                    ElseIf enuTypeOfCurrExp = TypeOfVar.pVariableIm Then
                        Debugger.Break()
                        TmpStr = Mid(strTmp, 2, 1)
                        If TmpStr = "" Then TmpStr = strTmp2
                        If 2 > enuTemp Then
                            enuTemp = TypeOfFunction.fReal
                        End If
                        SaveVariable(strTmp, i, TypeOperation.OpExp)
                    ElseIf enuTypeOfCurrExp = TypeOfVar.pBetweenParentesis Then
                        If (ArrayEcuationUBound > UBound(ArrayEcuation)) Then _
                        ReDim Preserve ArrayEcuation(ArrayEcuationUBound)
                        ArrayEcuation(ArrayEcuationUBound).TypeOfString = intTmp
                        ' An exponent in parentheses is stored without them. It is typed constant
                        ' if its inside is a number and pEcuacion otherwise, so the cursor splits
                        ' it later.
                        TmpStr = ExtractParentesis(strTmp)
                        If (Not TmpStr = "0") Then
                            enuTypeOfCurrExp = NoSNoVal(TmpStr)
                            ArrayEcuation(ArrayEcuationUBound).Expresion = (TmpStr)
                        Else
                            ArrayEcuation(ArrayEcuationUBound).Expresion = (strTmp)
                        End If
                        ArrayEcuation(ArrayEcuationUBound).idLink = ArrayEcuationUBound
                        ArrayEcuation(ArrayEcuationUBound).ParentLink = i
                        ArrayEcuation(ArrayEcuationUBound).Operation = TypeOperation.OpExp
                        If enuTypeOfCurrExp = TypeOfVar.pConstante Then
                            ArrayEcuation(ArrayEcuationUBound).TypeOfString = TypeOfVar.pConstante
                        Else
                            ArrayEcuation(ArrayEcuationUBound).TypeOfString = TypeOfVar.pEcuacion
                        End If
                    Else
                        If (ArrayEcuationUBound > UBound(ArrayEcuation)) Then _
                        ReDim Preserve ArrayEcuation(ArrayEcuationUBound)
                        ArrayEcuation(ArrayEcuationUBound).Expresion = strTmp
                        ArrayEcuation(ArrayEcuationUBound).idLink = ArrayEcuationUBound
                        ArrayEcuation(ArrayEcuationUBound).ParentLink = i
                        ArrayEcuation(ArrayEcuationUBound).Operation = TypeOperation.OpExp
                        ArrayEcuation(ArrayEcuationUBound).TypeOfString = enuTypeOfCurrExp
                    End If
                    strTmp = GetNewSubEcuation(caret)
                End With
                If strTmp = "" Then
                    OpResult = TypeOfParseError.ParseOk
                    DoParse = enuTemp
                    Exit Function
                End If
                ArrayEcuationUBound = ArrayEcuationUBound + 1
                i = ArrayEcuation(caret - 1).idLink

                'If there are z or x (or other variable), I find discover the signal
                'By this is necessary a loop
                'Try to discover if the sign is a sum or substract
            ElseIf (strTmp2 = strVariableCplx And Len(strTmp) > 1) _
            Or (strTmp2 = strVariableRe And Len(strTmp) > 1) _
            Or (strTmp2 = strVariableIm And Len(strTmp) > 1) Then
                ' VariableCmplx
                ' A name that runs on past the variable, as "z2", is no term this parser reads.
                DoParse = TypeOfFunction.fError
                OpResult = TypeOfParseError.EParser
                Exit Function
                TmpStr = Mid(strTmp, 2, 1)
                If TmpStr = "" Then TmpStr = CStr(ArrayEcuation(caret - 1).Operation)
                SaveVariable(strTmp, i, CInt(TmpStr))
            ElseIf Not Val(Replace(strTmp, ",", ".")) = 0 Then
                'If it is a constant
                enuTypeOfCurrExp = NoSNoVal(strTmp)
                ' Reached for a text whose Val is nonzero, such as a lone "3"; a text that reads
                ' as zero goes on to the later checks. A slot that already exists may hold an
                ' operation written earlier, which is reused; a slot beyond the array gets OpPlus.
                If ArrayEcuationUBound <= UBound(ArrayEcuation) Then
                    enuTypeofLink = ArrayEcuation(ArrayEcuationUBound).Operation
                ElseIf enuTypeOfCurrExp = TypeOfVar.pNone Then
                    enuTypeofLink = TypeOperation.OpPlus
                Else
                    Debugger.Break()
                    enuTypeofLink = TypeOperation.OpPlus
                End If
                ' Only a text NoSNoVal accepts as a constant is stored: "3x" has a nonzero Val but
                ' is typed pEcuacion and ends the parse with EParser.
                If enuTypeOfCurrExp = TypeOfVar.pConstante Then
                    SaveConstant(strTmp, i, enuTypeofLink)
                Else
                    'When there are single sin() function
                    Debugger.Break()
                    DoParse = TypeOfFunction.fError
                    OpResult = TypeOfParseError.EParser
                    Exit Function
                End If
                strTmp = GetNewSubEcuation(caret)
                If strTmp = "" Then
                    DoParse = enuTemp
                    OpResult = TypeOfParseError.ParseOk
                    Exit Function
                End If
                ArrayEcuationUBound = ArrayEcuationUBound + 1
                i = ArrayEcuation(caret - 1).idLink
            ElseIf (strTmp = strVariableCplx) Or (strTmp = strVariableRe) Or (strTmp = strVariableIm) Then
                'Is variable x, y, z
                If ArrayEcuationUBound <= UBound(ArrayEcuation) Then
                    enuTypeofLink = ArrayEcuation(ArrayEcuationUBound).Operation
                ElseIf enuTypeOfCurrExp = TypeOfVar.pNone Then
                    enuTypeofLink = TypeOperation.OpPlus
                Else
                    Debugger.Break()
                    enuTypeofLink = TypeOperation.OpPlus
                End If
                ' A formula that is only a variable name lands here; variables inside sums or
                ' products are stored by GetTerms or GetFactors and stepped over by the cursor.
                SaveVariable(strTmp, i, enuTypeofLink)
                strTmp = GetNewSubEcuation(caret)
                If strTmp = "" Then
                    OpResult = TypeOfParseError.ParseOk
                    DoParse = enuTemp
                    Exit Function
                End If
                ArrayEcuationUBound = ArrayEcuationUBound + 1
                i = ArrayEcuation(caret - 1).idLink
            ElseIf strTmp = "e" Or strTmp Like "pi" _
            Or strTmp = "j" Or strTmp = "i" Then
                'Is Constant
                If ArrayEcuationUBound > UBound(ArrayEcuation) Then _
                ReDim Preserve ArrayEcuation(ArrayEcuationUBound)
                ' i is stored as j, the imaginary-unit name that Calc expands.
                If strTmp = "e" Then
                    ArrayEcuation(ArrayEcuationUBound).Expresion = ("e")
                ElseIf strTmp Like "pi" Then
                    ArrayEcuation(ArrayEcuationUBound).Expresion = ("pi")
                ElseIf strTmp = "j" Or strTmp = "i" Then
                    ArrayEcuation(ArrayEcuationUBound).Expresion = ("j")
                Else
                    OpResult = TypeOfParseError.EUnknownVariable
                    DoParse = TypeOfFunction.fError
                    Exit Function
                End If
                ArrayEcuation(ArrayEcuationUBound).idLink = ArrayEcuationUBound
                ArrayEcuation(ArrayEcuationUBound).Operation = TypeOperation.OpPlus
                ArrayEcuation(ArrayEcuationUBound).ParentLink = i
                ArrayEcuation(ArrayEcuationUBound).TypeOfString = TypeOfVar.pConstante
                strTmp = GetNewSubEcuation(caret)
                If strTmp = "" Then
                    OpResult = TypeOfParseError.ParseOk
                    DoParse = enuTemp
                    Exit Function
                End If
            ElseIf FindParamPosition(strTmp2) >= 0 Then
                ' A lone parameter is added to the root, as a lone e, pi or j is.
                SaveParam(strTmp2, i, TypeOperation.OpPlus)
                ' strTmp2 holds the first character of the text here, so that character is what
                ' must name a parameter.
                strTmp = GetNewSubEcuation(caret)
                If strTmp = "" Then
                    OpResult = TypeOfParseError.ParseOk
                    DoParse = enuTemp
                    Exit Function
                End If
            Else
                ' A + or - here is a sum the cursor returned in this pass; it is not an error and
                ' is split on the next pass.
                If Not (strTmp2 = "+" Or strTmp2 = "-") Then
                    DoParse = TypeOfFunction.fError
                    OpResult = TypeOfParseError.EParser
                    Exit Function
                End If
            End If
            ' Caps the cursor and the node count at 50, so a text the splits cannot shrink ends as
            ' EParser instead of looping.
            If caret > 50 Or ArrayEcuationUBound > 50 Or blnStop Then
                OpResult = TypeOfParseError.EParser
                DoParse = TypeOfFunction.fError
                Exit Function
            End If
            ' If the node the cursor stopped on is already a leaf, the cursor moves past it before
            ' the next pass, since its value needs no split.
            With ArrayEcuation(caret - 1)
                If .TypeOfString = TypeOfVar.pConstante Or .TypeOfString = TypeOfVar.pVariableIm _
                 Or .TypeOfString = TypeOfVar.pVariableCplx Or .TypeOfString = TypeOfVar.pParameter Then
                    'To jump for not calculate the $stant (the value was save in the Operation
                    'In the operation save next variable operation
                    strTmp = GetNewSubEcuation(caret)
                    If strTmp = "" Then
                        OpResult = TypeOfParseError.ParseOk
                        DoParse = enuTemp
                        Exit Function
                    Else
                        i = ArrayEcuation(caret - 1).idLink
                    End If
                End If
            End With
        Loop
        DoParse = enuTemp

    End Function
    ''' <summary>
    ''' True when no node has node i as its parent, that is when its text was never split.
    ''' </summary>
    Private Function IsLeaf(ByVal i As Integer) As Boolean
        ' Only higher indexes are checked, because the parser writes a node's children after it.
        ' Calc uses this to tell a function node with a bare argument, which it evaluates itself,
        ' from one whose value comes from its child nodes.
        Dim j As Integer
        For j = i + 1 To ArrayEcuationUBound
            If ArrayEcuation(j).ParentLink = i Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Linear search by exact name that returns the first matching position or -1; NoSNoVal, Calc
    ''' and the parameter methods all test for the -1.
    ''' </summary>
    Private Function FindParamPosition(ByVal ParamName As String) As Integer
        Dim i As Integer
        For i = 0 To Param.Count - 1
            If ParamName = DirectCast(Param(i), Parameters).Name Then
                Return i
            End If
        Next
        Return -1
    End Function
#End Region

End Class
