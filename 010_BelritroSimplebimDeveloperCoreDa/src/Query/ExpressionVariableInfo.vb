' Describes one variable used in a query expression: a key or name, an optional alias and an
' optional unit symbol. It resolves that variable against a cube into an
' ExpressionVariableDefinition. Both constructors normalize the unit symbol to String.Empty when
' it is blank, so the equality, hashing and ordering members can call methods on it directly.
' Resolution tries an exact identity key first and falls back to case-insensitive name matches.
' Equality, hashing and ordering use only the key or name and the unit symbol, never the alias.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Query

	Public Class ExpressionVariableInfo
		Implements IEquatable(Of ExpressionVariableInfo)
		Implements IComparable(Of ExpressionVariableInfo)

#Region "Fields"
		Private ReadOnly _keyOrName As String
		Private ReadOnly _variableAlias As String
		Private _unitSymbol As String
#End Region


#Region "Constructors"
		Friend Sub New(ByVal keyOrName As String)
			Me._keyOrName = keyOrName
			Me._unitSymbol = Nothing

			NormalizeUnitSymbol()
		End Sub

		Friend Sub New(ByVal keyOrName As String, ByVal variableAlias As String, ByVal unitSymbol As String)
			Me._keyOrName = keyOrName
			Me._variableAlias = variableAlias
			Me._unitSymbol = unitSymbol

			NormalizeUnitSymbol()
		End Sub

		''' <summary>
		''' Turns a null, empty or whitespace-only symbol into String.Empty, so a symbol of " " is
		''' stored as "" and HasUnitSymbol reports False for it.
		''' </summary>
		Private Sub NormalizeUnitSymbol()
			If String.IsNullOrWhiteSpace(_unitSymbol) Then _
				_unitSymbol = String.Empty
		End Sub

#End Region
		Public ReadOnly Property KeyOrName As String
			Get
				Return _keyOrName
			End Get
		End Property

		Public ReadOnly Property VariableAlias As String
			Get
				Return _variableAlias
			End Get
		End Property

		Public ReadOnly Property HasUnitSymbol As Boolean
			Get
				Return _unitSymbol <> String.Empty
			End Get
		End Property

		''' <summary>
		''' True only when a symbol is present and the application's unit utility recognizes it; the
		''' definition it finds is discarded.
		''' </summary>
		Public ReadOnly Property HasKnownUnitSymbol As Boolean
			Get
				If Not HasUnitSymbol Then
					Return False
				End If

				Dim unitDef As UnitDefinitionBase = Nothing
				Return Application.UnitUtility.TryGetUnitDefinition(Me.UnitSymbol, unitDef)
			End Get
		End Property


		Public ReadOnly Property UnitSymbol As String
			Get
				Return _unitSymbol
			End Get
		End Property

#Region "Methods"
		Public Function TryGetVariableDefinition(ByVal cube As Cube,
												 ByVal forcedResultUnit As UnitDefinitionBase,
												 ByRef def As ExpressionVariableDefinition) As Boolean

			Dim unitDefinition As UnitDefinitionBase = Nothing
			Dim identity As IdentityBase = Nothing
			' A unit symbol set on this variable takes precedence; forcedResultUnit is used only
			' when no symbol is set.
			If HasUnitSymbol Then
				Application.UnitUtility.TryGetUnitDefinition(Me._unitSymbol, unitDefinition)
			Else
				unitDefinition = forcedResultUnit
			End If

			Dim result As Boolean = False
			' When the name is not an identity key, every identity whose Name matches it under
			' current-culture, case-insensitive comparison is collected, so one name can map to
			' several identities; if none match, the method returns False and def is left
			' unassigned.
			If Not cube.Identities.TryGetValue(Me.KeyOrName, identity) Then
				Dim matchingIdentities As New List(Of IdentityBase)
				For Each id In cube.Identities
					If id.Name.Equals(Me.KeyOrName, StringComparison.CurrentCultureIgnoreCase) Then _
						matchingIdentities.Add(id)
				Next

				If matchingIdentities.Count = 0 Then _
					Return result

				def = New ExpressionVariableDefinition(Me.KeyOrName, Me.VariableAlias, matchingIdentities, unitDefinition)
			Else
				def = New ExpressionVariableDefinition(Me.KeyOrName, Me.VariableAlias, identity, unitDefinition, True)
			End If

			Return True
		End Function
#End Region

#Region "Object overrides"
		Public Overrides Function GetHashCode() As Integer
			' Hashes the same two fields that Equals compares, so equal instances hash alike.
			Return _keyOrName.GetHashCode() Xor _unitSymbol.GetHashCode()
		End Function

		Public Overloads Function Equals(ByVal other As ExpressionVariableInfo) As Boolean Implements IEquatable(Of ExpressionVariableInfo).Equals
			' String.Equals here is ordinal and case-sensitive, unlike the case-insensitive name
			' fallback used in TryGetVariableDefinition.
			If _keyOrName.Equals(other._keyOrName) Then
				If _unitSymbol.Equals(other._unitSymbol) Then
					Return True
				End If
			End If

			Return False
		End Function

#End Region

#Region "Explicit interface implementations"
		Public Function CompareTo(ByVal other As ExpressionVariableInfo) As Integer Implements IComparable(Of ExpressionVariableInfo).CompareTo
			' Orders by key or name, then by unit symbol, using culture-sensitive
			' String.CompareTo; for the same name, an empty symbol sorts before any non-empty one.
			Dim result As Integer = _keyOrName.CompareTo(other.KeyOrName)
			If result <> 0 Then Return result
			result = _unitSymbol.CompareTo(other._unitSymbol)
			Return result
		End Function

#End Region

	End Class

End Namespace
