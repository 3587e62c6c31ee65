' Provides the rows of a MemoryStreamTable by sending every operation to the table, reached
' through the private Table property. The four AddInternal overloads map to the table's methods
' for creating a new row, copying a row, creating a row for an actor and creating a row by key
' value. Lookup, counting, clearing and enumeration likewise call the table directly. Removal
' happens in two steps: RemoveInternal reports success without touching the table, and the row
' leaves the table only in RemoveRowFromInternalCollection, by its key value.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
Public Class MemoryStreamTableRowCollection
    Inherits TableRowCollection

    Friend Sub New(table As Table)
        MyBase.New(table)
    End Sub

#Region "Overrides"

    ''' <summary>
    ''' The table creates the row; this collection keeps no list of its own to append to.
    ''' </summary>
    Protected Overloads Overrides Function AddInternal() As Row
        Return Table.CreateNewRow()
    End Function

    ''' <summary>
    ''' The source row is copied into this table by the table itself, and that copy is what gets
    ''' returned.
    ''' </summary>
    Protected Overrides Function AddInternal(sourceRow As Row) As Row
        Return Table.CopyRow(sourceRow)
    End Function

    Protected Overrides Function AddInternal(ByRef actorKey As Actor3DKey) As Row
        Return Table.CreateRowWithActor(actorKey)
    End Function

    Protected Overrides Function AddInternal(keyValue As Integer) As Row
        Return Table.CreateRow(keyValue)
    End Function

    ''' <summary>
    ''' Builds a new list from Table.Rows on every call, so a collection returned earlier does not
    ''' show rows added or removed afterwards.
    ''' </summary>
    Public Overrides ReadOnly Property AsReadOnly() As ObjectModel.ReadOnlyCollection(Of Row)
        Get
            Return New ObjectModel.ReadOnlyCollection(Of Row)(Table.Rows.ToList)
        End Get
    End Property

    Public Overrides Sub Clear()
        Table.Clear()
    End Sub

    Public Overrides ReadOnly Property Contains(key As RowKey) As Boolean
        Get
            Return Table.ContainsRow(key.Value)
        End Get
    End Property

    Public Overrides ReadOnly Property Count() As Integer
        Get
            Return Table.RowCount
        End Get
    End Property

    Public Overrides Function First() As Row
        Return Table.FirstRow
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator(Of Row)
        Return New MemoryStreamTableRowEnumerator(Table)
    End Function

    Public Overrides Function GetEnumerator1() As IEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Unwraps the key to its integer value and reuses the Friend indexer, so both indexers resolve
    ''' through Table.GetRow.
    ''' </summary>
    Default Public Overloads Overrides ReadOnly Property Item(key As RowKey) As Row
        Get
            Return Me(key.Value)
        End Get

    End Property

    Default Friend Overloads Overrides ReadOnly Property Item(rowKeyValue As Integer) As Row
        Get
            Return Table.GetRow(rowKeyValue)
        End Get
    End Property

    ''' <summary>
    ''' Always returns True without changing the table; the table only drops the row in
    ''' RemoveRowFromInternalCollection.
    ''' </summary>
    Friend Overrides Function RemoveInternal(key As RowKey) As Boolean
        Return True
    End Function

    Friend Overrides Sub RemoveRowFromInternalCollection(item As Row)
        Table.RemoveRow(item.KeyValue)
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' The constructor accepts any Table, so the parent must in fact be a MemoryStreamTable;
    ''' otherwise CType throws InvalidCastException the first time this property is read.
    ''' </summary>
    Private ReadOnly Property Table() As MemoryStreamTable
        Get
            Return CType(Me.ParentTable, MemoryStreamTable)
        End Get
    End Property

#End Region

End Class
End Namespace
