Imports System.IO

''' <summary>
''' Fixed texts the cube uses for its temporary files (Cube.GetTempFile): the file extension of a cube
''' and the name pattern folder, separator, Guid, ".", extension. Written from its callers.
''' </summary>
Friend NotInheritable Class TextConstants

    ''' <summary>The extension of cube files, without the dot (the program's native file format).</summary>
    Friend Const CubeFileExtension As String = "cube"

    ''' <summary>{0} = folder, {1} = unique name, {2} = extension.</summary>
    Friend Shared ReadOnly TempFileFormat As String = "{0}" & Path.DirectorySeparatorChar & "{1}.{2}"

    Private Sub New()
    End Sub

End Class
