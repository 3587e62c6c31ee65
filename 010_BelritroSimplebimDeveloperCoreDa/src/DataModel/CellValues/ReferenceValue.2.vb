Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports System.ComponentModel

Namespace DataModel.CellValues

    ''' <summary>
    ''' Points to one row of one table; the table id and row id pair is its identity for equality,
    ''' hashing and serialization.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public NotInheritable Class ReferenceValue
        Inherits CellValueSingle

        Private ReadOnly _tableID As Integer
        Private ReadOnly _rowId As Integer

        ''' <summary>
        ''' Unpacks a packed id: the table id comes from the low 32 bits and the row id from the
        ''' high 32 bits.
        ''' </summary>
        Friend Sub New(id As Long)
            _tableID = GetTableId(id)
            _rowId = GetTableRowId(id)
        End Sub

        Friend Sub New(tableIdValue As Integer, rowIdValue As Integer)
            _tableID = tableIdValue
            _rowId = rowIdValue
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
                ' Row id goes in the high 32 bits with the table id added below. For example,
                ' table 3, row 7 gives 7 * 2^32 + 3 = 30064771075. Must match GetId.
                Return _tableID + (CLng(_rowId) << 32)
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            Return _tableID.GetHashCode Xor _rowId.GetHashCode
        End Function

        Public Overrides Function Equals(other As CellValueBase) As Boolean
            ' Any other cell value type is unequal, even one holding the same numbers.
            If (TypeOf (other) Is ReferenceValue) Then
                Dim otherReference = CType(other, ReferenceValue)
                Return Me._tableID = otherReference._tableID AndAlso Me._rowId = otherReference._rowId
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Returns key to table value refers to
        ''' </summary>
        Public ReadOnly Property TableKey As TableKey
            Get
                Return New TableKey(Me._tableID)
            End Get
        End Property

        ''' <summary>
        ''' Trys to get table for the value
        ''' </summary>
        ''' <param name="model">Model to search in</param>
        ''' <param name="table">Resulting table, nothing if not found</param>
        ''' <returns></returns>
        Public Function TryGetTable(model As Model, ByRef table As Table) As Boolean
            ' model must not be Nothing; the lookup is left to the model's helper.
            Return model.Helper.TryGetTable(Me, table)
        End Function

        ''' <summary>
        ''' Returns key to row value refers to
        ''' </summary>
        Public ReadOnly Property RowKey As RowKey
            Get
                Return New RowKey(Me._rowId)
            End Get
        End Property

        ''' <summary>
        ''' Trys to get row for the value
        ''' </summary>
        ''' <param name="model">Model to search in</param>
        ''' <param name="row">Resulting row, nothing if not found</param>
        ''' <returns></returns>
        Public Function TryGetRow(model As Model, ByRef row As Row) As Boolean
            Return model.Helper.TryGetTableRow(Me, row)
        End Function

        ''' <summary>
        ''' Returns string representation
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.CurrentCulture, "table: {0}, row: {1}", _tableID.ToString, _rowId.ToString)
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return "reference"
            End Get
        End Property

        Public Overrides ReadOnly Property DataType As Columns.ColumnType
            Get
                Return Columns.ColumnType.Reference
            End Get
        End Property

        ''' <summary>
        ''' Layout is an optional code byte, then the table id, then the row id, each as Int32.
        ''' AppendToStream writes the same layout, so both must change together.
        ''' </summary>
        Friend Overrides Sub AppendToStreamSection(writer As Serialization.StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
            If prefixWithFieldCode Then writer.WriteByte(9)
            writer.WriteInt32(Me._tableID)
            writer.WriteInt32(Me._rowId)
        End Sub

        Friend Overrides Sub AppendToStream(stream As Serialization.ContiguousMemoryStream, prefixWithFieldCode As Boolean)
            If prefixWithFieldCode Then stream.WriteByte(9)
            stream.WriteInt32(Me._tableID)
            stream.WriteInt32(Me._rowId)
        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                ' Only the row key is exposed here; the table id is not part of it.
                Return Me.RowKey
            End Get
        End Property

#Region "Debugging helpers"
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' Guarded so the debugger display shows a message rather than failing.
                Try
                    Return String.Format("{0}:{1}", Me.TableId, Me.RowId)
                Catch ex As Exception
                    Return $"<Exception: {ex.Message}>"
                End Try
            End Get
        End Property
#End Region

        Friend Shared Function GetId(tableIdValue As Integer, rowIdValue As Integer) As Long
            Return tableIdValue + (CLng(rowIdValue) << 32)
        End Function

        Friend Shared Function GetTableId(id As Long) As Integer
            ' The arithmetic shift gives the high half, and subtracting it back leaves the low
            ' half: 30064771075 - (7 << 32) = 3. Both ids come back only for a non-negative table
            ' id, since a negative one borrows from the high half.
            Return CInt(id - (CLng(CInt(id >> 32)) << 32))
        End Function

        Friend Shared Function GetTableRowId(id As Long) As Integer
            Return CInt(id >> 32)
        End Function

    End Class

End Namespace
