' Labels an ordered array of value assignments. Two sets are equal only when their labels match
' and their assignments match pair by pair in the same order.
Namespace ValueSets
    Friend Class ValueSet
        Inherits ElementModels.ElementBase
        Friend Label As String
        Friend Assignments() As AssignmentModels.ValueAssignment
        Private assignmentHash As Integer

        Public Overrides Function GetHashCode() As Integer
            Return Label.GetHashCode Xor assignmentHash
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing OrElse Not TypeOf obj Is ValueSet Then Return False
            Dim other As ValueSet = obj
            If Label <> other.Label Then Return False
            ' The length check keeps the indexed loop inside both arrays. For example, lengths 3
            ' and 2 return False before index 2 is read.
            If other.Assignments Is Nothing OrElse other.Assignments.Length <> Assignments.Length Then Return False

            For index As Integer = 0 To Assignments.Length - 1
                If Assignments(index).Equals(other.Assignments(index)) = False Then Return False
            Next

            Return True
        End Function

    End Class
End Namespace
