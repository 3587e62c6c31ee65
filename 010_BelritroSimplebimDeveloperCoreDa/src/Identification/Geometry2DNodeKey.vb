Namespace Identification

    ''' <summary>
    ''' Describes a 2D geometry node in key value format.
    ''' </summary>
    Public Structure Geometry2DNodeKey
        Implements IIdentificationKey

        Private ReadOnly _key As Integer

        ''' <summary>
        ''' Creates a new instance of the <see cref="Geometry2DNodeKey"/>.
        ''' </summary>
        ''' <param name="key"></param>
        Public Sub New(ByVal key As Integer)
            _key = key
        End Sub

        ''' <summary>
        ''' Represents the key value.
        ''' </summary>
        Public ReadOnly Property Value As Integer Implements IIdentificationKey.Value
            Get
                Return _key
            End Get
        End Property

        ''' <summary>
        ''' True when this instance holds a valid key value.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean Implements IIdentificationKey.IsValid
            Get
                ' Only positive values are valid, so zero, negatives and the default structure
                ' value (key 0) all report invalid.
                Return _key > 0
            End Get
        End Property

        ''' <summary>
        ''' Returns the hash code of <see cref="Value"/>.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
            ' The key itself is the hash, so keys that compare equal always hash alike.
            Return _key
        End Function

        ''' <summary>
        ''' Returns Equals(Geometry2DNodeKey) comparison.
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <returns></returns>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean

            If obj Is Nothing Then Return False

            ' Besides another Geometry2DNodeKey, a boxed Integer with the same number also
            ' compares equal. For example, a key built from 42 equals the object 42.
            If TypeOf obj Is Geometry2DNodeKey Then
                Dim key As Geometry2DNodeKey = DirectCast(obj, Geometry2DNodeKey)
                Return key.Value = Value
            ElseIf TypeOf obj Is Integer Then
                Dim intValue As Integer = CInt(obj)
                Return intValue = Value
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Compares the left and right operand <see cref="Value"/> properties.
        ''' </summary>
        ''' <param name="left"></param>
        ''' <param name="right"></param>
        ''' <returns></returns>
        Public Shared Operator =(ByVal left As Geometry2DNodeKey, ByVal right As Geometry2DNodeKey) As Boolean

            If CObj(left) Is Nothing Then Return CObj(right) Is Nothing
            ' Equality depends on Value alone. Validity plays no part, so two invalid keys holding
            ' 0 are equal.
            Return left.Equals(right)

        End Operator

        ''' <summary>
        ''' Compares the left and right operand <see cref="Value"/> properties.
        ''' </summary>
        ''' <param name="left"></param>
        ''' <param name="right"></param>
        ''' <returns></returns>
        Public Shared Operator <>(ByVal left As Geometry2DNodeKey, ByVal right As Geometry2DNodeKey) As Boolean

            Return Not (left = right)

        End Operator

        ''' <summary>
        ''' Returns true when the obj.Value = Value.
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <returns></returns>
        Public Overloads Function Equals(ByVal obj As Geometry2DNodeKey) As Boolean
            ' The parameter is a structure and cannot be Nothing, so no null check is needed here.
            Return Value = obj.Value
        End Function

        ''' <summary>
        ''' Returns the <seealso cref="Value"/> as a string.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function ToString() As String
            Return _key.ToString
        End Function

    End Structure
End Namespace
