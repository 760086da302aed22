''' <summary>
''' Keeps a list of at most Capacity items, 10 unless set otherwise. Add stores an item only while
''' Count is below Capacity; once full it drops the item at index 0 when DoFixedSize is set, or
''' refuses and returns -1. GetValue takes an item out, and UpdateValue moves an item it finds to
''' the end.
''' </summary>
Public Class BVArrayList
	Inherits System.Collections.ArrayList

	Public DoFixedSize As Boolean

	''' <summary>
	''' A new list holds 10 items, as its callers set, until Capacity is set otherwise.
	''' </summary>
	Public Sub New()

		MyBase.New(10)
	End Sub

	Public Function GetValue(ByVal Index As Integer) As Object
		Dim temp As Object
		temp = Me.Item(Index)
		RemoveAt(Index)
		Return temp
	End Function

	Public Function UpdateValue(ByVal Value As Object) As Boolean
		If Contains(Value) Then
			Remove(Value)
			Add(Value)
			Return True
		End If
		Return False
	End Function

	Public Function UpdateValue(ByVal Value As Object, ByVal AddIfNecesary As Boolean) As Boolean
		If Contains(Value) Then
			Remove(Value) : Add(Value)
			Return True
		Else
			If AddIfNecesary Then Add(Value)
			Return False
		End If
	End Function

    ''' <summary>
    ''' Example: with capacity 10, full and DoFixedSize set, index 0 is dropped and the new item
    ''' lands at index 9.
    ''' </summary>
    Public Overrides Function [Add](ByVal Value As Object) As Int32
		If Count < Capacity Then Return MyBase.Add(Value)
		If DoFixedSize Then
			RemoveAt(0)
			Return MyBase.Add(Value)
		Else
			Return -1
		End If

	End Function
End Class
