' Cell holding an ordered list of doubles. Items are appended with AddItem and exposed through a
' fresh read-only wrapper. Equality is element by element in order. The hash uses only the count
' and the first and last items. Binary output is field code 4, when requested, then the item count
' as Int32, then each double. Deflate and TrimExcess drop unused list capacity after filling.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.Collections.ObjectModel

Namespace DataModel.CellValues
    Public NotInheritable Class DoubleValueList
        Inherits CellValueList

        ''' <summary>
        ''' Order matters: Equals, ToString and serialization all walk it from first to last.
        ''' </summary>
        Private _items As List(Of Double)

        Public Sub TrimExcess()
            _items.TrimExcess()
        End Sub

        Public Sub AddItem(ByVal value As Double)
            _items.Add(value)
        End Sub

        Public ReadOnly Property Items As ReadOnlyCollection(Of Double)
            Get
                ' Each call wraps the live list, so the result reflects later AddItem calls, but
                ' callers cannot modify it.
                Return New ReadOnlyCollection(Of Double)(_items)
            End Get
        End Property

        ''' <summary>
        ''' Creates a string representation of all values
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Dim target = New System.Text.StringBuilder

            ' currentIndex is one-based, so the delimiter is skipped only after the final item.
            ' For example, {1.5, 2} gives "[1.5;2]" and an empty list gives "[]".
            Dim lastIndex = _items.Count
            Dim currentIndex = 0

            target.Append("[")

            For Each value In _items
                currentIndex += 1
                ' Under a comma-decimal culture, 1.5 first renders as "1,5" and becomes "1.5"
                ' here.
                target.Append((value.ToString()).Replace(",", ".")) 'we always render with the decimal point, but csv uses semicolon
                If Not currentIndex = lastIndex Then target.Append(";") 'delimiter in the string
            Next

            target.Append("]")

            Return target.ToString()
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return "DoubleValueList"
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            ' An empty list hashes to 0. For a single item, first and last are the same value, so
            ' their hashes cancel and the result is 1. Middle items are ignored, so lists
            ' differing only inside share a hash, while equal lists always do.
            Return If(_items.Count = 0, 0, _items.Count Xor _items.First.GetHashCode _
                Xor _items.Last.GetHashCode)
        End Function

        Public Overloads Overrides Function Equals(ByVal other As CellValueBase) As Boolean
            If TypeOf other Is DoubleValueList Then
                Dim o = DirectCast(other, DoubleValueList)

                ' Lengths must match before any element is compared; two empty lists therefore
                ' fall through to True.
                If o.Items.Count = Items.Count Then
                    For c As Integer = 0 To Items.Count - 1
                        If Items(c) <> o.Items(c) Then
                            Return False
                        End If
                    Next c
                Else
                    Return False
                End If
            Else
                Return False
            End If

            ' Reached only when both are DoubleValueLists of equal length with equal items at
            ' every position.
            Return True
        End Function

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.Double
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>
        ''' Appends the cell value to the stream section
        ''' </summary>
        ''' <param name="writer"></param>
        ''' <param name="prefixWithFieldCode"></param>
        ''' <remarks></remarks>
        Friend Overrides Sub AppendToStreamSection(ByVal writer As StreamSectionWriter,
                                          Optional ByVal prefixWithFieldCode As Boolean = True)
            If prefixWithFieldCode Then
                ' Code 4 marks a double list, distinguishing it from code 3 for a single double.
                writer.WriteByte(4)
            End If

            ' The count comes first so a reader knows how many doubles follow. {1.5, 2} with a
            ' prefix writes byte 4, Int32 2, then the two doubles.
            writer.WriteInt32(Count)

            For Each item In _items
                writer.WriteDouble(item)
            Next
        End Sub

        ''' <summary>
        ''' Appends the cell value to the memory stream
        ''' </summary>
        ''' <param name="stream"></param>
        ''' <param name="prefixWithFieldCode"></param>
        ''' <remarks></remarks>
        Friend Overrides Sub AppendToStream(ByVal stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
            If prefixWithFieldCode Then
                stream.WriteByte(4)
            End If

            stream.WriteInt32(Count)

            For Each item In _items
                stream.WriteDouble(item)
            Next
        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                ' Returns the read-only wrapper, not the underlying list.
                Return Items
            End Get
        End Property

        ''' <summary>
        ''' Called after filling; capacity grown by earlier AddItem calls is released.
        ''' </summary>
        Friend Overrides Sub Deflate()
            'shrink the list if unset items caused the actual capacity to be higher than required
            If _items.Capacity <> _items.Count Then
                _items.TrimExcess()
            End If
        End Sub


    End Class
End Namespace
