' Walks the cells of one column by stepping through the rows of the column's table and, for each
' row, picking out the cell stored under the column's key. MoveNext and Reset go straight to the
' row enumerator, so cells come out in row order. Current reads the cell anew each time and is
' only meaningful after MoveNext has returned True.
Imports System.Collections.Generic

Namespace DataModel

  Public Class MemoryStreamColumnCellEnumerator : Implements IEnumerator(Of Cell)
#Region "Fields"
    Private _column As ColumnBase
    Private _enumerator As IEnumerator(Of Row)
    Private _disposed As Boolean
#End Region

#Region "Constructor"
    Friend Sub New(column As ColumnBase)
      MyBase.New()
      Me._column = column
      ' The row enumerator is taken once, here, so the walk uses the enumerator that
      ' TableRowCollection hands out at construction time.
      Me._enumerator = CType(Me._column.Table.Rows, TableRowCollection).GetEnumerator
    End Sub
#End Region

#Region "IEnumerator(Of Cell) implementation"
    Public ReadOnly Property Current As Cell Implements IEnumerator(Of Cell).Current
      Get
        Dim row = Me._enumerator.Current
        ' No cell is cached between reads; each access looks the cell up again through the current
        ' row's Cells collection by the column key.
        Return CType(row.Cells(Me._column.Key), Cell)
      End Get
    End Property
#End Region

#Region "IEnumerator implementation"
    Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
      Get
        Return Me.Current
      End Get
    End Property
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
      ' Returns False once the last row has been passed, after which Current must not be read.
      Return Me._enumerator.MoveNext
    End Function
    Public Sub Reset() Implements IEnumerator.Reset
      Me._enumerator.Reset()
    End Sub
#End Region

#Region "IDisposable implementation"
    ''' <summary>IDisposable</summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
      ' The flag makes repeated Dispose calls harmless, and the references are dropped only when
      ' disposing is True.
      If Not Me._disposed Then
        If disposing Then
          Me._column = Nothing
          Me._enumerator = Nothing
        End If
      End If
      Me._disposed = True
    End Sub
    ''' <summary>IDisposable</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
      Call Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region

  End Class

End Namespace
