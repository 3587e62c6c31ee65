' A table row that holds no cells of its own: every cell read, write or removal is handed to the
' owning MemoryStreamTable together with this row's index.
Namespace DataModel

  Public Class MemoryStreamRow
    Inherits Row

#Region "CTOR"
    ''' <summary>needed due to the restrictions (new,true) on generic type parameter (TC)</summary>
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    Private _Index As Integer
    Public Overloads Overrides ReadOnly Property Cells As RowCellCollection
      Get
        ' A new collection wrapper is built on every access, so the row keeps no collection
        ' between calls.
        Return New MemoryStreamRowCellCollection(Me)
      End Get
    End Property
#End Region

#Region "Public Methods"
#End Region

#Region "Friend Methods"
    Friend Sub SetCell(cell As Cell)
      ' The cast requires the row to belong to a MemoryStreamTable; with any other table type
      ' CType throws.
      CType(Me.Table, MemoryStreamTable).SetCell(Me._Index, cell)
    End Sub
    Friend Function GetCell(ColumnIndex As Integer) As Cell
      Return CType(Me.Table, MemoryStreamTable).MemoryStreamGetCell(Me, ColumnIndex)
    End Function
    Friend Function Remove(cell As Cell) As Boolean
      Return CType(Me.Table, MemoryStreamTable).Remove(Me.Index, cell)
    End Function
    Friend ReadOnly Property Index As Integer
      Get
        Return Me._Index
      End Get
    End Property
#End Region
  End Class

End Namespace
