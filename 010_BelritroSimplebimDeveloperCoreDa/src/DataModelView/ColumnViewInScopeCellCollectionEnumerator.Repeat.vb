Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView

    ''' <summary>
    ''' Implements the IEnumerator interface for the ColumnViewInScopeCellCollection class.  Only exposes cells within 
    ''' in-scope rows.
    ''' </summary>
    Public Class ColumnViewInScopeCellCollectionEnumerator
        Implements System.Collections.Generic.IEnumerator(Of Cell)
        ''' <summary>
        ''' Cells are filtered lazily against the table's in-scope rows on each MoveNext. A row
        ''' changing scope during enumeration affects the cells not yet reached.
        ''' </summary>
        Private _table As TableView
        Private _enumCells As System.Collections.Generic.IEnumerator(Of Cell)
        Private disposed As Boolean = False

        Friend Sub New(ByVal table As TableView,
                          ByVal cells As ColumnCellCollection)

            MyBase.New
            Me._table = table
            Me._enumCells = cells.GetEnumerator

        End Sub

        ''' <summary>
        ''' Gets the element in the collection at the current position of the enumerator.
        ''' </summary>
        Public ReadOnly Property Current() As Cell Implements System.Collections.Generic.IEnumerator(Of Cell).Current
            Get
                ' After MoveNext returns True, this is always a cell whose row is in scope.
                Return Me._enumCells.Current
            End Get
        End Property
        ''' <summary>
        ''' Gets the current element in the collection.
        ''' </summary>
        Private ReadOnly Property CurrentObj() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property
        ''' <summary>
        ''' Advances the enumerator to the next element in the collection.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext

            ' Cells of out-of-scope rows are skipped. If no row is in scope, this consumes the
            ' whole column and returns False. Each step costs one InScopeRows.Contains lookup.
            Do While Me._enumCells.MoveNext
                If Me._table.InScopeRows.Contains(Me._enumCells.Current.Row) Then
                    Return True
                End If
            Loop
            Return False

        End Function
        ''' <summary>
        ''' Sets the enumerator to its initial position, which is before the first element in the collection.
        ''' </summary>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset

            ' Delegates entirely to the wrapped enumerator, so reset support is whatever that
            ' enumerator provides.
            Me._enumCells.Reset()

        End Sub
        ''' <summary>
        ''' Free up resources that the enumerator is hanging on to.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            ' The flag makes repeated Dispose calls harmless. After disposal the fields are
            ' Nothing, so MoveNext and Current must not be called.
            If Not Me.disposed Then
                If disposing Then
                    Me._table = Nothing
                End If
                Me._enumCells = Nothing
            End If

            Me.disposed = True

        End Sub
        ''' <summary>
        ''' Free up resources that the enumerator is hanging on to.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            Me.Dispose(True)
            GC.SuppressFinalize(Me)

        End Sub

    End Class

End Namespace
