' Presents one column's cells as an enumerable without storing any cells. Count and enumeration
' ask the parent column's table each time, so they follow the table's current rows. Once the
' Friend Dispose clears the parent, both throw ObjectDisposedException.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
Public Class ColumnCellCollection
    Implements IEnumerable(Of Cell)

    Friend Sub New(ByVal parent As ColumnBase)

        Me.myParent = parent

        Debug.Assert(parent IsNot Nothing)

    End Sub


    Private myParent As ColumnBase

    Public ReadOnly Property Count As Integer
        Get
            Me.EnsureNotDisposed()
            ' The column holds one cell per table row, so the count is simply the table's row
            ' count.
            Return Me.myParent.Table.Rows.Count
        End Get
    End Property

    ' Enumerator

    Public Function GetEnumerator() As IEnumerator(Of Cell) Implements IEnumerable(Of Cell).GetEnumerator
        Me.EnsureNotDisposed()
        Return Me.myParent.Table.GetColumnCellEnumerator(Me.myParent)
    End Function

    ''' <summary>
    ''' Non-generic enumeration goes through the generic method, so it runs the same disposal check.
    ''' </summary>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function


    ' Disposed

    Private myIsDisposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me.myIsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Drops the parent reference. Enumerating or reading Count afterwards throws ObjectDisposedException.
    ''' </summary>
    Friend Sub Dispose()
        Me.myParent = Nothing
        Me.myIsDisposed = True
    End Sub
    Private Sub EnsureNotDisposed()
        If Me.IsDisposed = True Then Throw New ObjectDisposedException(Me.GetType.FullName)
    End Sub

End Class
End Namespace
