Namespace ArrayKeys


        ''' <summary>
        ''' Equality uses the stored key value, the object id and the first six material values, and
        ''' GetHashCode uses _objectId.
        ''' </summary>
        Friend Class ArrayKey
            Implements IEquatable(Of ArrayKey)

            Private _appliedMaterial() As Double
            Private _objectId As Int64
            Private _hash As Int64

            ''' <summary>
            ''' The bounding box (six values), the vertex count as object id and the bounding box hash.
            ''' </summary>
            Friend Sub New(appliedMaterial As Double(), objectId As Int64, hash As Int64)
                _appliedMaterial = appliedMaterial
                _objectId = objectId
                _hash = hash
            End Sub

            Friend Function GetKeyValue() As Int64
                Return _hash
            End Function

            Public Overrides Function GetHashCode() As Int32
                Return _objectId.GetHashCode
            End Function
            ''' <summary>
            ''' Rejects Nothing and other types before the typed Equals, which reads the other
            ''' instance's fields directly.
            ''' </summary>
            Public Function Matches(obj As Object) As Boolean
                If (obj Is Nothing) OrElse (Not TypeOf obj Is ArrayKey) Then Return False
                Return Me.Equals(CType(obj, ArrayKey))
            End Function
            Public Overloads Function Equals(other As ArrayKey) As Boolean Implements IEquatable(Of ArrayKey).Equals
                If Me._hash <> other.GetKeyValue Then Return False
                If Me._objectId <> other._objectId Then Return False

                ' Only indexes 0 to 5 are compared. Both arrays need at least six elements, and
                ' any elements beyond those are ignored.
                If Me._appliedMaterial(0) <> other._appliedMaterial(0) Then Return False
                If Me._appliedMaterial(1) <> other._appliedMaterial(1) Then Return False
                If Me._appliedMaterial(2) <> other._appliedMaterial(2) Then Return False
                If Me._appliedMaterial(3) <> other._appliedMaterial(3) Then Return False
                If Me._appliedMaterial(4) <> other._appliedMaterial(4) Then Return False
                If Me._appliedMaterial(5) <> other._appliedMaterial(5) Then Return False

                Return True
            End Function


        End Class


    End Namespace
