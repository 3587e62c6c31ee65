Imports System.Collections.ObjectModel

Namespace DataModel.CellValues
    ''' <summary>
    ''' Represents a list of Boolean values.
    ''' </summary>
    Public NotInheritable Class BooleanValueList
        Inherits CellValueList

        Private nn As List(Of Boolean)

#Region "Public interface"

        ''' <summary>
        ''' Trims the excess space in the memory storage by deleting all allocated but unused items.
        ''' </summary>
        Public Sub TrimExcess()
            nn.TrimExcess()
        End Sub

        ''' <summary>
        ''' Adds the item to the list.
        ''' </summary>
        ''' <param name="value">List item to be added.</param>
        Public Sub AddItem(ByVal value As Boolean)
            nn.Add(value)
        End Sub

        ''' <summary>
        ''' Gets read-only representation of the value list.
        ''' </summary>
        Public ReadOnly Property Items As ReadOnlyCollection(Of Boolean)
            Get
                ' The wrapper is a live view over the list, so items added later show up in it.
                Return New ReadOnlyCollection(Of Boolean)(nn)
            End Get
        End Property

        ''' <summary>
        ''' Converts the value to <see cref="String" /> object.
        ''' </summary>
        ''' <returns>
        ''' The string representation of the value list that looks like: "[0, -1, 0]".
        ''' If the list is empty it returns string "[]".
        ''' </returns>
        Public Overrides Function ToString() As String
            Select Case nn.Count
                Case 0
                    Return "[]"
                Case Else
                    Dim result As New Text.StringBuilder
                    result.Append("[")
                    Dim i As Integer = 0
                    For Each b As Boolean In nn
                        ' CDbl maps True to -1 and False to 0, so [False, True] prints as "[0,
                        ' -1]".
                        Dim v As Double = CDbl(b)
                        If i > 0 Then
                            result.Append(", ")
                        End If
                        result.Append(v.ToString())
                        i += 1
                    Next
                    result.Append("]")
                    Return result.ToString
            End Select
        End Function

        ''' <summary>
        ''' Gets the .NET type descriptor of stored values.
        ''' </summary>
        ''' <remarks>
        ''' The type is used in exceptions thrown in the case of type incompatibility.
        ''' </remarks>
        Public Overrides ReadOnly Property Type As String
            Get
                Return "Table of Boolean"
            End Get
        End Property

        ''' <summary>
        ''' Serves as a hash function for this type.
        ''' </summary>
        ''' <returns>Hash code for the current <see cref="BooleanValueList">BooleanValueList</see>.</returns>
        Public Overrides Function GetHashCode() As Integer
            If nn.Count = 0 Then
                Return 0
            Else
                ' Only the count and the end items are hashed, so lists that are equal by Equals
                ' always get equal hashes. Example: [True, False, True] gives 3 Xor 1 Xor 1 = 3.
                Return nn.Count Xor nn(0).GetHashCode Xor nn.Last.GetHashCode()
            End If
        End Function

        ''' <summary>
        ''' Determines whether the specified <see cref="CellValueBase"> value </see> is equal to the current <see cref="BooleanValueList"> value </see>.
        ''' </summary>
        ''' <param name="other">The <see cref="CellValueBase"> value </see> to compare with the current <see cref="BooleanValueList"> value </see>.</param>
        ''' <returns>true if the specified <see cref="CellValueBase"> value </see> is equal to the current <see cref="BooleanValueList"> value </see>; otherwise, false.</returns>
        Public Overrides Function Equals(ByVal other As CellValueBase) As Boolean
            ' TypeOf on Nothing is False, so a null argument returns False.
            If TypeOf (other) Is BooleanValueList Then
                Dim bv As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.BooleanValueList
                bv = CType(other, BooleanValueList)
                ' Lists are equal only when they have the same length and the same values in the
                ' same order.
                If bv.Items.Count = Items.Count Then
                    For i As Integer = 0 To Items.Count - 1
                        If Items(i) <> bv.Items(i) Then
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
#End Region

#Region "CellValueList"

        Public Overrides ReadOnly Property DataType As Columns.ColumnType
            Get
                Return Columns.ColumnType.Boolean
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return nn.Count
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(ByVal writer As Serialization.StreamSectionWriter,
                                                   Optional ByVal prefixWithFieldCode As Boolean = True)

#If DEBUG = False Then
            ' In DEBUG builds the field code is written even when prefixWithFieldCode is False, so
            ' the stream layout depends on the build. Readers must expect the same layout.
            If prefixWithFieldCode = True Then
#End If
            writer.WriteByte(2)
#If DEBUG = False Then
        End If
#End If
            ' The Int32 count comes before the items so a reader knows how many Booleans follow.
            ' An empty list writes only the count 0.
            writer.WriteInt32(Count)
            For Each b As Boolean In nn
                writer.WriteBoolean(b)
            Next
        End Sub

        Friend Overrides Sub AppendToStream(ByVal stream As Serialization.ContiguousMemoryStream,
                                            ByVal prefixWithFieldCode As Boolean)
#If DEBUG = False Then
            ' As in AppendToStreamSection, DEBUG builds always write the field code, whatever
            ' prefixWithFieldCode says.
            If prefixWithFieldCode = True Then
#End If
            stream.WriteByte(2)
#If DEBUG = False Then
        End If
#End If
            stream.WriteInt32(Count)
            For Each b As Boolean In nn
                stream.WriteBoolean(b)
            Next
        End Sub

        ''' <summary>
        ''' This returns the read-only view, never the internal list itself.
        ''' </summary>
        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return Items
            End Get
        End Property

        Friend Overrides Sub Deflate()
            ' List.TrimExcess may keep extra capacity when the list is nearly full, so Capacity
            ' can still exceed Count afterwards.
            If nn.Capacity <> nn.Count Then
                nn.TrimExcess()
            End If
        End Sub

#End Region

    End Class
End Namespace
