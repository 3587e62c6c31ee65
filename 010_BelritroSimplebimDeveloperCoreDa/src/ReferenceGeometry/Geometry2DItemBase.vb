' Holds one piece of 2D reference geometry as a flat vertex array and an integer feature array,
' with an integer key, a lazily computed bounding box and an optional 64-bit hash. A new item gets
' the key mapped from -1, and an item read from a stream gets its stored key. The surrounding
' collection can later assign a key with SetKey, count references through the cache flag, and drop
' the arrays with Release. Serialization writes a type byte, the key and both arrays, then hands
' the writer to the subclass. The reader constructor reads the same fields back, apart from the
' type byte.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Cube
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace ReferenceGeometry
    ''' <summary>
    ''' Subclasses supply the section type byte and any extra fields written after the shared ones.
    ''' </summary>
    Public MustInherit Class Geometry2DItemBase
        Private _key As Integer
        Private _vertexArray As Double()
        ''' <summary>
        ''' Only stored and serialized here; its layout is not interpreted by this class.
        ''' </summary>
        Private _featureArray As Integer()
        ''' <summary>
        ''' Treated as absent until HasValue is true, which is what triggers the lazy computation in
        ''' GetAABB.
        ''' </summary>
        Private _aabb As AxisAlignedBoundingBox
        Private _longHashcode As Long
        ''' <summary>
        ''' A plain counter changed only by the increment and decrement methods; nothing here limits
        ''' its range.
        ''' </summary>
        Private _cacheflag As Integer

        Friend MustOverride ReadOnly Property StreamSectionType As Cube.SectionType

        Protected MustOverride Sub AppendToStreamSectionInternal(section As StreamSectionWriter)

        Public Sub New(vertexArray As Double(), featureArray As Integer())
            Me._key = ItemKeyHelper.ToKeyValue(-1)
            Me._vertexArray = vertexArray
            Me._featureArray = featureArray
        End Sub

        Public Sub New(vertexArray As Double(), featureArray As Integer(), AABB As AxisAlignedBoundingBox, longHashcode As Long)
            Me._key = ItemKeyHelper.ToKeyValue(-1)
            Me._vertexArray = vertexArray
            Me._featureArray = featureArray
            ' A box without a value discards the supplied hash too, so the hash stays 0 and the
            ' box is computed on first request.
            If (AABB.HasValue) Then
                Me._aabb = AABB
                Me._longHashcode = longHashcode
            End If
        End Sub

        Friend Sub New(reader As StreamSectionReader)
            ' Starts at the key because the type byte is not read here, so it must already have
            ' been consumed before this constructor runs.
            Me._key = reader.ReadInt32()
            Me._key = ItemKeyHelper.ToKeyValue(Me._key)
            Me._vertexArray = reader.ReadDoubleArray()
            Me._featureArray = reader.ReadInt32Array()
        End Sub

        Public ReadOnly Property Key As Geometry2DItemKey
            Get
                Return New Geometry2DItemKey(Me._key)
            End Get
        End Property

        Public ReadOnly Property KeyValue As Integer
            Get
                Return Me._key
            End Get
        End Property

        ''' <summary>
        ''' Stores the value as given, without the ToKeyValue mapping the constructors apply.
        ''' </summary>
        Friend Sub SetKey(keyValue As Integer)
            Me._key = keyValue
        End Sub

        ''' <summary>
        ''' Drops the arrays once no node refers to the item (written for part 010 from
        ''' Geometry2DItemCollection's calls).
        ''' </summary>
        Friend Sub Release()
            Me._vertexArray = Nothing
            Me._featureArray = Nothing
        End Sub

        Public ReadOnly Property VertexArray As Double()
            Get
                Return Me._vertexArray
            End Get
        End Property

        Public ReadOnly Property FeatureArray As Integer()
            Get
                Return Me._featureArray
            End Get
        End Property

        Friend ReadOnly Property CacheFlag As Integer
            Get
                Return Me._cacheflag
            End Get
        End Property

        Friend Sub IncrementCacheFlag()
            Me._cacheflag = Me._cacheflag + 1
        End Sub

        Friend Sub DecrementCacheFlag()
            Me._cacheflag = Me._cacheflag - 1
        End Sub

        Public Function GetAABB() As AxisAlignedBoundingBox
            ' The box is computed from the vertex array, so on an item without a box this must run
            ' before Release clears the array.
            If (Not Me._aabb.HasValue) Then
                Me.CalcAABB()
            End If
            Return Me._aabb
        End Function

        Private Sub CalcAABB()
            Dim i As Integer
            Dim littleX As Double
            Dim littleY As Double
            Dim littleZ As Double
            Dim vector3 As Vector3
            Dim minCorner As Vector3
            Dim maxCorner As Vector3
            minCorner = Nothing
            maxCorner = Nothing
            ' Reads the array as flat x,y,z triples; a 9-element array gives i = 0, 3, 6, which is
            ' three vertices.
            For i = 0 To Me._vertexArray.Length - 1 Step 3
                littleX = Me._vertexArray(i)
                littleY = Me._vertexArray(i + 1)
                littleZ = Me._vertexArray(i + 2)
                vector3 = New Vector3(littleX, littleY, littleZ)
                ' The first vertex seeds both corners, and each later vertex is passed to
                ' ActorHelper.CheckBounds together with them.
                If (i <> 0) Then
                    ActorHelper.CheckBounds(vector3, minCorner, maxCorner)
                Else
                    minCorner = New Vector3(littleX, littleY, littleZ)
                    maxCorner = New Vector3(littleX, littleY, littleZ)
                End If
            Next

            Me._aabb = New AxisAlignedBoundingBox(minCorner.mX, minCorner.mY, minCorner.mZ, maxCorner.mX, maxCorner.mY, maxCorner.mZ)
        End Sub

        Private Sub CalcHashCode(model As DataModel.Model)
            Dim hashcode As Long

            Dim littleX As Double
            Dim littleY As Double
            Dim littleZ As Double

            hashcode = 0
            Dim decimals_ As Integer = ActorHelper.GetRoundingDecimalsForGeometryOptimization(model)

            For i As Integer = 0 To Me._vertexArray.Length - 1 Step 3
                littleX = System.Math.Round(Me._vertexArray(i + 0), decimals_)
                littleY = System.Math.Round(Me._vertexArray(i + 1), decimals_)
                littleZ = System.Math.Round(Me._vertexArray(i + 2), decimals_)

                If (i <> 0) Then
                    hashcode = hashcode + littleX.GetHashCode() Xor littleY.GetHashCode() Xor littleZ.GetHashCode()
                Else
                    hashcode = littleX.GetHashCode() Xor littleY.GetHashCode() Xor littleZ.GetHashCode()
                End If
            Next

            Me._longHashcode = hashcode
        End Sub

        ''' <summary>
        ''' Returns the stored value, which only the four-argument constructor sets, and only when
        ''' its box has a value.
        ''' </summary>
        Public Function GetLongHashCode() As Long
            Return Me._longHashcode
        End Function

        Friend Sub AppendToStreamSection(writer As StreamSectionWriter)
            ' The field order here must match the reader constructor: key, then vertices, then
            ' features, with subclass data last.
            writer.WriteByte(CByte(CType(Me.StreamSectionType, Integer)))
            writer.WriteInt32(Me._key)
            writer.WriteDoubleArray(Me._vertexArray)
            writer.WriteInt32Array(Me._featureArray)
            Me.AppendToStreamSectionInternal(writer)
        End Sub

        Friend Sub UpdateLongHashCode()
        End Sub
    End Class
End Namespace
