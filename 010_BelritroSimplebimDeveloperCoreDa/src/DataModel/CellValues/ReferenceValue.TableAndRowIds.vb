' Packs a reference to a table row into one 64-bit id and unpacks it again, with the table id in
' the low 32 bits and the row id in the high 32 bits. The constructors take either the packed id
' or its two parts. Each stores both parts and copies them into the referenced key values.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports System.ComponentModel

Namespace DataModel.CellValues

    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public NotInheritable Class ReferenceValue
        Inherits CellValueSingle

        Private ReadOnly _tableID As Integer
        Private ReadOnly _rowId As Integer

        ''' <summary>
        ''' Splits the packed id with the shared helpers below, so an id made by Id or GetId gives
        ''' back the same table and row parts.
        ''' </summary>
        Friend Sub New(id As Long)
            _tableID = GetTableId(id)
            _rowId = GetTableRowId(id)
            _referencedTableKeyValue = _tableID
            _referencedRowKeyValue = _rowId
        End Sub

        Public Sub New(tableIdValue As Integer, rowIdValue As Integer)
            _tableID = tableIdValue
            _rowId = rowIdValue
            _referencedTableKeyValue = tableIdValue
            _referencedRowKeyValue = rowIdValue
        End Sub

        ''' <summary>The reference to a row given by its table's and its own key (part 025's importers pass the keys).</summary>
        Public Sub New(tableKey As Identification.TableKey, rowKey As Identification.RowKey)
            Me.New(tableKey.Value, rowKey.Value)
        End Sub

        Friend ReadOnly Property TableId As Integer
            Get
                Return _tableID
            End Get
        End Property

        Friend ReadOnly Property RowId As Integer
            Get
                Return _rowId
            End Get
        End Property

        Friend ReadOnly Property Id As Long
            Get
                ' Uses the same packing as GetId: table 5 and row 3 give 5 + 3·2^32 = 12884901893.
                ' The CLng widens the row before the shift, because VB masks a shift of a 32-bit
                ' Integer by 32 to a shift of 0, which would leave the row in the low half.
                Return _tableID + (CLng(_rowId) << 32)
            End Get
        End Property













#Region "Debugging helpers"
#End Region

        Friend Shared Function GetId(tableIdValue As Integer, rowIdValue As Integer) As Long
            Return tableIdValue + (CLng(rowIdValue) << 32)
        End Function

        Friend Shared Function GetTableId(id As Long) As Integer
            ' Subtracts the high half that GetTableRowId reads, so from 12884901893 it removes
            ' 3·2^32 and leaves 5.
            Return CInt(id - (CLng(CInt(id >> 32)) << 32))
        End Function

        Friend Shared Function GetTableRowId(id As Long) As Integer
            ' An arithmetic shift right by 32 keeps only the high half, so 12884901893 gives 3.
            Return CInt(id >> 32)
        End Function

    End Class

End Namespace
