Imports System.Data.SQLite
Imports System.String
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel


    ''' <summary>
    ''' A row in a SQLite database.
    ''' </summary>
    Partial Public NotInheritable Class SQLiteRow
        Inherits DatabaseRow

#Region "Constructors/destructors"
        ''' <summary>
        ''' Create a new row object associated with the given row that can be modified.
        ''' </summary>
        Friend Sub New(ByVal table As SQLiteTable, ByVal keyValue As Integer)
            ' Always passes True for isNew, so this constructor is for rows that are to be created
            ' in the table.
            MyClass.New(table, keyValue, True)
        End Sub

        ''' <summary>
        ''' The cell collection is created before the insert, so it exists even if InsertRow fails.
        ''' </summary>
        Private Sub InitializeRow(ByVal isNew As Boolean)
            Me.mCells = New SQLiteRowCellCollection(Me)
            If isNew Then
                ' Only a new row writes its key to the table here. Existing rows are not touched.
                Me.SQLiteTable.InsertRow(Me.Key.Value)
            End If
            ' Cells count as loaded for both new and existing rows until ForceCellReload or a
            ' reference change resets the cache.
            Me.mIsCellsLoaded = True
        End Sub

#End Region


#Region "Fields"
        Private mAddingNewCellsOnly As Boolean
        Private mIsCellsLoaded As Boolean
        Private mCells As SQLiteRowCellCollection

#End Region

#Region "Friend properties"

        ''' <summary>
        ''' Parent table of the row.
        ''' </summary>
        Public ReadOnly Property SQLiteTable() As SQLiteTable
            Get
                ' CType throws InvalidCastException if the parent table is not a SQLiteTable.
                Return CType(Me.Table, SQLiteTable)
            End Get
        End Property

        Friend Function IsCellsLoaded() As Boolean
            Return mIsCellsLoaded
        End Function

        Friend Sub SetCellsLoaded(ByVal value As Boolean)
            mIsCellsLoaded = value
        End Sub

#End Region

#Region "Public properties"
        ''' <summary>
        ''' Set this property to True to enforce the row to add new cells only and preserve existing ones. Cells that are already represented within the database wont be updated.
        ''' </summary>
        Public Property AddingNewCellsOnly() As Boolean
            Get
                Return mAddingNewCellsOnly
            End Get
            Set(ByVal value As Boolean)
                mAddingNewCellsOnly = value
            End Set
        End Property

        ''' <summary>
        ''' Forces the CellCollection to reload the cell information once being requested. Note, that reloading all Cells is an expensive action.
        ''' </summary>
        Public Sub ForceCellReload()
            Me.mCells.ResetCellCache()
        End Sub
#End Region

        ''' <summary>
        ''' Retrieves the full collection of cells.
        ''' </summary>
        Public Overrides ReadOnly Property Cells() As RowCellCollection
            Get
                Return Me.mCells
            End Get

        End Property

#Region "Public methods"
        ''' <summary>
        ''' Returns True if the row contains a cell of the given key.
        ''' </summary>
        Public Function ContainsCell(ByVal key As ColumnKey) As Boolean
            Dim cell As Cell = Me.GetCell(key)
            ' The collection returns a cell for every key, so presence is judged by Status rather
            ' than by Nothing.
            Return cell.Status = CellStatus.Available
        End Function


        ''' <summary>
        ''' Returns a cell instance for the given key.
        ''' </summary>
        Public Function GetCell(ByVal key As CellKey) As Cell
            Return Me.GetCell(key.ColumnKey)
        End Function

        ''' <summary>
        ''' Returns a cell instance fo the given key.
        ''' </summary>
        Public Function GetCell(ByVal key As ColumnKey) As Cell
            Return Me.mCells(key)
        End Function
#End Region

        ''' <summary>
        ''' Adding or removing a reference clears the cached cells, so the next access reads them
        ''' again.
        ''' </summary>
        Protected Friend Overrides Sub ReferencedByAdded()
            Me.mCells.ResetCellCache()
        End Sub

        Protected Friend Overrides Sub ReferencedByRemoved()
            Me.mCells.ResetCellCache()
        End Sub


    End Class

End Namespace
