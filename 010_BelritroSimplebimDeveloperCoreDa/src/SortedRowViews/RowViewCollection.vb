' Holds the row views of one table in a list whose row keys are strictly ascending, which
' insertion enforces, so lookups by row number avoid a linear scan. Add checks the table and the
' key order. The indexer, Contains, TryGetItem and both Remove overloads all go through IndexOf.
' IndexOf computes the position directly when the keys form an unbroken run and otherwise does a
' binary search. The list order and the _lastNumber threshold are the shared state, and Clear
' resets both.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Global.SortedRowViews

   Friend Class RowViewCollection
      Implements IEnumerable(Of DataModelView.RowView)

#Region "PRIVATE - Fields"

      Private _tableNumber As Integer
      Private _rows As List(Of DataModelView.RowView)

      ''' <summary>
      ''' Highest row key accepted by Add so far, starting at -1 so that any non-negative key can be
      ''' added first; Remove does not lower it, only Clear resets it.
      ''' </summary>
      Private _lastNumber As Integer

#End Region 'PRIVATE - Fields

#Region "CONSTRUCTORS"

      Friend Sub New(ByVal tableNumber As Integer)
         _tableNumber = tableNumber
         _rows = New List(Of DataModelView.RowView)
         _lastNumber = -1
      End Sub

      Friend Sub New(ByVal tableNumber As Integer, ByVal capacity As Integer)
         _tableNumber = tableNumber
         _rows = New List(Of DataModelView.RowView)(capacity)
         _lastNumber = -1
      End Sub

#End Region 'CONSTRUCTORS

#Region "INTERNAL - Methods"

      Friend Sub TrimExcess()
         _rows.TrimExcess()
      End Sub

      Friend Sub Add(ByVal view As DataModelView.RowView)

         Dim position As Integer
         Dim key As TableKey
         Dim rowKey As RowKey

         If view Is Nothing Then Throw New ArgumentNullException(HiddenStrings.TextsAndFlags.GetString(35246), HiddenStrings.TextsAndFlags.GetString(35258))

         key = view.Table.Key

         ' Rejects views from another table, so every stored row belongs to _tableNumber.
         If key.Value <> _tableNumber Then Throw New ArgumentException(HiddenStrings.TextsAndFlags.GetString(35294))

         rowKey = view.Key
         position = rowKey.Value

         ' Keys must arrive strictly increasing, so a duplicate or smaller key is refused and the
         ' list stays sorted for IndexOf; after adding 3, adding 3 or 2 throws while 4 or 10 is
         ' accepted.
         If position <= _lastNumber Then Throw New ArgumentException(HiddenStrings.TextsAndFlags.GetString(35396))

         _rows.Add(view)

         _lastNumber = position

      End Sub


      Friend ReadOnly Property Count As Integer
         Get
            Return _rows.Count
         End Get
      End Property

      Friend Function AsReadOnly() As ReadOnlyCollection(Of DataModelView.RowView)
         Return _rows.AsReadOnly
      End Function

      Default Friend ReadOnly Property Item(ByVal number As Integer) As DataModelView.RowView
         Get
            Return Find(number)
         End Get
      End Property

      Friend ReadOnly Property Contains(ByVal number As Integer) As Boolean
         Get
            ' Relies on Find returning Nothing for an absent number.
            Return Item(number) IsNot Nothing
         End Get
      End Property


      Friend Function Remove(ByVal number As Integer) As Boolean

         Dim index As Integer

         index = IndexOf(number)

         If index = -1 Then
            Return False
         Else
            _rows.RemoveAt(index)
            Return True
         End If

      End Function

      Friend Sub Clear()
         _rows.Clear()
         _lastNumber = -1
      End Sub

      Friend Function TryGetItem(ByVal number As Integer, ByRef view As DataModelView.RowView) As Boolean

         Dim found As DataModelView.RowView

         found = Find(number)

         If found Is Nothing Then
            Return False
         Else
            ' On a miss the ByRef view is left as the caller passed it.
            view = found
            Return True
         End If

      End Function

#End Region 'INTERNAL - Methods

#Region "PRIVATE - Methods and propeties"

      Private Function Find(ByVal number As Integer) As DataModelView.RowView

         Dim index As Integer

         index = IndexOf(number)

         If index = -1 Then
            Return Nothing
         Else
            Return _rows(index)
         End If

      End Function

      Private Function IndexOf(ByVal number As Integer) As Integer

         Dim startIndex, endIndex, currentIndex As Integer
         Dim minNumber, maxNumber As Integer

         Dim view As DataModelView.RowView

         Dim rowKey As RowKey

         If _rows.Count = 0 Then
            Return -1
         End If

         rowKey = _rows(0).Key

         minNumber = rowKey.Value

         rowKey = _rows(_rows.Count - 1).Key

         maxNumber = rowKey.Value

         ' With strictly ascending keys, the span equals the count only when there are no gaps, so
         ' the index is the offset from the first key: keys 5 through 9 in five rows put number 7
         ' at index 7 - 5 = 2.
         If (maxNumber - minNumber + 1) = _rows.Count Then
            If number < minNumber Then
               Return -1
            ElseIf number <= maxNumber Then
               Return number - minNumber
            Else
               Return -1
            End If
         Else
            ' Otherwise a binary search over the sorted keys; for keys 2, 4, 9 and number 9, the
            ' first midpoint 1 holds 4, so the search moves to index 2 and finds it.
            startIndex = 0
            endIndex = _rows.Count - 1
            Do While startIndex <= endIndex
               currentIndex = CInt(Math.Floor((startIndex + endIndex) / 2))
               view = _rows(currentIndex)
               rowKey = view.Key
               If number = rowKey.Value Then
                  Return currentIndex
               ElseIf number >= rowKey.Value Then
                  startIndex = currentIndex + 1
               Else
                  endIndex = currentIndex - 1
               End If
            Loop
            Return -1
         End If

      End Function

      Friend Function FindAll(ByVal match As Predicate(Of DataModelView.RowView)) As List(Of DataModelView.RowView)
         Return _rows.FindAll(match)
      End Function

      Friend Function Remove(ByVal view As DataModelView.RowView) As Boolean

         Dim index As Integer

         ' Matches by key value rather than by reference, so any view with the same key removes
         ' the stored row.
         index = IndexOf(view.KeyValue)

         If index = -1 Then
            Return False
         Else
            _rows.RemoveAt(index)
            Return True
         End If

      End Function

#End Region 'PRIVATE - Methods and propeties

#Region "INTERFACES"

      Public Function GetEnumerator() As IEnumerator(Of DataModelView.RowView) Implements IEnumerable(Of DataModelView.RowView).GetEnumerator
         Return _rows.GetEnumerator()
      End Function

      Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
         Return GetEnumerator()
      End Function

#End Region 'INTERFACES

   End Class
End Namespace
