' Holds an ordered, growable list of integers as a single cell value, exposed read-only through
' Items. Equality compares elements position by position, and the hash uses only the count and the
' end elements, which keeps it consistent with that equality. Both serialization methods write the
' same layout: an optional field-code byte, the element count, then each element as a 32-bit
' integer. Deflate and TrimExcess release unused capacity after the list has been filled.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports System.Collections.ObjectModel
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.Text

Namespace DataModel.CellValues

    ''' <summary>Represents a list of integer values.</summary>
    Public NotInheritable Class IntegerValueList
        Inherits CellValueList

        Private _list As List(Of Integer)

        Public Sub TrimExcess()
            _list.TrimExcess()
        End Sub

        ''' <summary>
        '''   Adds new integer value to the list.
        ''' </summary>
        ''' <param name="value">value</param>
        Public Sub AddItem(ByVal value As Integer)
            _list.Add(value)
        End Sub

        ''' <summary>
        ''' Wraps the live list instead of copying it, so callers see later additions but cannot
        ''' change the list through this view.
        ''' </summary>
        Public ReadOnly Property Items() As ReadOnlyCollection(Of Integer)
            Get
                Return New ReadOnlyCollection(Of Integer)(_list)
            End Get
        End Property

        ''' <summary>
        ''' Puts ", " only between elements, never after the last; for the items 1 and 2 the text
        ''' ends in "1, 2 }".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim builder As StringBuilder = New StringBuilder()
            Dim counterMax As Integer = _list.Count
            Dim counter As Integer = 0

            builder.Append(IntegerStr)
            For Each doubleValue As Double In _list
                counter += 1
                builder.Append(doubleValue.ToString())
                If counter < counterMax Then
                    builder.Append(", ")
                End If
            Next
            builder.Append(" }")

            Return builder.ToString()
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return IntegerListStr
            End Get
        End Property

        ''' <summary>
        ''' Equal lists share their count, first and last element, so their hashes match; for {5, 9}
        ''' the result is 2 Xor 5 Xor 9 = 14.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            If _list.Count = 0 Then
                Return 0
            Else
                Return _list.Count Xor _list.First().GetHashCode() Xor _list.Last().GetHashCode()
            End If
        End Function

        ''' <summary>
        ''' Lists of different length return False before any element is read; an empty list equals
        ''' any other empty list.
        ''' </summary>
        Public Overrides Function Equals(ByVal other As CellValueBase) As Boolean

            If TypeOf other Is IntegerValueList Then
                Dim otherValue = DirectCast(other, IntegerValueList)
                If otherValue.Items.Count = Items.Count Then
                    For i As Integer = 0 To Items.Count - 1
                        If Not Items(i) = otherValue.Items(i) Then
                            Return False
                        End If
                    Next
                    Return True
                End If
            End If

            Return False
        End Function

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.Integer
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>
        ''' A reader needs the count first to know how many 32-bit values follow; the field-code
        ''' byte is left out when the caller has already written it.
        ''' </summary>
        Friend Overrides Sub AppendToStreamSection(ByVal writer As StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)
            If prefixWithFieldCode Then writer.WriteByte(6)
            writer.WriteInt32(Count)
            For Each value In _list
                writer.WriteInt32(value)
            Next
        End Sub

        ''' <summary>
        ''' Writes exactly the same bytes as AppendToStreamSection, but to a memory stream.
        ''' </summary>
        Friend Overrides Sub AppendToStream(ByVal stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
            If prefixWithFieldCode Then stream.WriteByte(6)
            stream.WriteInt32(Count)
            For Each value In _list
                stream.WriteInt32(value)
            Next
        End Sub

        Friend Overrides ReadOnly Property ValueInternal() As Object
            Get
                Return Items
            End Get
        End Property

        ''' <summary>
        ''' Skips the trim when there is no spare capacity, so calling it on an already compact list
        ''' changes nothing.
        ''' </summary>
        Friend Overrides Sub Deflate()
            If _list.Capacity <> _list.Count Then _list.TrimExcess()
        End Sub

    End Class

End Namespace
