' Gathers the variable infos of an expression, keeping at most one info per KeyOrName. Infos enter
' only through TryAdd, and Clear empties the collection. Enumeration returns the stored infos
' through the dictionary's Values.
Namespace Query
	Public Class ExpressionVariableInfoCollection
		Implements IEnumerable(Of ExpressionVariableInfo)

#Region "Fields"
		''' <summary>
		''' Keys use the default string comparer, so they are case-sensitive and "Area" and "area"
		''' are stored as separate entries.
		''' </summary>
		Private variableInfos As Dictionary(Of String, ExpressionVariableInfo)
#End Region

#Region "Constructors"
		Friend Sub New()
			Me.variableInfos = New Dictionary(Of String, ExpressionVariableInfo)(1)
		End Sub
#End Region

		Public ReadOnly Property Count As Integer
			Get
				Return variableInfos.Count
			End Get
		End Property

		Default Public ReadOnly Property Item(ByVal name As String) As ExpressionVariableInfo
			Get
				' A name that is absent throws KeyNotFoundException, so check Contains first.
				Return variableInfos(name)
			End Get
		End Property

		Public ReadOnly Property Contains(ByVal name As String) As Boolean
			Get
				Return variableInfos.ContainsKey(name)
			End Get
		End Property

#Region "Methods"
		''' <summary>
		''' The first info for a key wins: a later info with the same KeyOrName but a different unit
		''' or alias returns False and is dropped, although ExpressionVariableInfo.Equals would
		''' treat the two as different.
		''' </summary>
		Friend Function TryAdd(ByVal info As ExpressionVariableInfo) As Boolean
			If variableInfos.ContainsKey(info.KeyOrName) Then _
				Return False

			variableInfos.Add(info.KeyOrName, info)
			Return True
		End Function

		Friend Sub Clear()
			variableInfos.Clear()
		End Sub

#End Region
#Region "Explicit interface implementations"
		Public Function GetEnumerator() As IEnumerator(Of ExpressionVariableInfo) Implements IEnumerable(Of ExpressionVariableInfo).GetEnumerator
			Return variableInfos.Values.GetEnumerator()
		End Function

		''' <summary>
		''' Non-generic enumeration forwards to the generic enumerator.
		''' </summary>
		Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
			Return GetEnumerator()
		End Function

#End Region

	End Class
End Namespace
