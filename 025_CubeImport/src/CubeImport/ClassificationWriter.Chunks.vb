Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math

Namespace CubeImport
Partial Friend Class ClassificationWriter

    ''' <summary>
    ''' One slice [Start, [End]) of a flat vertex array for a parallel task. IsTriplets: each point
    ''' takes six values (position, then normal), else three.
    ''' </summary>
    Friend Structure ChunkRange
        Friend ReadOnly Start As Integer
        Friend ReadOnly [End] As Integer
        Friend ReadOnly IsTriplets As Boolean

        Friend Sub New(ByVal start As Integer, ByVal [end] As Integer, ByVal isTriplets As Boolean)
            Me.Start = start
            Me.End = [end]
            Me.IsTriplets = isTriplets
        End Sub

        Friend ReadOnly Property Stride As Integer
            Get
                Return If(IsTriplets, 6, 3)
            End Get
        End Property

        ''' <summary>The first point that starts inside the slice, so each point falls in one slice only.</summary>
        Friend ReadOnly Property FirstIndex As Integer
            Get
                Return ((Start + Stride - 1) \ Stride) * Stride
            End Get
        End Property
    End Structure

    ''' <summary>Bounds and hash of the points of one chunk.</summary>
    Friend Structure ChunkResult
        Friend Bounds As AxisAlignedBoundingBox
        Friend Hash As Long
    End Structure

    ''' <summary>
    ''' Bounds of one chunk of single-precision points, computed as ComputeDoubleBounds does
    ''' (coordinates rounded to RoundingDigits, min and max from the first point).
    ''' </summary>
    Friend Class BoundsTask
        Friend IsTriplets As Boolean
        Friend Points As Single()

        Friend Function Compute(ByVal state As Object) As ChunkResult
            Dim range As ChunkRange = DirectCast(state, ChunkRange)
            Dim minX, minY, minZ, maxX, maxY, maxZ As Double
            Dim hash As Long = 0
            Dim first As Boolean = True
            Dim index As Integer = range.FirstIndex
            While index < range.End
                Dim pointX As Double = System.Math.Round(CDbl(Points(index)), ClassificationWriter.RoundingDigits)
                Dim pointY As Double = System.Math.Round(CDbl(Points(index + 1)), ClassificationWriter.RoundingDigits)
                Dim pointZ As Double = System.Math.Round(CDbl(Points(index + 2)), ClassificationWriter.RoundingDigits)
                If first Then
                    minX = pointX : minY = pointY : minZ = pointZ
                    maxX = pointX : maxY = pointY : maxZ = pointZ
                    hash = pointX.GetHashCode() Xor pointY.GetHashCode() Xor pointZ.GetHashCode()
                    first = False
                Else
                    minX = System.Math.Min(minX, pointX) : minY = System.Math.Min(minY, pointY) : minZ = System.Math.Min(minZ, pointZ)
                    maxX = System.Math.Max(maxX, pointX) : maxY = System.Math.Max(maxY, pointY) : maxZ = System.Math.Max(maxZ, pointZ)
                    hash = (hash + pointX.GetHashCode()) Xor pointY.GetHashCode() Xor pointZ.GetHashCode()
                End If
                index += range.Stride
            End While
            Dim result As New ChunkResult()
            result.Bounds = New AxisAlignedBoundingBox(minX, minY, minZ, maxX, maxY, maxZ)
            result.Hash = hash
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Transforms the positions of one chunk by modelMat and, when the range holds normals, the
    ''' normals by inverseMatrix, in place (TransformVertices in single precision).
    ''' </summary>
    Private Shared Sub ProcessChunk(ByVal range As ChunkRange, ByVal modelMat As Matrix4, ByVal vertices As Single(), ByVal inverseMatrix As Matrix4)
        Dim i As Integer = range.FirstIndex
        While i < range.End
            Dim buffer As Vector3 = New Vector3(vertices(i), vertices(i + 1), vertices(i + 2)) * modelMat
            vertices(i) = buffer.mX
            vertices(i + 1) = buffer.mY
            vertices(i + 2) = buffer.mZ
            If range.IsTriplets Then
                Dim rotated As Vector3 = New Vector3(vertices(i + 3), vertices(i + 4), vertices(i + 5)) * inverseMatrix
                vertices(i + 3) = rotated.mX
                vertices(i + 4) = rotated.mY
                vertices(i + 5) = rotated.mZ
            End If
            i += range.Stride
        End While
    End Sub

End Class
End Namespace
