Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues

    Public NotInheritable Class IntegerValueList
        Inherits CellValueList
        Implements IComparable(Of IntegerValueList)

        Private _value As List(Of Integer)

        Public Sub New()
            _value = New List(Of Integer)()
        End Sub

        Public Sub New(capacity As Integer)
            _value = New List(Of Integer)(capacity)
        End Sub

        ''' <summary>
        ''' Trim the excess space used by the list.
        ''' </summary>
        Public Sub TrimExcess()

            _value.TrimExcess()

        End Sub

        ''' <summary>
        ''' Adds an item to the list.
        ''' </summary>
        ''' <param name="value">The item to add.</param>
        Public Sub AddItem(value As Integer)

            _value.Add(value)

        End Sub

        ''' <summary>
        ''' Items in the list.
        ''' </summary>
        ''' <returns>A read-only view of the items.</returns>
        Public ReadOnly Property Items As ReadOnlyCollection(Of Integer)
            Get

                ' Wraps the live list rather than a copy, so items added later through AddItem
                ' show through an existing view.
                Return New ReadOnlyCollection(Of Integer)(_value)

            End Get
        End Property

        '''<inheritdoc/>
        Public Overrides Function ToString() As String

            Dim r As String

            Dim sb As Text.StringBuilder = New Text.StringBuilder()
            Dim totalItems As Integer = _value.Count
            ' Each Integer is widened to Double before formatting; whole values in Integer range
            ' print without a decimal part.
            Dim item As Double
            Dim i As Integer = 0

            sb.Append("[")

            For Each item In _value

                i += 1

                sb.Append(item.ToString())

                ' Omits the separator after the last item, giving "[1, 2, 3]"; an empty list gives
                ' "[]".
                If i <> totalItems Then

                    sb.Append(", ")

                End If
            Next

            sb.Append("]")

            r = sb.ToString()

            Return r

        End Function

        '''<inheritdoc/>
        Public Overrides ReadOnly Property Type As String
            Get

                Return "INTEGER[]"

            End Get
        End Property

        '''<inheritdoc/>
        Public Overrides Function GetHashCode() As Integer

            Dim r As Integer

            If _value.Count <> 0 Then

                ' Equal lists always have equal count, first and last items, so they hash the
                ' same. Lists that differ only in middle items collide.
                r = _value.Count Xor _value.First.GetHashCode() Xor _value.Last.GetHashCode()

            Else

                r = 0

            End If

            Return r

        End Function

        '''<inheritdoc/>
        Public Overrides Function Equals(other As CellValueBase) As Boolean

            Dim r As Boolean

            If Not TypeOf (other) Is IntegerValueList Then

                r = False

            Else

                Dim o As IntegerValueList = CType(other, IntegerValueList)

                If o.Items.Count <> Items.Count Then

                    r = False

                Else

                    Dim max As Integer = Items.Count - 1
                    Dim i As Integer = 0

                    While i <= max

                        If Items(i) = o.Items(i) Then

                            i += 1

                        Else

                            Exit While

                        End If

                    End While

                    ' The loop stops early on the first mismatch, so i passes max only when every
                    ' item matched. Two empty lists give max = -1, so they compare equal.
                    If i > max Then

                        r = True

                    Else

                        r = False

                    End If

                End If

            End If

            Return r

        End Function

        ''' <summary>
        ''' Compares the current object with another object.
        ''' </summary>
        ''' <param name="other">An <see cref="IntegerValueList"/> to compare to.</param>
        ''' <returns>A positive value, if this item should follow <c>other</c>; or a negative value, if this item should precede <c>other</c>; or <c>0</c>, if this item has the same position in the sort order as <c>other</c>.</returns>
        Public Function CompareTo(other As IntegerValueList) As Integer Implements IComparable(Of IntegerValueList).CompareTo

            Return CompareToInternal(other)

        End Function

        '''<inheritdoc/>
        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer

            Dim r As Integer

            ' other must be an IntegerValueList; the cast is not checked here.
            Dim o As IntegerValueList = CType(other, IntegerValueList)
            Dim c As Integer
            Dim max As Integer = _value.Count
            Dim i As Integer = 0

            ' Length decides first, so [9] sorts before [1, 1] regardless of item values. Items
            ' are compared in order only when lengths match.
            c = max.CompareTo(o._value.Count)

            If c = 0 Then

                max = _value.Count - 1
                r = 0

                For i = 0 To max

                    Dim itemA As Integer = _value(i)
                    c = itemA.CompareTo(o._value(i))

                    If c <> 0 Then

                        r = c
                        Exit For

                    End If

                Next

            Else

                r = c

            End If

            Return r

        End Function

        '''<inheritdoc/>
        Public Overrides ReadOnly Property DataType As ColumnType
            Get

                Return ColumnType.Integer

            End Get
        End Property

        ''' <summary>
        ''' Gets the number of elements contained in the list.
        ''' </summary>
        ''' <returns>The number of elements.</returns>
        Public Overrides ReadOnly Property Count As Integer
            Get

                Return _value.Count

            End Get
        End Property

        '''<inheritdoc/>
        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)

            If prefixWithFieldCode Then

                ' Field code 6 is followed by the item count and then each item, the same layout
                ' that AppendToStream writes.
                writer.WriteByte(StreamFieldTypeCode.IntegerList)

            End If

            writer.WriteInt32(Count)

            For Each item As Integer In _value

                writer.WriteInt32(item)

            Next

        End Sub

        ''' <summary>
        ''' Serializes this value into the specified stream.
        ''' </summary>
        ''' <param name="stream">The stream to write to.</param>
        ''' <param name="prefixWithFieldCode">Set to <c>True</c> to start the serialization with the field's type code; otherwise, set to <c>False</c>.</param>
        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)

            If prefixWithFieldCode Then

                ' Keep this layout in step with AppendToStreamSection.
                stream.WriteByte(StreamFieldTypeCode.IntegerList)

            End If

            stream.WriteInt32(Count)

            For Each item As Integer In _value

                stream.WriteInt32(item)

            Next

        End Sub

        '''<inheritdoc/>
        Friend Overrides ReadOnly Property ValueInternal As Object
            Get

                Return Items

            End Get
        End Property

        ''' <summary>
        ''' Optimize storage.
        ''' </summary>
        Friend Overrides Sub Deflate()

            ' Trims only when spare capacity exists.
            If _value.Capacity <> _value.Count Then

                _value.TrimExcess()

            End If

        End Sub

        ''' <summary>
        ''' Copies a list of list into this list.
        ''' </summary>
        ''' <param name="items">A list of list.</param>
        Public Sub FromListOfList(items As IEnumerable(Of IEnumerable(Of Integer)))

            ' Packs the lists as [outer count, then for each inner list its count followed by its
            ' items]. For example {{5, 7}, {}, {9}} becomes [3, 2, 5, 7, 0, 1, 9], and an empty
            ' input becomes [0]. Any previous contents are discarded.
            Dim r As Integer = 0

            _value.Clear()
            _value.Add(r)

            Dim innerCount As Integer
            Dim position As Integer

            For Each itm1 As IEnumerable(Of Integer) In items

                r += 1
                innerCount = 0
                position = _value.Count
                ' The inner count is only known after enumerating, so a zero is reserved here and
                ' overwritten once the inner loop ends.
                _value.Add(innerCount)

                For Each itm2 As Integer In itm1

                    innerCount += 1
                    _value.Add(itm2)

                Next

                _value.Item(position) = innerCount

            Next

            ' Written last for the same reason: the outer count is known only after all inner
            ' lists are read.
            _value(0) = r

        End Sub

        ''' <summary>
        ''' Generates a list of list from this list.
        ''' </summary>
        ''' <returns>A list of list of integers.</returns>
        Public Function AsListOfList() As List(Of List(Of Integer))

            ' Reads the layout written by FromListOfList. If the list is empty or a stored count
            ' runs past the end, indexing throws and an empty result is returned after reporting
            ' CV130.
            Dim r As List(Of List(Of Integer))

            Try

                Dim i As Integer = 0

                Dim li As Integer = _value(i)
                Dim lst As List(Of List(Of Integer)) = New List(Of List(Of Integer))(li)
                Dim max As Integer = li
                Dim j As Integer
                Dim sublst As List(Of Integer)
                Dim subli As Integer
                Dim subMax As Integer

                For j = 1 To max

                    i += 1
                    subli = _value(i)
                    sublst = New List(Of Integer)(subli)
                    lst.Add(sublst)
                    subMax = subli

                    For k As Integer = 1 To subMax

                        i += 1
                        sublst.Add(_value(i))

                    Next

                Next

                r = lst

            Catch ex As Exception

                Application.ReportError("CV130", ex)
                r = New List(Of List(Of Integer))

            End Try

            Return r

        End Function

    End Class

End Namespace
