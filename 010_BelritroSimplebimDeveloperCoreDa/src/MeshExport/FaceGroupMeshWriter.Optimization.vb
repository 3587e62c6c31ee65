Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Runtime.CompilerServices
Namespace Global.MeshExport
Partial Friend NotInheritable Class FaceGroupMeshWriter
    Inherits BoundingBoxGeometry.DZu3sCjJpRxMNSpien3
    
    ''' <summary>
    ''' This returns a new buffer that holds each single-precision value of source widened to
    ''' double, in the same order.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function KkXtCWvR8(ByVal source As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream) As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream
        Dim result As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream
        Dim binr As System.IO.BinaryReader
        Dim binw As System.IO.BinaryWriter
        Dim val As Single
        Dim i As Integer
        ' A missing buffer stays missing: Nothing in gives Nothing out, and no empty buffer is
        ' allocated.
        If source Is Nothing Then
            Return Nothing
        End If
        ' Each 4-byte single becomes an 8-byte double, so twice the source length is the capacity
        ' the output needs. For example, 12 bytes in gives 24 bytes out.
        result = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CInt(X2iN1YjvaJuoVtvTDr0A(source) * 2L))
        binr = New System.IO.BinaryReader(source)
        ' Both streams are set to offset 0 from Begin before the loop, so what is read does not
        ' depend on the source's current Position.
        bjo(P8UWUWjv4KqimjIvvwvo(binr), 0L, System.IO.SeekOrigin.Begin)
        binw = New System.IO.BinaryWriter(result)
        bjo(yt0KZMjvE9Bu1ZdV94bI(binw), 0L, System.IO.SeekOrigin.Begin)
        ' There is one value per 4 bytes, so the source length is expected to be a multiple of 4.
        ' For example, 12 bytes gives 3 values. The count goes through Math.Round, which rounds a
        ' midpoint to even.
        For i = 1 To CInt(E9Q9Vfjvle5tDXGmW87B(X2iN1YjvaJuoVtvTDr0A(source) / 4.0))
            val = KZImbLjvU7ZX5lsW5guW(binr)
            ymbVUPjvfSRtid5IjpR3(binw, val)
        Next i
        Return result
    End Function
    
    ''' <summary>
    ''' This returns a new buffer that holds each 16-bit value of source scaled by 1/10000 as a
    ''' double, in the same order.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function tAwCf5ZvI(ByVal source As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream) As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream
        Dim binr As System.IO.BinaryReader
        Dim result As Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream
        Dim binw As System.IO.BinaryWriter
        Dim val As Short
        Dim i As Integer
        ' As in the single-precision case, Nothing in gives Nothing out.
        If source Is Nothing Then
            Return Nothing
        End If
        ' Each 2-byte value becomes an 8-byte double, so the capacity is four times the source
        ' length. For example, 10 bytes in gives 40 bytes out.
        result = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CInt(X2iN1YjvaJuoVtvTDr0A(source) * 4L))
        binr = New System.IO.BinaryReader(source)
        bjo(P8UWUWjv4KqimjIvvwvo(binr), 0L, System.IO.SeekOrigin.Begin)
        binw = New System.IO.BinaryWriter(result)
        bjo(yt0KZMjvE9Bu1ZdV94bI(binw), 0L, System.IO.SeekOrigin.Begin)
        ' There is one value per 2 bytes, so the source length is expected to be even. For
        ' example, 10 bytes gives 5 values. The count goes through Math.Round, which rounds a
        ' midpoint to even.
        For i = 1 To CInt(E9Q9Vfjvle5tDXGmW87B(X2iN1YjvaJuoVtvTDr0A(source) / 2.0))
            val = SswAUujvh4WjZdL1visc(binr)
            ' Dividing a Short by the Double 10000.0 gives a Double, so nothing is truncated. For
            ' example, 12345 becomes 1.2345 and -32768 becomes -3.2768, so every output lies
            ' between -3.2768 and 3.2767.
            ymbVUPjvfSRtid5IjpR3(binw, val / 10000.0)
        Next i
        Return result
    End Function
    
    ''' <summary>
    ''' Each non-null buffer whose Li1kZZjvXE8AxWeDS9VS value differs from its Length is rebuilt.
    ''' The method returns the change in Pq1NxBjveSJ1UUZHihhp for this instance. Buffers where the
    ''' two values already match are left untouched.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Overrides Function Optimize() As Long
        Dim sizeBefore As Long
        Dim sizeAfter As Long
        ' This must be read before any buffer is replaced, because the saving reported is this
        ' value minus the one taken after all six buffers are handled.
        sizeBefore = Pq1NxBjveSJ1UUZHihhp(Me)
        ' All six buffers go through the same check. A Nothing field is skipped and stays Nothing.
        If Not xD29ODrWm Is Nothing Then
            If Not Li1kZZjvXE8AxWeDS9VS(xD29ODrWm) = X2iN1YjvaJuoVtvTDr0A(xD29ODrWm) Then
                ' This rebuilds the buffer over the first Length bytes of its array, starting at
                ' offset 0, so anything past Length is left out. The field is reassigned, so a
                ' reference to the old buffer taken earlier no longer points at this field's
                ' buffer.
                xD29ODrWm = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(KXp0LEjv1cyk7rNPiw7M(xD29ODrWm), Byte()), 0, CInt(X2iN1YjvaJuoVtvTDr0A(xD29ODrWm)))
            End If
        End If
        If Not qsPhsKdad Is Nothing Then
            If Not Li1kZZjvXE8AxWeDS9VS(qsPhsKdad) = X2iN1YjvaJuoVtvTDr0A(qsPhsKdad) Then
                qsPhsKdad = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(KXp0LEjv1cyk7rNPiw7M(qsPhsKdad), Byte()), 0, CInt(X2iN1YjvaJuoVtvTDr0A(qsPhsKdad)))
            End If
        End If
        If Not YS8xEyCmS Is Nothing Then
            If Not Li1kZZjvXE8AxWeDS9VS(YS8xEyCmS) = X2iN1YjvaJuoVtvTDr0A(YS8xEyCmS) Then
                YS8xEyCmS = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(KXp0LEjv1cyk7rNPiw7M(YS8xEyCmS), Byte()), 0, CInt(X2iN1YjvaJuoVtvTDr0A(YS8xEyCmS)))
            End If
        End If
        If Not UNTTqM0dF Is Nothing Then
            If Not Li1kZZjvXE8AxWeDS9VS(UNTTqM0dF) = X2iN1YjvaJuoVtvTDr0A(UNTTqM0dF) Then
                UNTTqM0dF = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(KXp0LEjv1cyk7rNPiw7M(UNTTqM0dF), Byte()), 0, CInt(X2iN1YjvaJuoVtvTDr0A(UNTTqM0dF)))
            End If
        End If
        If Not dWcksMrek Is Nothing Then
            If Not Li1kZZjvXE8AxWeDS9VS(dWcksMrek) = X2iN1YjvaJuoVtvTDr0A(dWcksMrek) Then
                dWcksMrek = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(KXp0LEjv1cyk7rNPiw7M(dWcksMrek), Byte()), 0, CInt(X2iN1YjvaJuoVtvTDr0A(dWcksMrek)))
            End If
        End If
        If Not ncCR38amg Is Nothing Then
            If Not Li1kZZjvXE8AxWeDS9VS(ncCR38amg) = X2iN1YjvaJuoVtvTDr0A(ncCR38amg) Then
                ncCR38amg = New Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream(CType(KXp0LEjv1cyk7rNPiw7M(ncCR38amg), Byte()), 0, CInt(X2iN1YjvaJuoVtvTDr0A(ncCR38amg)))
            End If
        End If
        sizeAfter = Pq1NxBjveSJ1UUZHihhp(Me)
        ' A positive result means the size went down. For example, 1000 before and 800 after
        ' returns 200.
        Return sizeBefore - sizeAfter
    End Function
    
    ''' <summary>
    ''' This sums Li1kZZjvXE8AxWeDS9VS over the six buffers. A Nothing buffer adds 0, so with no
    ''' buffers the result is 0.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function W1eMQvKjf() As Long
        Dim size As Long
        size = 0L
        If Not xD29ODrWm Is Nothing Then
            size += Li1kZZjvXE8AxWeDS9VS(xD29ODrWm)
        End If
        If Not qsPhsKdad Is Nothing Then
            size += Li1kZZjvXE8AxWeDS9VS(qsPhsKdad)
        End If
        If Not YS8xEyCmS Is Nothing Then
            size += Li1kZZjvXE8AxWeDS9VS(YS8xEyCmS)
        End If
        If Not UNTTqM0dF Is Nothing Then
            size += Li1kZZjvXE8AxWeDS9VS(UNTTqM0dF)
        End If
        If Not dWcksMrek Is Nothing Then
            size += Li1kZZjvXE8AxWeDS9VS(dWcksMrek)
        End If
        If Not ncCR38amg Is Nothing Then
            size += Li1kZZjvXE8AxWeDS9VS(ncCR38amg)
        End If
        Return size
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub bjf()
        Pybu1w7EHAlhEIdcLuT.RV8FAF71qXwkw7nrVOH.HEIHLfSzwsnwW()
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function yi3Q1AjutNLs2lMMFuuN() As Boolean
        Return True
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function OT7iINju0G72rx7qluSm() As Boolean
        Return False
    End Function
    
    ''' <summary>
    ''' These helpers cast instance with CType. A value of another type raises InvalidCastException,
    ''' and Nothing raises NullReferenceException at the member call.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub vJI4e3juGL4AixtFA0yP(ByVal instance As Object)
        CType(instance, System.IO.Stream).Close()
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub rsIOwAjuS6tu8js4EMAi(ByVal instance As Object, ByVal value As Integer)
        CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).bim(value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function lGDx7UjuuQV7OkM5QGgk(ByVal instance As Object) As Integer
        Return CType(instance, System.Collections.Generic.Dictionary(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Vertex3D, Integer)).Count
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub yqtInqjuved9IK6s0KsX(ByVal instance As Object, ByVal first As Integer, ByVal second As Integer, ByVal third As Integer)
        CType(instance, FaceGroupMeshWriter).hA6vfsanL(first, second, third)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function NYFtYIjuNK8hhry7Q9Z3(ByVal instance As Object) As Integer
        Return CType(instance, System.Collections.Generic.List(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Vertex3D)).Count
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub bjg(ByVal instance As Object, ByVal value As Integer)
        CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).GkRIpo6ei(value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function bjh(ByVal instance As Object) As Integer
        Return CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).VertexCount
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub W71PJnjvqFyKwbAelJTO(ByVal instance As Object, ByVal first As Integer, ByVal second As Integer)
        CType(instance, FaceGroupMeshWriter).nh8gZtKg7(first, second)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub B31Za5jvjdto9qPCujF4(ByVal instance As Object, ByVal stream As Object, ByVal options As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch, ByVal value As Integer)
        CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).biq(CType(stream, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream), options, value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub jQ1DIJjv8V2ZIUvUUdPT(ByVal instance As Object, ByVal item As Double)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream).WriteDouble(item)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function DgddSPjvFdnnfkLZBDlw(ByVal instance As Object) As Integer
        Return CType(instance, System.Collections.Generic.Dictionary(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.VertexNormal3D, Integer)).Count
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function bji(ByVal instance As Object) As Integer
        Return CType(instance, System.Collections.Generic.List(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.VertexNormal3D)).Count
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub G3boJsjv2chaUUeO8yQJ(ByVal instance As Object, ByVal value As Integer)
        CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).HkpVbUOe2(value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function PaQahHjvoUTVEY8RRXnV(ByVal instance As Object) As Integer
        Return CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).NormalCount
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function vsTLJ0jvpOrTENoZuaNM(ByVal instance As Object, ByVal x As Double, ByVal y As Double, ByVal z As Double) As Boolean
        Return CType(instance, FaceGroupMeshWriter).R15jTH0H4(x, y, z)
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub lAXsaDjvYZdHVKvuEEmw(ByVal instance As Object, ByVal vertices As Object, ByVal firstIndices As Object, ByVal secondIndices As Object, ByVal normals As Object, ByVal first As Integer, ByVal second As Integer, ByVal third As Integer, ByVal fourth As Integer)
        CType(instance, FaceGroupMeshWriter).__n968db6c0129900c1beacae15(CType(vertices, Double()), CType(firstIndices, Integer()), CType(secondIndices, Integer()), CType(normals, Double()), first, second, third, fourth)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub hPjrx3jvgrf6EM0KhJ6J(ByVal instance As Object, ByVal vertices As Object, ByVal firstIndices As Object, ByVal secondIndices As Object, ByVal normals As Object, ByVal first As Integer, ByVal second As Integer, ByVal third As Integer, ByVal fourth As Integer)
        CType(instance, FaceGroupMeshWriter).gaUPh8PjXV(CType(vertices, Double()), CType(firstIndices, Integer()), CType(secondIndices, Integer()), CType(normals, Double()), first, second, third, fourth)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub yYr5ShjvimVklgn0fXq6(ByVal instance As Object, ByVal value As Integer)
        CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).bin(value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function JocwCPjvIMpGKR8gqMwa(ByVal instance As Object) As Integer
        Return CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).FaceIndiciesCount
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub rKhBMCjvLcs5LMmU6h3s(ByVal instance As Object, ByVal first As Integer, ByVal second As Integer, ByVal third As Integer)
        CType(instance, FaceGroupMeshWriter).bjc(first, second, third)
    End Sub
    
    ''' <summary>
    ''' NaN compares unequal to every value, itself included, so an equality test cannot detect it
    ''' and this check is needed instead.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function VhsVZ0jvcipyfOj8HuIZ(ByVal value As Double) As Boolean
        Return Double.IsNaN(value)
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function bjj(ByVal instance As Object) As Integer
        Return CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).TriangleCount
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub bjk(ByVal instance As Object, ByVal position As Long)
        CType(instance, System.IO.MemoryStream).Position = position
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function xvpa6ojvyyebLKweXo2K(ByVal instance As Object, ByVal stream As Object, ByVal options As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch) As Integer
        Return CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).bir(CType(stream, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream), options)
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function AYV4j8jvsBwJERCmOklV(ByVal instance As Object, ByVal offset As Long, ByVal origin As System.IO.SeekOrigin) As Long
        Return CType(instance, System.IO.MemoryStream).Seek(offset, origin)
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function HSSExRjvCWCsX3IulqTc(ByVal instance As Object) As Double
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream).ReadDouble()
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub UyytfVjv3OfeaYYJZKTa(ByVal instance As Object, ByVal item As Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DCollection).Add(item)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function vJajHsjvJNXkIdWlYbyl(ByVal instance As Object) As Short
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream).ReadInt16()
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub vHAt0kjvPejn1UXuRxPS(ByVal instance As Object, ByVal item As Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormalsCollection).Add(item)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function DyI3Idjvbj41B5gB8NVs(ByVal instance As Object) As Integer
        Return CType(instance, System.Collections.Generic.Dictionary(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Vertex3DWithNormal, Integer)).Count
    End Function
    
    ''' <summary>
    ''' Math.Round(Double) rounds a midpoint to the nearest even number, so 2.5 gives 2 and 3.5
    ''' gives 4 rather than always rounding up.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function E9Q9Vfjvle5tDXGmW87B(ByVal value As Double) As Double
        Return Math.Round(value)
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function oGeMpsjvQEc23nEuDf28(ByVal instance As Object, ByVal value As Integer) As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch
        Return CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).hA6vfsanL(value)
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function Oxiy38jv7N99uc6pvmAV(ByVal instance As Object) As Integer
        Return CType(instance, BoundingBoxGeometry.DZu3sCjJpRxMNSpien3).KeyValue
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub ZphjbFjvxZMA9UarYWyk(ByVal instance As Object, ByVal value As Integer)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionWriter).mPKP9gSqm(value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function vSctYsjv5xA2PoToovVx(ByVal instance As Object) As Boolean
        Return CType(instance, FaceGroupMeshWriter).VerticiesHaveNormals
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub evgxbbjvKxf4eKQruIGw(ByVal instance As Object, ByVal value As Boolean)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionWriter).bmk(value)
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub vFotaajvAi22G9mefL0s(ByVal instance As Object, ByVal value As Byte)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionWriter).fYgW8dupu(value)
    End Sub
    
    ''' <summary>
    ''' Length is the number of bytes of data, not the allocated capacity. Both the widening size
    ''' calculations and the trim check in Optimize rely on that.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function X2iN1YjvaJuoVtvTDr0A(ByVal instance As Object) As Long
        Return CType(instance, System.IO.MemoryStream).Length
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub hZWWtkjvrqwpySwvWjx5(ByVal instance As Object, ByVal stream As Object)
        CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionWriter).bml(CType(stream, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream))
    End Sub
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function bjl(ByVal instance As Object) As Boolean
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader).BeaNa2eEn()
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function bjm(ByVal instance As Object) As Byte
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader).a1ArJoTvt()
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function TYCCELjvRkFQRXqV3t4l(ByVal instance As Object) As Integer
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader).QC7ylIoxL()
    End Function
    
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function jQZPbJjvOApQmOLJ0uBH(ByVal instance As Object, ByVal value As Integer) As Object
        Return CType(instance, Global.Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader).bmf(value)
    End Function
    
End Class
End Namespace
