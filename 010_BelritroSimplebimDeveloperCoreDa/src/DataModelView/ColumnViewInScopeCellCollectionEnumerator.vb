' Enumerates one column's cells but yields only those whose row belongs to the table view's
' in-scope rows. MoveNext advances the wrapped column-cell enumerator past out-of-scope cells, so
' after it returns True, Current is an in-scope cell.
Namespace DataModelView
  Public Class ColumnViewInScopeCellCollectionEnumerator
    Implements IEnumerator(Of DataModel.Cell)


    Private internalEnumerator As IEnumerator(Of DataModel.Cell)
    ''' <summary>
    ''' Its InScopeRows is read on every MoveNext call rather than captured once.
    ''' </summary>
    Private myTableView As TableView

    Friend Sub New(table As TableView, cells As DataModel.ColumnCellCollection)

      myTableView = table
      internalEnumerator = cells.GetEnumerator
    End Sub


#Region "IEnumerator(Of ColumnView) Implementation"
    Public ReadOnly Property Current As DataModel.Cell Implements IEnumerator(Of DataModel.Cell).Current
      Get
        Return internalEnumerator.Current
      End Get
    End Property
    Private ReadOnly Property IEnumerator_Current As Object Implements System.Collections.IEnumerator.Current
      Get
        Return Current
      End Get
    End Property
    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
      ' Example: cells for rows 1, 2, 3 with only row 2 in scope; the first call skips row 1 and
      ' stops on row 2, the second skips row 3 and returns False.
      While internalEnumerator.MoveNext
        If myTableView.InScopeRows.Contains(internalEnumerator.Current.Row) Then
          Return True
        End If
      End While
      Return False

    End Function
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
      internalEnumerator.Reset()
    End Sub
#End Region

#Region "IEnumerator(Of ColumnView) Implementation"
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Muster zum ordnungsgemäßen Löschen korrekt zu implementieren.
#Region "IDisposable Support"
    Private disposedValue As Boolean ' So ermitteln Sie redundante Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
      If Not disposedValue Then
        If disposing Then
          ' After these references are cleared, the enumerator cannot be used again.
          myTableView = Nothing
          internalEnumerator = Nothing
        End If
      End If
      disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      ' Ändern Sie diesen Code nicht. Fügen Sie oben im Bereinigungscode in Dispose(disposing As Boolean) ein.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

  End Class
End Namespace
