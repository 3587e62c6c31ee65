' Builds local frames and inverse transforms for 4x4 matrices, and hands strings and output
' settings to the native geometry kernel. GetMatrixFromNormal makes an orthonormal rotation whose
' third row is a given normal. Inverse undoes a rotation-plus-translation matrix. GetStringPointer
' and GetPinnedAddress share one static pinned handle, so each returned address holds only until
' the next call to either. The rest forwards fixed settings or default arguments to other members
' of ActorHelper and GeometryKernel.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Extensions
Imports Belritro.Simplebim.Developer.Core.DataCube.AttributeReaders
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports System.Runtime.InteropServices
Imports System.Text

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' Builds a row-major rotation frame whose Z row (elements 8-10) is the normal as given, with X
    ''' and Y rows perpendicular to it. The normal is not normalized here, so the rows are unit
    ''' length only when the caller passes a unit normal.
    ''' </summary>
    Public Shared Function GetMatrixFromNormal(normal As Vector3) As Matrix4
        Dim rot As New Matrix4()
        rot.Values(8) = normal.X
        rot.Values(9) = normal.Y
        rot.Values(10) = normal.Z

        Dim absX As Double = 0
        Dim absY As Double = 0
        Dim absZ As Double = 0

        If normal.X > 0 Then
            absX = normal.X
        Else
            absX = -normal.X
        End If
        If normal.Y > 0 Then
            absY = normal.Y
        Else
            absY = -normal.Y
        End If
        If normal.Z > 0 Then
            absZ = normal.Z
        Else
            absZ = -normal.Z
        End If

        ' The X axis swaps the two largest-magnitude components, negates one and zeroes the
        ' smallest, which gives a vector with zero dot product against the normal that never comes
        ' out near zero. For normal (0,0,1) the final branch gives X = (0,1,0). When two
        ' magnitudes tie, the strict comparisons fall through to the final branch.
        If absX > absY AndAlso absX > absZ Then
            If absY > absZ Then
                rot.Values(0) = -normal.Y
                rot.Values(1) = normal.X
                rot.Values(2) = 0.0
            Else
                rot.Values(0) = -normal.Z
                rot.Values(1) = 0.0
                rot.Values(2) = normal.X
            End If
        ElseIf absY > absX AndAlso absY > absZ Then
            If absX > absZ Then
                rot.Values(0) = normal.Y
                rot.Values(1) = -normal.X
                rot.Values(2) = 0.0
            Else
                rot.Values(0) = 0.0
                rot.Values(1) = -normal.Z
                rot.Values(2) = normal.Y
            End If
        Else
            If absX > absY Then
                rot.Values(0) = normal.Z
                rot.Values(1) = 0.0
                rot.Values(2) = -normal.X
            Else
                rot.Values(0) = 0.0
                rot.Values(1) = normal.Z
                rot.Values(2) = -normal.Y
            End If
        End If

        Dim xAxis As Vector3 = New Vector3(rot.Values(0), rot.Values(1), rot.Values(2))
        xAxis = Vector3.Normalize(xAxis)

        ' Y = normal × X completes a right-handed frame. For (0,0,1) and X = (0,1,0) this gives Y
        ' = (-1,0,0).
        Dim yAxis As Vector3 = Vector3.Cross(New Vector3(rot.Values(8), rot.Values(9), rot.Values(10)), xAxis)

        rot.Values(0) = xAxis.X
        rot.Values(1) = xAxis.Y
        rot.Values(2) = xAxis.Z
        rot.Values(4) = yAxis.X
        rot.Values(5) = yAxis.Y
        rot.Values(6) = yAxis.Z

        Return rot
    End Function

    ''' <summary>
    ''' Overload that turns a VertexNormal3D's components into a Vector3 and builds the same frame.
    ''' </summary>
    Public Shared Function GetMatrixFromNormal(normal As VertexNormal3D) As Matrix4
        Return GetMatrixFromNormal(New Vector3(normal.Xn, normal.Yn, normal.Zn))
    End Function

    ''' <summary>
    ''' Returns the address of a null-terminated ASCII copy of the value, for native calls.
    ''' Non-ASCII characters are encoded as '?'.
    ''' </summary>
    Friend Shared Function GetStringPointer(value As Object) As Long
        Static buffer As Byte() = New Byte(32768) {}
        ' Each call replaces the static buffer with a new array, and the pinning below keeps that
        ' array from moving while native code reads it.
        buffer = Encoding.ASCII.GetBytes(CStr(value) & vbNullChar)
        Return GetPinnedAddress(buffer)
    End Function

    ''' <summary>
    ''' Chooses the content setting from useNormals, keeps a fixed purpose setting, and passes
    ''' content before purpose to GeometryKernel.SetFormat.
    ''' </summary>
    Public Shared Sub SetFormatForOwlModelWithConceptualFaces(owlModel As Long, useNormals As Boolean)
        Dim purpose As Long = &HB77F
        Dim content As Long = If(useNormals, &HA134, &H2114)
        GeometryKernel.SetFormat(owlModel, content, purpose)
    End Sub

    Private Shared Function GetPinnedAddress(a As Object) As Long
        Static pinnedHandle As GCHandle
        ' Only one object stays pinned at a time, so the previous address is released before the
        ' new one is handed out.
        If pinnedHandle.IsAllocated Then pinnedHandle.Free()
        pinnedHandle = GCHandle.Alloc(a, GCHandleType.Pinned)
        Dim pinnedAddr As Long = pinnedHandle.AddrOfPinnedObject().ToInt64()

        Return pinnedAddr
    End Function

    ''' <summary>
    ''' Inverts an affine matrix in the row-vector convention, with translation in elements 12-14.
    ''' Elements 3, 7 and 11 of the input are ignored.
    ''' </summary>
    Public Shared Function Inverse(matrix As Matrix4) As Matrix4
        Dim transpose As New Matrix4
        Dim inv As New Matrix4
        Dim v As New Vector3
        Dim t As New Vector3
        Dim sign As Double
        Dim a1 As Double = matrix.Values(0) * matrix.Values(5)
        Dim a2 As Double = matrix.Values(1) * matrix.Values(6)
        Dim a3 As Double = matrix.Values(2) * matrix.Values(4)
        Dim a4 As Double = matrix.Values(5) * matrix.Values(8)
        Dim a5 As Double = matrix.Values(4) * matrix.Values(10)
        Dim a6 As Double = matrix.Values(6) * matrix.Values(9)

        ' Determinant of the upper-left 3x3 block, expanded along the first row. The entries below
        ' are its adjugate divided by this value, which gives the 3x3 inverse stored row by row.
        sign = a1 * matrix.Values(10) + a2 * matrix.Values(8) + a3 * matrix.Values(9) - matrix.Values(2) * a4 -
               matrix.Values(1) * a5 - matrix.Values(0) * a6
        ' With a zero determinant nothing is written here and no error is raised, so the rotation
        ' part keeps whatever a new Matrix4 holds.
        If sign <> 0 Then
            transpose.Values(0) = (matrix.Values(5) * matrix.Values(10) - a6) / sign
            transpose.Values(1) = (matrix.Values(2) * matrix.Values(9) - matrix.Values(1) * matrix.Values(10)) / sign
            transpose.Values(2) = (a2 - matrix.Values(2) * matrix.Values(5)) / sign
            transpose.Values(3) = 0

            transpose.Values(4) = (matrix.Values(6) * matrix.Values(8) - a5) / sign
            transpose.Values(5) = (matrix.Values(0) * matrix.Values(10) - matrix.Values(2) * matrix.Values(8)) / sign
            transpose.Values(6) = (a3 - matrix.Values(0) * matrix.Values(6)) / sign
            transpose.Values(7) = 0

            transpose.Values(8) = (matrix.Values(4) * matrix.Values(9) - a4) / sign
            transpose.Values(9) = (matrix.Values(1) * matrix.Values(8) - matrix.Values(0) * matrix.Values(9)) / sign
            transpose.Values(10) = (a1 - matrix.Values(1) * matrix.Values(4)) / sign

            transpose.Values(11) = 0
            transpose.Values(12) = 0
            transpose.Values(13) = 0
            transpose.Values(14) = 0
            transpose.Values(15) = 1
        End If

        ' The inverse translation is -T multiplied by the inverted 3x3 block. For an identity
        ' rotation with T = (1,2,3), the result is (-1,-2,-3).
        t.X = -matrix.Values(12)
        t.Y = -matrix.Values(13)
        t.Z = -matrix.Values(14)
        'translation: v
        v.X = t.X * transpose.Values(0) + t.Y * transpose.Values(4) + t.Z * transpose.Values(8) + transpose.Values(12)
        v.Y = t.X * transpose.Values(1) + t.Y * transpose.Values(5) + t.Z * transpose.Values(9) + transpose.Values(13)
        v.Z = t.X * transpose.Values(2) + t.Y * transpose.Values(6) + t.Z * transpose.Values(10) + transpose.Values(14)

        inv.Values(0) = transpose.Values(0)
        inv.Values(1) = transpose.Values(1)
        inv.Values(2) = transpose.Values(2)
        inv.Values(3) = 0

        inv.Values(4) = transpose.Values(4)
        inv.Values(5) = transpose.Values(5)
        inv.Values(6) = transpose.Values(6)
        inv.Values(7) = 0

        inv.Values(8) = transpose.Values(8)
        inv.Values(9) = transpose.Values(9)
        inv.Values(10) = transpose.Values(10)
        inv.Values(11) = 0

        inv.Values(12) = v.X
        inv.Values(13) = v.Y
        inv.Values(14) = v.Z
        inv.Values(15) = 1

        Return inv
    End Function

    ''' <summary>
    ''' Forwards to the four-argument overload, passing False for its Boolean parameter and sharing
    ''' the same actors list.
    ''' </summary>
    Public Shared Function TryGetActors(row As Row, model As DataModel.Model, ByRef actors As List(Of Actor3D)) As Boolean
        Return TryGetActors(row, model, False, actors)
    End Function

End Class
End Namespace
