' Indexes the rows of one group column by cell value: a dictionary maps each value to its rows,
' and rows with an empty value are kept apart in their own collection. The column's identity, type
' and aggregation are read from the parent column on every call. Both containers start empty, and
' Values and EmptyValueRows hand out the stored instances, so whatever code fills the index does
' so through them.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView

    Public Class RowViewGroupColumnValueIndex 

#Region "Constructor / Destructor"

        ''' <summary>
        ''' Creates a value index for a group column
        ''' </summary>
        ''' <param name="parent">The group column this object belongs to</param>
        Friend Sub New(ByVal parent As RowViewGroupColumn)
            _groupColumn = parent
            _emptyValueRows = New RowViewCollection()
            _valueRows = New Dictionary(Of CellValueBase, RowViewCollection)()
        End Sub

#End Region

#Region "Method Section"

        ''' <summary>
        ''' A miss returns a new empty collection that is not stored, so adding rows to it leaves
        ''' the index unchanged. Dictionary throws ArgumentNullException when value is Nothing.
        ''' </summary>
        Public Function GetRowsForCellValue(ByVal value As CellValueBase) As RowViewCollection
            Dim result As RowViewCollection = Nothing

            ' Matching depends on how CellValueBase defines equality and hash codes.
            If (_valueRows.TryGetValue(value, result)) Then
                Return result
            End If

            Return New RowViewCollection
        End Function

        Public Function TryGetRowsForCellValue(ByVal value As CellValueBase, ByRef rows As RowViewCollection) As Boolean
            ' Unlike GetRowsForCellValue, a miss returns False and leaves rows as Nothing.
            Return _valueRows.TryGetValue(value, rows)
        End Function


#End Region

#Region "Properties Section"

        Public ReadOnly Property GroupColumn As RowViewGroupColumn
            Get
                Return _groupColumn
            End Get
        End Property

        Public ReadOnly Property ColumnIdentity As Identification.IdentityBase
            Get
                Return _groupColumn.Identity
            End Get
        End Property

        Public ReadOnly Property ColumnType As DataModel.Columns.ColumnType
            Get
                Return _groupColumn.ColumnType
            End Get
        End Property

        Public ReadOnly Property ColumnAggregationType As AggregationType
            Get
                Return _groupColumn.AggregationType
            End Get
        End Property

        ''' <summary>
        ''' Rows with an empty value are counted only here, never in Values.
        ''' </summary>
        Public ReadOnly Property HasEmptyValueRows As Boolean
            Get
                Return _emptyValueRows.Count > 0
            End Get
        End Property

        Public ReadOnly Property EmptyValueRows As RowViewCollection
            Get
                Return _emptyValueRows
            End Get
        End Property

        Public ReadOnly Property Values As Dictionary(Of CellValueBase, RowViewCollection)
            Get
                Return _valueRows
            End Get
        End Property

#End Region ' Properties


#Region "Private variables"
        Private _groupColumn As RowViewGroupColumn
        Private _emptyValueRows As RowViewCollection
        Private _valueRows As Dictionary(Of CellValueBase, RowViewCollection)
#End Region

    End Class

End Namespace
