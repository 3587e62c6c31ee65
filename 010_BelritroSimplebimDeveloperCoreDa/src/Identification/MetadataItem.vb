' MetadataItem holds a key and value string pair whose hash is cached and recomputed whenever Key
' or Value is set. Equals first compares the cached hashes and then the strings. How much of the
' pair counts depends on which parts are empty: an empty key matches any other empty key whatever
' the values are. ToString leaves out empty parts in the same way, and Clone builds a new item
' from the same two strings.
Imports System.Diagnostics
Imports System.Diagnostics.CodeAnalysis

Namespace Identification
    <DebuggerDisplay("{ToString}")>
    Public Class MetadataItem
        Implements IEquatable(Of MetadataItem)

        Friend Sub New(key As String, value As String)
            Me.Key = key
            Me.Value = value
            setHashCode()
        End Sub

        Public Property Key As String
            Get
                Return _key
            End Get
            Set(value As String)
                _key = value
                setHashCode()
            End Set
        End Property

        Private _key As String

        Public ReadOnly Property HasValue As Boolean
            Get
                ' Whitespace counts as no value here, although hashing and equality only treat
                ' null or empty as missing, so a value of "  " still changes the hash.
                Return Not String.IsNullOrWhiteSpace(_value)
            End Get
        End Property

        Public Property Value As String
            Get
                Return _value
            End Get
            Set(value As String)
                _value = value
                setHashCode()
            End Set
        End Property

        Private _value As String

        ''' <summary>
        ''' For example, key "A" with no value gives "A", no key with value "1" gives "1", and both
        ''' set gives "A = 1".
        ''' </summary>
        Public Overrides Function ToString() As String
            If String.IsNullOrEmpty(_key) Then
                If String.IsNullOrEmpty(_value) Then
                    Return String.Empty
                Else
                    Return _value
                End If
            Else
                If String.IsNullOrEmpty(_value) Then
                    Return _key
                Else
                    Return String.Format("{0} = {1}", _key, _value)
                End If
            End If
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _cachedKeyHashCode
        End Function

        Public Function Clone() As MetadataItem
            Return New MetadataItem(_key, _value)
        End Function

        Private Sub setHashCode()
            ' Without a key the hash is 0 whatever the value, which lines up with Equals, where
            ' any two keyless items match.
            If String.IsNullOrEmpty(_key) Then
                _cachedKeyHashCode = 0
            Else
                If String.IsNullOrEmpty(_value) Then
                    _cachedKeyHashCode = _key.GetHashCode()
                Else
                    ' XOR can collide: key "x" with value "x" also hashes to 0, so the string
                    ' checks below are what tell such items apart.
                    _cachedKeyHashCode = _key.GetHashCode() Xor _value.GetHashCode()
                End If
            End If
        End Sub

        Private _cachedKeyHashCode As Integer

        Public Overloads Function Equals(other As MetadataItem) As Boolean Implements IEquatable(Of MetadataItem).Equals
            ' other must not be Nothing, because its GetHashCode is called directly.
            If Not Me.GetHashCode = other.GetHashCode Then
                Return False
            Else
                'Hash is checked. False, if not equal
                If String.IsNullOrEmpty(Me.Key) Then
                    Return String.IsNullOrEmpty(other.Key)
                Else
                    ' Key is not null, the key might be equal.
                    If String.IsNullOrEmpty(_value) Then
                        ' Only the keys are compared here; the earlier hash check already turns
                        ' away most items that carry a value.
                        Return Me.Key = other.Key
                    Else
                        'Keys have to be identical and the value has to be checked E.g.: Key: IfcMapConversion, Value: 0  
                        Return Me.Key = other.Key AndAlso Me.Value = other.Value
                    End If
                End If
            End If
        End Function

    End Class
End Namespace
