' Base for the cell collections of StreamRow parents. Count, both indexers, enumeration and
' Contains all cast Parent to StreamRow and read from that row. Key lookups pass ColumnKey.Value
' to the row's integer indexer.
Imports System.Collections.Generic
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace DataModel

	Public MustInherit Class StreamRowCellCollection
		Inherits RowCellCollection

		Friend Sub New(ByVal parent As StreamRow)
			MyBase.New(parent)
		End Sub

        Public Overrides ReadOnly Property Count() As Integer
            Get
				' The count comes from the row itself, whereas the memory-stream cell collection
				' counts the table's columns.
				Return CType(Parent, StreamRow).Count
			End Get
        End Property

        Friend Overrides ReadOnly Property Item(ByVal columnKeyValue As Integer) As Cell
            Get
                Return CType(CType(Parent, StreamRow)(columnKeyValue), Cell)
            End Get
        End Property

        Public Overrides ReadOnly Property Item(ByVal key As Identification.ColumnKey) As Cell
            Get
                ' This gives the same result as the integer overload, since both reach the row's
                ' indexer with the key's integer value.
                Return CType(CType(Parent, StreamRow)(key.Value), Cell)
            End Get
        End Property


        Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
            Return Me.GetEnumerator
        End Function

        Public Overrides Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Cell)
            Return New StreamRowCellEnumerator(CType(Me.Parent, StreamRow))
        End Function


        Public Overrides ReadOnly Property Contains(ByVal key As Identification.ColumnKey) As Boolean
            Get
                Return CType(Me.Parent, StreamRow).Contains(key.Value)
            End Get
        End Property

    End Class

End Namespace
