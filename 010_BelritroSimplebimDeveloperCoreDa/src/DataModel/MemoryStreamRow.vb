Namespace DataModel
	''' <summary>
	''' Holds no cells itself; every read, write and delete goes to its MemoryStreamTable, at this
	''' row's position in the table's row stream.
	''' </summary>
	Public Class MemoryStreamRow
		Inherits Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row
		#Region "Fields"

		Private _KeyValue As Integer
		Private _Position As Integer
		#End Region
		#Region "Constructors"

		Friend Sub New(ByVal parent As Table, ByVal rowKeyValue As Integer)
			MyBase.New(parent, rowKeyValue)
			Me._KeyValue = rowKeyValue
		End Sub

		''' <summary>
		''' A row of the table's row stream, starting at position (its key, then one value slot per
		''' column), as MemoryStreamTable hands rows out.
		''' </summary>
		Friend Sub New(ByVal parent As Table, ByVal rowKeyValue As Integer, ByVal position As Integer)
			Me.New(parent, rowKeyValue)
			Me._Position = position
		End Sub
		#End Region
		#Region "Properties "

		Public Overrides ReadOnly Property Cells As RowCellCollection
			Get
				' Each access builds a new collection over this row.
				Return New MemoryStreamRowCellCollection(Me)
			End Get
		End Property

		Friend ReadOnly Property Position As Integer
			Get
				Return Me._Position
			End Get
		End Property

		Friend ReadOnly Property KeyValue As Integer
			Get
				Return Me._KeyValue
			End Get
		End Property
		#End Region
		#Region "Methods "

		Friend Overloads Function DeleteCell(ByVal cell As Cell) As Boolean
			' The parent table must be a MemoryStreamTable, or the cast throws.
			Return CType(Me.Table,MemoryStreamTable).TryRemoveCell(Me._Position, cell)
		End Function

		Friend Overloads Function GetCell(ByVal columnKeyValue As Integer) As Cell
			Return CType(Me.Table,MemoryStreamTable).ReadCell(Me, columnKeyValue)
		End Function

		Friend Overloads Function SetCell(ByVal cell As Cell) As Boolean
			Return CType(Me.Table,MemoryStreamTable).TrySetCell(Me._Position, cell)
		End Function
		#End Region
	End Class
End Namespace
