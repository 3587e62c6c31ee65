Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    ''' <summary>
    ''' Represents an index over a RowView collection based on the distinct values of one of the columns involved
    ''' in a group.
    ''' </summary>
    Public Class RowViewGroupColumnValueIndex

#Region "Internal State"

        ''' <summary>
        ''' Fixed at construction, and ColumnIdentity, ColumnType and ColumnAggregationType all read
        ''' through this one column.
        ''' </summary>
        Private ReadOnly _groupColumn As RowViewGroupColumn

        ''' <summary>
        ''' Rows with the empty value are kept here rather than in _values, and the value lookups
        ''' below never consult this collection.
        ''' </summary>
        Private ReadOnly _emptyValueRows As RowViewCollection
        ''' <summary>
        ''' Lookups depend on CellValueBase equality and hashing, so two equal cell values must hash
        ''' alike to reach the same row collection.
        ''' </summary>
        Private ReadOnly _values As Dictionary(Of CellValueBase, RowViewCollection)

#End Region

        ''' <summary>
        ''' Create a new group column value index as specified.
        ''' </summary>
        ''' <param name="parent">The group column with which the index is to be associated.</param>
        Friend Sub New(parent As RowViewGroupColumn)

            ' Retain the parent
            _groupColumn = parent

            ' Create the null index.
            _emptyValueRows = New RowViewCollection

            ' Create the values
            _values = New Dictionary(Of CellValueBase, RowViewCollection)

        End Sub

        ''' <summary>
        ''' Gets a reference to the group column associated with this index.
        ''' </summary>
        Public ReadOnly Property GroupColumn() As RowViewGroupColumn
            Get
                Return _groupColumn
            End Get
        End Property

        ''' <summary>
        ''' Gets the column identity of the group column to which this index applies.
        ''' </summary>
        Public ReadOnly Property ColumnIdentity() As IdentityBase
            Get
                Return _groupColumn.Identity
            End Get
        End Property

        ''' <summary>
        ''' Gets the ColumnType of the column operation associated with this index.
        ''' </summary>
        Public ReadOnly Property ColumnType() As ColumnType
            Get
                Return _groupColumn.ColumnType
            End Get
        End Property

        ''' <summary>
        ''' Gets the fixed AggregationType of the column operation associated with this index.
        ''' </summary>
        Public ReadOnly Property ColumnAggregationType() As AggregationType
            Get
                Return _groupColumn.AggregationType
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the index contains any rows with the empty value.
        ''' </summary>
        Public ReadOnly Property HasEmptyValueRows() As Boolean
            Get
                Return _emptyValueRows.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Gets a ReadOnly collection containing the view rows in the index with the empty value.
        ''' </summary>
        Public ReadOnly Property EmptyValueRows() As RowViewCollection
            Get
                Return _emptyValueRows
            End Get
        End Property

        ''' <summary>
        ''' Gets a mutable reference to the index values and corresponding row view collections.
        ''' </summary>
        Public ReadOnly Property Values() As Dictionary(Of CellValueBase, RowViewCollection)
            Get
                ' Callers that add or remove entries change this index directly, because the live
                ' dictionary is returned rather than a copy.
                Return _values
            End Get
        End Property

        ''' <summary>
        ''' Return the row view collection in the index containing the supplied value.
        ''' </summary>
        ''' <param name="value">The value for which to find the corresponding group row.</param>
        ''' <returns>The RowView collection holding the rows to which the supplied value applies, if found or an empty collection.</returns>
        Public Function GetRowsForCellValue(value As CellValueBase) As RowViewCollection

            Dim rows As RowViewCollection = Nothing

            ' A Nothing value makes TryGetValue throw instead of returning the empty-value rows.
            If _values.TryGetValue(value, rows) Then
                ' This is the live collection held by the index, so changes to it alter the index.
                Return rows
            Else
                ' A fresh collection on each miss, so adding to it never changes the index.
                Return New RowViewCollection
            End If

        End Function

        ''' <summary>
        ''' Try and return the row view collection in the index containing the supplied value.
        ''' </summary>
        ''' <param name="value">The value for which to find the corresponding group row.</param>
        ''' <param name="rows">On return, the RowView collection holding the rows to which the supplied value applies, if found.</param>
        ''' <returns>True if the value is present in the group column index, False otherwise.</returns>
        Public Function TryGetRowsForCellValue(value As CellValueBase, ByRef rows As RowViewCollection) As Boolean
            ' On a miss, rows is set to Nothing. Callers must check the result before using rows.
            Return _values.TryGetValue(value, rows)
        End Function

    End Class

End Namespace
