' Written from its callers (defined nowhere in the first commit): DataCubeAccessors
' creates it as New InstanceKeys.InstanceKey(propertySetName, instance) and CubeImporter keys its cell
' dictionaries by it (reached unqualified through the project's Imports InstanceKeys).
Namespace InstanceKeys

    ''' <summary>
    ''' Dictionary key pairing a property set name with an engine instance handle.
    ''' </summary>
    Friend Class InstanceKey
        Implements IEquatable(Of InstanceKey)

        Private ReadOnly _setName As String
        Private ReadOnly _instance As Int64

        Friend Sub New(ByVal setName As String, ByVal instance As Int64)
            _setName = setName
            _instance = instance
        End Sub

        Public Overrides Function GetHashCode() As Int32
            Return _instance.GetHashCode() Xor If(_setName Is Nothing, 0, _setName.GetHashCode())
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Me.Equals(TryCast(obj, InstanceKey))
        End Function

        Public Overloads Function Equals(other As InstanceKey) As Boolean Implements IEquatable(Of InstanceKey).Equals
            If other Is Nothing Then Return False
            Return _instance = other._instance AndAlso String.Equals(_setName, other._setName)
        End Function

    End Class

End Namespace
