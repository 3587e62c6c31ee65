' Pairs one material with a numeric value and a logical type, and compares by all three fields.
' ValueSet compares its assignments one by one with Equals, so two assignments match only when all
' three fields agree.
Imports MaterialKeys

Namespace AssignmentModels
    Friend Class ValueAssignment
        Inherits ElementModels.ElementBase
        Friend Material As MaterialKey
        Friend Value As Double
        Friend LogicalType As Belritro.simplebim.Developer.Core.DataCube.LogicalType

        Public Overrides Function GetHashCode() As Integer
            Return Material.GetHashCode Xor Value.GetHashCode Xor LogicalType.GetHashCode
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing OrElse Not TypeOf obj Is ValueAssignment Then Return False
            Dim other As ValueAssignment = obj
            If Not Material.Equals(other.Material) Then Return False
            If Value <> other.Value OrElse LogicalType <> other.LogicalType Then Return False

            Return True
        End Function

    End Class
End Namespace
