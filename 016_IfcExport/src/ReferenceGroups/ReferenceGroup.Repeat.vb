' Collects distinct reference values under a group name. Groups hash and compare by name only, so
' groups with equal names but different references are equal.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace ReferenceGroups
    Friend Class ReferenceGroup
        Friend Property Name() As String

        Friend Sub AddReference(ByVal value As ReferenceValue)
            ' Skips values already present, so the list keeps insertion order without duplicates.
            ' References must be set before this is called.
            If References.Contains(value) = False Then
                References.Add(value)
            End If
        End Sub

        Friend Property References() As List(Of ReferenceValue)

        Public Overrides Function GetHashCode() As Integer
            ' Nothing and blank names hash to 0, which keeps Nothing and empty names, equal under
            ' VB's = operator, on the same hash.
            If Not String.IsNullOrWhiteSpace(Name) Then Return Name.GetHashCode Else Return 0
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing OrElse Not TypeOf obj Is ReferenceGroup Then Return False
            Dim other As ReferenceGroup = obj
            If Name = other.Name Then Return True

            Return False
        End Function
    End Class
End Namespace
