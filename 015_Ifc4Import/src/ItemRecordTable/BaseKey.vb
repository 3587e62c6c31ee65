' Base for keyed records. It computes the hash once from the key at construction and decides
' equality by key alone. EqualsCore is overridable so that subclasses can compare more fields, and
' so that callers such as RecordCollection can ask for a key-only match.
Namespace ItemRecordTable

        Friend Class BaseKey
            Private _key As Int64
            Private _hash As Int32

            Friend Sub New(key As Int64)
                _key = key
                _hash = key.GetHashCode()
            End Sub

            Friend Property Key As Int64
                Get
                    Return _key
                End Get
                Set(value As Int64)
                    ' Changing Key alters equality but not GetHashCode, which still returns the
                    ' hash of the key given to the constructor.
                    If _key = value Then Return
                    _key = value
                End Set
            End Property

            ''' <summary>
            ''' compareAll has no effect at this level, because only the key is compared.
            ''' </summary>
            Friend Overridable Function EqualsCore(obj As Object, compareAll As Boolean) As Boolean

                If obj Is Nothing Then Return False
                If Not TypeOf obj Is BaseKey Then Return False

                Dim x2 As BaseKey = CType(obj, BaseKey)

                If Me._key = x2.Key Then Return True
                Return False
            End Function

            Public Overrides Function GetHashCode() As Int32
                Return _hash
            End Function
            Public Overrides Function Equals(obj As Object) As Boolean
                Return EqualsCore(obj, True)
            End Function
        End Class

End Namespace
