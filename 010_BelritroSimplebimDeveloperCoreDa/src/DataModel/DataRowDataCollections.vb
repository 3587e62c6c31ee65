' Provides three collection types for table data that does not support ordinary editing.
' ReadOnlyTableRowCollection rejects every add, clear and remove call, is filled only through
' AddReadOnlyRow, and answers lookups, counts and enumeration from its inner store n4pPMniYn.
' StreamRowCellCollection keeps no cells of its own and asks its parent StreamRow for each count,
' lookup and enumeration. WriteOnceRowCellCollection builds on it and writes cells, reference
' placeholders and reference values straight into its WriteOnceRow, while refusing clear and
' remove.
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    ''' <summary>
    ''' A collection of rows that can not be edited.
    ''' </summary>
    Public NotInheritable Class ReadOnlyTableRowCollection
        Inherits TableRowCollection

        Friend Sub New(ByVal table As Table)
            MyBase.New(table)
        End Sub

        ''' <summary>
        ''' Rows can enter this collection only through this method. The stream row is wrapped in a
        ''' ReadOnlyRow tied to the owner table, so the owner must be a ReadOnlyTable or the CType
        ''' cast throws InvalidCastException.
        ''' </summary>
        Friend Sub AddReadOnlyRow(ByVal row As StreamRow)
            Me.n4pPMniYn.PCgngskgm(New ReadOnlyRow(CType(Me.GetOwnerTable(), ReadOnlyTable), row))
        End Sub

        ''' <summary>
        ''' All four AddInternal overloads throw, so the inherited public add paths cannot add rows
        ''' here.
        ''' </summary>
        Protected Overrides Function AddInternal() As Row
            Throw New NotSupportedException("Can not add row to this collection.")
        End Function

        Protected Overrides Function AddInternal(ByVal sourceRow As Row) As Row
            Throw New NotSupportedException("Can not add row to this collection.")
        End Function

        Protected Overrides Function AddInternal(ByRef actorKey As ActorKey) As Row
            Throw New NotSupportedException("Can not add row to this collection.")
        End Function

        Protected Overrides Function AddInternal(ByVal keyValue As Integer) As Row
            Throw New NotSupportedException("Can not add row to this collection.")
        End Function

        Public Overrides Sub Clear()
            Throw New NotSupportedException("Can not clear this collection.")
        End Sub

        Public Overrides Function Remove(key As RowKey) As Boolean
            Throw New NotSupportedException("Can not remove row from this collection.")
        End Function

        ''' <summary>
        ''' This throws as well, so internal removal paths fail in the same way as the public
        ''' Remove.
        ''' </summary>
        Friend Overrides Sub RemoveRowFromInternalCollection(item As Row)
            Throw New NotSupportedException("Can not remove row from this collection.")
        End Sub

        ''' <summary>
        ''' The count comes from the inner store, so it includes every row added through
        ''' AddReadOnlyRow.
        ''' </summary>
        Public Overrides ReadOnly Property Count As Integer
            Get
                Return Me.n4pPMniYn.R4DWXA6KS()
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property Contains(key As RowKey) As Boolean
            Get
                Return Me.n4pPMniYn.adi(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Both indexers look up by the integer inside the key through adh. The result is converted
        ''' to Row with CType.
        ''' </summary>
        Friend Overrides Default ReadOnly Property Item(rowKeyValue As Integer) As Row
            Get
                Return CType(Me.n4pPMniYn.adh(rowKeyValue), Row)
            End Get
        End Property

        Public Overrides Default ReadOnly Property Item(key As RowKey) As Row
            Get
                Return CType(Me.n4pPMniYn.adh(key.Value), Row)
            End Get
        End Property

        Public Overrides Function First() As Row
            Return CType(Me.n4pPMniYn.G1jQyH5l5(), Row)
        End Function

        ''' <summary>
        ''' The non-generic enumerator forwards to the generic one, so both walk the inner store in
        ''' the same order.
        ''' </summary>
        Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
            Return Me.GetEnumerator()
        End Function

        Public Overrides Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Row)
            Return Me.n4pPMniYn.GetEnumerator()
        End Function

        ''' <summary>
        ''' Each read builds a new ChainedReadOnlyCollection. The count and first item are read from
        ''' the store at that moment.
        ''' </summary>
        Public Overrides ReadOnly Property AsReadOnly As ChainedReadOnlyCollection(Of Row)
            Get
                Return New ChainedReadOnlyCollection(Of Row)(Me.n4pPMniYn, Me.n4pPMniYn.R4DWXA6KS(), Me.n4pPMniYn.G1jQyH5l5())
            End Get
        End Property

        ''' <summary>
        ''' On a miss this returns False and does not assign row, so the caller's variable keeps its
        ''' earlier value. On a hit, DirectCast throws if the stored row is not a ReadOnlyRow.
        ''' </summary>
        Friend Function TryGetReadOnlyRow(ByVal rowKeyValue As Integer, ByRef row As ReadOnlyRow) As Boolean
            Dim found As Row
            If Me.n4pPMniYn.r9B08ydOM(rowKeyValue, found) Then
                row = DirectCast(found, ReadOnlyRow)
                Return True
            Else
                Return False
            End If
        End Function
    End Class


    Public MustInherit Class StreamRowCellCollection
        Inherits RowCellCollection

        Friend Sub New(ByVal parent As StreamRow)
            MyBase.New(parent)
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                ' The count is read from the parent StreamRow each time, so it follows what the
                ' row holds and not a cached number.
                Return CType(Me.Parent, StreamRow).FEjJ8OCwk()
            End Get
        End Property

        Friend Overrides Default ReadOnly Property Item(columnKeyValue As Integer) As Cell
            Get
                Return CType(CType(Me.Parent, StreamRow).xEOnBYJiB(columnKeyValue), Cell)
            End Get
        End Property

        ''' <summary>
        ''' Both indexers pass the integer key to the parent's xEOnBYJiB, so a ColumnKey and its raw
        ''' Value find the same cell.
        ''' </summary>
        Public Overrides Default ReadOnly Property Item(key As ColumnKey) As Cell
            Get
                Return CType(CType(Me.Parent, StreamRow).xEOnBYJiB(key.Value), Cell)
            End Get
        End Property

        Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
            Return Me.GetEnumerator()
        End Function

        ''' <summary>
        ''' Each call makes a new enumerator over the parent row, so separate loops do not share a
        ''' position.
        ''' </summary>
        Public Overrides Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Cell)
            Return New StreamRowCellEnumerator(CType(Me.Parent, StreamRow))
        End Function

        Public Overrides ReadOnly Property Contains(key As ColumnKey) As Boolean
            Get
                Return CType(Me.Parent, StreamRow).MLnbrrypA(key.Value)
            End Get
        End Property
    End Class

    Public NotInheritable Class WriteOnceRowCellCollection
        Inherits StreamRowCellCollection


        Friend Sub New(ByVal parent As WriteOnceRow)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' The base check runs first. When it returns Nothing, this returns Nothing so the caller
        ''' can skip the column. While GetDirty is False, the only column accepted is one for which
        ''' MatchesCurrentColumn returns True, and any other column throws ArgumentException.
        ''' </summary>
        Protected Overrides Function PreCheckAddCell(ByVal columnKeyValue As Integer) As ColumnBase
            Dim column As ColumnBase = MyBase.PreCheckAddCell(columnKeyValue)
            Dim row As WriteOnceRow = CType(Me.Parent, WriteOnceRow)
            If column Is Nothing Then
                Return Nothing
            ElseIf Not row.GetDirty() AndAlso Not row.MatchesCurrentColumn(columnKeyValue) Then
                Throw New ArgumentException("Can not add new cell to this row.")
            End If

            Return column
        End Function

        ''' <summary>
        ''' Cells are written straight into the parent row and are not held in this collection.
        ''' </summary>
        Protected Overrides Sub AddCell(item As Cell)

            CType(Me.Parent, WriteOnceRow).WriteCell(item)

        End Sub

        ''' <summary>
        ''' The column goes through PreCheckAddCell, so the same write-once rule can throw here. A
        ''' placeholder is written, with flag False and length 1, only when the column is a
        ''' ReferenceColumn. Other column types are ignored without an error.
        ''' </summary>
        Public Sub AddReferencePlaceholder(key As ColumnKey)
            Dim colBase As ColumnBase = Me.PreCheckAddCell(key.Value)
            If TypeOf colBase Is ReferenceColumn Then
                CType(Me.Parent, WriteOnceRow).WriteColumnValue(colBase.l02ZUnlrR(), False, 1)
            End If
        End Sub

        ''' <summary>
        ''' This works like AddReferencePlaceholder but passes True and the given length, and acts
        ''' only for a ReferenceListColumn.
        ''' </summary>
        Public Sub AddReferencePlaceholderList(key As ColumnKey, length As Integer)
            Dim colBase As ColumnBase = Me.PreCheckAddCell(key.Value)
            If TypeOf colBase Is ReferenceListColumn Then
                CType(Me.Parent, WriteOnceRow).WriteColumnValue(colBase.l02ZUnlrR(), True, length)
            End If
        End Sub

        ''' <summary>
        ''' The column is found through the table's Columns, and PreCheckAddCell is not called.
        ''' NCcP9MfxK runs on the column only after a reference has been written. Columns that are
        ''' not ReferenceColumn are ignored.
        ''' </summary>
        Public Sub SetReference(ByVal columnKey As ColumnKey, ByVal item As ReferenceValue)

            Dim column As ColumnBase = Me.Parent.Table.Columns(columnKey)
            If TypeOf column Is ReferenceColumn Then
                CType(Me.Parent, WriteOnceRow).WriteReference(columnKey.Value, item)
                column.NCcP9MfxK()
            End If

        End Sub

        ''' <summary>
        ''' This follows SetReference, but it accepts only a ReferenceListColumn and writes the
        ''' whole list in one call.
        ''' </summary>
        Public Sub SetReferenceList(ByVal columnKey As ColumnKey, ByVal item As ReferenceValueList)

            Dim column As ColumnBase = Me.Parent.Table.Columns(columnKey)
            If TypeOf column Is ReferenceListColumn Then
                CType(Me.Parent, WriteOnceRow).WriteReferenceList(columnKey.Value, item)
                column.NCcP9MfxK()
            End If

        End Sub

        ''' <summary>
        ''' Clear and all remove paths throw, so a cell written to a WriteOnceRow cannot be taken
        ''' back through this collection.
        ''' </summary>
        Public Overrides Sub Clear()
            Throw New NotSupportedException("Can not clear this collection of cells.")
        End Sub

        Protected Friend Overrides Function RemoveInternal(ByVal key As CellKey) As Boolean
            Throw New NotSupportedException("Can not remove cell from this collection.")
        End Function

        Protected Friend Overrides Function RemoveInternal(ByVal key As ColumnKey) As Boolean
            Throw New NotSupportedException("Can not remove cell from this collection.")
        End Function

        Friend Overrides Sub RemoveCell(ByVal item As Cell)
            Throw New NotSupportedException("Can not remove cell from this collection.")
        End Sub
    End Class


End Namespace
