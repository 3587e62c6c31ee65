Namespace DataModel

''' <summary>
''' Enumerates the cells of a column.
''' </summary>

Public Class FullAccessColumnCellEnumerator
    Implements IEnumerator(Of Cell)

#Region "Private Members"

    Private _column As ColumnBase
    Private _rowEnumerator As IEnumerator(Of Row)
    Private _disposed As Boolean = False  ' To detect redundant calls to Dispose

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a new cell enumerator.
    ''' </summary>
    ''' <param name="column"></param>
    Friend Sub New(column As ColumnBase)
        ' The enumerator walks the table's rows rather than the column, so it yields one cell per
        ' row. A Nothing column throws here, before any field is set.
        _rowEnumerator = column.Table.Rows.GetEnumerator
        _column = column
    End Sub

#End Region

#Region "Public Properties"


    Public ReadOnly Property Current() As Cell Implements IEnumerator(Of Cell).Current
        Get
            ' The cell is looked up by column key on every read. This is valid only after MoveNext
            ' has returned True, just as for the row enumerator.
            Return _rowEnumerator.Current.Cells(_column.Key.Value)
        End Get
    End Property

    Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property

    ''' <summary>
    '''Moves to the next Cell in the collection. 
    ''' </summary>
    ''' <returns>False if no more Cells are included in the collection. 
    ''' Otherwise true.</returns>
    Public Function MoveNext() As Boolean Implements IEnumerator(Of Cell).MoveNext
        ' The cell position has no state of its own, so advancing the rows advances the cells.
        Return _rowEnumerator.MoveNext()
    End Function

    ''' <summary>
    ''' Removes the position of the pointer.
    ''' </summary>
    Public Sub Reset() Implements IEnumerator(Of Cell).Reset
        _rowEnumerator.Reset()
    End Sub

    ''' <summary>
    ''' Disposes the Row Cell Enumerator object.
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                _column = Nothing
                _rowEnumerator = Nothing
            End If
        End If
        ' After the first call both fields are Nothing, so MoveNext, Reset and Current cannot be
        ' used afterwards.
        Me._disposed = True
    End Sub

#End Region

#Region "Public Procedures"

    ''' <summary>
    ''' Sub to dispose the Cell Enumerator for this column.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class

End Namespace
