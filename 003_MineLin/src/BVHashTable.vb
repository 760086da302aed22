''' <summary>
''' Extends Hashtable with take-out and replace calls. GetValue returns the value under a key and
''' removes that key. UpdateValue replaces a present key's value by removing and re-adding it, can
''' add a missing key, and returns True only when the key was already there.
''' </summary>
Public Class BVHashTable
Inherits System.Collections.HashTable

    Public Sub New()
        MyBase.New()
    End Sub
    Public Function GetValue(ByVal key As Object) As Object
        Dim temp As Object
        temp = Me.Item(key)
        Me.Remove(key)
        Return temp
    End Function
    Public Function UpdateValue(ByVal key As Object, ByVal Value As Object) As Boolean
	If Contains(key) Then
		Remove(key)
		Add(key, Value)
		Return True
	End If
	Return False
    End Function

    Public Function UpdateValue(ByVal key As Object, ByVal Value As Object, ByVal AddIfDontFind As Boolean) As Boolean
        If Contains(key) Then
            Remove(key) : Add(key, Value)
            Return True

        Else
            If AddIfDontFind Then Add(key, Value)
            Return False
        End If
    End Function

End Class
