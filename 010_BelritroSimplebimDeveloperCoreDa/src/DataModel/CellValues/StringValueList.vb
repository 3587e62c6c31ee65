' Holds an ordered, growable list of strings as one cell value with column type String, tagged
' "STRLIST". Items are added through AddItem and exposed read-only, and Deflate or TrimExcess
' shrinks the backing list once filling is done. Equality compares elements in order, while
' ordering compares list lengths before contents. Both serialization paths write an optional
' StringList field code, an Int32 count and then each string, so a reader knows how many strings
' follow.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues

    Public NotInheritable Class StringValueList
        Inherits CellValueList
        Implements IComparable(Of StringValueList)

        Private ReadOnly _items As List(Of String)

        Public Sub New()
            _items = New List(Of String)()
        End Sub

        Public Sub New(capacity As Integer)
            _items = New List(Of String)(capacity)
        End Sub

        ''' <summary>
        ''' Copies the given sequence, so later changes to it do not reach this list; Nothing yields
        ''' an empty list.
        ''' </summary>
        Public Sub New(ByVal items As IEnumerable(Of String))
            _items = If(items Is Nothing, New List(Of String), New List(Of String)(items))
        End Sub

        Public Sub TrimExcess()
            _items.TrimExcess()
        End Sub

        Public Sub AddItem(ByVal value As String)
            _items.Add(value)
        End Sub

        ''' <summary>
        ''' ReadOnlyCollection wraps _items without copying, so items added later through AddItem
        ''' show up in an instance taken earlier.
        ''' </summary>
        Public ReadOnly Property Items As ReadOnlyCollection(Of String)
            Get
                Return New ReadOnlyCollection(Of String)(_items)
            End Get
        End Property

        ''' <summary>
        ''' Joins the items with ", " inside parentheses and adds the separator after every item
        ''' except the one at position last. ("a", "b") gives "(a, b)" and an empty list gives "()".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim last As Integer = _items.Count
            Dim count As Integer = 0

            Dim sb As New StringBuilder
            sb.Append("(")
            For Each item In _items
                count += 1
                sb.Append("")
                sb.Append(item)
                sb.Append("")
                If count <> last Then
                    sb.Append(", ")
                End If
            Next
            sb.Append(")")

            Return sb.ToString
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return "STRLIST"
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            ' Uses only the count and the two end items. For a single item the first and last
            ' hashes cancel out, so every one-item list hashes to 1.
            Return If(_items.Count = 0, 0, _items.Count Xor _items.First.GetHashCode Xor _items.Last.GetHashCode)
        End Function

        Public Overrides Function Equals(other As CellValueBase) As Boolean
            If TypeOf other Is StringValueList Then
                Dim other_VL = DirectCast(other, StringValueList)

                If (other_VL.Items.Count = Items.Count) Then

                    For ic As Integer = 0 To Items.Count - 1
                        ' VB string = treats Nothing and "" as equal, so lists that differ only in
                        ' that way compare equal.
                        If (Items(ic) = other_VL.Items(ic)) Then
                        Else
                            Return False
                        End If
                    Next

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.String
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
            If prefixWithFieldCode Then
                writer.WriteByte(StreamFieldTypeCode.StringList)
            End If
            writer.WriteInt32(Me.Count)

            For Each item In _items
                writer.OutputWriter.Write(item)
            Next
        End Sub

        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)
            If prefixWithFieldCode Then
                stream.WriteByte(StreamFieldTypeCode.StringList)
            End If
            stream.WriteInt32(Me.Count)

            ' BinaryWriter.Write(String) writes each string length-prefixed in UTF-8. The writer
            ' is not disposed, so the stream stays open for further fields.
            Dim writer = New BinaryWriter(stream)

            For Each item In _items
                writer.Write(item)
            Next
        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return Items
            End Get
        End Property

        Friend Overrides Sub Deflate()
            ' List.TrimExcess does nothing when the count is at least 90 percent of capacity, so
            ' the list may keep some spare slots after this call.
            If _items.Capacity <> _items.Count Then
                _items.TrimExcess()
            End If
        End Sub

        Public Function CompareTo(other As StringValueList) As Integer Implements IComparable(Of StringValueList).CompareTo
            Return CompareToInternal(other)
        End Function

        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
            Dim other_VL = DirectCast(other, StringValueList)

            Dim result As Integer
            Dim a As Integer = _items.Count
            Dim b As Integer = other_VL._items.Count
            ' Lists are ordered by length first, so ("z") sorts before ("a", "a") whatever the
            ' contents.
            Dim len As Integer = a.CompareTo(b)
            If len <> 0 Then
                Return len
            End If

            Dim min As Integer = 0
            Dim max As Integer = _items.Count - 1

            ' Equal lengths let one index walk both lists, and the first differing pair decides.
            ' String.CompareTo compares under the current culture.
            While (min <= max)
                result = _items(min).CompareTo(other_VL._items(min))
                If result <> 0 Then
                    Return result
                End If
                min += 1
            End While

            Return 0
        End Function


    End Class

End Namespace
