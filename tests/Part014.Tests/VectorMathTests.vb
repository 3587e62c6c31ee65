Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Xunit

Public Class VectorMathTests

    <Fact>
    Public Sub CrossOfAxesIsThirdAxisAndNormHasUnitLength()
        Dim x As New Vector3(1, 0, 0)
        Dim y As New Vector3(0, 1, 0)
        Assert.True(x.Cross(y) = New Vector3(0, 0, 1))
        Assert.Equal(1.0, New Vector3(3, 4, 12).Norm().Length(), 9)
    End Sub

End Class
