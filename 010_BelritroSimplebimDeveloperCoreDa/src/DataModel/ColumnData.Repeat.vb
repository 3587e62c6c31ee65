Imports System.Collections.Generic

Namespace DataModel

    ''' <summary>
    '''     Represents a table column's all data. When adding a cell into a table object, such as by using an Indexer, the cell is added to the underlying table's ColumnData object automatically.
    ''' </summary>
    ''' <remarks>If the column is empty, the underlying ColumnData's Data object might be Nothing.</remarks>
    Public Class ColumnData

        Private _table As Table

        ''' <summary>
        ''' Each distinct cell value maps to the rows holding it. Grouping relies on CellData
        ''' equality and hashing, so rows with equal cells share one RowCollection.
        ''' </summary>
        Private _data As Dictionary(Of CellData, Query.RowCollection)

        ''' <summary>
        '''     Returns the underlying table object that this ColumnData object comes from.
        ''' </summary>
        Public ReadOnly Property Table As Table
            Get
                Return _table
            End Get
        End Property

        ''' <summary>
        '''     Returns cell datas and their row collections
        ''' </summary>
        Public ReadOnly Property Data As Dictionary(Of CellData, Query.RowCollection)
            Get
                Return _data
            End Get
        End Property

        ''' <summary>
        '''     Initializes a new instance of the ColumnData class by specifying the column.
        ''' </summary>
        ''' <param name="column">The column to create ColumnData object for.</param>
        Public Sub New(column As ColumnBase)
            ' When no rows are given, every row of the column's own table is grouped.
            Initialize(column, column.Table.Rows)
        End Sub

        ''' <summary>
        '''     Initializes a new instance of the ColumnData class by specifying the column and rows.
        ''' </summary>
        ''' <param name="column">The column to create ColumnData object for.</param>
        ''' <param name="rows">The rows to add in this column's data.</param>
        Public Sub New(column As ColumnBase, rows As IEnumerable(Of Row))
            ' rows may be any subset. Cells are read by this column's index, so the rows are
            ' expected to have that cell position.
            Initialize(column, rows)
        End Sub

        ''' <summary>
        ''' This builds _data from scratch. Example: rows whose cells hold A, B, A give two entries,
        ''' A mapped to rows 1 and 3 and B to row 2. Empty input leaves an empty dictionary, not
        ''' Nothing.
        ''' </summary>
        Private Sub Initialize(column As ColumnBase, rows As IEnumerable(Of Row))
            Dim rc As Query.RowCollection = Nothing
            _table = column.Table
            Dim key As Identification.ColumnKey = column.Key
            ' The column key's value is used as the cell index inside each row.
            Dim columnIndex As Integer = key.Value
            _data = New Dictionary(Of CellData, Query.RowCollection)
            For Each r As Row In rows
                Dim newCellData As New CellData(r.Cells(columnIndex))
                ' When the value is new, an empty collection is registered before the row is
                ' added.
                If Not _data.TryGetValue(newCellData, rc) Then
                    rc = New Query.RowCollection
                    _data.Add(newCellData, rc)
                End If
                ' Rows are appended in input order, so each group keeps that order.
                rc.Add(r)
            Next
        End Sub
    End Class
End Namespace
