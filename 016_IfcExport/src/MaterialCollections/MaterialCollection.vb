' Groups material keys taken from one source row into an element of kind
' HeaderByIfcBuildingElementType. Two collections are equal when each contains every material of
' the other, whatever the order.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports MaterialKeys
Imports ElementKinds

Namespace MaterialCollections
    Friend Class MaterialCollection
        Inherits ElementModels.ElementBase
        Friend Materials As List(Of MaterialKey)
        ''' <summary>
        ''' Computed once in the constructor, so it reflects the list only as it was then.
        ''' </summary>
        Private combinedHash As Integer = 0

        Friend Sub New(ByVal sourceRow As Row, ByVal items As List(Of MaterialKey))
            MyBase.New(ElementKind.HeaderByIfcBuildingElementType, sourceRow)

            Materials = items

            ' Xor ignores order, so {A, B} and {B, A} both hash to hash(A) Xor hash(B), in line
            ' with the order-free Equals.
            For Each material In Materials
                combinedHash = combinedHash Xor material.GetHashCode
            Next
        End Sub

        Public Overrides Function GetHashCode() As Integer
            Return combinedHash
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing OrElse Not TypeOf obj Is MaterialCollection Then Return False
            Dim other As MaterialCollection = obj

            For Each material In Materials
                If Not other.Materials.Contains(material) Then Return False
            Next

            ' The second direction is needed: the first loop alone would call {A} equal to {A, B}.
            For Each material In other.Materials
                If Not Materials.Contains(material) Then Return False
            Next

            Return True
        End Function

    End Class
End Namespace
