Imports System.Collections.ObjectModel
Imports System.Text
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel.CellValues

    ''' <summary>
    ''' A cell value holding an ordered list of measure values. Duplicates and an empty list are
    ''' allowed.
    ''' </summary>
    Public NotInheritable Class MeasureValueList
        Inherits CellValueList
        Implements IEnumerable(Of MeasureValue)
        ''' <summary>
        ''' Items.
        ''' </summary>
        Private _items As New List(Of MeasureValue)()

        ''' <summary>
        ''' List.TrimExcess leaves capacity unchanged when the list is already close to full, so
        ''' this is not guaranteed to shrink it.
        ''' </summary>
        Public Sub TrimExcess()
            _items.TrimExcess()
        End Sub

        ''' <summary>
        ''' Adds the new item.
        ''' </summary>
        ''' <param name="value">The value<see cref="MeasureValue"/></param>
        Public Sub AddItem(value As MeasureValue)
            _items.Add(value)
        End Sub

        ''' <summary>
        ''' Adds the new item.
        ''' </summary>
        ''' <param name="value">The value<see cref="Double"/></param>
        Public Sub AddItem(value As Double)
            AddItem(New MeasureValue(value))
        End Sub

        ''' <summary>
        ''' Gets the all stored values.
        ''' </summary>
        Public ReadOnly Property Items As ReadOnlyCollection(Of MeasureValue)
            Get
                ' Each access builds a new read-only wrapper over the live list. It is not a copy,
                ' so later AddItem calls show through it.
                Return New ReadOnlyCollection(Of MeasureValue)(_items)
            End Get
        End Property

        ''' <summary>
        ''' Printable value.
        ''' </summary>
        ''' <returns>The <see cref="String"/></returns>
        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder
            Dim listCount As Integer = _items.Count
            Dim count As Integer = 0
            sb.Append("[")

            For Each item As MeasureValue In _items
                count += 1
                sb.Append(item.ToString())
                ' The separator goes only between items. Three items print as "[a;b;c]" and an
                ' empty list prints "[]".
                If count <> listCount Then
                    sb.Append(";")
                End If
            Next

            sb.Append("]")

            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Printable value.
        ''' </summary>
        ''' <returns>The <see cref="String"/></returns>
        Public Overloads Function ToString(unit As UnitDefinitionBase) As String
            Dim sb As New StringBuilder
            Dim listCount As Integer = _items.Count
            Dim count As Integer = 0
            sb.Append("[")

            For Each item As MeasureValue In _items
                count += 1
                sb.Append(item.ToString(unit))
                ' Uses the same layout as ToString(), with each item formatted in the given unit.
                If count <> listCount Then
                    sb.Append(";")
                End If
            Next

            sb.Append("]")

            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Type to display in list of available types.
        ''' </summary>
        ''' <returns>The <see cref="String"/></returns>
        Public Overrides ReadOnly Property Type As String
            Get
                Return "Array of numbers"
            End Get
        End Property

        ''' <summary>
        ''' Returns a hash code for this instance.
        ''' </summary>
        ''' <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.</returns>
        Public Overrides Function GetHashCode() As Integer
            If _items.Count = 0 Then
                Return 0
            End If
            ' Only the count and the two end items feed the hash, so lists that differ only in the
            ' middle collide. With one item, first Xor last is 0 and the hash is 1.
            Return _items.Count Xor _items.First().GetHashCode() Xor _items.Last().GetHashCode()
        End Function

        ''' <summary>
        ''' Determines whether the specified object is equal to the current object.
        ''' </summary>
        ''' <param name="other">The other list to compare with.</param>
        ''' <returns>True if the two objects are equal; otherwise, false.</returns>
        Public Overrides Function Equals(other As CellValueBase) As Boolean
            ' Do not check by reference because if imported List<T> is different reference the same value must be true
            If Not TypeOf (other) Is MeasureValueList Then
                Return False
            End If
            Dim otherItems As MeasureValueList = DirectCast(other, MeasureValueList)

            ' Counts are compared first, so the index loop below cannot run past the end of either
            ' list.
            If Not otherItems.Items().Count = Items.Count Then
                Return False
            End If

            For i As Integer = 0 To Items.Count - 1 Step 1
                ' Items are compared by position, so the same values in a different order are not
                ' equal.
                If Items(i) <> otherItems.Items(i) Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Gets type of this object.
        ''' </summary>
        ''' <returns>The <see cref="ColumnType"/></returns>
        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.MeasureValue
            End Get
        End Property

        ''' <summary>
        ''' Gets count of members.
        ''' </summary>
        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns an enumerator that iterates through items.
        ''' </summary>
        ''' <returns>An enumerator that can be used to iterate through the items</returns>
        Public Function GetEnumerator() As IEnumerator(Of MeasureValue) Implements IEnumerable(Of MeasureValue).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        ''' <summary>
        ''' Returns a non-generic enumerator that iterates through items.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' Appends to stream section.
        ''' </summary>
        ''' <param name="writer">The <see cref="StreamSectionWriter"/></param>
        ''' <param name="prefixWithFieldCode">The <see cref="Boolean"/></param>
        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)

            ' This uses the same field code and layout as AppendToStream. Keep the two writers in
            ' step.
            Const FIELD_CODE As Byte = 8

            If prefixWithFieldCode Then
                writer.WriteByte(FIELD_CODE)
            End If

            ' The layout is the optional field-code byte, then an Int32 item count, then that many
            ' doubles. Only the numeric Value of each item is written.
            writer.WriteInt32(Count)

            For Each item As MeasureValue In _items
                writer.WriteDouble(item.Value)
            Next

        End Sub

        ''' <summary>
        ''' Append to stream.
        ''' </summary>
        ''' <param name="stream">The <see cref="ContiguousMemoryStream"/></param>
        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)

            ' This uses the same field code and layout as AppendToStreamSection. Keep the two
            ' writers in step.
            Const FIELD_CODE As Byte = 8

            If prefixWithFieldCode Then
                stream.WriteByte(FIELD_CODE)
            End If

            stream.WriteInt32(Count)

            For Each item As MeasureValue In _items
                stream.WriteDouble(item.Value)
            Next

        End Sub

        ''' <summary>
        ''' Gets the value.
        ''' </summary>
        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                ' Callers get the read-only wrapper rather than the backing list, so they cannot
                ' add items through it.
                Return Items
            End Get
        End Property

        ''' <summary>
        ''' Deflates this object memory.
        ''' </summary>
        Friend Overrides Sub Deflate()

            ' The trim is skipped when the capacity already matches the count.
            If _items.Capacity <> _items.Count Then
                _items.TrimExcess()
            End If

        End Sub
    End Class
End Namespace
