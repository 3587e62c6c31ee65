' Maps integer node key values to integer row key values by wrapping a generic Dictionary, so each
' node key has at most one row key. Entries are added or overwritten through AddOrReplace and read
' back through TryGetRowKeyValue or by enumerating the key/value pairs.
Imports System.Collections
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace ReferenceGeometry
Public Class GeometryNodeToRowMap
	Implements IEnumerable(Of KeyValuePair(Of Integer, Integer))

	Private mWrappedDictionary As System.Collections.Generic.Dictionary(Of Integer, Integer)

	Friend Sub New()
		mWrappedDictionary = New System.Collections.Generic.Dictionary(Of Integer, Integer)
	End Sub

	Friend Sub New(ByVal capacity As Integer)
		mWrappedDictionary = New System.Collections.Generic.Dictionary(Of Integer, Integer)(capacity)
	End Sub

	''' <summary>
	''' Overwrites the row key of an existing node key, where Dictionary.Add would throw on the
	''' duplicate.
	''' </summary>
	Public Sub AddOrReplace(ByVal nodeKeyValue As Integer, ByVal rowKeyValue As Integer)
		If mWrappedDictionary.ContainsKey(nodeKeyValue) Then
			mWrappedDictionary(nodeKeyValue) = rowKeyValue
		Else
			mWrappedDictionary.Add(nodeKeyValue, rowKeyValue)
		End If
	End Sub

	Public Sub Clear()
		mWrappedDictionary.Clear()
	End Sub

	Public Function Remove(ByVal nodeKeyValue As Integer) As Boolean
		Return mWrappedDictionary.Remove(nodeKeyValue)
	End Function

	''' <summary>
	''' Returns False when the node key is absent, and rowKeyValue is then set to 0.
	''' </summary>
	Public Function TryGetRowKeyValue(ByVal nodeKeyValue As Integer, ByRef rowKeyValue As Integer) As Boolean
		Return mWrappedDictionary.TryGetValue(nodeKeyValue, rowKeyValue)
	End Function

	''' <summary>
	''' Presized to the current count; since keys and values are Integers, later changes to either
	''' map never show in the other.
	''' </summary>
	Public Function Clone() As GeometryNodeToRowMap
		Dim result As New GeometryNodeToRowMap(mWrappedDictionary.Count)
		For Each item As KeyValuePair(Of Integer, Integer) In mWrappedDictionary
			result.mWrappedDictionary.Add(item.Key, item.Value)
		Next
		Return result
	End Function

	Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of Integer, Integer)) Implements System.Collections.Generic.IEnumerable(Of System.Collections.Generic.KeyValuePair(Of Integer, Integer)).GetEnumerator
		Return mWrappedDictionary.GetEnumerator
	End Function

	''' <summary>
	''' Non-generic enumeration reuses the generic enumerator.
	''' </summary>
	Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
		Return Me.GetEnumerator
	End Function

End Class
End Namespace
