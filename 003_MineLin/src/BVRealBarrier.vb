' Steps a value across a range in a set number of equal steps, either on an internal
' System.Timers.Timer or on demand. BVRealBarrier moves a Single f from c to d by h = (d - c) /
' intNOfPoints. Each timer Elapsed runs OnTick, which steps forward through StepForward and raises
' Tick. The run type decides what happens at an end: start over, turn back, or stay. Setting
' either end puts the current value back at the start and recomputes the step. BVComplexBarrier
' applies the same scheme to a Complex value moving from Min toward Max.
Option Strict On
Imports System.Timers
Imports System.Math

Public Class BVRealBarrier

	Public Delegate Sub TickEventHandler(ByVal sender As Object)
	Public Event Tick As TickEventHandler

	''' <summary>
	''' Starts stopped with a 100 ms interval; Elapsed runs OnTick on a thread-pool thread, so Tick
	''' handlers run there too.
	''' </summary>
	Protected WithEvents tm As New Timer(100) 'Internal value fired

    ''' <summary>
    ''' c is the start, d the end and f the current value, which is set back to c whenever either
    ''' end changes.
    ''' </summary>
    Protected c, d, f As Single
	Protected intNOfPoints As Int32
	''' <summary>
	''' Step size, recomputed as (d - c) / intNOfPoints by the setters that change the range or the
	''' point count; the defaults 0 to 100 with 100 points give 1.
	''' </summary>
	Protected h As Single
	Protected intFireType As FireTypes
	Protected intBarrierState As BarrierState
	Protected intRunType As BarrierRunTypes
	''' <summary>
	''' Direction flag for go-and-come runs. It starts False and UpdateValues leaves it as is, so a
	''' run that begins at c takes its first step up and flips the flag to True.
	''' </summary>
	Protected blnGo As Boolean
	Protected objMath As New BVMathFunctions

	Public Property StepModule() As Single
		Get
			Return h
		End Get
		Set(ByVal Value As Single)
			If (Value > 0) Then
                Dim temp As Double
                ' With c = 0 and d = 100, a step of 30 gives 3.33, which CInt rounds to 3 points,
                ' so the real step is 33.33 rather than 30.
                temp = (d - c) / Value
                If temp <= Int32.MaxValue Then
                    ' A step longer than the range still leaves one point, end to end.
                    intNOfPoints = Math.Max(CInt(temp), 1)
                    h = (d - c) / intNOfPoints
                Else : Throw New Exception("Too many points, must grow the Step")
                End If
			Else : Throw New Exception("Step can't be negative or zero")
			End If
		End Set
	End Property
	Public Property NumberOfPoints() As Int32
		Get
			Return intNOfPoints
		End Get
		Set(ByVal Value As Int32)
			If (Value > 0) Then
				intNOfPoints = Value
				' Only the step changes; f stays where it is, so a run in progress continues from
				' its current value with the new h.
				h = (d - c) / Value
			Else : Throw New Exception("Number of Points can't be negative or zero")

			End If
		End Set
	End Property
	Public Property FireType() As FireTypes
		Get
			Return intFireType
		End Get
		Set(ByVal Value As FireTypes)
			intFireType = Value
		End Set
	End Property
	Public Property RunType() As BarrierRunTypes
		Get
			Return intRunType
		End Get
		Set(ByVal Value As BarrierRunTypes)
			intRunType = Value
		End Set
	End Property
	Public Property State() As BarrierState
		Get
			Return intBarrierState
		End Get
		Set(ByVal Value As BarrierState)
			intBarrierState = Value
			' Any state other than BRunning stops the timer, but setting BRunning does not start
			' it; startTimer and StepForward do.
			If Value <> BarrierState.BRunning Then tm.Stop()
		End Set
	End Property
	Public Property InitValue() As Single
		Get
			Return c
		End Get
		Set(ByVal Value As Single)
			' Goes through UpdateValues, so f jumps back to the new start and h is recomputed with
			' the same point count.
			c = Value
			UpdateValues()
		End Set
	End Property

	Public Property EndValue() As Single
		Get
			Return d
		End Get
		Set(ByVal Value As Single)
			d = Value
			UpdateValues()
		End Set
	End Property

	Public Property TimeEvent() As Double
		Get
			Return tm.Interval
		End Get
		Set(ByVal Value As Double)
			tm.Interval = Value
		End Set
	End Property

	Public Property CurrentValue() As Single
		Get
			Return f
		End Get
		Set(ByVal Value As Single)
			' Clamps into the range: with 0 to 100, 120 is stored as 100 and -5 as 0.
			If Value <= d Then
				If Value >= c Then
					f = Value
				Else : f = c
				End If
			Else : f = d
			End If
		End Set
	End Property

	Public ReadOnly Property NextValue() As Single
		Get
			' Only looks ahead and leaves f alone. In a go-and-come run, though, CalcNextValue may
			' flip blnGo at an end, so reading this property can change later steps.
			Return CalcNextValue()
		End Get
	End Property

	Public ReadOnly Property PreviousValue() As Single
		Get
			Return f
		End Get
	End Property

	Public Sub New()
		MyBase.New()
		d = 100 : c = 0 : intFireType = FireTypes.FInternal
		intBarrierState = BarrierState.BStopped : intRunType = BarrierRunTypes.BRunToTheEnd
		blnGo = False : f = c : intNOfPoints = 100
		UpdateValues()
	End Sub


	Public Sub startTimer()
		If intFireType = FireTypes.FInternal Then
			intBarrierState = BarrierState.BRunning
			tm.Start()
		Else

		End If

	End Sub


	Public Sub stopTimer()
		tm.Stop()
		intBarrierState = BarrierState.BStopped
	End Sub


	Public Sub OnTick(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles tm.Elapsed
		' The timer is stopped here and restarted inside StepForward, so the next Elapsed comes
		' one full interval after this step rather than on a fixed schedule.
		tm.Stop()

		' CalcNextValue turns a go-and-come run at either end itself, so every tick steps forward.
		StepForward(True)
		RaiseEvent Tick(Me)
	End Sub

	''' <summary>
	''' Moves f one step and returns it. With an internal fire type it also marks the barrier
	''' running and restarts the timer, so a manual step starts timed stepping even from the stopped
	''' state.
	''' </summary>
	Public Function StepForward(ByVal Forward As Boolean) As Single
		tm.Stop()
		'Return value result
		If Forward Then
			f = CalcNextValue()
		Else : f = CalcPreviousValue()
		End If

		Dim temp As Single : temp = f

		If intFireType = FireTypes.FInternal Then
            intBarrierState = BarrierState.BRunning
            tm.Start()
        End If
		Return temp
	End Function

	''' <summary>
	''' Computes the value after f by run type without storing it. With c = 0, d = 100 and h = 25: a
	''' restart run goes 75, 100, 0; go-and-come going up goes 75, 100, 75 and turns; run-to-the-end
	''' stays at 100 once it gets there.
	''' </summary>
	Protected Function CalcNextValue() As Single
		Dim temp As Single
		If intRunType = BarrierRunTypes.BRunAndReStart Then
			If f < d Then  'not the max
				temp = f + h
			Else
				temp = c  'Go to the Init value
			End If
		ElseIf intRunType = BarrierRunTypes.BRunGoAndCome Then
			If blnGo Then  'is forward (Going)
				If f < d Then  'not the max
					temp = f + h
				Else  'reach the max
					temp = f - h
					blnGo = Not blnGo  'reverse the run direction
				End If
			Else  'return back
                                If f > c Then  'not the min
                                        temp = f - h
                                Else  'reach the minimun
                                        temp = f + h
                                        blnGo = Not blnGo
                                End If
			End If
		Else  'BarrierRunTypes.BRunToTheEnd
			If f < d Then  'not the max
				temp = f + h
			Else : temp = d
			End If

		End If

		Return temp
	End Function

	''' <summary>
	''' Mirror of CalcNextValue moving down: a restart run wraps from c to d and run-to-the-end
	''' stops at c. In go-and-come, blnGo True means moving down here, the opposite of its meaning
	''' in CalcNextValue.
	''' </summary>
	Protected Function CalcPreviousValue() As Single
		Dim temp As Single
		'Return value result

		If intRunType = BarrierRunTypes.BRunAndReStart Then
			If f > c Then  'not the min
				temp = f - h
			Else  'Go to the max
				temp = d
			End If
		ElseIf intRunType = BarrierRunTypes.BRunGoAndCome Then
			If blnGo Then  'is backward (Going)
				If f > c Then  'not the min
					temp = f - h
				Else  'reach the min
					temp = f + h
					blnGo = Not blnGo
				End If
			Else  'return back
				If f < d Then  'not the max
					temp = f + h
				Else  'reach the max
					temp = f - h
					blnGo = Not blnGo
				End If
			End If
		ElseIf intRunType = BarrierRunTypes.BRunToTheEnd Then
			If f > c Then  'not the min
				temp = f - h
			Else : temp = c
			End If
		End If

		Return temp
	End Function

	Protected Sub UpdateValues()
		f = c
		h = (d - c) / intNOfPoints
	End Sub

End Class


''' <summary>
''' Steps a Complex value from Min toward Max. intStep carries the angulo of Max - Min and that
''' difference's modulo divided by intNOfPoints, while internalValue holds the current position.
''' </summary>
Public Class BVComplexBarrier
        Inherits BVRealBarrier

        Protected Min, Max, intStep As Complex
	Protected internalValue As Complex


        Public Overloads Property StepModule() As Single
                Get
                        Return intStep.modulo
                End Get
                Set(ByVal Value As Single)
                        If Value > 0 Then

                                Dim Temp1 As Single
                                Dim ModuleMaxMin As Single
                                ModuleMaxMin = objMath.ComplexModule(Max.binomical, Min.binomical)

                                ' With ModuleMaxMin = 100 and a step of 30, 3.33 rounds to 3
                                ' points and the step modulo becomes 33.33; the direction in
                                ' angulo is not touched.
                                Temp1 = ModuleMaxMin / Value
                                If Temp1 <= Int32.MaxValue Then
                                        intNOfPoints = Math.Max(CType(Temp1, Integer), 1)
                                        intStep.modulo = ModuleMaxMin / intNOfPoints
                                Else : Throw New Exception("Too many points, must grow the Step")
                                End If
                        Else : Throw New Exception("Step can't be negative or zero")
                        End If
                End Set
        End Property


        Public Overloads Property NumberOfPoints() As Int32
                Get
                        Return intNOfPoints
                End Get
                Set(ByVal Value As Int32)
                        If Value > 0 Then
                                intNOfPoints = Value
                                intStep.modulo = objMath.ComplexModule(Max.binomical, Min.binomical) / Value
                        Else : Throw New Exception("Number of Points can't be negative or zero")
                        End If
                End Set
        End Property


        Public Overloads Property InitValue() As Complex
                Get
                        Return Min
                End Get
                Set(ByVal Value As Complex)
                        Min = Value : UpdateValues()
                End Set
        End Property


        Public Overloads Property EndValue() As Complex
                Get
                        Return Max
                End Get
                Set(ByVal Value As Complex)
                        Max = Value : UpdateValues()
                End Set
        End Property


        Public Sub New()
            ' The base constructor has already run its own UpdateValues on c, d and f. The lines
            ' below then set the complex defaults: Min (0, 0) to Max (100, 0) in 100 points.
            MyBase.New()
            intFireType = FireTypes.FInternal : intBarrierState = BarrierState.BStopped
                intRunType = BarrierRunTypes.BRunToTheEnd : objMath = New BVMathFunctions
                Max = New Complex(100, 0) : Min = New Complex(0, 0)
                internalValue = New Complex(Min.binomical) : intStep = New Complex
                ' Assigning a new Timer to the WithEvents field tm moves the OnTick handler onto
                ' the new timer.
                intNOfPoints = 100 : UpdateValues() : tm = New Timer(100)
        End Sub

        ''' <summary>
        ''' Shadows the base UpdateValues, so it runs only for calls made through this class; the
        ''' base constructor and base setters still run the base version.
        ''' </summary>
        Protected Shadows Sub UpdateValues()
                Dim temp As New Complex
                temp.binomical = objMath.ComplexSub(Max.binomical, Min.binomical)
                internalValue = Min
                intStep.modulo = temp.modulo / intNOfPoints : intStep.angulo = temp.angulo
        End Sub


        ''' <summary>
        ''' Stores and returns the next position, so unlike the base CalcNextValue it moves the
        ''' barrier itself. It marks the barrier stopped for the step and, for an internal fire
        ''' type, running again with the timer started.
        ''' </summary>
        Public Function CalcNextValue() As Complex
                intBarrierState = BarrierState.BStopped
                Dim temp As New Complex
                ' The ends are found by the distance gone from Min, |Max - Min| at the max; half a
                ' step absorbs the rounding of the sums.
                Dim Gone As Single = objMath.ComplexModule(internalValue.binomical, Min.binomical)
                Dim blnAtMax As Boolean = Gone >= objMath.ComplexModule(Max.binomical, Min.binomical) - intStep.modulo / 2

                ' Example: with ModuleMaxMin 100 and a step modulo of 1, a position 99.6 from Min
                ' counts as at the max, because 99.6 >= 99.5.
                If intRunType = BarrierRunTypes.BRunAndReStart Then
                        If Not blnAtMax Then  'not the max
                                temp.binomical = objMath.ComplexAdd(internalValue, intStep)
                        Else
                                temp = Min  'Go to the Init value
                        End If
                ElseIf intRunType = BarrierRunTypes.BRunGoAndCome Then
                        ' As in BVRealBarrier, blnGo keeps the direction and each end turns it.
                        If blnGo And blnAtMax Or Not blnGo And Gone < intStep.modulo / 2 Then blnGo = Not blnGo
                        ' Starting at Min with blnGo False, Gone is below half a step, so blnGo
                        ' flips to True and the first move adds intStep.
                        If blnGo Then
                                temp.binomical = objMath.ComplexAdd(internalValue, intStep)
                        Else
                                temp.binomical = objMath.ComplexSub(internalValue, intStep)
                        End If
                Else  'BarrierRunTypes.BRunToTheEnd
                        If Not blnAtMax Then  'not the max
                                temp.binomical = objMath.ComplexAdd(internalValue, intStep)
                        Else : temp = Max
                        End If
                End If

                internalValue = temp

                If intFireType = FireTypes.FInternal Then
                        intBarrierState = BarrierState.BRunning
                        tm.Start()
                End If
                Return temp
        End Function


        ''' <summary>
        ''' Unlike CalcNextValue, this judges the ends by comparing the modulo of internalValue with
        ''' that of Min or Max, and it touches neither the state nor the timer.
        ''' </summary>
        Protected Function CalcPreviousValue() As Complex
                Dim temp As New Complex
                'Return value result

                If intRunType = BarrierRunTypes.BRunAndReStart Then
                        If internalValue.modulo > Min.modulo Then  'not the min
                                temp.binomical = objMath.ComplexSub(internalValue, intStep)
                        Else  'Go to the max
                                temp = Max
                        End If
                ElseIf intRunType = BarrierRunTypes.BRunGoAndCome Then
                        ' As in BVRealBarrier, each end turns the run.
                        If blnGo Then  'is backward (Going)
                                If internalValue.modulo > Min.modulo Then  'not the min
                                        temp.binomical = objMath.ComplexSub(internalValue, intStep)
                                Else  'reach the min
                                        temp.binomical = objMath.ComplexAdd(internalValue, intStep)
                                        blnGo = Not blnGo
                                End If
                        Else  'return back
                                If internalValue.modulo < Max.modulo Then  'not the max
                                        temp.binomical = objMath.ComplexAdd(internalValue, intStep)
                                Else  'reach the max
                                        temp.binomical = objMath.ComplexSub(internalValue, intStep)
                                        blnGo = Not blnGo
                                End If
                        End If
                ElseIf intRunType = BarrierRunTypes.BRunToTheEnd Then
                        If internalValue.modulo > Min.modulo Then  'not the min
                                temp.binomical = objMath.ComplexSub(internalValue, intStep)
                        Else : temp = Min
                        End If
                End If

                internalValue = temp
                Return temp
        End Function
End Class
