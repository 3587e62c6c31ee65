Namespace DataModel.ReferencedBy
  ''' <summary>
  ''' Keeps back-references in a HashSet. Duplicates are ignored, lookup and removal cost the same
  ''' at any size, and enumeration order is not defined.
  ''' </summary>
  <DebuggerDisplay("{DebuggerDisplayValue}")>
  Friend Class ReferencedByRowsContainerSet
    Inherits ReferencedByRowsContainerBase

    Private mRows As HashSet(Of Integer)

    ''' <summary>
    ''' The set a list container grows into, holding the list's rows.
    ''' </summary>
    Friend Sub New(ByVal list As ReferencedByRowsContainer)
      MyBase.New(list.ParentColumnIndex, list.ParentRowIndex)
      mRows = New HashSet(Of Integer)(list)
    End Sub

    Friend Overrides Sub Add(ByVal rowKeyValue As Integer)
      mRows.Add(rowKeyValue)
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
      mRows.Clear()
      ' After this, every other member fails on the null set, so Close must be the last call.
      mRows = Nothing
    End Sub

    Friend Overrides Sub AppendToRowReferenceList(list As CellValues.ReferenceValueList)
      ' Rows must not be added or removed while this runs, because the HashSet enumerator throws
      ' if the set changes.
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
      ' Drops spare capacity. A later Add may grow the set again.
      mRows.TrimExcess()
    End Sub

    ''' <summary>
    ''' The set must stay unchanged while this enumerator is in use, or MoveNext throws.
    ''' </summary>
    Friend Overrides Function GetEnumeratorInternal() As Global.System.Collections.Generic.IEnumerator(Of Integer)
      Return mRows.GetEnumerator()
    End Function

    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property DebuggerDisplayValue As String
      Get
        Try
          Return String.Format("{0}[{1}][{2}x]", ParentColumnIndex, ParentRowIndex, Me.Count)
        Catch ex As Exception
          Return ex.Message
        End Try
      End Get
    End Property

  End Class
End Namespace
