' Missing from the first commit: IFCFlatLayer's settings control. Nothing in the repository shows
' it; IFCFlatLayer.Process reads only its StepPattern, the text of each progress step ({0} the
' layer's progress title, {1} the step).
Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    Friend NotInheritable Class uCtrlIFCFlatLayerSettings

        Private Sub New()
        End Sub

        Friend Const StepPattern As String = "{0}: {1}"

    End Class

End Namespace
