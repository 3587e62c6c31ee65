' Holds exactly one referencing row for a parent column and row, the smallest of the referenced-by
' containers. It cannot grow or shrink in place: Add and Remove throw, and
' ReferencedByRowsContainer's constructor takes this object and starts its list with the stored
' row. Count, enumeration and AppendToRowReferenceList all report that one row.
Namespace DataModel.ReferencedBy
  <DebuggerDisplay("{DebuggerDisplayValue}")>
  Friend Class ReferencedByRowsSingle
    Inherits ReferencedByRowsContainerBase

    ''' <summary>
    ''' The referencing row key, set at construction; no member changes it.
    ''' </summary>
    Private mRowElement As Integer

    ''' <summary>
    ''' The one row of the referencing column (parentRowIndex) of the referencing table (parentColumnIndex).
    ''' </summary>
    Friend Sub New(ByVal parentColumnIndex As Integer, ByVal parentRowIndex As Integer, ByVal rowKeyValue As Integer)
      MyBase.New(parentColumnIndex, parentRowIndex)
      mRowElement = rowKeyValue
    End Sub

    ''' <summary>
    ''' Throws instead of storing a second row, since there is only one field.
    ''' </summary>
    Friend Overrides Sub Add(ByVal rowKeyValue As Integer)
      Throw New InvalidOperationException
    End Sub

    Friend Overrides Function Remove(rowKeyValue As Integer, fromRowKeyValue As Integer) As Boolean
      Throw New InvalidOperationException
    End Function

    ''' <summary>
    ''' Close and Deflate have nothing to release or trim, because the row is a plain integer field.
    ''' </summary>
    Friend Overrides Sub Close()
      ' NOP
    End Sub

    Friend Overrides Sub Deflate()
      ' NOP
    End Sub

    Friend ReadOnly Property ReferencedBy_Row() As Integer
      Get
        Return mRowElement
      End Get
    End Property

    Friend Overrides Sub AppendToRowReferenceList(list As CellValues.ReferenceValueList)
      list.Add(New CellValues.ReferenceValue(ParentColumnIndex, ReferencedBy_Row))
    End Sub

    ''' <summary>
    ''' Both keys must match. For example, with parent row 5 and stored row 9, Contains(5, 9) is
    ''' True, while Contains(5, 8) and Contains(4, 9) are False.
    ''' </summary>
    Friend Overrides Function Contains(rowKeyValue As Integer, fromRowKeyValue As Integer) As Boolean
      ' we are serving mRowElement with known parent index (=our row).
      ' the calling code does not know it, therefore we are doing the check here.
      If Me.ReferencedBy_Row <> fromRowKeyValue Then Return False
      If Me.ParentRowIndex <> rowKeyValue Then
        Return False
      End If

      Return True
    End Function

    Friend Overrides ReadOnly Property Count As Integer
      Get
        Return 1
      End Get
    End Property

    Friend Overrides Function GetEnumeratorInternal() As Global.System.Collections.Generic.IEnumerator(Of Integer)
      Return New ReferencedBy.ReferencedByRowsSingleEnumerator(ReferencedBy_Row)
    End Function

    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property DebuggerDisplayValue As String
      Get
        Try
          Return String.Format("{0}[{1}<-{2}]", ParentColumnIndex, ParentRowIndex, ReferencedBy_Row)
        Catch ex As Exception
          Return ex.Message
        End Try
      End Get
    End Property

  End Class
End Namespace
