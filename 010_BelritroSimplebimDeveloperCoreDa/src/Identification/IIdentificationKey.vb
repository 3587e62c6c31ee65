' An integer key with a validity flag; GetHashCode is redeclared, so implementers must supply it.
Namespace Identification
Public Interface IIdentificationKey

    ReadOnly Property Value() As Integer
    ReadOnly Property IsValid() As Boolean
    Function GetHashCode() As Integer

End Interface
End Namespace
