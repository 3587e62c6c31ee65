Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns


Namespace DataModel

Public NotInheritable Class FullAccessRow
    Inherits Row
#Region "Public Methods"

    ''' <summary>
    ''' Returns the Cell Collection (Full Access) of the current row.
    ''' </summary>
    Public Overrides ReadOnly Property Cells As RowCellCollection
        Get
            MyBase.CheckDisposed()
            Return MyBase._cells
        End Get
    End Property

    ''' <summary>
    ''' Initializes the Cell-list (FULL ACCESS) of the row.
    ''' </summary>
    Friend Sub EnsureCellList()
        ' This fails if _cells is Nothing, as it is after DisposeAll, or if it is not a
        ' FullAccessRowCellCollection.
        CType(MyBase._cells, FullAccessRowCellCollection).EnsureCellList()
    End Sub

    ''' <summary>
    ''' Disposes the row and the cell collection (full access).
    ''' If the collection has non-disposed cells, they will be disposed
    ''' independently of their status (without updating the status again).
    ''' </summary>
    Friend Overrides Sub DisposeAll()
        ' A repeated call returns here, so the cells are disposed at most once.
        If MyBase.IsDisposed = True Then Exit Sub
        If Not Me._cells Is Nothing Then
            CType(Me._cells, FullAccessRowCellCollection).DisposeAll()
        End If
        ' The cells are disposed before the row itself, and the field is cleared only after the
        ' base call.
        MyBase.DisposeAll()
        Me._cells = Nothing
    End Sub

#End Region

End Class

End Namespace
