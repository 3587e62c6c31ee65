Imports System


Namespace Identification


    ''' <summary>
    ''' Represents the unique identifier of a model.
    ''' </summary>
    ''' <remarks>
    ''' It is using the hashkey of the modelID as the value of the key to save on memory footprint.
    ''' </remarks>
    Public Structure ModelKey : Implements IComparable(Of ModelKey)
        Private _key As Integer


        ''' <summary>
        ''' Represents the unique identifier of a model.
        ''' </summary>
        ''' <remarks>
        ''' It is using the hashkey of the modelID as the value of the key to save on memory footprint.
        ''' </remarks>
        Public Sub New(key As Integer)
            Me._key = key
        End Sub

        ''' <summary>
        ''' The actual value of the key
        ''' </summary>
        Public ReadOnly Property Value As Integer
            Get
                Return _key
            End Get
        End Property

        ''' <summary>
        ''' Return true if the key is valid. This can be used to assign key as optional and check if it was assigned from outside.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                ' Zero, the value of a default-constructed key, and any negative number both count
                ' as unassigned, so a key can stand in as optional.
                Return _key > 0
            End Get
        End Property

        Public Overloads Shared Operator =(left As ModelKey, right As ModelKey) As Boolean
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            Else
                Return left.Equals(right)
            End If
        End Operator

        Public Overloads Shared Operator <>(left As ModelKey, right As ModelKey) As Boolean
            Return Not left = right
        End Operator

        Public Overloads Function Equals(obj As ModelKey) As Boolean
            ' Taking a ModelKey directly avoids boxing the argument, unlike the Object overload.
            Return Me.Value = obj.Value
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Returns the raw number, so equal keys always hash alike and the hash also matches
            ' that of an Integer with the same value.
            Return _key
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then Return False

            'If the object is a modelkey, compare the actual values
            If TypeOf (obj) Is ModelKey Then
                Dim other As ModelKey = CType(obj, ModelKey)
                Return other.Value = Me.Value
            End If

            'If the object is an integer (used to initiate queries), compare the actual values
            If TypeOf (obj) Is Integer Then
                ' A boxed Integer holding the same number also counts as equal, so New
                ' ModelKey(5).Equals(5) is True; this lets plain numbers be used in lookups.
                Return CInt(obj) = Me.Value
            End If

            Return False
        End Function

        Public Overrides Function ToString() As String
            Return _key.ToString()
        End Function

        Public Function CompareTo(other As ModelKey) As Integer Implements IComparable(Of ModelKey).CompareTo
            ' Orders by the raw number, so unassigned keys (zero or negative) sort before every
            ' assigned one.
            Return _key.CompareTo(other._key)
        End Function
    End Structure

    ''' <summary>
    ''' Represent the unique identifier for an element.
    ''' </summary>
    Public Structure RowKey : Implements IComparable(Of RowKey)
        Private _key As Integer


        Public Sub New(key As Integer)
            _key = key
        End Sub

        Public ReadOnly Property Value As Integer
            Get
                Return _key
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                ' Same rule as ModelKey: zero from default construction and negatives mean not
                ' assigned.
                Return _key > 0
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return _key.ToString()
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then Return False

            'If the object is an identifier, compare the actual values
            If TypeOf (obj) Is RowKey Then
                Dim other As RowKey = CType(obj, RowKey)
                Return other.Value = Me.Value
            End If

            'If the object is an integer (used to initiate queries), compare the actual values
            If TypeOf (obj) Is Integer Then
                ' A boxed Integer with the same number counts as equal, so New RowKey(7).Equals(7)
                ' is True.
                Return CInt(obj) = Me.Value
            End If

            Return False
        End Function

        Public Overloads Function Equals(obj As RowKey) As Boolean
            Return Me.Value = obj.Value
        End Function

        Public Overloads Shared Operator =(left As RowKey, right As RowKey) As Boolean
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            Else
                Return left.Equals(right)
            End If
        End Operator

        Public Overloads Shared Operator <>(left As RowKey, right As RowKey) As Boolean
            Return Not left = right
        End Operator

        Public Overrides Function GetHashCode() As Integer
            ' Equal keys share a hash, which is also the hash of an Integer with the same value.
            Return _key
        End Function

        Public Function CompareTo(other As RowKey) As Integer Implements IComparable(Of RowKey).CompareTo
            ' Unassigned keys (zero or negative) sort ahead of assigned ones.
            Return _key.CompareTo(other._key)
        End Function

    End Structure

End Namespace
