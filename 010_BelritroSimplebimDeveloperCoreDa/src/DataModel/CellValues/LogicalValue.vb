Option Strict On

Namespace DataModel.CellValues

#Region "Logical"

	''' <summary>
	''' Represents a logical (single boolean) value.
	''' </summary>
	Partial Public NotInheritable Class LogicalValue
		Inherits CellValueSingle
		Implements IComparable(Of LogicalValue)

#Region "Private Fields"


#End Region

#Region "Public Properties"

		''' <summary>
		''' Gets the logical value.
		''' </summary>
		Public ReadOnly Property Value() As LogicalType
			Get
				Return _value
			End Get
		End Property

#End Region

		Public Overrides Function ToString() As String
			Return _value.ToString()
		End Function

		''' <summary>
		''' Gets the type of the value class as a string.
		''' </summary>
		Public Overrides ReadOnly Property Type() As String
			Get
				Return "logical"
			End Get
		End Property

		''' <summary>
		''' Gets the hash code of the logical value.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			' This uses the same field as Equals, so equal values always hash alike.
			Return _value.GetHashCode()
		End Function

		''' <summary>
		''' Represents equality comparison of two logical value instances.
		''' </summary>
		Public Overrides Function [Equals](ByVal other As CellValueBase) As Boolean
			Dim isEqual As Boolean
			If Not TypeOf other Is LogicalValue Then
				isEqual = False
			Else
				' Nothing or a cell of another type gives False rather than an error.
				isEqual = Value = CType(other, LogicalValue).Value
			End If

			Return isEqual
		End Function

		Public Overrides ReadOnly Property DataType() As DataModel.Columns.ColumnType
			Get
				Return DataModel.Columns.ColumnType.Logical
			End Get
		End Property

		''' <summary>
		''' Serializes the value to a text stream section.
		''' </summary>
		Friend Overrides Sub AppendToStreamSection(ByVal writer As Serialization.StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)
			' Field code 13 marks a logical value. Its Int32 form follows, the same in both text
			' and binary writers.
			If prefixWithFieldCode Then
				writer.WriteByte(StreamFieldTypeCode.Logical)
			End If
			writer.WriteInt32(CInt(_value))
		End Sub

		''' <summary>
		''' Serializes the value to a binary stream.
		''' </summary>
		Friend Overrides Sub AppendToStream(ByVal stream As Serialization.ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
			If prefixWithFieldCode Then
				stream.WriteByte(StreamFieldTypeCode.Logical)
			End If
			stream.WriteInt32(CInt(_value))
		End Sub

		''' <summary>
		''' Gets the logical value as object.
		''' </summary>
		Friend Overrides ReadOnly Property ValueInternal() As Object
			Get
				Return Value
			End Get
		End Property

		''' <summary>
		''' Allows comparison of logical values.
		''' </summary>
		Public Function CompareTo(ByVal other As LogicalValue) As Integer Implements IComparable(Of LogicalValue).CompareTo
			Return CompareToInternal(other)
		End Function

		Public Overrides Function CompareToInternal(ByVal other As CellValueBase) As Integer
			' Other must be a LogicalValue; any other cell type throws on the cast. Ordering
			' follows LogicalType's own CompareTo.
			Return Value.CompareTo(CType(other, LogicalValue).Value)
		End Function

	End Class

#End Region

End Namespace
