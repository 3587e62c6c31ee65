Namespace CubeImport
Partial Friend Class ClassificationWriter

    ''' <summary>
    ''' Face-index slots the shared faces array is sized to before the instances are read; the
    ''' per-instance face collection grows the array itself when an instance needs more.
    ''' </summary>
    Friend Shared FaceCount As Int64

    ''' <summary>
    ''' A name as the type and unit checks compare it: without blanks or enumeration dots at
    ''' either end, in upper case (".LENGTHUNIT." and "lengthunit" both give "LENGTHUNIT").
    ''' </summary>
    Private Shared Function GetComparableName(ByVal name As String) As String
        Return name.Trim().Trim("."c).ToUpperInvariant()
    End Function

    ''' <summary>
    ''' The leaf step of TraverseRelatedObjects' walk: an instance that holds no related objects
    ''' is calculated in the geometry kernel, as BuildInstancedActor calculates the object it
    ''' reaches. The reserved arguments are not read.
    ''' </summary>
    Private Shared Sub CalculateLeafInstance(ByVal model As Int64, ByVal instance As Int64, ByVal reserved1 As Int64, ByVal reserved2 As Int64, ByVal reserved3 As Int64, ByVal context As Int64)
        Dim vertexCount As Int64 = 0
        Dim indexCount As Int64 = 0
        Dim transformationCount As Int64 = 0
        Belritro.simplebim.Developer.Core.DataCube.GeometryKernel.CalculateInstance(instance, vertexCount, indexCount, transformationCount)
    End Sub

End Class
End Namespace
