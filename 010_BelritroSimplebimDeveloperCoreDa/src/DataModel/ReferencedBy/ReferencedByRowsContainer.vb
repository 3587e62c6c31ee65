Namespace DataModel.ReferencedBy
  ''' <summary>
  ''' Keeps back-references in a List in insertion order. Membership checks scan the whole list, so
  ''' Add, Remove and Contains slow down as Count grows.
  ''' </summary>
  <DebuggerDisplay("{DebuggerDisplayValue}")>
  Friend Class ReferencedByRowsContainer
    Inherits ReferencedByRowsContainerBase

    Private mRows As System.Collections.Generic.List(Of Integer)

    ''' <summary>
    ''' The list a single-row container grows into, starting with that row.
    ''' </summary>
    Friend Sub New(ByVal singleRow As ReferencedByRowsSingle)
      MyBase.New(singleRow.ParentColumnIndex, singleRow.ParentRowIndex)
      mRows = New System.Collections.Generic.List(Of Integer)
      mRows.Add(singleRow.ReferencedBy_Row)
    End Sub

    Friend Overrides Sub Add(ByVal rowKeyValue As Integer)
      ' This check keeps each row at most once. That matters because List.Remove drops only the
      ' first match, so one call removes the reference entirely.
      If mRows.Contains(rowKeyValue) = False Then
        mRows.Add(rowKeyValue)
      End If
    End Sub

    Friend Overrides Function Remove(rowKeyValue As Integer, fromRowKeyValue As Integer) As Boolean
      ' we are serving mRows with known parent index (=our row).
      ' the calling code does not know it, therefore we are doing the check here.
      If Me.ParentRowIndex <> rowKeyValue Then
        Return False
      End If

      Return mRows.Remove(fromRowKeyValue)
    End Function

    Friend Overrides Sub Close()
      ' The list is released without clearing it. Any later call fails on the null list.
      mRows = Nothing
    End Sub

    Friend Overrides Sub AppendToRowReferenceList(list As CellValues.ReferenceValueList)
      ' Rows are listed in the order they were added.
      For Each row As Integer In mRows
        list.Add(New CellValues.ReferenceValue(ParentColumnIndex, row))
      Next
    End Sub

    Friend Overrides Function Contains(rowKeyValue As Integer, fromRowKeyValue As Integer) As Boolean
      ' we are serving mRows with known parent index (=our row).
      ' the calling code does not know it, therefore we are doing the check here.
      If Me.ParentRowIndex <> rowKeyValue Then
        Return False
      End If

      Return mRows.Contains(fromRowKeyValue)
    End Function

    Friend Overrides ReadOnly Property Count As Integer
      Get
        Return mRows.Count
      End Get
    End Property

    Friend Overrides Sub Deflate()
      ' Shrinks capacity to Count. A later Add will grow it again.
      mRows.TrimExcess()
    End Sub

    Friend Overrides Function GetEnumeratorInternal() As Global.System.Collections.Generic.IEnumerator(Of Integer)
      Return mRows.GetEnumerator()
    End Function

    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property DebuggerDisplayValue As String
      Get
        Try
          Return String.Format("{0}[{1}][{2}]", ParentColumnIndex, ParentRowIndex, Me.Count)
        Catch ex As Exception
          Return ex.Message
        End Try
      End Get
    End Property

  End Class
End Namespace
