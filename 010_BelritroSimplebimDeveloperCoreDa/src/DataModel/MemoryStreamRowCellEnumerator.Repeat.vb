' Walks the cells of one row by stepping through the columns of the row's table and asking the row
' for the cell under each column's key. MoveNext and Reset go straight to the column enumerator,
' so cells come out in column order. Current fetches the cell from the owning table on every read,
' so a change made between reads shows up in the next one.
Imports System.Collections.Generic

Namespace DataModel

  Public Class MemoryStreamRowCellEnumerator : Implements IEnumerator(Of Cell)
#Region "Fields"
    Private _Row As MemoryStreamRow
    Private _enumerator As IEnumerator(Of ColumnBase)
    Private _disposed As Boolean
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Friend Sub New(parent As MemoryStreamRow)
      MyBase.New()
      Me._Row = parent
      ' The column enumerator is taken once, here, from the row's table; the walk follows that
      ' column collection's order.
      Me._enumerator = CType(Me._Row.Table.Columns, TableColumnCollection).GetEnumerator
    End Sub
#End Region

#Region "IEnumerator(Of RowCell) implementation"
    Public ReadOnly Property Current As Cell Implements IEnumerator(Of Cell).Current
      Get
        Dim column = Me._enumerator.Current
        ' The column key is passed to GetCell as the column index, which the row forwards with
        ' itself to the table's MemoryStreamGetCell.
        Return CType(Me._Row.GetCell(column.Key), Cell)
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
      ' Returns False once the last column has been passed, after which Current must not be read.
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
          Me._Row = Nothing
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
