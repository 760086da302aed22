' Numeric up/down control on UpDownBase that keeps a Single between Min and Max, shows it as text
' and steps it by one of six schemes. Button presses reach UpButton or DownButton, which ask
' BVControlsMath for the candidate and assign it to Value; the Value setter clamps or wraps it and
' writes the formatted text. Typed text flows the other way: the TextChanged handler and
' UpdateEditText parse it and assign Value, while BlnTyping and BlnRunning stop the text being
' rewritten under the caret and the setter re-entering itself. Range and step settings are strings
' parsed the same way, and parse failures set Result.
<System.ComponentModel.DefaultPropertyAttribute("Value")> _
Partial Public Class BVUpDwnHeredado
    Inherits System.Windows.Forms.UpDownBase

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitObjects()
    End Sub

#End Region

    Protected objStrMath As New BraleBex.BraleBex
    Protected objControlMath As New BVControlsMath

    ''' <summary>
    ''' Min and Max must be set before Value, because the setter clamps against them; with both
    ''' still 0 the starting 10 would be stored as 0. Assigning Value here also fills Text.
    ''' </summary>
    Public Sub InitObjects()
        objControlMath = New BVControlsMath
        objStrMath = New BraleBex.BraleBex
        Min = 0
        Max = 100
        IntIncrement = 1
        Value = 10
        intStepType = TypeOfIncrement.Linear
        Min2SignChange = 0.1
        Cyclic = False
        EnableMessages = False
    End Sub

    Private Min As Single
    Private Max As Single
    Private intValue As Single
    ''' <summary>
    ''' Writing Text raises TextChanged, whose handler assigns Value again; while this is True that
    ''' nested assignment is ignored.
    ''' </summary>
    Private BlnRunning As Boolean
    ''' <summary>
    ''' True only while OnTextChanged runs the TextChanged handlers; the Value setter then leaves
    ''' Text alone.
    ''' </summary>
    Private BlnTyping As Boolean
    Private IntIncrement As Single
    Private Cyclic As Boolean
    ''' <summary>
    ''' Used by the exponential step types as the value reached from 0 and the magnitude below which
    ''' a result becomes 0.
    ''' </summary>
    Private Min2SignChange As Single
    Private intStepType As TypeOfIncrement

    ''' <summary>
    ''' Selects the BVControlsMath routine used by UpButton and DownButton; Linear alone adds or
    ''' subtracts Increment directly.
    ''' </summary>
    Enum TypeOfIncrement As Integer
        Linear = 0
        Exponential = 1
        SameOrder = 2
        LowExponential = 3
        Degrees45 = 4
        PowerOf2 = 5
    End Enum

    <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All), _
     System.ComponentModel.CategoryAttribute("Caracteristicas Numericas"), _
     System.ComponentModel.DescriptionAttribute("Valor numerico del control"), _
     System.ComponentModel.DefaultValueAttribute("10")> Public Property Value() As Single
        Get
            Return intValue
        End Get
        Set(ByVal Value As Single)
            If BlnRunning = False Then
                BlnRunning = True
                ' With Cyclic set, an out-of-range value goes to the opposite end rather than
                ' wrapping by the overshoot: with range 0 to 100, 105 becomes 0 and -3 becomes
                ' 100.
                If Value < Min Then
                    If Cyclic = True Then
                        intValue = Max
                    Else
                        intValue = Min
                    End If
                ElseIf Value > Max Then
                    If Cyclic = True Then
                        intValue = Min
                    Else
                        intValue = Max
                    End If
                Else
                    intValue = Value
                End If
                If Not BlnTyping Then Me.Text = objStrMath.Multiplos(intValue, 5, BraleBex.BraleBex.TypeOfDecimales.TCifrasSignificativas)
                BlnRunning = False
            End If
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute("Gets/sets the type of Increment.")> _
    Public Property StepType() As TypeOfIncrement
        Get
            Return intStepType
        End Get
        Set(ByVal Value As TypeOfIncrement)
            intStepType = Value
        End Set
    End Property

    Public Property MinValToSignChange() As String
        Get
            Return objStrMath.Multiplos(Min2SignChange, 4, BraleBex.BraleBex.TypeOfDecimales.TCifrasSignificativas)
        End Get
        Set(ByVal Value As String)
            ' Only positive values are kept, and when Min is above zero only those not above Min;
            ' others are dropped without a message. With Min 0.5, "0.2" is kept and "1" is
            ' ignored.
            valTmp = objStrMath.DecodeMultiplos(Value)
            If objStrMath.BlnError Then
                Result = UpDwnStates.EParseError
                SendMessage()
            Else
                If valTmp > 0 Then
                    If (Min > 0 And valTmp <= Min) Or Min <= 0 Then
                        Min2SignChange = valTmp
                    End If
                End If
            End If
        End Set
    End Property

    Public Property Minimum() As String
        Get
            Return objStrMath.Multiplos(Min, 2, BraleBex.BraleBex.TypeOfDecimales.TCifrasSignificativas)
        End Get
        Set(ByVal Value As String)
            valTmp = objStrMath.DecodeMultiplos(Value)
            If objStrMath.BlnError Then
                Result = UpDwnStates.EParseError
                SendMessage()
            Else
                ' Keeps Min below Max by pushing Max one Increment above the new minimum: with Max
                ' 100 and Increment 1, a minimum of 150 gives Max 151. The current Value is not
                ' re-clamped until its next assignment.
                If valTmp >= Max Then
                    Max = valTmp + IntIncrement
                End If
                Min = valTmp
                ' A positive Min also caps the sign-change limit, matching the rule in
                ' MinValToSignChange.
                If Min > 0 And Min2SignChange > Min Then
                    Min2SignChange = Min
                End If
            End If
        End Set
    End Property

    Public Property Maximum() As String
        Get
            Return objStrMath.Multiplos(Max, 2, BraleBex.BraleBex.TypeOfDecimales.TCifrasSignificativas)
        End Get
        Set(ByVal Value As String)
            valTmp = objStrMath.DecodeMultiplos(Value)
            If objStrMath.BlnError Then
                Result = UpDwnStates.EParseError
                SendMessage()
            Else
                ' A maximum at or below Min pulls Min one Increment under it, so with Min 0 and
                ' Increment 1, a maximum of -5 gives Min -6.
                If valTmp <= Min Then
                    Min = valTmp - IntIncrement
                End If
                Max = valTmp
            End If
        End Set
    End Property

    Public Property Increment() As String
        Get
            Return objStrMath.Multiplos(IntIncrement, 2, BraleBex.BraleBex.TypeOfDecimales.TCifrasSignificativas)
        End Get
        Set(ByVal Value As String)
            valTmp = objStrMath.DecodeMultiplos(Value)
            If objStrMath.BlnError Then
                Result = UpDwnStates.EParseError
                SendMessage()
            Else
                ' Zero and negative increments are ignored without a message.
                If valTmp > 0 Then
                    IntIncrement = valTmp
                End If
            End If
        End Set
    End Property

    Private valTmp As Single
    Private EnableMessages As Boolean

    ''' <summary>
    ''' With EnableMessages off, a parse error is only recorded in Result.
    ''' </summary>
    Private Sub SendMessage()
        If EnableMessages Then
            MsgBox("Correct and try again")
        End If
    End Sub

    ''' <summary>
    ''' Parses Text with its own decoder and assigns Value, which clamps it and, outside a text
    ''' change, rewrites Text with the formatted value.
    ''' </summary>
    Protected Overrides Sub UpdateEditText()
        Dim dblTmp As Double
        Dim objDecoder As New BraleBex.BraleBex
        dblTmp = objDecoder.DecodeMultiplos((Me.Text))
        If objDecoder.BlnError Then
            Result = UpDwnStates.EParseError
            SendMessage()
        Else
            Value = dblTmp
        End If
    End Sub

    Private Result As UpDwnStates
    Friend Enum UpDwnStates As Integer
        ENonInitialized
        EInitialized
        EError
        EParseError
    End Enum

    ''' <summary>
    ''' Every step type goes through Value, so clamping and Cyclic wrapping apply to all of them. A
    ''' StepType outside the six listed leaves dblTmp at 0.
    ''' </summary>
    Public Overrides Sub DownButton()
        Dim dblTmp As Double
        If intStepType = TypeOfIncrement.Linear Then
            dblTmp = intValue - Me.IntIncrement
        ElseIf intStepType = TypeOfIncrement.Degrees45 Then
            dblTmp = objControlMath.UpDown45Degrees(intValue, False)
        ElseIf intStepType = TypeOfIncrement.Exponential Then
            dblTmp = objControlMath.IncPosToFromNegExp(intValue, False, Min2SignChange)
        ElseIf intStepType = TypeOfIncrement.SameOrder Then
            dblTmp = objControlMath.IncSameOrder(intValue, False, False)
        ElseIf intStepType = TypeOfIncrement.LowExponential Then
            dblTmp = objControlMath.IncPosToFromNegLowExp(intValue, False, Min2SignChange)
        ElseIf intStepType = TypeOfIncrement.PowerOf2 Then
            dblTmp = objControlMath.GetPowerOf2(intValue, False)
        End If
        Me.Value = dblTmp
    End Sub

    ''' <summary>
    ''' With range 0 to 100, a Linear step up from 100 stays at 100, or goes to 0 when Cyclic is
    ''' set.
    ''' </summary>
    Public Overrides Sub UpButton()
        Dim dblTmp As Double
        If intStepType = TypeOfIncrement.Linear Then
            dblTmp = intValue + Me.IntIncrement
        ElseIf intStepType = TypeOfIncrement.Degrees45 Then
            dblTmp = objControlMath.UpDown45Degrees(intValue, True)
        ElseIf intStepType = TypeOfIncrement.Exponential Then
            dblTmp = objControlMath.IncPosToFromNegExp(intValue, True, Min2SignChange)
        ElseIf intStepType = TypeOfIncrement.SameOrder Then
            dblTmp = objControlMath.IncSameOrder(intValue, True, False)
        ElseIf intStepType = TypeOfIncrement.LowExponential Then
            dblTmp = objControlMath.IncPosToFromNegLowExp(intValue, True, Min2SignChange)
        ElseIf intStepType = TypeOfIncrement.PowerOf2 Then
            dblTmp = objControlMath.GetPowerOf2(intValue, True)
        End If
        Me.Value = dblTmp
    End Sub

    ''' <summary>
    ''' Runs on every text change, including each keystroke. Text that cannot be parsed yet leaves
    ''' Value unchanged; parsable text sets Value, clamped, without rewriting the text under the
    ''' caret. Enter or leaving the box shows the clamped value (ValidateEditText).
    ''' </summary>
    Public Sub OnTextChanged1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        Dim sglTmp As Single
        sglTmp = objStrMath.DecodeMultiplos((Text))
        ' With EnableMessages on, every keystroke that leaves unparsable text shows a message box.
        If objStrMath.BlnError Then
            Result = UpDwnStates.EParseError
            SendMessage()
        Else
            Value = sglTmp
        End If
    End Sub

    ''' <summary>
    ''' While the TextChanged handlers run, the values they set do not rewrite the text.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        BlnTyping = True
        MyBase.OnTextChanged(e)
        BlnTyping = False
    End Sub

    ''' <summary>
    ''' Enter, or leaving the box after typing: the text is read again and shows the clamped value.
    ''' </summary>
    Protected Overrides Sub ValidateEditText()
        UserEdit = False
        UpdateEditText()
    End Sub

End Class
