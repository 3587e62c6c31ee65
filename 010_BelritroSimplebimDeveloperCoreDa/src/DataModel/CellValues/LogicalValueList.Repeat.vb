' Stores an ordered list of logical values as one cell value. It shows the list as a " + "-joined
' string, compares it item by item and writes it in a binary layout. Items are added through
' AddItem and read through Items, which wraps the live list without copying it. TrimExcess and
' Deflate release spare list capacity once filling is done. Both serialization methods write the
' same layout: an optional field code byte 14, the count as a 32-bit integer, then each item's
' Value as a 32-bit integer.
Imports System.Collections.ObjectModel
Imports System.Text
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues
    Public NotInheritable Class LogicalValueList
        Inherits CellValueList

        Private _Items As New List(Of LogicalValue)

        Public Sub TrimExcess()
            _Items.TrimExcess()
        End Sub

        Public Sub AddItem(value As LogicalValue)
            _Items.Add(value)
        End Sub

        Public ReadOnly Property Items As ReadOnlyCollection(Of LogicalValue)
            Get
                ' Each call builds a new read-only wrapper over the same list, so items added
                ' later through AddItem show through an existing wrapper.
                Return New ReadOnlyCollection(Of LogicalValue)(_Items)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim sb As StringBuilder
            Dim counter As Integer
            Dim item As LogicalValue
            Dim maxIndex As Integer
            sb = New StringBuilder

            maxIndex = Count
            counter = 0
            sb.Append("")
            ' counter is compared with Count so the separator goes only between items: three items
            ' give "a + b + c", and an empty list gives an empty string.
            For Each item In _Items
                counter = counter + 1
                sb.Append(item.ToString)
                If counter <> maxIndex Then
                    sb.Append(" + ")
                End If
            Next
            sb.Append("")
            Return sb.ToString
        End Function


        Public Overrides ReadOnly Property Type As String
            Get
                Return "LogicalValueList"
            End Get
        End Property

        ''' <summary>
        ''' Lists match only when the other value is also a LogicalValueList with the same count and
        ''' each position holds equal items under the &lt;&gt; operator. Order matters, and two
        ''' empty lists are equal because maxIndex is -1 and the loop never runs.
        ''' </summary>
        Public Overrides Function Equals(other As CellValueBase) As Boolean
            Dim otherSet As LogicalValueList
            Dim counter As Integer
            Dim maxIndex As Integer

            If TypeOf other Is LogicalValueList Then
                otherSet = other
                If otherSet.Items.Count = Items.Count Then
                    maxIndex = Items.Count - 1
                    counter = 0
                    Do Until counter > maxIndex
                        If Items(counter) <> otherSet.Items(counter) Then Return False
                        counter = counter + 1
                    Loop
                    Return True
                End If
            End If
            Return False
        End Function

        Public Overrides ReadOnly Property DataType As DataModel.Columns.ColumnType
            Get
                Return DataModel.Columns.ColumnType.Logical
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _Items.Count
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)
            If prefixWithFieldCode Then writer.WriteByte(14)
            ' The count comes before the items and fixes how many 32-bit values follow in the
            ' stream.
            writer.WriteInt32(Count)
            For Each item In _Items
                writer.WriteInt32(item.Value)
            Next
        End Sub

        Friend Overrides Sub AppendToStream(stream As Serialization.ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
            If prefixWithFieldCode Then stream.WriteByte(14)
            stream.WriteInt32(Count)
            For Each item In _Items
                stream.WriteInt32(item.Value)
            Next
        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return Items
            End Get
        End Property

        ''' <summary>
        ''' Trims only when capacity exceeds count, so no reallocation happens when the list is
        ''' already tight.
        ''' </summary>
        Friend Overrides Sub Deflate()
            If _Items.Capacity <> _Items.Count Then _Items.TrimExcess()
        End Sub
    End Class
End Namespace
