Option Strict On

Imports System.Collections.ObjectModel
Imports System.Text
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues

#Region "Boolean"

	''' <summary>
	''' Represents a list of boolean values.
	''' </summary>
	Public NotInheritable Class BooleanValueList
		Inherits CellValueList
		Implements IComparable(Of BooleanValueList)

#Region "Private Fields"

		Private values As List(Of Boolean)

		Public Sub New()
			values = New List(Of Boolean)()
		End Sub

		Public Sub New(capacity As Integer)
			values = New List(Of Boolean)(capacity)
		End Sub

#End Region

#Region "Public Methods"

		''' <summary>
		''' Trims the capacity of the list to the count of items.
		''' </summary>
		Public Sub TrimExcess()
			Me.values.TrimExcess()
		End Sub

		''' <summary>
		''' Adds a value to the list.
		''' </summary>
		Public Sub AddItem(ByVal value As Boolean)
			Me.values.Add(value)
		End Sub

#End Region

#Region "Public Properties"

		''' <summary>
		''' Returns collection of boolean values that represents the value of this column.
		''' </summary>
		Public ReadOnly Property Items() As ReadOnlyCollection(Of Boolean)
			Get
				' The wrapper does not copy, so later AddItem calls show through any collection
				' already handed out.
				Return New ReadOnlyCollection(Of Boolean)(values)
			End Get
		End Property

#End Region

		''' <summary>
		''' Gets string representing flags in the current collection.
		''' </summary>
		Public Overrides Function ToString() As String
			Dim append As Double
			Dim values As Integer
			Dim current As Integer
			Dim builder As StringBuilder

			builder = New StringBuilder()
			values = Me.values.Count
			current = 0
			builder.Append("-")
			For Each value As Boolean In Me.values
				' CDbl maps True to -1 and False to 0, so [True, False] prints as "--1,0." and an
				' empty list prints as "-.".
				append = CDbl(value)
				current += 1
				builder.Append(append.ToString())
				If current <> values Then
					builder.Append(",")
				End If
			Next
			builder.Append(".")
			Return builder.ToString()
		End Function

		''' <summary>
		''' Gets the type of the value class as string.
		''' </summary>
		Public Overrides ReadOnly Property Type() As String
			Get
				Return "boolean"
			End Get
		End Property

		''' <summary>
		''' Gets the hash code of the flags stored in this column. The calculation
		''' is currently not the best, so it may generate many collisions for
		''' row comparison.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Dim hash As Integer
			If Me.values.Count <> 0 Then
				' Boolean hashes are 1 or 0, so [True, False, True] gives 3 Xor 1 Xor 1 = 3. With
				' one item, first and last cancel and the hash is just 1. Equal lists always get
				' equal hashes, which keeps this consistent with Equals.
				hash = Me.values.Count Xor Me.values.First().GetHashCode() Xor Me.values.Last().GetHashCode()
			Else
				hash = 0
			End If
			Return hash
		End Function

		''' <summary>
		''' Represents the row equality.
		''' </summary>
		Public Overrides Function Equals(ByVal other As CellValueBase) As Boolean
			' Any other cell type, or Nothing, is never equal.
			If Not TypeOf other Is BooleanValueList Then
				Return False
			End If

			Dim boolValues As BooleanValueList = CType(other, BooleanValueList)
			If boolValues.Items.Count <> Items.Count Then
				Return False
			End If

			Dim limit As Integer = Items.Count - 1
			For [from] As Integer = 0 To limit
				If Items([from]) <> boolValues.Items([from]) Then
					Return False
				End If
			Next

			Return True
		End Function

		''' <summary>
		''' Gets the type of the column corresponding to the current list.
		''' </summary>
		Public Overrides ReadOnly Property DataType() As ColumnType
			Get
				Return ColumnType.Boolean
			End Get
		End Property

		''' <summary>
		''' Returns the count of values in the current list.
		''' </summary>
		Public Overrides ReadOnly Property Count() As Integer
			Get
				Return values.Count
			End Get
		End Property

#Region "Serialization Support"

		''' <summary>
		''' Serializes the value to a text stream section.
		''' </summary>
		Friend Overrides Sub AppendToStreamSection(ByVal writer As StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)
			' Field code 2 marks a boolean list. The count and then each flag follow in list
			' order. A reader expects the same layout from both writers.
			If prefixWithFieldCode Then
				writer.WriteByte(StreamFieldTypeCode.BooleanList)
			End If
			writer.WriteInt32(Count)
			For Each value As Boolean In values
				writer.WriteBoolean(value)
			Next
		End Sub

		''' <summary>
		''' Serializes the value to a binary stream.
		''' </summary>
		Friend Overrides Sub AppendToStream(ByVal stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
			If prefixWithFieldCode Then
				stream.WriteByte(StreamFieldTypeCode.BooleanList)
			End If
			stream.WriteInt32(Count)
			For Each value As Boolean In values
				stream.WriteBoolean(value)
			Next
		End Sub

#End Region

#Region "Internal Functions"

		''' <summary>
		''' Gets the boolean values as object.
		''' </summary>
		Friend Overrides ReadOnly Property ValueInternal() As Object
			Get
				Return Items
			End Get
		End Property

#End Region

		''' <summary>
		''' Deflates the list when the capacity is higher than count of items.
		''' </summary>
		Friend Overrides Sub Deflate()
			' List.TrimExcess may still leave spare capacity when the list is nearly full, so
			' capacity can stay above count.
			If Me.values.Capacity <> Me.values.Count Then
				Me.values.TrimExcess()
			End If
		End Sub

		''' <summary>
		''' Allows comparison to other boolean values.
		''' </summary>
		Public Function CompareTo(ByVal other As BooleanValueList) As Integer Implements IComparable(Of BooleanValueList).CompareTo
			Return CompareToInternal(other)
		End Function

		''' <summary>
		''' Does sublevel comparison.
		''' </summary>
		Public Overrides Function CompareToInternal(ByVal other As CellValueBase) As Integer
			Dim comparer As Integer
			Dim limit As Integer
			Dim other_boolean_value_list As BooleanValueList
			Dim [from] As Integer
			Dim comparee As Boolean

			' Other must be a BooleanValueList; any other cell type throws on this cast.
			other_boolean_value_list = CType(other, BooleanValueList)
			' Length decides first, so [True] sorts before [False, False]. Only lists of equal
			' length are compared flag by flag, with False before True.
			comparer = Me.values.Count.CompareTo(other_boolean_value_list.values.Count)
			If comparer <> 0 Then
				Return comparer
			End If

			limit = Me.values.Count - 1
			For [from] = 0 To limit
				comparee = Me.values([from])
				comparer = comparee.CompareTo(other_boolean_value_list.values([from]))
				If comparer <> 0 Then
					Return comparer
				End If
			Next

			Return 0
		End Function

	End Class

#End Region

End Namespace
