Imports System.Collections
Imports System.Collections.Generic

Namespace DataModel

    ''' <summary>
    '''     A non-generic user-friendly wrapper class to work with cell objects in the same table column. A ColumnCellCollection object is created by the GetColumnCellEnumerator method of a Table object.
    ''' </summary>
    Public Class ColumnCellCollection
        Implements IEnumerable(Of Cell)

        ''' <summary>
        '''     The ColumnBase object that this ColumnCellCollection object refers to.
        ''' </summary>
        Private _column As ColumnBase

        ''' <summary>
        '''     Indicates that this object has been disposed.
        ''' </summary>
        Private _isDisposed As Boolean

        ''' <summary>
        '''     Initializes a new instance of the ColumnCellCollection class.
        ''' </summary>
        ''' <param name="parent">The ColumnBase object that this ColumnCellCollection referrs to.</param>
        <CLSCompliant(False)>
        Friend Sub New(parent As ColumnBase)
            _column = parent
        End Sub

        ''' <summary>
        '''     Returns number of cell objects this ColumnCellCollection encompasses.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                ' One cell per table row is assumed, so the count is the table's current row
                ' count. It is read on each call without enumerating, so rows added later are
                ' included.
                EnsureObjectUsability()
                Return _column.Table.Rows.Count
            End Get
        End Property

        ''' <summary>
        '''     Returns an System.Collections.Generic.IEnumerator(Of Cell) that can be used to loop through the cell objects in this ColumnCellCollection object.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Cell) Implements IEnumerable(Of Cell).GetEnumerator

            ' This check must come before _column is used, because Dispose sets _column to
            ' Nothing. A disposed collection throws ObjectDisposedException here.
            EnsureObjectUsability()

            ' The owning table produces the cells for this column, so enumeration order follows
            ' the table.
            Return _column.Table.GetColumnCellEnumerator(_column)
        End Function

        ''' <summary>
        ''' This is the non-generic IEnumerable entry point. It forwards to the generic version so
        ''' both paths share the disposal check.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        '''     Indicates whether this object has been disposed.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        '''     Immediately releases the unmanaged resources used by this object.
        ''' </summary>
        ''' <remarks>Disposing a ColumnCellCollection makes it unusable.</remarks>
        Friend Sub Dispose()
            ' Dropping the reference stops a disposed collection from keeping the column alive.
            ' Nothing sets the field again, so disposal cannot be undone.
            _column = Nothing
            _isDisposed = True
        End Sub

        ''' <summary>
        '''     Ensures that this object can be used.
        ''' </summary>
        ''' <exception cref="ObjectDisposedException"></exception>
        Private Sub EnsureObjectUsability()
            ' While usable this returns early. The exception carries the runtime type's full name.
            If Not IsDisposed Then Return
            Throw New ObjectDisposedException(Me.GetType().FullName)
        End Sub
    End Class
End Namespace
