Imports System.Collections.ObjectModel
Imports System.Text
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues
    ''' <summary>
    ''' List of Unicode strings. The underlying <see cref="List(Of String)"/>
    ''' has maximum capacity of <see cref="Integer.MaxValue"/> = 2^31-1 ~ 2.1 bil.
    ''' Cube builders can either predetermine the List(Of String).Capacity or
    ''' at the end of List(Of String) fill-in invoke <see cref="TrimExcess"/>,
    ''' so that capacity equals count.
    ''' </summary>
    Public NotInheritable Class StringValueList
        Inherits CellValueList

        Private pt As List(Of String)

        ''' <summary>
        ''' Instantiates cell value list with the given <paramref name="items"/>.
        ''' </summary>
        ''' <param name="items">Initial set of items.</param>
        Public Sub New(ByVal items As IEnumerable(Of String))
            If items Is Nothing Then
                pt = New List(Of String)
            Else
                ' The list is a copy, so later changes to the source sequence do not reach this
                ' value.
                pt = New List(Of String)(items)
            End If
        End Sub

        ''' <summary>
        ''' Set capacity to equal count to minimize memory footprint.
        ''' </summary>
        Public Sub TrimExcess()
            pt.TrimExcess()
        End Sub

        ''' <summary>
        ''' Adds item to list. No boxing or unboxing.
        ''' </summary>
        ''' <param name="value">Item value to be added.</param>
        Public Sub AddItem(ByVal value As String)
            pt.Add(value)
        End Sub

        Public ReadOnly Property Items As ReadOnlyCollection(Of String)
            Get
                ' The wrapper is a read-only view over the live list, not a snapshot, so items
                ' added later still show through it.
                Return New ReadOnlyCollection(Of String)(pt)
            End Get
        End Property

        ''' <summary>
        ''' Gets the items as a bracketed list with a separator between the items.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim str As New StringBuilder
            Dim hc As Integer = pt.Count
            Dim ind As Integer = 0

            str.Append("[")

            For Each itm As String In pt
                ind = ind + 1
                str.Append("")
                str.Append(itm)
                str.Append("")

                ' The separator goes between items only, so ["a","b"] gives "[a, b]" and an empty
                ' list gives "[]".
                If ind <> hc Then
                    str.Append(", ")
                End If
            Next

            str.Append("]")

            Return str.ToString()
        End Function

        Public Overrides ReadOnly Property Type() As String
            Get
                Return "Strings"
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            ' An empty list has no first or last item, so it returns 0 early.
            If pt.Count = 0 Then Return 0
            ' Equal lists share count, first and last item, so equal lists always hash alike. A
            ' one-item list always hashes to 1, because the item's hash cancels itself: 1 Xor h
            ' Xor h = 1.
            Return pt.Count Xor pt.First.GetHashCode Xor pt.Last.GetHashCode
        End Function

        Public Overrides Function Equals(ByVal other As CellValueBase) As Boolean
            ' A Nothing argument also fails this test and returns False.
            If Not TypeOf other Is StringValueList Then Return False

            Dim val_other As StringValueList = CType(other, StringValueList)
            If val_other.Items.Count <> Me.Items.Count Then Return False

            Dim lst As Integer = Me.Items.Count - 1
            For indx As Integer = 0 To lst
                If Me.Items.Item(indx) <> val_other.Items.Item(indx) Then Return False
            Next

            Return True
        End Function

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.String
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return pt.Count
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(ByVal writer As StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)
            If prefixWithFieldCode Then writer.Write(CByte(12))
            ' A reader must take the Int32 count first, then exactly that many strings in list
            ' order.
            writer.Write(Count)

            For Each item As String In pt
                writer.Write(item)
            Next
        End Sub

        Friend Overrides Sub AppendToStream(ByVal stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
            If prefixWithFieldCode Then stream.WriteByte(CByte(12))
            stream.WriteInt32(Count)
            Dim w As New System.IO.BinaryWriter(stream)
            ' BinaryWriter writes each string with a length prefix, in UTF-8 by default.
            For Each item As String In pt : w.Write(item) : Next
        End Sub

        Friend Overrides ReadOnly Property ValueInternal() As Object
            Get
                Return Items
            End Get
        End Property

        Friend Overrides Sub Deflate()
            ' The list is trimmed only when spare capacity exists.
            If pt.Capacity <> pt.Count Then pt.TrimExcess()
        End Sub

    End Class
End Namespace
