' A keyed record that holds three scalar values and seven arrays of doubles, built on BaseKey so
' it can sit in a RecordCollection with other keyed records. Its hash comes only from the key
' given to the base constructor. Equals compares the key, the three scalars and every array, while
' EqualsCore can stop after the key when compareAll is False. ArraysEqual does the
' element-by-element array check that EqualsCore uses.
Namespace ItemDataTable

        Friend Class SampleRecord
            Inherits ItemRecordTable.BaseKey

            ''' <summary>
            ''' Holds the key passed to the constructor, and EqualsCore compares it with the other
            ''' record's base Key property.
            ''' </summary>
            Private _sampleKey As Int64
            Private _vertices As Double()
            Private _normals As Double()
            Private _vertexIndexes As Double()
            Private _normalIndexes As Double()
            Private _textureCoordinates As Double()
            Private _textureIndexes As Double()
            Private _colors As Double()
            Private _alpha As Double
            Private _beta As Double
            Private _gamma As Double

            ''' <summary>
            ''' The three scalars go to Alpha, Beta and Gamma, the seven arrays to the geometry fields in
            ''' their declared order.
            ''' </summary>
            Friend Sub New(key As Int64, alpha As Double, beta As Double, gamma As Double, vertices As Double(), normals As Double(),
                           vertexIndexes As Double(), normalIndexes As Double(), textureCoordinates As Double(), textureIndexes As Double(), colors As Double())
                ' The base constructor stores the key and computes from it the hash that
                ' GetHashCode later returns.
                MyBase.New(key)
                _sampleKey = key
                _alpha = alpha
                _beta = beta
                _gamma = gamma
                _vertices = vertices
                _normals = normals
                _vertexIndexes = vertexIndexes
                _normalIndexes = normalIndexes
                _textureCoordinates = textureCoordinates
                _textureIndexes = textureIndexes
                _colors = colors
            End Sub

            ''' <summary>
            ''' Setting Alpha, Beta or Gamma changes the result of a full comparison but never the
            ''' hash, which depends only on the key.
            ''' </summary>
            Friend Property Alpha As Double
                Get
                    Return _alpha
                End Get
                Set(value As Double)
                    If _alpha = value Then Return
                    _alpha = value
                End Set
            End Property

            Friend Property Beta As Double
                Get
                    Return _beta
                End Get
                Set(value As Double)
                    If _beta = value Then Return
                    _beta = value
                End Set
            End Property

            Friend Property Gamma As Double
                Get
                    Return _gamma
                End Get
                Set(value As Double)
                    If _gamma = value Then Return
                    _gamma = value
                End Set
            End Property


            ''' <summary>
            ''' Records that differ only in scalars or arrays share a hash, so hashed lookups fall
            ''' through to EqualsCore to tell them apart.
            ''' </summary>
            Public Overrides Function GetHashCode() As Int32
                Return MyBase.GetHashCode()
            End Function
            Public Overrides Function Equals(obj As Object) As Boolean
                Return EqualsCore(obj, True)
            End Function
            ''' <summary>
            ''' For example, take two records with key 7 and Alpha values of 1.0 and 2.0: with
            ''' compareAll False the result is True after the key check, and with compareAll True it
            ''' is False at the Alpha check.
            ''' </summary>
            Friend Overrides Function EqualsCore(obj As Object, compareAll As Boolean) As Boolean

            If obj Is Nothing Then Return False
            ' A plain BaseKey with the same key is rejected here, although BaseKey.EqualsCore,
            ' called from the other side, accepts any BaseKey whose key matches.
            If Not TypeOf obj Is SampleRecord Then Return False

            Dim x2 As SampleRecord = CType(obj, SampleRecord)

            If Me._sampleKey <> x2.Key Then Return False
            If Not compareAll Then Return True
            ' The scalars are compared exactly, so values that differ only by rounding, such as
            ' 0.1+0.2 and 0.3, count as different.
            If Me._alpha <> x2.Alpha Then Return False
            If Me._beta <> x2.Beta Then Return False
            If Me._gamma <> x2.Gamma Then Return False
            ' The arrays are checked in field order, and the first one that differs ends the
            ' comparison.
            If ArraysEqual(Me._vertices, x2._vertices) = False Then Return False
            If ArraysEqual(Me._normals, x2._normals) = False Then Return False
            If ArraysEqual(Me._vertexIndexes, x2._vertexIndexes) = False Then Return False
            If ArraysEqual(Me._normalIndexes, x2._normalIndexes) = False Then Return False
            If ArraysEqual(Me._textureCoordinates, x2._textureCoordinates) = False Then Return False
            If ArraysEqual(Me._textureIndexes, x2._textureIndexes) = False Then Return False
            If ArraysEqual(Me._colors, x2._colors) = False Then Return False

            Return True
        End Function
        ''' <summary>
        ''' Two arrays match when both are Nothing, or when both have the same length and equal
        ''' elements.
        ''' </summary>
        Friend Function ArraysEqual(first() As Double, second() As Double) As Boolean

                ' The same reference, including both being Nothing, matches without any element
                ' being read.
                If first Is second Then Return True
                If first Is Nothing OrElse second Is Nothing Then Return False
                ' For example, {1, 2} and {1, 2, 3} fail here on length before the loop runs.
                If first.Length <> second.Length Then Return False
                For i As Integer = 0 To first.Length - 1
                    If first(i) <> second(i) Then Return False
                Next

                Return True
            End Function
        End Class

End Namespace
