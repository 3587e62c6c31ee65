' Actor3DKey wraps an integer actor key, given directly or parsed from a string by Helper, and
' bases equality, hashing and ordering on that integer alone. A key counts as valid only when its
' value is above zero, so a failed parse gives an invalid key. Equals(Object) also treats a boxed
' Integer with the same value as equal. The widening conversion lets an Actor3DKey be passed
' wherever an ActorKey with the same value is expected.
Imports System.Diagnostics.CodeAnalysis

Namespace Identification
    Public Structure Actor3DKey
        Implements IIdentificationKey
        Implements IComparable(Of Actor3DKey)

        Public Sub New(key As Integer)
            Me.Value = key
        End Sub

        Public Sub New(id As String)
            ' On a failed parse, Debug.Fail only raises an alert in debug builds, and the value is
            ' then forced to -1 whatever the parse left in it, so IsValid turns False.
            If Not Helper.TryGetKeyValue(id, _Value) Then
                Debug.Fail("String key value could not be parsed to integer value")
                _Value = -1
            End If
        End Sub

        Public ReadOnly Property Value As Integer Implements IIdentificationKey.Value

        Public Overrides Function ToString() As String
            Return Helper.GetKeyValueAsString(Me)
        End Function

        Public ReadOnly Property IsValid As Boolean Implements IIdentificationKey.IsValid
            Get
                ' Zero, negatives, the -1 from a failed parse and the default structure value of 0
                ' all count as invalid.
                Return Me.Value > 0
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
            Return Me.Value.GetHashCode()
        End Function

        Public Overloads Function Equals(obj As Actor3DKey) As Boolean
            Return Me.Value = obj.Value
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            Else
                If TypeOf obj Is Actor3DKey Then
                    Dim otherKey = CType(obj, Actor3DKey)
                    Return otherKey.Value = Me.Value
                ElseIf TypeOf (obj) Is Integer Then
                    Return CInt(obj) = Me.Value
                Else
                    Return False
                End If
            End If
        End Function

        Public Overloads Shared Operator =(left As Actor3DKey, right As Actor3DKey) As Boolean
            ' The result comes from Equals, so two keys are equal exactly when their Value
            ' matches.
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            Else
                Return left.Equals(right)
            End If
        End Operator

        Public Overloads Shared Operator <>(left As Actor3DKey, right As Actor3DKey) As Boolean
            Return Not left = right
        End Operator

        ''' <summary>
        ''' Ordering follows the integer value, so invalid keys (zero or less) sort before every
        ''' valid key.
        ''' </summary>
        Public Function CompareTo(other As Actor3DKey) As Integer Implements IComparable(Of Actor3DKey).CompareTo
            Return Me.Value.CompareTo(other.Value)
        End Function
        ''' <summary>The same actor under the general key (rows take ActorKey; part 025 passes an actor's Key).</summary>
        Public Shared Widening Operator CType(ByVal key As Actor3DKey) As ActorKey
            Return New ActorKey(key.Value)
        End Operator

    End Structure
End Namespace
