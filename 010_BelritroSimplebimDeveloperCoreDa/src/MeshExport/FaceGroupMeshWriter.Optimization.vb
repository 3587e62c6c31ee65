' Converts raw sample buffers into new buffers, shrinks a mesh writer's six internal memory
' streams, and supplies a long run of shared forwarding helpers. EncodeFloatSamples and
' EncodeShortSamples each rewind a reader over the source and a writer over a newly sized result,
' then loop once per sample. Optimize rebuilds each of the six stream fields whose capacity
' differs from its length, bracketing the work with two calls to Pq1NxBjveSJ1UUZHihhp.
' TotalStreamLength walks the same six fields. The shared methods take Object arguments, cast them
' to one concrete type and forward a single call, so a wrong argument type fails with
' InvalidCastException at the cast.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Runtime.CompilerServices
Namespace Global.MeshExport
Partial Friend NotInheritable Class FaceGroupMeshWriter
    Inherits BoundingBoxGeometry.AbstractVerticiesAndFacesGroup
    
    ''' <summary>
    ''' Builds a new stream from 4-byte source samples: each value returned by KZImbLjvU7ZX5lsW5guW
    ''' is held as a Single and passed to WriteDoubleValue. A Nothing source yields Nothing rather
    ''' than an empty stream, so callers have to test the result before using it.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function EncodeFloatSamples(ByVal source As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream) As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream
        Dim result As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream
        Dim binr As System.IO.BinaryReader
        Dim binw As System.IO.BinaryWriter
        Dim val As Single
        Dim i As Integer
        If source Is Nothing Then
            Return Nothing
        End If
        ' Initial capacity is twice the source length, so a 12-byte source starts at 24. CInt
        ' throws OverflowException once the doubled length exceeds Integer.MaxValue.
        result = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CInt(GetStreamLength(source) * 2L))
        binr = New System.IO.BinaryReader(source)
        ' Rewinding the reader's base stream makes the loop start at the first sample, whatever
        ' position the caller left the source at.
        SeekBaseStream(GetReaderBaseStream(binr), 0L, System.IO.SeekOrigin.Begin)
        binw = New System.IO.BinaryWriter(result)
        ' The output likewise starts at offset 0 of the newly created result.
        SeekBaseStream(GetWriterBaseStream(binw), 0L, System.IO.SeekOrigin.Begin)
        ' One pass per 4 bytes of source, with the count rounded by RoundToNearest. A 12-byte
        ' source gives 3 passes.
        For i = 1 To CInt(RoundToNearest(GetStreamLength(source) / 4.0))
            val = KZImbLjvU7ZX5lsW5guW(binr)
            WriteDoubleValue(binw, val)
        Next i
        Return result
    End Function
    
    ''' <summary>
    ''' Same shape as EncodeFloatSamples, but for 2-byte samples, and each value is scaled before it
    ''' is written. A Nothing source returns Nothing.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function EncodeShortSamples(ByVal source As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream) As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream
        Dim binr As System.IO.BinaryReader
        Dim result As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream
        Dim binw As System.IO.BinaryWriter
        Dim val As Short
        Dim i As Integer
        If source Is Nothing Then
            Return Nothing
        End If
        ' Capacity is four times the source length, so a 10-byte source starts with capacity 40.
        ' Past Integer.MaxValue, CInt throws OverflowException.
        result = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CInt(GetStreamLength(source) * 4L))
        binr = New System.IO.BinaryReader(source)
        SeekBaseStream(GetReaderBaseStream(binr), 0L, System.IO.SeekOrigin.Begin)
        binw = New System.IO.BinaryWriter(result)
        SeekBaseStream(GetWriterBaseStream(binw), 0L, System.IO.SeekOrigin.Begin)
        ' Half the source length gives the pass count, so a 10-byte source gives 5 passes.
        For i = 1 To CInt(RoundToNearest(GetStreamLength(source) / 2.0))
            val = SswAUujvh4WjZdL1visc(binr)
            ' Dividing by the Double literal promotes the Short to Double, so fractions survive.
            ' 12345 becomes 1.2345 and -10000 becomes -1.0, and the whole Short range maps onto
            ' -3.2768 to 3.2767.
            WriteDoubleValue(binw, val / 10000.0)
        Next i
        Return result
    End Function
    
    ''' <summary>
    ''' Each non-null buffer whose GetStreamCapacity value differs from its Length is rebuilt.
    ''' The method returns the change in Pq1NxBjveSJ1UUZHihhp for this instance. Buffers where the
    ''' two values already match are left untouched.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Overrides Function Optimize() As Long
        Dim sizeBefore As Long
        Dim sizeAfter As Long
        ' Measured before any field is replaced, so the returned difference covers every buffer
        ' rebuilt below.
        sizeBefore = Pq1NxBjveSJ1UUZHihhp(Me)
        If Not vertexStream Is Nothing Then
            ' A stream whose capacity equals its length is kept. With capacity 4096 and length
            ' 3000 the stream is rebuilt from the first 3000 bytes of its buffer. With capacity
            ' 3000 and length 3000 it is skipped.
            If Not GetStreamCapacity(vertexStream) = GetStreamLength(vertexStream) Then
                ' The replacement takes offset 0 and the old Length, so only bytes up to the
                ' stream's length reach it. The field is reassigned, so anything still holding the
                ' old stream object keeps that object.
                vertexStream = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(GetStreamBuffer(vertexStream), Byte()), 0, CInt(GetStreamLength(vertexStream)))
            End If
        End If
        If Not normalStream Is Nothing Then
            If Not GetStreamCapacity(normalStream) = GetStreamLength(normalStream) Then
                normalStream = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(GetStreamBuffer(normalStream), Byte()), 0, CInt(GetStreamLength(normalStream)))
            End If
        End If
        If Not indexStream Is Nothing Then
            If Not GetStreamCapacity(indexStream) = GetStreamLength(indexStream) Then
                indexStream = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(GetStreamBuffer(indexStream), Byte()), 0, CInt(GetStreamLength(indexStream)))
            End If
        End If
        If Not normalIndexStream Is Nothing Then
            If Not GetStreamCapacity(normalIndexStream) = GetStreamLength(normalIndexStream) Then
                normalIndexStream = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(GetStreamBuffer(normalIndexStream), Byte()), 0, CInt(GetStreamLength(normalIndexStream)))
            End If
        End If
        If Not faceIndexStream Is Nothing Then
            If Not GetStreamCapacity(faceIndexStream) = GetStreamLength(faceIndexStream) Then
                faceIndexStream = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(GetStreamBuffer(faceIndexStream), Byte()), 0, CInt(GetStreamLength(faceIndexStream)))
            End If
        End If
        ' ncCR38amg goes through the same capacity check as the five streams above, so all six
        ' fields that TotalStreamLength visits are covered.
        If Not ncCR38amg Is Nothing Then
            If Not GetStreamCapacity(ncCR38amg) = GetStreamLength(ncCR38amg) Then
                ncCR38amg = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(GetStreamBuffer(ncCR38amg), Byte()), 0, CInt(GetStreamLength(ncCR38amg)))
            End If
        End If
        ' Re-measured only after all six checks. The result is positive when the later value is
        ' smaller: 5000 before and 4000 after returns 1000.
        sizeAfter = Pq1NxBjveSJ1UUZHihhp(Me)
        Return sizeBefore - sizeAfter
    End Function
    
    ''' <summary>
    ''' This sums GetStreamCapacity over the six buffers. A Nothing buffer adds 0, so with no
    ''' buffers the result is 0.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function TotalStreamLength() As Long
        ' Accumulates in a Long starting at 0, so each Long capacity adds without narrowing.
        Dim size As Long
        size = 0L
        ' Visits the same six fields, in the same order, as Optimize. A stream field added to one
        ' method needs adding to the other to keep the two in step.
        If Not vertexStream Is Nothing Then
            size += GetStreamCapacity(vertexStream)
        End If
        If Not normalStream Is Nothing Then
            size += GetStreamCapacity(normalStream)
        End If
        If Not indexStream Is Nothing Then
            size += GetStreamCapacity(indexStream)
        End If
        If Not normalIndexStream Is Nothing Then
            size += GetStreamCapacity(normalIndexStream)
        End If
        If Not faceIndexStream Is Nothing Then
            size += GetStreamCapacity(faceIndexStream)
        End If
        If Not ncCR38amg Is Nothing Then
            size += GetStreamCapacity(ncCR38amg)
        End If
        Return size
    End Function
    
    ''' <summary>
    ''' Takes no instance and no arguments, and forwards straight to the shared HEIHLfSzwsnwW on
    ''' Pybu1w7EHAlhEIdcLuT.RV8FAF71qXwkw7nrVOH.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub bjf()
        Pybu1w7EHAlhEIdcLuT.RV8FAF71qXwkw7nrVOH.HEIHLfSzwsnwW()
    End Sub
    
    ''' <summary>
    ''' Returns a constant True, with no inputs and no side effects.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function yi3Q1AjutNLs2lMMFuuN() As Boolean
        Return True
    End Function
    
    ''' <summary>
    ''' Returns a constant False, the counterpart of yi3Q1AjutNLs2lMMFuuN.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function OT7iINju0G72rx7qluSm() As Boolean
        Return False
    End Function
    
    ''' <summary>
    ''' Casts to Stream and closes it. A Nothing argument passes the cast, then throws
    ''' NullReferenceException on Close.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub CloseStream(ByVal instance As Object)
        CType(instance, System.IO.Stream).Close()
    End Sub
    
    ''' <summary>
    ''' Forwards value unchanged to bim on the base group type. Any AbstractVerticiesAndFacesGroup
    ''' passes the cast, not only a FaceGroupMeshWriter.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetTriangleCount(ByVal instance As Object, ByVal value As Integer)
        CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).bim(value)
    End Sub
    
    ''' <summary>
    ''' Counts distinct Vertex3D keys, since a Dictionary holds each key once.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function CountVertexIndexMap(ByVal instance As Object) As Integer
        Return CType(instance, System.Collections.Generic.Dictionary(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Vertex3D, Integer)).Count
    End Function
    
    ''' <summary>
    ''' A narrower cast than the base-type helpers, so only FaceGroupMeshWriter instances pass. The
    ''' three integers reach CreateIndexStreams in the same order.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub yqtInqjuved9IK6s0KsX(ByVal instance As Object, ByVal first As Integer, ByVal second As Integer, ByVal third As Integer)
        CType(instance, FaceGroupMeshWriter).CreateIndexStreams(first, second, third)
    End Sub
    
    ''' <summary>
    ''' Counts list entries, so unlike the dictionary count above, a repeated vertex is counted each
    ''' time it appears.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function CountVertices(ByVal instance As Object) As Integer
        Return CType(instance, System.Collections.Generic.List(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Vertex3D)).Count
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub bjg(ByVal instance As Object, ByVal value As Integer)
        CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).GkRIpo6ei(value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetVertexCount(ByVal instance As Object) As Integer
        Return CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).VertexCount
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub W71PJnjvqFyKwbAelJTO(ByVal instance As Object, ByVal first As Integer, ByVal second As Integer)
        ' Only FaceGroupMeshWriter passes the cast, and the two integers reach InitializeStreams
        ' in order.
        CType(instance, FaceGroupMeshWriter).InitializeStreams(first, second)
    End Sub
    
    ''' <summary>
    ''' Casts stream to ContiguousMemoryStream before handing it, with the Int32OrInt16Switch, to
    ''' biq. ReadValue below passes the same stream and switch types to bir.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub WriteValue(ByVal instance As Object, ByVal stream As Object, ByVal options As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch, ByVal value As Integer)
        CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).biq(CType(stream, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream), options, value)
    End Sub
    
    ''' <summary>
    ''' Forwards to ContiguousMemoryStream.WriteDouble. ReadDouble2 further down calls ReadDouble on
    ''' the same stream type.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub WriteDouble2(ByVal instance As Object, ByVal item As Double)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream).WriteDouble(item)
    End Sub
    
    ''' <summary>
    ''' Same counting as CountVertexIndexMap, for dictionaries keyed by VertexNormal3D.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function CountNormalVertexMap(ByVal instance As Object) As Integer
        Return CType(instance, System.Collections.Generic.Dictionary(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.VertexNormal3D, Integer)).Count
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function CountNormals(ByVal instance As Object) As Integer
        Return CType(instance, System.Collections.Generic.List(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.VertexNormal3D)).Count
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub G3boJsjv2chaUUeO8yQJ(ByVal instance As Object, ByVal value As Integer)
        CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).HkpVbUOe2(value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetNormalCount(ByVal instance As Object) As Integer
        Return CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).NormalCount
    End Function
    
    ''' <summary>
    ''' The three coordinates go to IsValidNormal in x, y, z order, and its Boolean is returned
    ''' unchanged.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function vsTLJ0jvpOrTENoZuaNM(ByVal instance As Object, ByVal x As Double, ByVal y As Double, ByVal z As Double) As Boolean
        Return CType(instance, FaceGroupMeshWriter).IsValidNormal(x, y, z)
    End Function
    
    ''' <summary>
    ''' The four arrays are cast to Double(), Integer(), Integer() and Double() in that order. An
    ''' array of another element type, such as Single() for vertices, throws InvalidCastException,
    ''' because array casts do not convert elements.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub lAXsaDjvYZdHVKvuEEmw(ByVal instance As Object, ByVal vertices As Object, ByVal firstIndices As Object, ByVal secondIndices As Object, ByVal normals As Object, ByVal first As Integer, ByVal second As Integer, ByVal third As Integer, ByVal fourth As Integer)
        CType(instance, FaceGroupMeshWriter).WriteIndexedMixed(CType(vertices, Double()), CType(firstIndices, Integer()), CType(secondIndices, Integer()), CType(normals, Double()), first, second, third, fourth)
    End Sub
    
    ''' <summary>
    ''' Same argument layout and casts as lAXsaDjvYZdHVKvuEEmw, but forwards to
    ''' WriteIndexedMixedWithNormals.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub hPjrx3jvgrf6EM0KhJ6J(ByVal instance As Object, ByVal vertices As Object, ByVal firstIndices As Object, ByVal secondIndices As Object, ByVal normals As Object, ByVal first As Integer, ByVal second As Integer, ByVal third As Integer, ByVal fourth As Integer)
        CType(instance, FaceGroupMeshWriter).WriteIndexedMixedWithNormals(CType(vertices, Double()), CType(firstIndices, Integer()), CType(secondIndices, Integer()), CType(normals, Double()), first, second, third, fourth)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetSkippedCount(ByVal instance As Object, ByVal value As Integer)
        CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).bin(value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetFaceIndiciesCount(ByVal instance As Object) As Integer
        Return CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).FaceIndiciesCount
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub rKhBMCjvLcs5LMmU6h3s(ByVal instance As Object, ByVal first As Integer, ByVal second As Integer, ByVal third As Integer)
        CType(instance, FaceGroupMeshWriter).CreateFaceStreams(first, second, third)
    End Sub
    
    ''' <summary>
    ''' True only for NaN. Positive and negative infinity return False.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function IsNotANumber(ByVal value As Double) As Boolean
        Return Double.IsNaN(value)
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetTriangleCount(ByVal instance As Object) As Integer
        Return CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).TriangleCount
    End Function
    
    ''' <summary>
    ''' The cast accepts any MemoryStream or derived stream.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetStreamPosition(ByVal instance As Object, ByVal position As Long)
        CType(instance, System.IO.MemoryStream).Position = position
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function ReadValue(ByVal instance As Object, ByVal stream As Object, ByVal options As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch) As Integer
        Return CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).bir(CType(stream, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream), options)
    End Function
    
    ''' <summary>
    ''' Returns the position that Seek reports. An offset of -8 from SeekOrigin.End on a 32-byte
    ''' stream returns 24.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function SeekStream(ByVal instance As Object, ByVal offset As Long, ByVal origin As System.IO.SeekOrigin) As Long
        Return CType(instance, System.IO.MemoryStream).Seek(offset, origin)
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function ReadDouble2(ByVal instance As Object) As Double
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream).ReadDouble()
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddTriangle(ByVal instance As Object, ByVal item As Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DCollection).Add(item)
    End Sub
    
    ''' <summary>
    ''' Reads through ContiguousMemoryStream.ReadInt16 and returns the Short unchanged.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function vJajHsjvJNXkIdWlYbyl(ByVal instance As Object) As Short
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream).ReadInt16()
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddTriangleWithNormals(ByVal instance As Object, ByVal item As Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormalsCollection).Add(item)
    End Sub
    
    ''' <summary>
    ''' Same counting as the other dictionary helpers, for Vertex3DWithNormal keys.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function CountVertexWithNormalMap(ByVal instance As Object) As Integer
        Return CType(instance, System.Collections.Generic.Dictionary(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Vertex3DWithNormal, Integer)).Count
    End Function
    
    ''' <summary>
    ''' Math.Round without a mode rounds midpoints to even: 2.5 gives 2, 3.5 gives 4, and 2.6 gives
    ''' 3. Both encoders use it for their pass counts, so a 10-byte float source gives 2 passes.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function RoundToNearest(ByVal value As Double) As Double
        Return Math.Round(value)
    End Function
    
    ''' <summary>
    ''' Forwards the integer to hA6vfsanL and returns the Int32OrInt16Switch it yields.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function ParseEnumValue(ByVal instance As Object, ByVal value As Integer) As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch
        Return CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).hA6vfsanL(value)
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function Oxiy38jv7N99uc6pvmAV(ByVal instance As Object) As Integer
        Return CType(instance, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).KeyValue
    End Function
    
    ''' <summary>
    ''' This helper and the two after it cast to StreamSectionWriter and write one value each. The
    ''' matching readers further down cast to StreamSectionReader.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub WriteInt32(ByVal instance As Object, ByVal value As Integer)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionWriter).WriteInt32(value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function vSctYsjv5xA2PoToovVx(ByVal instance As Object) As Boolean
        Return CType(instance, FaceGroupMeshWriter).VerticiesHaveNormals
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub WriteBoolean(ByVal instance As Object, ByVal value As Boolean)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionWriter).WriteBoolean(value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub WriteByte(ByVal instance As Object, ByVal value As Byte)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionWriter).WriteByte(value)
    End Sub
    
    ''' <summary>
    ''' Length of any MemoryStream-derived instance. Both encoders and Optimize rely on it for pass
    ''' counts, capacities and rebuild sizes.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetStreamLength(ByVal instance As Object) As Long
        Return CType(instance, System.IO.MemoryStream).Length
    End Function
    
    ''' <summary>
    ''' Casts the payload to ContiguousMemoryStream before handing it to
    ''' WriteContiguousMemoryStream. Other stream types throw InvalidCastException.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub WriteStream(ByVal instance As Object, ByVal stream As Object)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionWriter).WriteContiguousMemoryStream(CType(stream, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream))
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function ReadBooleanValue(ByVal instance As Object) As Boolean
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader).ReadBoolean()
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function ReadByteValue(ByVal instance As Object) As Byte
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader).ReadByte()
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function ReadInt32Value(ByVal instance As Object) As Integer
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader).ReadInt32()
    End Function
    
    ''' <summary>
    ''' Passes value to ReadMemoryStream and returns the result typed as Object, so callers cast it
    ''' back.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function ReadStreamBlock(ByVal instance As Object, ByVal value As Integer) As Object
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader).ReadMemoryStream(value)
    End Function
    
End Class
End Namespace
