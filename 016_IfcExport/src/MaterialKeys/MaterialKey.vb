' Identifies a material by its name alone. Two keys with the same Name are equal and hash alike,
' which MaterialCollection and ValueAssignment rely on when comparing materials.
Namespace MaterialKeys
    Friend Class MaterialKey
        Inherits ElementModels.ElementBase
        Friend Name As String

        Public Overrides Function GetHashCode() As Integer
            Return Name.GetHashCode
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing OrElse Not TypeOf obj Is MaterialKey Then Return False
            Dim other As MaterialKey = obj
            If Name = other.Name Then Return True

            Return False
        End Function

    End Class
End Namespace
