' Stores transparency as a Double from 0 to 1, with -1 meaning undefined. The enum constructor
' turns percent members into that scale, and the Double constructor checks the range. Equality and
' hashing both use only that value.
Namespace ReferenceGeometry
''' <summary>
''' Transparency of a model or seam. 1 = 100% transparent, 0 = 100% opaque.
''' </summary>
''' <remarks>Undefined transparency has value -1.</remarks>
Public Structure Transparency

#Region "Constructor"
    ''' <summary>
    ''' Creates a new Transparency instance.
    ''' </summary>
    ''' <param name="value">The value, it will be in percent.</param>
    Public Sub New(ByVal value As TransparencyType)
        ' A number cast to the enum that matches no named member fails IsDefined and reaches the
        ' exception below.
        If [Enum].IsDefined(GetType(TransparencyType), value) Then
            If value = TransparencyType.Undefined Then
                _Value = -1
            Else
                ' Converts percent to a fraction, so a member whose numeric value is 50 gives 0.5.
                _Value = value / 100
            End If
        Else
            _Value = -1
            Throw New ArgumentException(My.Resources.Property_has_an_unusual_value)
        End If
    End Sub

    ''' <summary>
    ''' Only 0 to 1 is accepted here, so -1 cannot be passed in, and an undefined instance comes
    ''' only from the enum constructor.
    ''' </summary>
    Public Sub New(ByVal value As Double)
        ValidateValue(value)
        _Value = value
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the value, it will be between 0 and 1.
    ''' </summary>
    ''' <returns>The value of this instance.</returns>
    Public ReadOnly Property Value As Double

    Private Sub ValidateValue(ByVal a As Double)
        ' Both bounds are inclusive: 0 and 1 pass, 1.01 throws.
        If a < 0 Or a > 1 Then
            a = -1
            Throw New ArgumentException(My.Resources.Property_has_an_unusual_value)
        End If
    End Sub

#End Region

#Region "Functions"

    Public ReadOnly Property Defined As Boolean
        Get
            ' -1 is the value set for TransparencyType.Undefined.
            Return _Value <> -1
        End Get
    End Property

    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        Dim other As Transparency
        If obj Is Nothing Then
            Return False
        ElseIf TypeOf obj Is Transparency Then
            other = DirectCast(obj, Transparency)
        Else
            Return False
        End If

        ' The doubles are compared exactly, so 0.5 and 0.5000001 are not equal.
        Return other.Value = _Value

    End Function

    Public Overloads Function Equals(ByVal obj As Transparency) As Boolean

        Return obj.Value = _Value

    End Function

    Public Shared Operator =(ByVal left As Transparency, ByVal right As Transparency) As Boolean

        If CObj(left) Is Nothing Then
            Return CObj(right) Is Nothing
        End If
        Return left.Equals(right)

    End Operator

    Public Shared Operator <>(ByVal left As Transparency, ByVal right As Transparency) As Boolean

        Return Not (left = right)

    End Operator

    Public Overrides Function GetHashCode() As Integer
        ' Hashes the same field that Equals compares, so equal instances give the same hash.
        Return _Value.GetHashCode
    End Function

#End Region

End Structure
End Namespace
