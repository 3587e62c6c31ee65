' Holds an ordered list of MeasureValue items as one cell value, and can also pack a nested list
' of doubles into that flat list. FromListOfList writes the packed layout and AsListOfList or
' AsListOfListDouble read it back, so the readers expect a list built that way: a sublist count,
' then for each sublist a length followed by its values. Equals checks length and then each
' position in order. CompareToInternal orders by length first and then by the first differing
' element. Both stream writers emit an optional type-code byte, the item count and each item's
' Value as a double.
Imports System.Collections.ObjectModel
Imports System.Text
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModel.CellValues

    Public NotInheritable Class MeasureValueList
        Inherits CellValueList
        Implements IEnumerable(Of MeasureValue)
        Implements IComparable(Of MeasureValueList)


        ''' <summary>
        ''' Backing store for every member; each constructor replaces this initial list, and the
        ''' capacity overload presizes it.
        ''' </summary>
        Private _measureValues As New List(Of MeasureValue)

        Public Sub New()
            _measureValues = New List(Of MeasureValue)()
        End Sub

        Public Sub New(capacity As Integer)
            _measureValues = New List(Of MeasureValue)(capacity)
        End Sub

        Public Sub TrimExcess()
            _measureValues.TrimExcess()
        End Sub

        Public Sub AddItem(value As MeasureValue)
            _measureValues.Add(value)
        End Sub

        Public Sub AddItem(value As Double)
            AddItem(New MeasureValue(value))
        End Sub

        ''' <summary>
        ''' Wraps the live list on each access, so callers cannot modify it through this view but do
        ''' see later AddItem calls.
        ''' </summary>
        Public ReadOnly Property Items As ReadOnlyCollection(Of MeasureValue)
            Get
                Return New ReadOnlyCollection(Of MeasureValue)(_measureValues)
            End Get
        End Property

        ''' <summary>
        ''' Counts appended items so the separator goes between items but not after the last, giving
        ''' "[a, b]" for two items and "[]" for an empty list.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sb As StringBuilder
            Dim appended As Integer
            Dim total As Integer

            sb = New StringBuilder()
            total = _measureValues.Count
            appended = 0

            sb.Append("[")
            For Each item As MeasureValue In _measureValues
                appended += 1
                sb.Append(item.ToString())
                If appended <> total Then
                    sb.Append(", ")
                End If
            Next

            sb.Append("]")

            Return sb.ToString()

        End Function

        ''' <summary>Prints text in the cellevalue.</summary>	
        Public Overloads Function ToString(unit As UnitDefinitionBase) As String
            ' Same bracketed, comma-separated layout as the parameterless ToString, but each item
            ' is formatted for the given unit.
            Dim sb As StringBuilder
            Dim appended As Integer
            Dim total As Integer

            sb = New StringBuilder()
            total = _measureValues.Count
            appended = 0

            sb.Append("[")
            For Each item As MeasureValue In _measureValues
                appended += 1
                sb.Append(item.ToString(unit))
                If appended <> total Then
                    sb.Append(", ")
                End If
            Next

            sb.Append("]")

            Return sb.ToString()

        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return "MESR"
            End Get
        End Property

        ''' <summary>
        ''' Mixes only the count with the first and last items' hashes, so it stays cheap on long
        ''' lists; an empty list hashes to 0.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim result As Integer
            If _measureValues.Count = 0 Then
                result = 0
            Else
                result = _measureValues.Count Xor _measureValues.First().GetHashCode() Xor _measureValues.Last().GetHashCode()
            End If
            Return result
        End Function

        ''' <summary>
        ''' A null or non-list argument fails the TypeOf test and gives False. Otherwise the lengths
        ''' must match, and the loop returns False at the first position whose items differ.
        ''' </summary>
        Public Overrides Function Equals(other As CellValueBase) As Boolean
            Dim result As Boolean
            Dim otherMeasureValueList As MeasureValueList
            Dim idx As Integer
            Dim endIndex As Integer

            If Not TypeOf other Is MeasureValueList Then
                result = False
            Else
                otherMeasureValueList = CType(other, MeasureValueList)

                If otherMeasureValueList.Items.Count <> Items.Count Then
                    result = False
                Else
                    endIndex = Items.Count - 1
                    idx = 0

                    Do While idx <= endIndex

                        If Items(idx) <> otherMeasureValueList.Items(idx) Then
                            result = False
                            Return result
                        End If

                        idx += 1
                    Loop

                    result = True
                End If
            End If

            Return result
        End Function

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.MeasureValue
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _measureValues.Count
            End Get
        End Property

        ''' <summary>
        ''' Enumerates the live list, so adding items during a For Each over this object makes the
        ''' enumerator throw.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of MeasureValue) Implements IEnumerable(Of MeasureValue).GetEnumerator
            Return _measureValues.GetEnumerator()
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Sub AppendToStreamSection(writer As Serialization.StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
            ' if the class needs to be included in a list (e.g. CellValueList) prefix it with the FieldCode so the
            ' deserialization process will know what class to instantiate
            If prefixWithFieldCode Then
                writer.WriteByte(StreamFieldTypeCode.MeasureList)
            End If

            ' The count precedes the values so a reader knows how many doubles follow; only each
            ' item's Value is written.
            writer.WriteInt32(Count)

            For Each item As MeasureValue In _measureValues
                writer.WriteDouble(item.Value)
            Next

        End Sub

        Friend Overrides Sub AppendToStream(stream As Serialization.ContiguousMemoryStream,
                                            prefixWithFieldCode As Boolean)
            ' If the class needs to be included in an array (e.g. CellValueArray) prefix it with the FieldCode to indicate the data-type
            ' so the DeserializeFromStream function knows what class to instantiate - note that we typically don't
            ' want this functionality when writing to a list since the list is not heterogenous but instead the sectino of the file indicates the type
            If prefixWithFieldCode Then
                stream.WriteByte(StreamFieldTypeCode.MeasureList)
            End If
            ' Same layout as AppendToStreamSection: count, then one double per item.
            stream.WriteInt32(Count)
            For Each item As MeasureValue In _measureValues
                stream.WriteDouble(item.Value)
            Next
        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                ' Exposes the read-only view rather than the list itself.
                Return Items
            End Get
        End Property

        Friend Overrides Sub Deflate()
            ' Trims only when spare capacity exists.
            If _measureValues.Capacity <> _measureValues.Count Then
                _measureValues.TrimExcess()
            End If
        End Sub

        ''' <summary>
        ''' Placeholders are written first because each count is only known after its sequence is
        ''' enumerated, and then they are overwritten. For example, {{5, 6}, {7}} becomes [2, 2, 5,
        ''' 6, 1, 7], and an empty input gives [0]. Any existing items are cleared.
        ''' </summary>
        Public Sub FromListOfList(items As IEnumerable(Of IEnumerable(Of Double)))
            Dim idx As Double = 0.0
            Dim idx2 As Double
            Dim lastIdx2 As Integer

            _measureValues.Clear()
            _measureValues.Add(New MeasureValue(idx))

            For Each enumerableOfDouble As IEnumerable(Of Double) In items
                idx += 1

                idx2 = 0.0
                ' Remembers where this sublist's length header sits so it can be filled in after
                ' the loop.
                lastIdx2 = _measureValues.Count

                _measureValues.Add(New MeasureValue(idx2))
                For Each d As Double In enumerableOfDouble
                    idx2 += 1
                    _measureValues.Add(New MeasureValue(d))
                Next
                _measureValues(lastIdx2) = New MeasureValue(idx2)
            Next

            ' The total sublist count goes into the header slot reserved at index 0.
            _measureValues(0) = New MeasureValue(idx)

        End Sub

        Public Function AsListOfList() As List(Of List(Of MeasureValue))
            ' retrieve the data inside the MeasureValueList and return it as a List of List of MeasureValue

            Try
                Dim selectedIndex As Integer = 0
                ' The header values are stored as doubles; CInt rounds them back to integers.
                Dim numSublists As Integer = CInt(_measureValues(selectedIndex).Value)
                Dim outerList As New List(Of List(Of MeasureValue))(numSublists)

                ' Each pass reads one length header and then that many values. Items left after
                ' the last sublist are ignored, so the walk relies on the counts, not on the
                ' list's length.
                For sublistCount As Integer = 1 To numSublists

                    selectedIndex += 1
                    Dim numInList As Integer = CInt(_measureValues(selectedIndex).Value)

                    Dim innerList As New List(Of MeasureValue)(numInList)
                    outerList.Add(innerList)

                    For measureCount As Integer = 1 To numInList
                        selectedIndex += 1
                        ' Adds the stored MeasureValue instances themselves rather than new ones
                        ' built from their values.
                        innerList.Add(_measureValues(selectedIndex))
                    Next

                Next

                Return outerList

            Catch ex As Exception
                ' An empty list or headers that point past the end raise an exception here. The
                ' error is reported, and an empty result is returned instead of a partial one.
                Application.ReportError(SR(7058), ex)
                Return New List(Of List(Of MeasureValue))
            End Try


        End Function

        ''' <summary>
        ''' Reads the same layout as AsListOfList but yields plain doubles, e.g. [2, 2, 5, 6, 1, 7]
        ''' gives {{5, 6}, {7}}.
        ''' </summary>
        Public Function AsListOfListDouble() As List(Of List(Of Double))
            ' retrieve the data inside the MeasureValueList and return it as a List of List of Double

            Try
                Dim selectedIndex As Integer = 0
                Dim numSublists As Integer = CInt(_measureValues(selectedIndex).Value)
                Dim outerList As New List(Of List(Of Double))(numSublists)

                For sublistCount As Integer = 1 To numSublists

                    selectedIndex += 1
                    Dim numInList As Integer = CInt(_measureValues(selectedIndex).Value)

                    Dim innerList As New List(Of Double)(numInList)
                    outerList.Add(innerList)

                    For measureCount As Integer = 1 To numInList
                        selectedIndex += 1
                        innerList.Add(_measureValues(selectedIndex).Value)
                    Next

                Next

                Return outerList

            Catch ex As Exception
                ' Malformed or empty data is reported and yields an empty outer list, as in
                ' AsListOfList.
                Application.ReportError(SR(7058), ex)
                Return New List(Of List(Of Double))
            End Try
        End Function

        Public Function CompareTo(other As MeasureValueList) As Integer Implements IComparable(Of MeasureValueList).CompareTo
            ' Typed entry point that shares the ordering used through CellValueBase.
            Return CompareToInternal(other)
        End Function


        ''' <summary>
        ''' CType throws if other is not a MeasureValueList. A shorter list always sorts first
        ''' whatever its contents, so [9] is less than [1, 2]. For equal lengths the first differing
        ''' element decides, so [1, 3] is greater than [1, 2], and identical lists give 0.
        ''' </summary>
        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
            Dim result As Integer
            Dim otherMeasureValueList As MeasureValueList
            Dim idx As Integer
            Dim endIndex As Integer


            otherMeasureValueList = CType(other, MeasureValueList)

            result = _measureValues.Count.CompareTo(otherMeasureValueList._measureValues.Count)

            If result = 0 Then
                endIndex = _measureValues.Count - 1

                ' idx starts at its default of 0; with two empty lists endIndex is -1 and the loop
                ' is skipped, leaving result 0.
                Do While idx <= endIndex

                    result = _measureValues(idx).CompareTo(otherMeasureValueList._measureValues(idx))
                    If result <> 0 Then
                        Exit Do
                    End If

                    idx += 1
                Loop

            Else
                '     We are different in size so we can return the result directly;

            End If

            Return result
        End Function

    End Class
End Namespace
