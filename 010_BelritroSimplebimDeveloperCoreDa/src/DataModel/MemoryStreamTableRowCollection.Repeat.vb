' Exposes the rows of a MemoryStreamTable by passing every operation on to the parent table, so
' the collection keeps no row state of its own. Each AddInternal overload maps to the matching
' table Add overload. Lookups by RowKey go through the integer indexer to the table's default
' indexer. Removal is split: RemoveInternal only reports success, and
' RemoveRowFromInternalCollection removes the row from the table by its integer key.
Imports System.Collections.Generic
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace DataModel
	Public Class MemoryStreamTableRowCollection
        Inherits TableRowCollection

        Friend Sub New(ByVal table As Table)
            MyBase.New(table)
        End Sub

        ''' <summary>
        ''' Several members cast MyBase.Parent directly instead of using this property, which gives
        ''' the same table.
        ''' </summary>
        Private Shadows ReadOnly Property Parent() As MemoryStreamTable
            Get
                Return CType(MyBase.Parent, MemoryStreamTable)
            End Get
        End Property

        Protected Overrides Function AddInternal() As Row
            Return Me.Parent.Add()
        End Function

        Protected Overrides Function AddInternal(ByVal sourceRow As Row) As Row
            Return Me.Parent.Add(sourceRow)
        End Function

        Protected Overrides Function AddInternal(ByRef actorKey As ActorKey) As Row
            Return CType(MyBase.Parent, MemoryStreamTable).Add(actorKey)
        End Function

        Protected Overrides Function AddInternal(ByVal keyValue As Integer) As Row
            Return Me.Parent.Add(keyValue)
        End Function

        Public Overrides ReadOnly Property AsReadOnly() As ChainedReadOnlyCollection(Of Row)
            Get
                ' The view is built from the table's count and first row as they stand when the
                ' property is read.
                Return New ChainedReadOnlyCollection(Of Row)(Me, Me.Parent.Count, Me.First)
            End Get
        End Property

        Public Overrides Sub Clear()
            Dim t As MemoryStreamTable = CType(MyBase.Parent, MemoryStreamTable)
            t.Clear()
        End Sub

        Public Overrides ReadOnly Property Contains(ByVal key As RowKey) As Boolean
            Get
                Dim t As MemoryStreamTable = CType(MyBase.Parent, MemoryStreamTable)
                Return t.Contains(key.Value)
            End Get
        End Property

        Public Overrides ReadOnly Property Count() As Integer
            Get
                Dim t As MemoryStreamTable = CType(MyBase.Parent, MemoryStreamTable)
                Return t.Count
            End Get
        End Property

        Public Overrides Function First() As Row
            Dim t As MemoryStreamTable = CType(MyBase.Parent, MemoryStreamTable)
            Return t.First
        End Function

        Public Overrides Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Row)
            Return New MemoryStreamTableRowEnumerator(Me.Parent)
        End Function

        Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
            Return Me.GetEnumerator
        End Function

        Public Overrides ReadOnly Property Item(ByVal key As RowKey) As Row
            Get
                ' The RowKey is reduced to its Value and passed to the integer overload, so both
                ' indexers read the same table entry.
                Return CType(Me(key.Value), Row)
            End Get
        End Property

        Friend Overrides ReadOnly Property Item(ByVal rowKeyValue As Integer) As Row
            Get
                Return CType(Me.Parent(rowKeyValue), Row)
            End Get
        End Property

        Friend Overrides Function RemoveInternal(ByVal key As RowKey) As Boolean
            ' This returns True without touching the table, so a caller that relies only on this
            ' result has not removed anything yet.
            Return True
        End Function

        Friend Overrides Sub RemoveRowFromInternalCollection(ByVal item As Row)

            Dim t As MemoryStreamTable = CType(MyBase.Parent, MemoryStreamTable)
            ' The table is searched by the row's KeyValue, not by reference, so a different Row
            ' object with the same key removes the same entry.
            t.Remove(item.KeyValue)
        End Sub
    End Class
End Namespace
