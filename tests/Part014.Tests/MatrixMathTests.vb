Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Xunit

Public Class MatrixMathTests

    <Fact>
    Public Sub TransformedPointGoesBackThroughTheInverse()
        Dim m As New Matrix4()
        m.Translate(10, 0, 0)
        m.Rotate(90, New Vector3(0, 0, 1), False)
        Dim moved As Vector3 = New Vector3(1, 0, 0) * m
        Assert.Equal(10.0, moved.mX, 12)
        Assert.Equal(1.0, moved.mY, 12)
        Assert.Equal(0.0, moved.mZ, 12)
        Dim back As Vector3 = moved * m.Inverse()
        Assert.Equal(1.0, back.mX, 12)
        Assert.Equal(0.0, back.mY, 12)
        Assert.Equal(0.0, back.mZ, 12)
    End Sub

    ' One case per branch of GetEulerAngles: a combined rotation, and the two ends where Y turns a
    ' quarter and X and Z share one axis.
    <Theory>
    <InlineData(0.1, 0.2, 0.3)>
    <InlineData(0.4, System.Math.PI / 2, 0.0)>
    <InlineData(0.4, -System.Math.PI / 2, 0.0)>
    Public Sub EulerAnglesComeBackFromTheirRotationMatrix(x As Double, y As Double, z As Double)
        Dim r As New Matrix4(Matrix4.GetRotationMatrixFromEulerAngles(x, y, z))
        Dim ax, ay, az As Double
        r.GetEulerAngles(ax, ay, az)
        Assert.Equal(x, ax, 9)
        Assert.Equal(y, ay, 9)
        Assert.Equal(z, az, 9)
    End Sub

    ' The vector products and the matrix clean-up that part 010's 3D geometry uses: a skewed
    ' frame normalises to a right-handed orthonormal one that keeps its first axis and its
    ' translation, and GetRotationMatrix drops the translation.
    <Fact>
    Public Sub SkewedFrameNormalisesToARightHandedRotation()
        Dim x As New Vector3(1, 0, 0), y As New Vector3(0, 1, 0)
        Assert.Equal(New Vector3(0, 0, 1), x.Cross(y))
        Assert.Equal(0.0, x.Dot(y))
        Assert.Equal(1.0, New Vector3(3, 4, 0).Norm().Length(), 12)

        Dim m As New Matrix4(2, 0, 0, 0, 1, 1, 0, 0, 0, 0, -5, 0, 7, 8, 9, 1)
        m.Normalize()
        Assert.Equal(New Vector3(1, 0, 0), m.Col(0))
        Assert.Equal(New Vector3(0, 1, 0), m.Col(1))
        Assert.Equal(New Vector3(0, 0, 1), m.Col(2))
        Assert.Equal(New Vector3(7, 8, 9), m.Col(3))
        Assert.Equal(New Vector3(1, 2, 3), New Vector3(1, 2, 3) * m.GetRotationMatrix())
    End Sub

End Class
