' Defines a key that identifies an attribute by its name, category, handle and value, so that
' attributes can be compared and grouped by content rather than by reference. Equality requires
' all four parts to match, with values compared only when they are the same runtime type. The hash
' uses only the value, which keeps it consistent with equality.
Imports Belritro.simplebim.Developer.Core.DataCube

Namespace PropertyModel

    Friend Class AttributeKey
        Implements IEquatable(Of AttributeKey)

        Private _name As String
        Private _category As String
        Private _value As Object
        Private _handle As Long

        Friend ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Friend ReadOnly Property Category As String
            Get
                Return _category
            End Get
        End Property

        ''' <summary>
        ''' Value has a setter and drives GetHashCode, so changing it while the key sits in a
        ''' dictionary or hash set leaves it under its old hash, where lookups will miss it.
        ''' </summary>
        Friend Property Value As Object
            Get
                Return _value
            End Get
            Set(o As Object)
                _value = o
            End Set
        End Property

        Friend ReadOnly Property Handle As Long
            Get
                Return _handle
            End Get
        End Property

        ''' <summary>
        ''' Only the value is hashed, so keys that differ only in name, category or handle collide
        ''' but are still told apart by Equals. Values of any other type, including Nothing, hash to
        ''' 0.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            If TypeOf Value Is String Then Return DirectCast(Value, String).GetHashCode()
            If TypeOf Value Is Double Then Return CDbl(Value).GetHashCode()
            If TypeOf Value Is Long Then Return CLng(Value).GetHashCode()
            If TypeOf Value Is Boolean Then Return CBool(Value).GetHashCode()
            If TypeOf Value Is LogicalType Then Return CType(Value, LogicalType).GetHashCode()
            Return 0
        End Function

        Public Function EqualsObject(o As Object) As Boolean
            If o Is Nothing OrElse Not (TypeOf o Is AttributeKey) Then Return False
            Return Equals(DirectCast(o, AttributeKey))
        End Function

        ''' <summary>
        ''' Name is checked first, then value, then category and handle; all four must match.
        ''' </summary>
        Public Overloads Function Equals(other As AttributeKey) As Boolean Implements IEquatable(Of AttributeKey).Equals
            If other.Name <> _name Then Return False
            If Not ValuesEqual(other.Value, Value) Then Return False
            If other.Category <> _category OrElse other.Handle <> _handle Then Return False
            Return True
        End Function

        Private Function ValuesEqual(first As Object, second As Object) As Boolean
            If first Is Nothing AndAlso second Is Nothing Then Return True
            If first Is Nothing Then Return False
            If second Is Nothing Then Return False
            ' The runtime types must match exactly, so a Long 1 and a Double 1.0 are unequal.
            If Not first.GetType().Equals(second.GetType()) Then Return False
            If TypeOf first Is String Then Return DirectCast(first, String) = DirectCast(second, String)
            If TypeOf first Is Double Then Return CDbl(first) = CDbl(second)
            If TypeOf first Is Long Then Return CLng(first) = CLng(second)
            If TypeOf first Is Boolean Then Return CBool(first) = CBool(second)
            If TypeOf first Is LogicalType Then Return CType(first, LogicalType) = CType(second, LogicalType)
            ' Values of any type not listed above never compare equal, even to an identical value,
            ' so keys holding them never match.
            Return False
        End Function

    End Class

End Namespace
