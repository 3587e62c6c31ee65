' Holds an ordered list of logical values as one cell value, which can be rendered as text,
' compared for equality and ordering, and serialized. Values enter only through AddItem, and Items
' exposes them read-only. Both serialization paths write the same layout: an optional type-code
' byte, the item count, then each value as a 32-bit integer. Ordering compares list lengths first
' and only then compares the elements in order.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues

  Public NotInheritable Class LogicalValueList
    Inherits CellValueList
    Implements IComparable(Of LogicalValueList)

    Private ReadOnly _items As New List(Of LogicalValue)

    Public Sub New()
        _items = New List(Of LogicalValue)()
    End Sub

    Public Sub New(capacity As Integer)
        _items = New List(Of LogicalValue)(capacity)
    End Sub

    Public Overloads Sub TrimExcess()
      _items.TrimExcess()
    End Sub

    Public Overloads Sub AddItem(value As LogicalValue)
      _items.Add(value)
    End Sub

    Public ReadOnly Property Items As ReadOnlyCollection(Of LogicalValue)
      Get
        ' Each read wraps the live list in a new read-only view, so later AddItem calls show
        ' through an existing view, but callers cannot change the items.
        Return New ReadOnlyCollection(Of LogicalValue)(_items)
      End Get
    End Property

    Public Overrides Function ToString() As String
      If Not _items.Any Then Return String.Empty

      Dim maxIndex As Integer = _items.Count - 1
      Dim builder As New StringBuilder

      Dim i As Integer = 0
      For Each v As LogicalValue In _items
        builder.Append(v.ToString())
        ' The separator goes only between items, so three values render as "a; b; c" with no
        ' trailing "; ".
        If i = maxIndex Then Exit For
        builder.Append("; ")
        i += 1
      Next

      Return builder.ToString()
    End Function

    Public Overrides ReadOnly Property Type As String
      Get
        Return "LogicalValueList"
      End Get
    End Property

    Public Overrides Function Equals(other As CellValueBase) As Boolean
      ' Any other cell type, including Nothing, is unequal.
      If Not TypeOf other Is LogicalValueList Then Return False

      Dim otherList As LogicalValueList = DirectCast(other, LogicalValueList)
      If otherList.Items.Count <> Items.Count Then Return False

      For i As Integer = 0 To Items.Count - 1
        ' The comparison is by position, so lists with the same values in a different order are
        ' unequal.
        If Items(i) <> otherList.Items(i) Then Return False
      Next

      Return True
    End Function

    Public Overrides ReadOnly Property DataType As ColumnType
      Get
        Return ColumnType.Logical
      End Get
    End Property

    Public Overrides ReadOnly Property Count As Integer
      Get
        Return _items.Count
      End Get
    End Property

    Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
      If prefixWithFieldCode Then
        ' Field code 14 is written as a single byte ahead of the count.
        writer.Write(CByte(14))
      End If

      writer.Write(_items.Count)

      For Each item As LogicalValue In _items
        ' Each value is written as the Int32 of its underlying Value.
        writer.Write(CInt(item.Value))
      Next
    End Sub

    Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)
      If prefixWithFieldCode Then
        stream.WriteByte(StreamFieldTypeCode.LogicalList)
      End If

      stream.WriteInt32(Count)

      For Each item As LogicalValue In _items
        stream.WriteInt32(CInt(item.Value))
      Next
    End Sub

    Friend Overrides ReadOnly Property ValueInternal As Object
      Get
        Return Items
      End Get
    End Property

    Friend Overrides Sub Deflate()
      ' Trimming happens only when spare capacity exists.
      If _items.Capacity <> _items.Count Then _items.TrimExcess()
    End Sub

    Public Overloads Function CompareTo(other As LogicalValueList) As Integer Implements IComparable(Of LogicalValueList).CompareTo
      Return CompareToInternal(other)
    End Function

    Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
      Dim result As Integer

      ' The other value must be a LogicalValueList, because DirectCast throws an
      ' InvalidCastException for any other cell type.
      Dim otherStringList As LogicalValueList = DirectCast(other, LogicalValueList)

      Dim listCount As Integer = _items.Count
      Dim maxIndex As Integer
      Dim i As Integer

      ' Length decides first, so a 2-item list sorts before any 3-item list whatever its contents.
      result = listCount.CompareTo(otherStringList._items.Count)
      If result <> 0 Then Return result

      maxIndex = _items.Count - 1

      ' The counts are equal here, so every index is valid in both lists.
      While i <= maxIndex
        result = _items(i).CompareTo(otherStringList._items(i))
        If result <> 0 Then Return result
        i += 1
      End While

      Return 0
    End Function

  End Class

End Namespace
