Imports Belritro.simplebim.Developer.Core.DataCube.Serialization


Namespace Identification
	''' <summary>
	''' A metadata item: key-value pair.
	''' </summary>
	<DebuggerDisplay("{ToString}")> _
	Public Class MetadataItem
		Implements System.IEquatable(Of MetadataItem)

		Private _key As String
		Private _value As String
		Private _hashCode As Integer

#Region "Constructors"

		Friend Sub New(ByVal key As String, ByVal value As String)
			Me.Key = key
			Me.Value = value
			' The hash code is cached, so the constructor and every setter recompute it.
			' GetHashCode then stays in step with the current Key and Value.
			CalculateHashCode()
		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Gets or sets the key.
		''' </summary>
		''' <value>The key.</value>
		Public Property Key As String
			Get
				Return _key
			End Get
			Set(ByVal value As String)
				_key = value
				CalculateHashCode()
			End Set
		End Property

		''' <summary>
		''' Gets or sets the value.
		''' </summary>
		''' <value>The value.</value>
		Public Property Value As String
			Get
				Return _value
			End Get
			Set(ByVal value As String)
				_value = value
				CalculateHashCode()
			End Set
		End Property

#End Region

		Public Overrides Function ToString() As String
			If String.IsNullOrEmpty(_key) Then
				Return String.Empty
			End If

			If String.IsNullOrEmpty(_value) Then
				Return _key
			End If

			Return String.Format(HiddenStrings.TextsAndFlags.GetString(37118), _key, _value)
		End Function

		''' <summary>
		''' Gets hash code calculated for Key and Value.
		''' </summary>
		''' <returns></returns>
		Public Overrides Function GetHashCode() As Integer
			Return _hashCode
		End Function

		''' <summary>
		''' Calculates combined hash code for Key and Value.
		''' </summary>
		Private Sub CalculateHashCode()
			' An empty or null key gives hash 0 whatever the value. This matches Equals, which
			' then only checks that the other key is empty too.
			If String.IsNullOrEmpty(_key) Then
				_hashCode = 0
			ElseIf String.IsNullOrEmpty(_value) Then
				_hashCode = _key.GetHashCode
			Else
				' Key and value hashes are combined with XOR, so a key and value holding the same
				' string give 0.
				_hashCode = _key.GetHashCode Xor _value.GetHashCode
			End If
		End Sub

		''' <summary>
		''' Implementation of <c>IEquatable(Of MetadataItem)</c>
		''' </summary>
		''' <returns></returns>
		Public Overloads Function Equals(ByVal other As MetadataItem) As Boolean Implements IEquatable(Of MetadataItem).Equals
			' Differing cached hashes rule out equality before any string comparison.
			If Me.GetHashCode() <> other.GetHashCode() Then
				Return False
			End If

			If String.IsNullOrEmpty(Me._key) Then
				Return String.IsNullOrEmpty(other.Key)
			End If

			If String.IsNullOrEmpty(Me._value) Then
				Return (Me.Key = other.Key)
			End If

			If Me.Key <> other.Key Then
				Return False
			End If

			Return (Me.Value = other.Value)
		End Function

	End Class
End Namespace
