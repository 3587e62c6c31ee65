' Holds an ordered, growable list of TimeOfDayValue items as one multi-valued time-of-day cell.
' Both stream writers emit the same sequence: an optional TimeOfDayList field code, an Int32 item
' count, then each item written without its own field code. Equality and ordering compare the
' lengths first and then the items pair by pair at the same index.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues


    Public Class TimeOfDayValueList
        Inherits CellValueList
        Implements IComparable(Of TimeOfDayValueList)
        Implements IEnumerable(Of TimeOfDayValue)

        ''' <summary>
        ''' The field is ReadOnly, so the list is never replaced after construction. Items wrappers
        ''' handed out earlier therefore keep reflecting later AddItem calls.
        ''' </summary>
        Private ReadOnly _items As List(Of TimeOfDayValue)

        Public Sub TrimExcess()
            Me._items.TrimExcess()
        End Sub

        ''' <summary>
        ''' A Nothing argument yields an empty list. Otherwise the items are copied into a new list,
        ''' so later changes to the source collection do not affect this one.
        ''' </summary>
        Public Sub New(items As IEnumerable(Of TimeOfDayValue))
            If items Is Nothing Then
                Me._items = New List(Of TimeOfDayValue)
            Else
                Me._items = New List(Of TimeOfDayValue)(items)
            End If
        End Sub

        Public Sub AddItem(value As TimeOfDayValue)
            Me._items.Add(value)
        End Sub

        Public ReadOnly Property Items As ReadOnlyCollection(Of TimeOfDayValue)
            Get
                Return Me._items.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return Me._items.Count
            End Get
        End Property

        Public Overrides ReadOnly Property DataType As Columns.ColumnType
            Get
                Return Columns.ColumnType.TimeOfDay
            End Get
        End Property

        Public Overrides ReadOnly Property Type As String
            Get
                Return "TimeOfDayValueList"
            End Get
        End Property

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return Me._items.AsReadOnly
            End Get
        End Property

        Friend Overrides Sub AppendToStream(stream As Serialization.ContiguousMemoryStream, prefixWithFieldCode As Boolean)

            If prefixWithFieldCode Then
                stream.WriteByte(StreamFieldTypeCode.TimeOfDayList)
            End If

            ' The count is written before the items, so the number of elements is known before
            ' they appear. Each item is passed False, so no per-item field code is emitted.
            stream.WriteInt32(Me.Count)

            For Each item As TimeOfDayValue In Me._items
                item.AppendToStream(stream, False)
            Next

        End Sub

        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)

            If prefixWithFieldCode Then
                writer.WriteByte(StreamFieldTypeCode.TimeOfDayList)
            End If

            writer.WriteInt32(Me.Count)

            For Each item As TimeOfDayValue In Me._items
                item.AppendToStreamSection(writer, False)
            Next

        End Sub

        Friend Overrides Sub Deflate()
            Me._items.TrimExcess()
        End Sub

        Public Overrides Function Equals(other As CellValueBase) As Boolean

            If Not TypeOf (other) Is TimeOfDayValueList Then Return False

            Dim otherValue As TimeOfDayValueList = DirectCast(other, TimeOfDayValueList)

            ' Lists of different lengths are unequal without any item being inspected. When both
            ' are empty, maxIndex is -1, the loop is skipped and the result is True.
            If Not otherValue.Count = Me.Count Then
                Return False
            End If

            Dim i As Integer
            Dim maxIndex As Integer = Me.Count - 1

            While i <= maxIndex
                ' Items are compared with the <> operator of TimeOfDayValue; i starts at the
                ' Integer default of 0.
                If Me.Items(i) <> otherValue.Items(i) Then
                    Return False
                End If
                i += 1
            End While

            Return True

        End Function

        Public Overrides Function ToString() As String
            Dim n = Me._items.Count
            Dim item As TimeOfDayValue
            Dim i = 0
            Dim str As New System.Text.StringBuilder
            str.Append("@table([")
            For Each item In _items
                i += 1
                str.Append("""")
                str.Append(item.ToString)
                str.Append("""")
                ' i counts the items already appended, so the comma is skipped once i equals n,
                ' which is after the last item.
                If Not (i = n) Then
                    str.Append(",")
                End If
            Next
            str.Append("])")
            Return str.ToString
        End Function

        Public Function GetEnumerator() As IEnumerator(Of TimeOfDayValue) Implements IEnumerable(Of TimeOfDayValue).GetEnumerator
            Return Me._items.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

        Public Overloads Function CompareTo(other As TimeOfDayValueList) As Integer Implements IComparable(Of TimeOfDayValueList).CompareTo
            Return Me.CompareToInternal(other)
        End Function

        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer

            Dim n As Integer
            Dim c As Integer
            Dim otherValue As TimeOfDayValueList

            otherValue = DirectCast(other, TimeOfDayValueList)

            n = Me._items.Count
            ' Length decides first: a 2-item list sorts before any 3-item list, because
            ' 2.CompareTo(3) is negative, whatever the items hold.
            c = n.CompareTo(otherValue._items.Count)

            If Not c = 0 Then Return c

            Dim maxIndex = n - 1

            ' For equal lengths, the first index whose items differ decides the order. If no items
            ' differ, the result is 0.
            For i = 0 To maxIndex
                c = Me._items(i).CompareTo(otherValue._items(i))
                If Not c = 0 Then Return c
            Next

            Return 0

        End Function
    End Class

End Namespace
