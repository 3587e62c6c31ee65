Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues
    ''' <summary>
    ''' Holds the value of a table reference, i.e. a pointer to a row in some other table
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public NotInheritable Class ReferenceValue : Inherits CellValueSingle
        Implements IComparable(Of ReferenceValue)

        Private _referencedTableKeyValue As Integer
        Private _referencedRowKeyValue As Integer

        ''' <summary>
        ''' Indicates whether we are talking about a reference that does not point to
        ''' anything.
        ''' </summary>
        ''' <value><c>true</c> if this instance is null reference; otherwise, <c>false</c>.</value>
        Public ReadOnly Property IsNullReference As Boolean
            Get
                ' A zero in either key counts as pointing at nothing, even when the other key is
                ' set.
                Return _referencedTableKeyValue = 0 OrElse _referencedRowKeyValue = 0
            End Get
        End Property

        ''' <summary>
        ''' Gets the internal raw value of the table key reference.
        ''' </summary>
        ''' <value>The table key value.</value>
        Public ReadOnly Property TableKeyValue As Integer
            Get
                Return _referencedTableKeyValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the internal raw value of the row key reference.
        ''' </summary>
        ''' <value>The row key value.</value>
        Public ReadOnly Property RowKeyValue As Integer
            Get
                Return _referencedRowKeyValue
            End Get
        End Property

        Friend ReadOnly Property FullValue As Long
            Get
                ' The table key goes in the low 32 bits and the row key in the high 32 bits. For
                ' example, table 3 and row 5 give 5 × 2^32 + 3 = 21474836483. This must stay in
                ' step with ComputeFullKey, GetTableKey and GetRowKey.
                Return CType(_referencedTableKeyValue, Long) + (CType(_referencedRowKeyValue, Long) << 32)
            End Get
        End Property

        ''' <summary>
        ''' Gets the hash code for the object, ignoring the type code. Should only be
        ''' relevant when overriding <seealso cref="CellValueBase.Equals(CellValueBase)"/>.
        ''' </summary>
        ''' <returns>Hash code of the underlying value.</returns>
        Public Overrides Function GetHashCode() As Integer
            ' This uses the same two fields as Equals, so values that are equal hash the same.
            Return _referencedTableKeyValue.GetHashCode Xor _referencedRowKeyValue.GetHashCode
        End Function

        ''' <summary>
        ''' Determines whether the specified <see cref="ReferenceValue" /> is equal
        ''' to this instance.
        ''' </summary>
        ''' <param name="other">The <see cref="ReferenceValue" /> to compare with this objectComparer.</param>
        ''' <returns><c>true</c> if equal; otherwise, <c>false</c>.</returns>
        Public Overrides Function Equals(other As CellValueBase) As Boolean
            ' A null or any other cell value type is never equal to a reference.
            If TypeOf other Is ReferenceValue Then
                Dim o = CType(other, ReferenceValue)
                Return _referencedTableKeyValue = o._referencedTableKeyValue AndAlso _referencedRowKeyValue = o._referencedRowKeyValue
            Else
                Return False
            End If
        End Function

        Public ReadOnly Property TableKey As TableKey
            Get
                Return New TableKey(_referencedTableKeyValue)
            End Get
        End Property

        Public Function TryGetTable(model As Model, ByRef table As Table) As Boolean
            ' model.Helper must be a ModelHelper, or the cast throws.
            Return model.Helper.TryGetTable(Me, table)
        End Function

        Public ReadOnly Property RowKey As RowKey
            Get
                Return New RowKey(_referencedRowKeyValue)
            End Get
        End Property

        Public Function TryGetRow(model As Model, ByRef row As Row) As Boolean
            Return model.Helper.TryGetTableRow(Me, row)
        End Function

        Public Overrides Function ToString() As String
            ' The "@" prefix matches the Type code of this value.
            Return "@" + String.Format(
                System.Globalization.CultureInfo.CurrentCulture,
                "{0}/{1}",
                _referencedTableKeyValue.ToString(),
                _referencedRowKeyValue.ToString()
            )
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return "@"
            End Get
        End Property

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.Reference
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
            ' The field code is written only when asked for, so the record is 9 or 8 bytes long.
            ' AppendToStream must write the same layout.
            If prefixWithFieldCode Then writer.WriteByte(StreamFieldTypeCode.Reference)
            writer.WriteInt32(_referencedTableKeyValue)
            writer.WriteInt32(_referencedRowKeyValue)
        End Sub

        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)
            ' This must match AppendToStreamSection byte for byte: optional code 9, then the table
            ' key, then the row key.
            If prefixWithFieldCode Then stream.WriteByte(StreamFieldTypeCode.Reference)
            stream.WriteInt32(_referencedTableKeyValue)
            stream.WriteInt32(_referencedRowKeyValue)
        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                ' Only the row key is exposed here. The table key is not part of this value.
                Return RowKey
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' A failure while formatting is shown as text so the debugger display never
                ' throws.
                Try
                    Return String.Format("{0}/{1}", TableKeyValue, RowKeyValue)
                Catch ex As Exception
                    Return String.Format("Error: {0}", ex.Message)
                End Try
            End Get
        End Property

        Friend Shared Function ComputeFullKey(tableKeyValue As Integer, rowKeyValue As Integer) As Long
            Return CType(tableKeyValue, Long) + (CType(rowKeyValue, Long) << 32)
        End Function

        Friend Shared Function GetTableKey(fullKeyValue As Long) As Integer
            ' This subtracts the high half instead of masking it. For 21474836483 the high half is
            ' 5, and 21474836483 − 5 × 2^32 = 3.
            Return CType(fullKeyValue - (CType(CType(fullKeyValue >> 32, Integer), Long) << 32), Integer)
        End Function

        Friend Shared Function GetRowKey(fullKeyValue As Long) As Integer
            ' For non-negative keys this recovers the row key stored by ComputeFullKey. For
            ' 21474836483 it gives 5.
            Return CType(fullKeyValue >> 32, Integer)
        End Function

        ''' <summary>
        ''' Compares the current object with another object of the same type.
        ''' </summary>
        ''' <param name="other">An object to compare with this object.</param>
        ''' <returns>
        ''' A value that indicates the relative order of the objects being compared.
        ''' The return value has the following meanings:
        ''' 
        ''' Value Meaning
        ''' 
        ''' Less than zero
        ''' This object is less than the <paramref name="other" /> parameter.
        ''' 
        ''' Zero
        ''' This object is equal to <paramref name="other" />.
        ''' 
        ''' Greater than zero
        ''' This object is greater than <paramref name="other" />.
        ''' </returns>
        Public Overloads Function CompareTo(other As ReferenceValue) As Integer Implements IComparable(Of ReferenceValue).CompareTo
            Return CompareToInternal(other)
        End Function

        ''' <summary>
        ''' Compares the current object with another object of the same type.
        ''' </summary>
        ''' <param name="other">An object to compare with this object.</param>
        ''' <returns>
        ''' A value that indicates the relative order of the objects being compared.
        ''' The return value has the following meanings:
        ''' 
        ''' Value Meaning
        ''' 
        ''' Less than zero
        ''' This object is less than the <paramref name="other" /> parameter.
        ''' 
        ''' Zero
        ''' This object is equal to <paramref name="other" />.
        ''' 
        ''' Greater than zero
        ''' This object is greater than <paramref name="other" />.
        ''' </returns>
        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
            ' Because the row key sits in the high half, non-negative keys sort by row key first
            ' and by table key second. The other value must be a non-null ReferenceValue, or the
            ' cast throws.
            Return FullValue.CompareTo(CType(other, ReferenceValue).FullValue)
        End Function
    End Class
End Namespace
