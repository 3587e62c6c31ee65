Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.ReferencedByIndexes
	''' <summary>
	''' A list with 1 value attached to some single DataSegment.
	''' </summary>
	Friend Class SingleValueReferenceList
		Inherits Global.ReferencedByIndexes.ReferencedByIndexBase

		Friend Overrides ReadOnly Property Count As Int32
			Get
				' Count is fixed at one because this class always holds exactly one reference.
				Return 1
			End Get
		End Property

		Friend Overrides Function Contains(ByVal tableKey As Int32, ByVal columnKey As Int32, ByVal rowKey As Int32) As Boolean
			Return (ReferencingTableKey = tableKey AndAlso ColumnValue = columnKey AndAlso RowValue = rowKey)
		End Function


#Region "Structure & Constructors"

		''' <summary>
		''' Table, column and row keys are the whole state, held as plain integers.
		''' </summary>
		Private _ReferencingTableKey As Int32
		Private _ColumnValue As Int32
		Private _RowValue As Int32

		''' <summary>
		''' The one reference to the row key (the index entry's key): from row rowValue of table
		''' referencingTableKey, through column columnValue.
		''' </summary>
		Friend Sub New(ByVal key As Int32, ByVal referencingTableKey As Int32, ByVal columnValue As Int32, ByVal rowValue As Int32)
			MyBase.New(key)
			_ReferencingTableKey = referencingTableKey
			_ColumnValue = columnValue
			_RowValue = rowValue
		End Sub

		Friend ReadOnly Property ReferencingTableKey As Int32
			Get
				Return _ReferencingTableKey
			End Get
		End Property

		Friend ReadOnly Property ColumnValue As Int32
			Get
				Return _ColumnValue
			End Get
		End Property

		Friend ReadOnly Property RowValue As Int32
			Get
				Return _RowValue
			End Get
		End Property

#End Region


#Region "Close"

		''' <summary>
		''' There is nothing to release, since the class holds only integer keys.
		''' </summary>
		Friend Overrides Sub Close()
			Return 
		End Sub

#End Region


#Region "Deflate"

		''' <summary>
		''' Try to reduce memory consumption of the current row.<para/>
		''' (No need here. The internal structure of this row is already the most memory friendly).
		''' </summary>
		Friend Overrides Sub Deflate()
			Return 
		End Sub

#End Region


#Region "ReferencedByRows"

		''' <summary>
		''' The actual list of row values, which are referenced by some single value.
		''' </summary>
		Friend Overrides ReadOnly Property AllReferencedByRows As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
			Get
				' Each call builds a new list, so a caller that changes the result does not change
				' this reference.
				Dim returnValue As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
				returnValue = New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
				returnValue.AddInternal(ReferencingTableKey, RowValue)
				Return returnValue
			End Get
		End Property


		''' <summary>
		''' The actual list of row values, which are referenced by some single value.
		''' </summary>
		Default Friend Overrides ReadOnly Property ReferencedByRows(ByVal tableKeyValue As Int32) As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
			Get
				Dim returnValue As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
				returnValue = New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList

				' A table that does not match gives an empty list, never Nothing, so callers can
				' always iterate the result.
				If ReferencingTableKey = tableKeyValue Then

					returnValue.AddInternal(ReferencingTableKey, RowValue)

				End If

				Return returnValue
			End Get
		End Property


		''' <summary>
		''' The actual list of row values, which are referenced by some single value.
		''' </summary>
		Default Friend Overrides ReadOnly Property ReferencedByRows(ByVal tableKeyValue As Int32, ByVal columnKeyValue As Int32) As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
			Get
				Dim returnValue As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
				returnValue = New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList

				If ReferencingTableKey = tableKeyValue AndAlso ColumnValue = columnKeyValue Then

					returnValue.AddInternal(ReferencingTableKey, RowValue)

				End If

				Return returnValue
			End Get
		End Property


		''' <summary>
		''' The actual list of row values, which are referenced by some single value.
		''' </summary>
		Default Friend Overrides ReadOnly Property ReferencedByRows(ByVal classification As Belritro.simplebim.Developer.Core.DataCube.Identification.ClassificationBase, ByVal identity As Belritro.simplebim.Developer.Core.DataCube.Identification.IdentityBase, ByVal model As Belritro.simplebim.Developer.Core.DataCube.DataModel.Model) As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
			Get
				Dim column As Belritro.simplebim.Developer.Core.DataCube.DataModel.ColumnBase
				Dim returnValue As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
				Dim table As Belritro.simplebim.Developer.Core.DataCube.DataModel.Table

				column = Nothing
				returnValue = New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
				' ReferencingTableKey serves as the table key here and in every other lookup.
				table = model.Tables(ReferencingTableKey)

				' The row is returned only when the table carries the classification and the
				' referring column carries the identity. The column is looked up only after the
				' table check passes.
				If table.Classifications.Contains(classification.Key) Then

					column = table.Columns(ColumnValue)

					If column.Identities.Contains(identity) Then
						returnValue.AddInternal(ReferencingTableKey, RowValue)
					End If

				End If

				Return returnValue
			End Get
		End Property

#End Region


#Region "ReferencedByCells"

		''' <summary>
		''' The list of cell, which have been referenced by this list with their value.
		''' </summary>
		Friend Overrides ReadOnly Property ReferencedByCells(ByVal model As Belritro.simplebim.Developer.Core.DataCube.DataModel.Model) As List(Of Belritro.simplebim.Developer.Core.DataCube.DataModel.Cell)
			Get
				Dim row As Belritro.simplebim.Developer.Core.DataCube.DataModel.Row
				Dim cell As Belritro.simplebim.Developer.Core.DataCube.DataModel.Cell
				Dim returnValue As List(Of Belritro.simplebim.Developer.Core.DataCube.DataModel.Cell)

				row = Nothing
				returnValue = New List(Of Belritro.simplebim.Developer.Core.DataCube.DataModel.Cell)

				' A row that cannot be found gives an empty list instead of an error. A cell that
				' is not Available is left out, so the result holds zero or one cell.
				If model.Helper.TryGetTableRow(_ReferencingTableKey, _RowValue, row) Then

					cell = row.Cells(_ColumnValue)

					If cell.Status = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellStatus.Available Then
						returnValue.Add(cell)
					End If

				End If

				Return returnValue
			End Get
		End Property

#End Region


	End Class

End Namespace
