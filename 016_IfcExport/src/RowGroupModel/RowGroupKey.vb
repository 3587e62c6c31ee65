Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

' Written from its callers: IfcExporter.LayerAssignments keys exported property values by it,
' ItemGroup sorts its entries and IfcExporter.PropertySetsAndColors writes the value of RowGroup.
Namespace RowGroupModel

    ''' <summary>
    ''' One group property value with the name, description and third metadata value it is
    ''' exported under. Keys with equal value and texts are one key, so different groups share one
    ''' exported value instance.
    ''' </summary>
    Friend Class RowGroupKey : Implements IComparable(Of RowGroupKey)
        Private ReadOnly _text As String
        Private ReadOnly _hash As Integer

        Friend ReadOnly Property RowGroup As RowGroupProperty

        Friend Sub New(ByVal groupProperty As RowGroupProperty, ByVal name As String, ByVal description As String, ByVal document As String)
            RowGroup = groupProperty
            _text = String.Join("|", name, description, document)
            _hash = _text.GetHashCode() Xor If(groupProperty.Value Is Nothing, 0, groupProperty.Value.GetHashCode())
        End Sub

        ''' <summary>
        ''' The data type the key's property is written as.
        ''' </summary>
        Friend Function ColumnKind() As ColumnType
            Return RowGroup.Definition.DataType
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _hash
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As RowGroupKey = TryCast(obj, RowGroupKey)
            Return other IsNot Nothing AndAlso _hash = other._hash AndAlso _text = other._text AndAlso Object.Equals(RowGroup.Value, other.RowGroup.Value)
        End Function

        Public Function CompareTo(ByVal other As RowGroupKey) As Integer Implements IComparable(Of RowGroupKey).CompareTo
            Dim result As Integer = _hash.CompareTo(other._hash)
            If result <> 0 Then Return result
            Return String.CompareOrdinal(_text, other._text)
        End Function
    End Class

End Namespace
