Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Identification
    ''' <summary>
    ''' Value type wrapping one whole number; equality, hashing and ordering all use only that
    ''' number.
    ''' </summary>
    Public Structure GroupKey
        Implements IIdentificationKey
        Implements IComparable(Of GroupKey)

        Private _key As Integer

        Public Sub New(key As Integer)
            _key = key
        End Sub

        Public Sub New(id As String)
            ' The text is converted as a number, so text that is not numeric throws here.
            _key = CType(id, Integer)
        End Sub

        Public ReadOnly Property Value As Integer Implements IIdentificationKey.Value
            Get
                Return _key
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return _key.ToString
        End Function

        Public ReadOnly Property IsValid As Boolean Implements IIdentificationKey.IsValid
            Get
                ' Zero and negative numbers count as invalid, so a default GroupKey is invalid.
                Return _key > 0
            End Get
        End Property

        ''' <summary>
        ''' Serves as a hash function for this object.
        ''' </summary>
        ''' <returns>
        ''' A hash code for the current <see cref="T:System.Object"/>.
        ''' </returns>
        Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
            ' The number itself is the hash, which keeps equal keys hashing alike.
            Return _key
        End Function

        ''' <summary>
        ''' Determines whether the specified <see cref="T:System.Object"/> is equal to the
        ''' current <see cref="T:System.Object"/>.
        ''' </summary>
        ''' <returns>
        ''' true if the specified object  is equal to the current object; otherwise, false.
        ''' </returns>
        ''' <param name="obj">The object to compare with the current object. </param><filterpriority>2</filterpriority>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If

            If TypeOf obj Is GroupKey Then
                Dim value = DirectCast(obj, GroupKey)

                Return value.Value = Me.Value
            End If

            ' A boxed Integer with the same number also counts as equal, so key 5 equals 5.
            If TypeOf obj Is Integer Then
                Return CInt(obj) = Me.Value
            End If

            Return False
        End Function

        Public Shared Operator =(left As GroupKey, right As GroupKey) As Boolean
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            Else
                Return left.Equals(right)
            End If
        End Operator

        Public Shared Operator <>(left As GroupKey, right As GroupKey) As Boolean
            Return Not left = right
        End Operator

        Public Overloads Function Equals(obj As GroupKey) As Boolean
            Return Me.Value = obj.Value
        End Function

        Public Function CompareTo(ByVal other As GroupKey) As Integer _
               Implements IComparable(Of GroupKey).CompareTo
            ' Plain integer order, for example key 3 sorts before key 10.
            Return Me._key.CompareTo(other._key)
        End Function
    End Structure

End Namespace
