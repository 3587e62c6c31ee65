' Holds a string cell value and its column type. Equality and hashing go by the text alone. It has
' two binary forms, both optionally prefixed by field code 11. The section writer stores the full
' text. The contiguous stream stores only Index. Whitespace-only or null text counts as empty.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel.CellValues
Public NotInheritable Class StringValue
    Inherits CellValueSingle

    Public ReadOnly Property Value As String

    ''' <summary>
    ''' This is settable and is what AppendToStream writes. Equals and GetHashCode ignore it, so
    ''' equal texts with different Index values compare equal.
    ''' </summary>
    Public Property Index As Integer

    Public Overrides Function ToString() As String
        Return Me.Value
    End Function

    Public Overrides ReadOnly Property Type As String
        Get
            Return CellValueTypes.String
        End Get
    End Property

    Public Overrides Function GetHashCode() As Integer
        ' This matches Equals, since both depend only on Value.
        Return Me.Value.GetHashCode
    End Function

    Public Overrides Function Equals(ByVal other As CellValueBase) As Boolean
        ' Another cell type holding the same text is never equal; the TypeOf check rejects it
        ' first.
        Return TypeOf other Is StringValue AndAlso
               Me.Value = DirectCast(other, StringValue).Value
    End Function

    Public Overrides ReadOnly Property DataType As ColumnType
        Get
            Return ColumnType.String
        End Get
    End Property

    Friend Overrides Sub AppendToStreamSection(ByVal writer As Serialization.StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)
        ' Callers pass False where the type is already known from context, so only the text
        ' follows.
        If prefixWithFieldCode Then writer.WriteByte(11)
        writer.WriteString(Me.Value)
    End Sub

    Friend Overrides Sub AppendToStream(ByVal stream As Serialization.ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
        If prefixWithFieldCode Then stream.WriteByte(11)
        ' Writes the integer Index instead of the text, so the reader must map it back.
        stream.WriteInt32(Me.Index)
    End Sub

    Friend Overrides ReadOnly Property ValueInternal As Object
        Get
            Return Me.Value
        End Get
    End Property

    Public Overrides ReadOnly Property IsEmpty As Boolean
        Get
            ' For example, "   " counts as empty even though it is not Nothing.
            Return String.IsNullOrWhiteSpace(Me.Value)
        End Get
    End Property

End Class
End Namespace
