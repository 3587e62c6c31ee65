''' <summary>
''' Helpers the cube's binary mesh formats share; written from their callers (RefMesh, the vertex-and-face
''' groups, ReferencedBuffer).
''' </summary>
Friend NotInheritable Class DataCubeSerializationHelper

    ''' <summary>The width a count or index is written with: one, two or four bytes.</summary>
    Friend Enum Int32OrInt16Switch As Byte
        SwitchToInt8 = 1
        SwitchToInt16 = 2
        SwitchToInt32 = 4
    End Enum

    Private Sub New()
    End Sub

End Class
