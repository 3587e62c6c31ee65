' Holds an ordered list of doubles as a cell value and writes it to either stream type as an
' optional type byte, an Int32 count and then each double. It also gives text output, hashing,
' equality and ordering over the whole list. The same flat list can carry a nested list of lists:
' FromListOfList writes an outer count, then each inner count followed by its values, and
' AsListOfList reads that layout back. Items wraps the internal list without copying it, so
' readers see the current contents.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports System.Collections.ObjectModel
Imports System.Text

Namespace DataModel.CellValues


    Public NotInheritable Class DoubleValueList
        Inherits CellValueList
        Implements IComparable(Of DoubleValueList)

        ''' <summary>
        ''' Every member reads or writes this list directly, and after FromListOfList it also holds
        ''' the nested layout's count entries.
        ''' </summary>
        Private ReadOnly _values As New List(Of Double)

        Public Sub New()
            _values = New List(Of Double)()
        End Sub

        Public Sub New(capacity As Integer)
            _values = New List(Of Double)(capacity)
        End Sub

        Public Sub TrimExcess()
            _values.TrimExcess()
        End Sub


        ''' <summary>
        ''' Adds the object to the end of the <see cref="T:System.Collections.Generic.List`1"></see>.
        ''' </summary>
        ''' <param name="value">The object to be added to the end of the <see cref="T:System.Collections.Generic.List`1"></see>. 
        ''' The value can be null for reference types.</param>
        ''' <remarks>Perfomance notes:
        ''' This method is an O(1) operation.</remarks>
        Public Sub AddItem(value As Double)

            _values.Add(value)

        End Sub
        Public ReadOnly Property Items As ReadOnlyCollection(Of Double)
            Get
                ' A new read-only wrapper is built on each call, so Equals creates one for every
                ' Items access inside its loop.
                Return New ReadOnlyCollection(Of Double)(_values)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim value As Double
            Dim count As Integer

            Dim sb As StringBuilder
            count = 0
            sb = New StringBuilder

            sb.Append("[")

            count = _values.Count
            Dim currCount As Integer = 0
            For Each value In _values
                currCount += 1
                ' Turns a comma decimal separator into a dot under such cultures, so 1,5 prints as
                ' 1.5 and values 1.5 and 2 give "[1.5;2]".
                sb.Append(value.ToString().Replace(",", "."))
                ' Stopping at the last item avoids a trailing semicolon, and an empty list yields
                ' "[]".
                If (currCount = count) Then
                    Exit For
                Else
                    sb.Append(";")
                End If
            Next

            sb.Append("]")

            Return sb.ToString()

        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return "DBL"
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            Dim hScrollBarCount As Integer

            If _values.Count = 0 Then
                hScrollBarCount = 0
            Else
                ' XORs the count with the hashes of the first and last values only, so lists that
                ' differ only in middle values share a hash; an empty list hashes to 0.
                hScrollBarCount = _values.Count Xor _values.First().GetHashCode() Xor _values.Last().GetHashCode()
            End If

            Return hScrollBarCount
        End Function


        Public Overrides Function Equals(other As CellValueBase) As Boolean
            ' Any other cell value type is unequal, even if it holds the same numbers.
            If (TypeOf other Is DoubleValueList) Then
                Dim size As Integer

                Dim otherValueList As DoubleValueList = CType(other, DoubleValueList)
                If (otherValueList.Items.Count <> Items.Count) Then
                    Return False
                End If
                size = Items.Count - 1
                For i = 0 To size
                    ' Uses exact element comparison, and NaN is never equal to NaN here, so a list
                    ' containing NaN does not equal a copy of itself.
                    If (Items(i) <> otherValueList.Items(i)) Then
                        Return False
                    End If

                Next

                Return True

            Else

                Return False

            End If

        End Function
        Public Overrides ReadOnly Property DataType() As ColumnType
            Get
                Return ColumnType.Double
            End Get
        End Property
        ''' <summary>
        ''' After FromListOfList this includes the outer and inner count entries, and the
        ''' serializers write it as the element count.
        ''' </summary>
        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _values.Count
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
            ' When prefixWithFieldCode is True, the single byte 4 comes before the count and
            ' values.
            If Not prefixWithFieldCode Then

            Else
                writer.WriteByte(CType(4, Byte))
            End If

            writer.WriteInt32(Count)
            For Each item In _values

                writer.WriteDouble(item)

            Next

        End Sub

        ''' <summary>
        ''' Must keep the same byte layout as AppendToStreamSection so both writers produce matching
        ''' data.
        ''' </summary>
        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)

            If Not prefixWithFieldCode Then

            Else
                stream.WriteByte(CType(4, Byte))

            End If

            stream.WriteInt32(Count)
            For Each item In _values

                stream.WriteDouble(item)

            Next
        End Sub


        Friend Overrides ReadOnly Property ValueInternal() As Object
            Get

                Return Items

            End Get

        End Property

        Friend Overrides Sub Deflate()
            ' Trims only when spare capacity exists.
            If _values.Capacity <> _values.Count Then _values.TrimExcess()
        End Sub

        ''' <summary>
        ''' Example: {{1.5, 2}, {}} becomes [2, 2, 1.5, 2, 0], with the counts stored as doubles,
        ''' and any previous contents are cleared first.
        ''' </summary>
        Public Sub FromListOfList(items As IEnumerable(Of IEnumerable(Of Double)))
            Dim doubleListCount As Double
            Dim rowIndexPosDoubleList As Double
            Dim byteEntryPosition As Integer

            doubleListCount = 0.0#
            _values.Clear()

            _values.Add(doubleListCount)

            For Each drr In items

                doubleListCount += 1
                rowIndexPosDoubleList = 0
                byteEntryPosition = _values.Count
                _values.Add(rowIndexPosDoubleList)
                For Each value In drr

                    rowIndexPosDoubleList += 1
                    _values.Add(value)

                Next

                _values(byteEntryPosition) = rowIndexPosDoubleList

            Next

            _values(0) = doubleListCount

        End Sub

        Public Function AsListOfList() As List(Of List(Of Double))
            Try
                Dim pos As Integer

                Dim res As List(Of List(Of Double))
                Dim listCount As Integer

                pos = 0
                Dim doubleList As List(Of Double)
                Dim countInList As Integer
                ' Walks the layout from FromListOfList: [2, 2, 1.5, 2, 0] reads outer count 2,
                ' inner count 2 with 1.5 and 2, then inner count 0, giving {{1.5, 2}, {}}.
                listCount = CInt(_values(pos))
                res = New List(Of List(Of Double))(listCount)

                Dim i As Integer = 1
                Do While (i <= listCount)
                    pos += 1
                    countInList = CInt(_values(pos))
                    doubleList = New List(Of Double)(countInList)
                    res.Add(doubleList)
                    Dim j As Integer = 1
                    Do While (j <= countInList)
                        pos += 1
                        doubleList.Add(_values(pos))
                        j += 1
                    Loop
                    i += 1
                Loop

                Return res

            Catch ex As Exception
                ' Any failure, such as an index past the end when the list is empty or a count
                ' exceeds the stored values, is reported here and an empty result is returned
                ' instead of throwing.
                Application.ReportError(My.Resources.ErrorRecreatingDoubleStructure, ex)
                Return New List(Of List(Of Double))()
            End Try

        End Function


        Public Function CompareTo(other As DoubleValueList) As Integer Implements System.IComparable(Of DoubleValueList).CompareTo
            Return CompareToInternal(other)
        End Function

        ''' <summary>
        ''' Orders by element count first, so [2] sorts before [1;5], and then by the first
        ''' differing value, so [1;5] sorts before [1;6]; the cast throws if other is a different
        ''' cell value type.
        ''' </summary>
        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer

            Dim otherDbl As DoubleValueList = CType(other, DoubleValueList)

            Dim res As Integer
            Dim i As Integer

            Dim thisCount As Integer
            Dim otherDouble As Double

            thisCount = _values.Count
            res = thisCount.CompareTo(otherDbl._values.Count)

            If res <> 0 Then
                Return res
            End If

            i = 0

            For Each drr In Me._values

                ' Index i stays in range because the counts were already found equal.
                otherDouble = otherDbl._values(i)
                res = drr.CompareTo(otherDouble)
                If res <> 0 Then
                    Return res
                End If
                i += 1
            Next



            Return 0

        End Function

    End Class

End Namespace
