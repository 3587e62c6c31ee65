Imports Belritro.Simplebim.Developer.Core.DataCube.Layers

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Partial Public Class BuiltInFunctions

        ''' <summary>
        ''' The step ResetCube calls after the player made a new empty cube (no piece declared it):
        ''' the frame configuration's baseline layer, if any, is run on the new cube.
        ''' </summary>
        Private Sub CreateNewCube(baselineLayer As ICubeLayer)
            If baselineLayer IsNot Nothing Then
                baselineLayer.Process(_parentFrame.Cube)
            End If
        End Sub

    End Class

End Namespace
