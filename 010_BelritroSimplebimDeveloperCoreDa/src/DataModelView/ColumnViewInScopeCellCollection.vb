Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView
    ''' <summary>
    ''' Collection of InScope Cells for the ColumnView
    ''' </summary>
    Public Class ColumnViewInScopeCellCollection
        Implements IEnumerable(Of Cell)

        Private ReadOnly _parent As ColumnView

        Friend Sub New(parent As ColumnView)
            Me._parent = parent

        End Sub

        ''' <summary>
        ''' Returns a Generic enumerator for the Cells that are In Scope
        ''' </summary>
        ''' <returns></returns>
        Public Function GetEnumerator() As IEnumerator(Of Cell) Implements IEnumerable(Of Cell).GetEnumerator
            ' Each call builds a new enumerator over the parent's table and model column cells.
            ' Separate For Each loops therefore never share a position.
            Return New ColumnViewInScopeCellCollectionEnumerator(Me._parent.Table, Me._parent.ModelColumn.Cells)
        End Function

        ''' <summary>
        ''' Returns a non generic enumerator for the Cells
        ''' </summary>
        ''' <returns></returns>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Non-generic callers get the same enumerator as generic ones.
            Return Me.GetEnumerator()
        End Function

    End Class


End Namespace
